Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Lines and blocks into a pipe network: every chosen block insert becomes a structure at its
''' position (rim at its Z), every line and polyline segment a pipe between the structures at its
''' ends, a structure being added where an end meets none. Pipe inverts are the ends' Z, a
''' structure's sump the lowest invert of its pipes. Parts already in a network are left out.
''' </summary>
Public Class NetConvGeom

    ''' <summary>
    ''' Registry key under which the last network name, pipe size and structure diameter are stored
    ''' on convert and read back on load.
    ''' </summary>
    Private ObjKey As String = "PipNetCnv"

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        NetNam.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "NetNam", "Network")
        ' The NumericUpDown values are Decimal, so stored numbers are converted with CDec; 0.5 and
        ' 1.0 apply when nothing has been stored yet.
        PipSiz.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "PipSiz", 0.5))
        StrDia.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "StrDia", 1.0))
        Me.KeyPreview = True

    End Sub

    Private Sub CnvSel_Click(sender As Object, e As EventArgs) Handles CnvSel.Click

        ' Both sizes must be positive, since the structure diameter is also the snapping distance
        ' that StructureAt uses to match segment ends to structures.
        If Not GenStrings.IsValid(NetNam.Text) OrElse PipSiz.Value <= 0 OrElse StrDia.Value <= 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Network Name And Sizes Needed !!!", True)
            Exit Sub
        End If
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "NetNam", NetNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PipSiz", CDbl(PipSiz.Value))
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "StrDia", CDbl(StrDia.Value))
        ' The form is hidden so the user can pick in the drawing; it is shown again on a cancelled
        ' selection and closed after a conversion.
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Lines, Polylines and Blocks ...")
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "LINE,LWPOLYLINE,INSERT")}))
        If SelRes.Status <> PromptStatus.OK Then
            SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
            Exit Sub
        End If
        Dim StrDic As New Dictionary(Of String, NetStructure)
        Dim PipDic As New Dictionary(Of String, NetPipe)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' * Structures first, so the pipes find them at their ends
            Dim SegLst As New List(Of Tuple(Of Point3d, Point3d))
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CurEnt As Entity = ActTrn.GetObject(EntOid, OpenMode.ForRead)
                ' Entities carrying extended data for the application "DSMW_UPDATE" are skipped,
                ' whatever their type.
                If CurEnt.GetXDataForApplication("DSMW_UPDATE") IsNot Nothing Then Continue For
                If TypeOf CurEnt Is BlockReference Then
                    ' Blocks create or reuse structures before any segment is handled, so a block
                    ' within the diameter of an earlier block shares its structure.
                    StructureAt(StrDic, CType(CurEnt, BlockReference).Position)
                Else
                    Dim VtxLst As List(Of Vertex3d) = GenFigures.GetData(CurEnt)
                    ' A vertex list of n points gives n-1 segments; one or no vertex gives none.
                    For VtxIdx As Integer = 0 To VtxLst.Count - 2
                        SegLst.Add(Tuple.Create(VtxLst(VtxIdx).Point, VtxLst(VtxIdx + 1).Point))
                    Next
                End If
            Next
            For Each CurSeg As Tuple(Of Point3d, Point3d) In SegLst
                ' Names run P1, P2, ... from the dictionary count, and a skipped segment uses no
                ' number because it is dropped before Add.
                Dim NewPip As New NetPipe("P" & (PipDic.Count + 1).ToString)
                NewPip.PipDes = "" : NewPip.PipMat = ""
                NewPip.BegStr = StructureAt(StrDic, CurSeg.Item1)
                NewPip.EndStr = StructureAt(StrDic, CurSeg.Item2)
                ' A segment whose two ends match the same structure gives no pipe, but a structure
                ' StructureAt made for it stays in the dictionary without pipes.
                If NewPip.BegStr = NewPip.EndStr Then Continue For
                ' Plan ends snap to the structures' centres, while the inverts below still come
                ' from the segment's own Z values.
                NewPip.BegPnt = StrDic(NewPip.BegStr).RimLoc
                NewPip.EndPnt = StrDic(NewPip.EndStr).RimLoc
                NewPip.BegElv = CurSeg.Item1.Z
                NewPip.EndElv = CurSeg.Item2.Z
                NewPip.PipSiz = CDbl(PipSiz.Value)
                NewPip.TypNam = "Cylinder"
                PipDic.Add(NewPip.PipNam, NewPip)
                ' * A structure's sump is the lowest invert of its pipes
                For Each StrInv As Tuple(Of String, Double) In {Tuple.Create(NewPip.BegStr, NewPip.BegElv), Tuple.Create(NewPip.EndStr, NewPip.EndElv)}
                    Dim CurStr As NetStructure = StrDic(StrInv.Item1)
                    ' For example, a structure created at Z 10 with pipe ends at Z 8 and 7.5 ends
                    ' with sump 7.5; the sump never rises above the Z the structure was created
                    ' at.
                    CurStr.SmpElv = Math.Min(CurStr.SmpElv, StrInv.Item2)
                    CurStr.InvInn = CurStr.SmpElv : CurStr.InvOut = CurStr.SmpElv
                    ' The changed value is stored back under its key, so the entry stays current
                    ' whether NetStructure is a class or a structure.
                    StrDic(StrInv.Item1) = CurStr
                Next
            Next
            If StrDic.Count > 0 Then ComPipes.NetworkCreate(NetNam.Text, StrDic, PipDic, ObjectId.Null, ObjectId.Null)
            ActTrn.Commit()
        End Using
        ' The counts are reported even when nothing was converted.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Network " & NetNam.Text & ": (" & StrDic.Count & ") Structures, (" & PipDic.Count & ") Pipes Converted.", True)
        Me.Close()

    End Sub

    ''' <summary>Return the name of the structure at a point (within its size), a new structure when there is none</summary>
    Private Function StructureAt(StrDic As Dictionary(Of String, NetStructure), StrPnt As Point3d) As String

        ' Matching is in plan only, ignoring Z, and the first structure in dictionary order whose
        ' centre lies within the full diameter wins: with diameter 1.0, a structure at (0,0) takes
        ' the point (0.8,0.6), exactly 1.0 away.
        Dim PlnPnt As Point2d = SupExtPoint3d.To2D(StrPnt)
        For Each StrKvp As KeyValuePair(Of String, NetStructure) In StrDic
            If StrKvp.Value.RimLoc.GetDistanceTo(PlnPnt) <= CDbl(StrDia.Value) Then Return StrKvp.Key
        Next
        Dim NewStr As New NetStructure("S" & (StrDic.Count + 1).ToString)
        NewStr.RimLoc = PlnPnt
        ' Rim, sump and both inverts all start at the point's Z; pipes can only lower the sump and
        ' inverts later.
        NewStr.RimElv = StrPnt.Z
        NewStr.SmpElv = StrPnt.Z
        NewStr.InvInn = StrPnt.Z : NewStr.InvOut = StrPnt.Z
        NewStr.StrDia = CDbl(StrDia.Value)
        NewStr.StrMat = ""
        NewStr.TypNam = "Cylinder"
        StrDic.Add(NewStr.StrNam, NewStr)
        Return NewStr.StrNam

    End Function

    Private Sub CnvCls_Click(sender As Object, e As EventArgs) Handles CnvCls.Click

        Me.Close()

    End Sub

End Class
