Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports DotNetSupp

''' <summary>
''' TaltaZa Parking Module: parking stall geometry laid along a picked line or curve.
''' </summary>
Public Module DrwParkMod

    ''' <summary>Registry key of the last stall sizes</summary>
    Private Const ObjKey As String = "DrwPrkGeo"

    ''' <summary>Ask for a distance with a default kept in the registry; NaN when cancelled</summary>
    Private Function AskDistance(PmtStr As String, ValNam As String, DefVal As Double) As Double
        Dim DisOpt As New PromptDistanceOptions(vbCrLf & PmtStr)
        DisOpt.AllowNegative = False
        DisOpt.AllowZero = False
        DisOpt.DefaultValue = ToDouble(GenRegistry.RegGetValue("TaltaZa", ObjKey, ValNam, DefVal.ToString(Globalization.CultureInfo.InvariantCulture)))
        DisOpt.UseDefaultValue = True
        Dim DisRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(DisOpt)
        If DisRes.Status <> PromptStatus.OK Then Return Double.NaN
        GenRegistry.RegPutValue("TaltaZa", ObjKey, ValNam, DisRes.Value.ToString(Globalization.CultureInfo.InvariantCulture))
        Return DisRes.Value
    End Function

    ''' <summary>
    ''' Stalls along a picked curve, on the side of a picked point: a separator line at every
    ''' stall width (at the stall angle to the curve, the stall depth long) and the back line
    ''' joining their far ends.
    ''' </summary>
    Public Sub Parking()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim EntOpt As New PromptEntityOptions(vbCrLf & "DS> Select Curb Line:")
        EntOpt.SetRejectMessage(vbCrLf & "DS> Must be a Curve !")
        EntOpt.AddAllowedClass(GetType(Curve), False)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PntOpt As New PromptPointOptions(vbCrLf & "DS> Pick Side for Stalls:")
        Dim PntRes As PromptPointResult = SupExtEditor.ActEdt.GetPoint(PntOpt)
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim StlWid As Double = AskDistance("DS> Stall Width:", "StlWid", 2.5)
        If Double.IsNaN(StlWid) Then Exit Sub
        Dim StlDep As Double = AskDistance("DS> Stall Depth:", "StlDep", 5.0)
        If Double.IsNaN(StlDep) Then Exit Sub
        Dim AngOpt As New PromptDoubleOptions(vbCrLf & "DS> Stall Angle (degrees):")
        AngOpt.DefaultValue = ToDouble(GenRegistry.RegGetValue("TaltaZa", ObjKey, "StlAng", "90"))
        AngOpt.UseDefaultValue = True
        Dim AngRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(AngOpt)
        If AngRes.Status <> PromptStatus.OK Then Exit Sub
        If AngRes.Value <= 0 OrElse AngRes.Value >= 180 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Stall Angle must be between 0 and 180 !", True)
            Exit Sub
        End If
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "StlAng", AngRes.Value.ToString(Globalization.CultureInfo.InvariantCulture))

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim CurCrv As Curve = EntRes.ObjectId.GetObject(OpenMode.ForRead)
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            Dim CrvLen As Double = CurCrv.GetDistanceAtParameter(CurCrv.EndParam)
            ' * The side: left of the curve's direction where the picked point lies
            Dim SidPnt As Point3d = CurCrv.GetClosestPointTo(PntRes.Value, False)
            Dim SidDir As Vector3d = CurCrv.GetFirstDerivative(CurCrv.GetParameterAtPoint(SidPnt))
            Dim SidSgn As Double = If(SidDir.X * (PntRes.Value.Y - SidPnt.Y) - SidDir.Y * (PntRes.Value.X - SidPnt.X) >= 0, 1, -1)
            ' * A slanted stall keeps its width across the stall, so it takes more curb
            Dim StlAng As Double = AngRes.Value * Math.PI / 180
            Dim CrbStp As Double = StlWid / Math.Sin(StlAng)
            Dim StlCnt As Integer = CInt(Math.Floor(CrvLen / CrbStp + 0.000001))
            If StlCnt < 1 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Curb Line shorter than one Stall !", True)
                Exit Sub
            End If
            Dim BakLst As New List(Of Point3d)
            For StlIdx As Integer = 0 To StlCnt
                Dim CrbPnt As Point3d = CurCrv.GetPointAtDist(StlIdx * CrbStp)
                Dim CrbDir As Vector3d = CurCrv.GetFirstDerivative(CurCrv.GetParameterAtPoint(CrbPnt)).GetNormal
                Dim RotAng As Double = SidSgn * StlAng
                Dim StlDir As New Vector3d(CrbDir.X * Math.Cos(RotAng) - CrbDir.Y * Math.Sin(RotAng), CrbDir.X * Math.Sin(RotAng) + CrbDir.Y * Math.Cos(RotAng), 0)
                Dim BakPnt As Point3d = CrbPnt + StlDir * (StlDep / Math.Sin(StlAng))
                SupExtBlockRec.AddLine(MdlSpc, CrbPnt, BakPnt)
                BakLst.Add(BakPnt)
            Next
            SupExtBlockRec.AddLwPolyline(MdlSpc, BakLst, Nothing)
            ActTrn.Commit()
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & StlCnt.ToString & " Stalls Drawn.", True)
        End Using

    End Sub

End Module
