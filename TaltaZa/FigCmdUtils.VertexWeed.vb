' Thins the vertices of selected linear entities and provides a jig that draws a line from a
' reference curve to a surface. Weed reads three thresholds, using values stored in the registry
' as defaults, and saves them back before editing anything. It then rewrites each multi-point
' entity in one transaction and reports the vertex reduction. ProjectJig tracks the cursor, finds
' a matching point on a reference curve and projects a sloped ray from it onto a named surface.
' The caller must fill its curve, surface and slope fields before calling Run.
Imports System.Math
Imports Bricscad.ApplicationServices
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Colors
Imports ACSM = Teigha.DatabaseServices.SymbolUtilityServices
Imports DotNetSupp

Partial Module FigCmdUtils

#Region "Weed"

    Partial Public Class Vertex

        Public Shared Sub Weed()
            SetCommandHelp(ActEdt, "")
            EchoString(ActEdt, "DS> Warning: Removes arc segments contained in polylines.", True)
            ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")

            '//Get Selection Set:
            Dim oFltLst As New List(Of TypedValue)
            ' DXF code 0 filters on entity type, so only these linear types can enter the
            ' selection.
            oFltLst.Add(New TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))

            Dim oSelFlt As New SelectionFilter(oFltLst.ToArray)
            Dim oSelSet As PromptSelectionResult = ActEdt.GetSelection(oSelFlt)
            If oSelSet.Status <> PromptStatus.OK Then Exit Sub

            '//Get Threshold Deflection Angle:
            Dim oDefAng As New PromptDoubleOptions(vbCrLf & "DS> Deflection Angle:")
            oDefAng.AllowNone = True
            ' If the user presses Enter, AllowNone makes the prompt return the stored default
            ' rather than fail, so the remembered value is reused.
            oDefAng.DefaultValue = GenRegistry.RegGetValue("TaltaZa", "FigVtxWed", "DefAng", 2.0)
            Dim oDefAngRes As PromptDoubleResult = ActEdt.GetDouble(oDefAng)
            If oDefAngRes.Status <> PromptStatus.OK Then Exit Sub

            Dim oMinDisOpt As New PromptDoubleOptions(vbCrLf & "DS> Minimum Distance:")
            oMinDisOpt.AllowNone = True
            oMinDisOpt.DefaultValue = GenRegistry.RegGetValue("TaltaZa", "FigVtxWed", "MinDis", 5.0)
            Dim oMinDisRes As PromptDoubleResult = ActEdt.GetDouble(oMinDisOpt)
            If oMinDisRes.Status <> PromptStatus.OK Then Exit Sub

            '//Get Maximum Distance:
            Dim oMaxDisOpt As New PromptDoubleOptions(vbCrLf & "DS> Maximum Distance:")
            oMaxDisOpt.AllowNone = True
            oMaxDisOpt.DefaultValue = GenRegistry.RegGetValue("TaltaZa", "FigVtxWed", "MaxDis", 10.0)
            Dim oMaxDisRes As PromptDoubleResult = ActEdt.GetDouble(oMaxDisOpt)
            If oMaxDisRes.Status <> PromptStatus.OK Then Exit Sub

            '//Initialize:
            Dim nCntOld, nCntNew As UInteger
            Dim nPctWed As Single

            ' The values are saved only after all three prompts succeed, so a cancelled run leaves
            ' the stored defaults unchanged.
            GenRegistry.RegPutValue("TaltaZa", "FigVtxWed", "DefAng", oDefAngRes.Value)
            GenRegistry.RegPutValue("TaltaZa", "FigVtxWed", "MinDis", oMinDisRes.Value)
            GenRegistry.RegPutValue("TaltaZa", "FigVtxWed", "MaxDis", oMaxDisRes.Value)

            '//Perform Weed on Objects:
            Using oTrans As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim oBlkTbl As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
                For Each oELd As ObjectId In oSelSet.Value.GetObjectIds
                    Dim oEnt As Entity = oTrans.GetObject(oELd, OpenMode.ForWrite)
                    ' The count before weeding includes every selected entity, even ones that are
                    ' not thinned below.
                    Dim oVtxLst As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(oEnt))
                    nCntOld += oVtxLst.Count
                    If MultiPoint(oEnt) Then
                        Dim oPlyVtxLst As New List(Of Vertex3d)
                        SupExtPoint3d.Weed(oVtxLst, oDefAngRes.Value, oMinDisRes.Value, oMaxDisRes.Value)
                        For Each oVtxPnt As Point3d In oVtxLst
                            oPlyVtxLst.Add(New Vertex3d(oVtxPnt))
                        Next
                        ' The entity is rebuilt from plain points, so any bulge on the original
                        ' vertices is not carried over.
                        SetData(oEnt, oPlyVtxLst)
                        nCntNew += oVtxLst.Count
                    Else
                        ' Entities that are not thinned add the same count to both totals, so they
                        ' lower the reduction percentage but are not changed.
                        nCntNew += oVtxLst.Count
                    End If
                Next
                oTrans.Commit()
            End Using
            ' For example, 200 vertices weeded to 150 gives (1 - 150/200) * 100 = 25.0% reduction.
            nPctWed = (1 - (nCntNew / CDbl(nCntOld))) * 100
            EchoString(ActEdt, "DS> Weeded " & nCntOld.ToString & " vertices to " & nCntNew.ToString & " vertices ... " & Format(nPctWed, "0.0") & "% Reduction", True)
        End Sub
    End Class

#End Region

End Module


