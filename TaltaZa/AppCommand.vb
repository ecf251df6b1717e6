' Defines BricsCAD commands. PickTest reports the class, DXF name and property list of one picked
' entity. UpdSelLnk collects every entity tagged with a given extended-data application and hands
' them to ObjectUpdate. ObjectUpdate runs the per-object overload inside one locked transaction.
' It then uses the shared SwpDic and DelLst to swap identities of replacement entities and erase
' leftovers. Both collections are cleared at the start of each batch, so a batch never sees a
' previous batch's entries.
Imports Bricscad.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.DatabaseServices
Imports Bricscad.Windows

Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Colors
Imports Teigha.Geometry

Imports System.Runtime.InteropServices

Imports DotNetSupp
Imports BricscadApp = Bricscad.ApplicationServices.Application

Partial Public Class AppCommand

    ''' <summary>
    ''' Ids erased at the end of an ObjectUpdate batch, including the ids handed over in identity
    ''' swaps.
    ''' </summary>
    Private Shared DelLst As New List(Of ObjectId)
    Private Shared SurLst As New List(Of ObjectId)
    ''' <summary>
    ''' Maps an existing entity's id to the id of the entity that should take over its identity.
    ''' </summary>
    Private Shared SwpDic As New Dictionary(Of ObjectId, ObjectId)
    Private Shared UpdSta As Boolean = False

    Public Shared PrjTre As PaletteSet = Nothing

    Private Shared FltEdt As PaletteSet = Nothing
    Private Shared LnkIns As PaletteSet = Nothing
    Private Shared ThuRev As PaletteSet = Nothing

    Public Shared CurTrk As PaletteSet = Nothing
    Public Shared GpsTrk As PaletteSet = Nothing
    Public Shared SelVue As PaletteSet = Nothing
    Public Shared CurLidEdt As PaletteSet = Nothing

    Private Shared DmsDec As PaletteSet = Nothing
    Private Shared LibSym As PaletteSet = Nothing

    <CommandMethod("PickTest")>
    Public Shared Sub PickTest()
        Dim Res As PromptEntityResult = ActEdt.GetEntity("Pick: ")

        If Res.Status = PromptStatus.OK Then
            Dim Key As String = "LayerName"
            ' Prints the runtime class name and DXF name, each quoted and separated by a comma.
            EchoString(ActEdt, ControlChars.Quote + Res.ObjectId.ObjectClass.Name + ControlChars.Quote + "," + ControlChars.Quote + Res.ObjectId.ObjectClass.DxfName + ControlChars.Quote, True)
            Dim ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            Using ActTrn
                Dim BlkRcd As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
                Dim ActEnt As Entity = Res.ObjectId.GetObject(OpenMode.ForRead)
                ' Each property name/value pair is printed on its own line between separator
                ' lines.
                Dim AllDic As Dictionary(Of String, String) = AppSupport.AllPropsDict(Res.ObjectId)
                EchoString(ActEdt, "=======================================", True)
                For Each Kvp As KeyValuePair(Of String, String) In AllDic
                    EchoString(ActEdt, Kvp.Key + " = " + Kvp.Value, True)
                Next

                EchoString(ActEdt, "=======================================", True)
                ActTrn.Commit()
            End Using
        End If
    End Sub

    <CommandMethod("FigRemStp")>
    Public Shared Sub FigRemStp()
        FigCmdUtils.RemoveSteps()
    End Sub

    <CommandMethod("TestGM")>
    Public Shared Sub TestGM()
        GenFileUtils.ImportIFC()
    End Sub

    <CommandMethod("UpdSelLnk")>
    Public Shared Sub UpdSelLnk()
        Dim SelFil As SelectionFilter
        Dim SelFlt As New List(Of TypedValue)()
        With SelFlt
            ' Matches only entities that carry extended data registered under this application
            ' name.
            .Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "DSMW_UPDATE"))
        End With

        SelFil = New SelectionFilter(SelFlt.ToArray())
        ' SelectAll scans the whole drawing without prompting the user.
        Dim PloRes As PromptSelectionResult = ActEdt.SelectAll(New SelectionFilter(SelFlt.ToArray()))

        ' Value is Nothing when no entity matched the filter.
        If PloRes.Value IsNot Nothing Then
            Dim OidCol As New List(Of ObjectId)(PloRes.Value.GetObjectIds())

            EchoString(ActEdt, "DS> Updating (" + CType(OidCol.Count, String) + ") Objects ... ", False)
            ' Lets the progress message appear before the possibly long update starts.
            GenSystem.DoEvents()
            ObjectUpdate(OidCol)
            EchoString(ActEdt, "DS> Updating (" + CType(OidCol.Count, String) + ") Objects ... Done.", True)
            GenSystem.DoEvents()

        Else
            EchoString(ActEdt, "DS> No Updateable Objects Found !!!", True)
            GenSystem.DoEvents()

        End If

    End Sub

    Public Shared Sub ObjectUpdate(ByVal OidCol As List(Of ObjectId))
        ' The flag stays set for the whole batch and is cleared together with AppUpdLst at the
        ' end.
        AppSupport.AppUpdAct = True
        DelLst.Clear()
        SwpDic.Clear()

        Using DocLck As DocumentLock = ActDoc.LockDocument
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                For Each Oid As ObjectId In OidCol
                    ' Ids already erased are skipped rather than opened.
                    If Not Oid.IsErased Then
                        ObjectUpdate(Oid)
                    End If
                Next

                For Each Kvp As KeyValuePair(Of ObjectId, ObjectId) In SwpDic
                    Dim OldOid As ObjectId = Kvp.Key
                    Dim NewOid As ObjectId = Kvp.Value
                    Dim NewEnt As Entity = ActTrn.GetObject(NewOid, OpenMode.ForWrite)
                    ' NewOid is recorded before the swap. Afterwards that id refers to the old
                    ' entity, so erasing it removes the old geometry while OldOid now reaches the
                    ' new entity.
                    DelLst.Add(NewEnt.ObjectId)
                    NewEnt.SwapIdWith(OldOid, True, True)
                Next

                ' Erasing happens only after all swaps, so no swap targets an already erased
                ' object.
                For Each Oid As ObjectId In DelLst
                    ObjectErase(ActDbs, Oid)
                Next

                ActTrn.Commit()
            End Using
        End Using

        ' A regen followed by a screen update makes replaced entities redraw.
        BricscadApp.DocumentManager.MdiActiveDocument.Editor.Regen()
        BricscadApp.UpdateScreen()

        AppSupport.AppUpdLst.Clear()
        AppSupport.AppUpdAct = False
    End Sub

End Class
