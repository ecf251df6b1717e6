Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' The faces of a surface coloured by ranges of equal size between the lowest and highest
''' elevation (at the face centre) or slope (percent); the ranges, their colours and face counts
''' are listed on the command line.
''' </summary>
Partial Public Class SurColorRange

#Region " Class Members "

    ''' <summary>Colour numbers of the ranges, lowest first</summary>
    Shared ReadOnly RngCol As Integer() = {5, 4, 3, 2, 30, 1, 6, 7, 8, 9, 140, 210}
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurColRng"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim CntVal As Integer = CInt(RngCnt.Value), UseSlp As Boolean = RngTyp.SelectedIndex = 1
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim SurBtr As BlockTableRecord = SupExtDatabase.BlockRecByName(ActDbs, SurNam.Text, OpenMode.ForRead)
            Dim FacLst As New List(Of Face), ValLst As New List(Of Double)
            For Each EntOid As ObjectId In SurBtr
                Dim SurFac As Face = TryCast(EntOid.GetObject(OpenMode.ForWrite), Face)
                If SurFac Is Nothing Then Continue For
                Dim CurTri As New Triangle(SurFac.GetVertexAt(0), SurFac.GetVertexAt(1), SurFac.GetVertexAt(2))
                FacLst.Add(SurFac)
                ValLst.Add(If(UseSlp, CurTri.Slope, (CurTri.PointA.Z + CurTri.PointB.Z + CurTri.PointC.Z) / 3))
            Next
            If FacLst.Count = 0 Then Exit Sub
            ' * Ranges of equal size; the highest value falls in the last one
            Dim MinVal As Double = ValLst.Min, RngSiz As Double = (ValLst.Max - MinVal) / CntVal
            Dim RngNum(CntVal - 1) As Integer
            For FacIdx As Integer = 0 To FacLst.Count - 1
                Dim RngIdx As Integer = If(RngSiz > 0, Math.Min(CntVal - 1, CInt(Math.Floor((ValLst(FacIdx) - MinVal) / RngSiz))), 0)
                FacLst(FacIdx).ColorIndex = RngCol(RngIdx)
                RngNum(RngIdx) += 1
            Next
            ActTrn.Commit()
            EchoString(ActEdt, "DS> Surface [" & SurNam.Text & "] by " & If(UseSlp, "Slope (%)", "Elevation"), True)
            For RngIdx As Integer = 0 To CntVal - 1
                EchoString(ActEdt, "DS> " & (MinVal + RngIdx * RngSiz).ToString("0.000") & " to " & (MinVal + (RngIdx + 1) * RngSiz).ToString("0.000") &
                           ": Color " & RngCol(RngIdx) & ", (" & RngNum(RngIdx) & ") Faces", True)
            Next
        End Using
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "RngTyp", RngTyp.SelectedIndex)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "RngCnt", RngCnt.Value)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        RngTyp.SelectedIndex = Math.Min(1, Math.Max(0, CInt(RegGetValue("TaltaZa", ObjKey, "RngTyp", 0))))
        RngCnt.Value = Math.Min(RngCnt.Maximum, Math.Max(RngCnt.Minimum, CDec(GenStrings.ToDouble(RegGetValue("TaltaZa", ObjKey, "RngCnt", "5")))))

        ' With no surfaces there is nothing to colour, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(SurNam, ObjKey)

    End Sub

#End Region ' AutoCAD Procedures

End Class