''' <summary>
''' Previews a Line from a point on a reference curve to a point on a surface while the user moves
''' the cursor.
''' </summary>
Public Class ProjectJig : Inherits EntityJig

    ''' <summary>
    ''' The cursor is matched on PrjCrvFlt, and the point at the same parameter is then read from
    ''' PrjCrvObj. Both curves must therefore share a parameterization.
    ''' </summary>
    Public PrjCrvObj As Curve
    Public PrjCrvFlt As Curve
    Public PrjLstPnt As Point3d
    Public PrjRefPnt As Point3d
    Public PrjRefFlt As Point3d
    Public PrjRefPrm As Double = 0
    Public PrjUsePnt As Point3d
    ''' <summary>
    ''' The slope is a percentage: Z changes by distance * PrjUseSlp / 100.
    ''' </summary>
    Public PrjUseSlp As Double = 0
    Public PrjSurNam As String
    Public PrjCurPnt As Point3d
    Public PrjCurPos As New Point3d

    Public Sub New(ByVal LinObj As Line)
        MyBase.New(LinObj)
    End Sub

    ''' <summary>
    ''' The line always runs from the latest reference point to the latest surface point. PrjUsePnt
    ''' keeps its previous value when no intersection was found.
    ''' </summary>
    Protected Overrides Function Update() As Boolean
        DirectCast(Me.Entity, Line).StartPoint = PrjRefPnt
        DirectCast(Me.Entity, Line).EndPoint = PrjUsePnt
        Return True
    End Function

    Protected Overrides Function Sampler(ByVal JigPmt As JigPrompts) As SamplerStatus

        '//Set up jig point options
        Dim oJigPnt As JigPromptPointOptions = New JigPromptPointOptions(ControlChars.Lf & "DS> Direction (Pick to Add)")
        oJigPnt.BasePoint = TryCast(Me.Entity, Line).StartPoint
        oJigPnt.UseBasePoint = True
        oJigPnt.UserInputControls = UserInputControls.GovernedByOrthoMode Or UserInputControls.NullResponseAccepted Or _
            UserInputControls.Accept3dCoordinates Or UserInputControls.InitialBlankTerminatesInput

        '//Get current mouse point
        Dim oPntRes As PromptPointResult = JigPmt.AcquirePoint(oJigPnt)

        '//Establish a jigged point
        If Not oPntRes.Value.Equals(PrjLstPnt) Then
            ' With extend set to False, the closest point stays within the curve's own range.
            PrjRefFlt = PrjCrvFlt.GetClosestPointTo(oPntRes.Value, False)
            PrjRefPrm = PrjCrvFlt.GetParameterAtPoint(PrjRefFlt)
            PrjRefPnt = PrjCrvObj.GetPointAtParameter(PrjRefPrm)

            ' For example, a horizontal distance of 20 with a slope of 5 gives a target Z of
            ' PrjRefPnt.Z + 1.0 at the cursor's XY.
            Dim oLenDis As Double = SupExtPoint3d.DistanceTo(PrjRefPnt, oPntRes.Value, False)
            Dim oProPnt As New Point3d(oPntRes.Value.X, oPntRes.Value.Y, _
                PrjRefPnt.Z + (oLenDis * (PrjUseSlp / 100)))
            Dim oResPnt As Point3d = Surfaces.Intersection(PrjSurNam, PrjRefPnt, oProPnt)
            ' If the ray misses the surface, the slope returned by GenDouble.Inverted is tried
            ' instead before giving up.
            If Not SupExtPoint3d.IsValid(oResPnt) Then
                Dim oRevPnt As New Point3d(oPntRes.Value.X, oPntRes.Value.Y, _
                    PrjRefPnt.Z + (oLenDis * (GenDouble.Inverted(PrjUseSlp) / 100)))
                oResPnt = Surfaces.Intersection(PrjSurNam, PrjRefPnt, oRevPnt)
            End If
            If SupExtPoint3d.IsValid(oResPnt) Then
                PrjUsePnt = oResPnt
            End If
            ' Storing the cursor position lets the intersection work be skipped when the cursor
            ' has not moved.
            PrjLstPnt = oPntRes.Value
            Dim oMacStr As String = ""
            ' In the status text, HD is the horizontal distance, VD the change in Z and SD the
            ' distance including height (the True flag).
            oMacStr = oMacStr & "HD: " & SupExtPoint3d.DistanceTo(PrjRefPnt, PrjUsePnt, False).ToString("0.0000") & "   "
            oMacStr = oMacStr & "VD: " & GenDouble.Subtract(PrjUsePnt.Z, PrjRefPnt.Z).ToString("0.0000") & "   "
            oMacStr = oMacStr & "SD: " & SupExtPoint3d.DistanceTo(PrjRefPnt, PrjUsePnt, True).ToString("0.0000")
            ' MODEMACRO shows the text in the status bar. Run clears it when dragging ends.
            Application.SetSystemVariable("MODEMACRO", oMacStr)
        End If

        '//Check if result is valid:
        If oPntRes.Status = PromptStatus.Cancel Then Return SamplerStatus.Cancel
        ' Returning NoChange for an unchanged point avoids redrawing. PrjCurPos is separate from
        ' PrjLstPnt, which only controls recalculation.
        If oPntRes.Value.Equals(PrjCurPos) Then
            Return SamplerStatus.NoChange
        Else
            PrjCurPos = oPntRes.Value
            Return SamplerStatus.OK
        End If

    End Function

    Public Function Run() As PromptStatus
        ' Drag calls Sampler and Update repeatedly until the user picks a point, presses Enter or
        ' cancels.
        Dim oRes As PromptResult = ActEdt.Drag(Me)
        ' The status bar is reset whatever the result, so the distance text does not remain after
        ' a cancel.
        Application.SetSystemVariable("MODEMACRO", "")
        Return oRes.Status
    End Function

End Class
