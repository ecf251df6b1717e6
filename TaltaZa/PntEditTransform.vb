Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Survey points moved, rotated and scaled in plan. By values: scaled and rotated
''' (counter-clockwise, degrees or packed DDD.MMSS) about a base point, then moved by X, Y and Z.
''' By point pairs: the transformation that carries the first "from" point onto the first "to"
''' point and the line of the two "from" points onto the line of the two "to" points, scaled by
''' the ratio of their lengths. A point is typed as x,y or as the number of a survey point.
''' Elevations change only by the Z move.
''' </summary>
Partial Public Class PntEditTransform

#Region " Class Members "

    ''' <summary>The points selected</summary>
    Dim PntLst As New List(Of SurveyPoint)
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "PntEdtTrn"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AllPnt As List(Of SurveyPoint) = Points.GetAll
            Dim TrnMtx As Matrix3d
            Dim MovElv As Double = 0
            If TrnVal.Checked Then
                Dim BasLoc As Point3d
                If Not ReadPoint(BasPnt.Text, AllPnt, BasLoc) Then Exit Sub
                Dim SclVal As Double = If(GenStrings.IsValid(SclFac.Text), GenStrings.ToDouble(SclFac.Text), 1.0)
                TrnMtx = Matrix3d.Displacement(New Vector3d(GenStrings.ToDouble(MovX.Text), GenStrings.ToDouble(MovY.Text), 0)) *
                         Matrix3d.Rotation(GenMath.Deg2Rad(GenConvert.Dms2DD(RotAng.Text)), Vector3d.ZAxis, BasLoc) *
                         Matrix3d.Scaling(SclVal, BasLoc)
                MovElv = GenStrings.ToDouble(MovZ.Text)
            Else
                Dim OneSrc As Point3d, TwoSrc As Point3d, OneDst As Point3d, TwoDst As Point3d
                If Not (ReadPoint(SrcOne.Text, AllPnt, OneSrc) AndAlso ReadPoint(SrcTwo.Text, AllPnt, TwoSrc) AndAlso
                        ReadPoint(DstOne.Text, AllPnt, OneDst) AndAlso ReadPoint(DstTwo.Text, AllPnt, TwoDst)) Then Exit Sub
                Dim SrcVec As Vector3d = OneSrc.GetVectorTo(TwoSrc)
                Dim DstVec As Vector3d = OneDst.GetVectorTo(TwoDst)
                If SrcVec.Length = 0 Then
                    EchoString(ActEdt, "DS> From Points are the Same !!!", True)
                    Exit Sub
                End If
                TrnMtx = Matrix3d.Displacement(OneSrc.GetVectorTo(OneDst)) *
                         Matrix3d.Rotation(Math.Atan2(DstVec.Y, DstVec.X) - Math.Atan2(SrcVec.Y, SrcVec.X), Vector3d.ZAxis, OneSrc) *
                         Matrix3d.Scaling(DstVec.Length / SrcVec.Length, OneSrc)
            End If
            For Each SrvPnt As SurveyPoint In PntLst
                ' * The plan position goes through the matrix, the elevation only moves
                Dim NewLoc As Point3d = New Point3d(SrvPnt.Easting, SrvPnt.Northing, 0).TransformBy(TrnMtx)
                SrvPnt.Location = New Point3d(NewLoc.X, NewLoc.Y, SrvPnt.Elevation + MovElv)
                Points.Update(SrvPnt)
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & PntLst.Count & ") Points Transformed.", True)
        Me.Close()
    End Sub

    ''' <summary>A point typed as x,y (in plan) or as the number of a survey point; False, echoed, when it is neither</summary>
    Private Function ReadPoint(PntStr As String, AllPnt As List(Of SurveyPoint), ByRef PntLoc As Point3d) As Boolean
        Dim CrdLst As String() = PntStr.Split(","c)
        If CrdLst.Length >= 2 AndAlso IsNumeric(CrdLst(0)) AndAlso IsNumeric(CrdLst(1)) Then
            PntLoc = New Point3d(CDbl(CrdLst(0)), CDbl(CrdLst(1)), 0)
            Return True
        End If
        Dim SrvPnt As SurveyPoint = AllPnt.FirstOrDefault(Function(CurPnt) String.Equals(CurPnt.Point, PntStr.Trim, StringComparison.OrdinalIgnoreCase))
        If SrvPnt Is Nothing Then
            EchoString(ActEdt, "DS> Point " & PntStr.Trim & " Not Found !!!", True)
            Return False
        End If
        PntLoc = New Point3d(SrvPnt.Easting, SrvPnt.Northing, 0)
        Return True
    End Function

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub PntSel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PntSel.Click
        FormHide(ActEdt, Me, False)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            PntLst = Points.SelectPoints("DS> Select Points ...")
            ActTrn.Commit()
        End Using
        PntRes.Text = "(" & PntLst.Count & ") Points Selected"
        Accept.Enabled = PntLst.Count > 0
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TrnVal", TrnVal.Checked)
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Debugger.IsAttached = False Then Text = "TaltaZa " & Text
        TrnVal.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "TrnVal", True))
        TrnPts.Checked = Not TrnVal.Checked
        BasPnt.Text = "0,0" : RotAng.Text = "0" : SclFac.Text = "1.0"
        MovX.Text = "0.0" : MovY.Text = "0.0" : MovZ.Text = "0.0"
        ' * Nothing to transform until points are selected
        Accept.Enabled = False
    End Sub

#End Region ' AutoCAD Procedures

End Class
