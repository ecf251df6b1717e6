' Places copies of a chosen block along a chosen alignment. Loading fills the alignment and block
' lists and restores the interval and offset saved in the registry, and closing stores them again.
' Accept walks the stations from AliCmdUtils.Stations inside one transaction. At each station it
' inserts the block at the offset point, turned to the curve's direction. Blocks with STATION or
' OFFSET attributes get DSMW_UPDATE extended data and an object update.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Places a block along an alignment: at its start, every interval and its end, at an offset
''' (positive to the right), turned to the alignment's direction. A block with STATION/OFFSET
''' attributes is linked to the alignment (update SO1), which fills them.
''' </summary>
Partial Public Class AliBlkPlace

#Region " Class Members "

    ''' <summary>
    ''' Registry key under which this form's interval and offset are saved.
    ''' </summary>
    Dim ObjKey As String = "AliBlkPlc"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim IntDst As Double = ToDouble(IntVal.Text)
        Dim OfsDst As Double = ToDouble(OfsVal.Text)
        ' The interval must be positive, while the offset may be zero or negative.
        If AliLst.SelectedIndex = -1 OrElse BlkLst.SelectedIndex = -1 OrElse IntDst <= 0 Then
            EchoString(ActEdt, "DS> Choose an alignment and a block and give an interval", True)
            Exit Sub
        End If
        Dim BlkCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = Alignments.GetInfo(AliLst.Text)
            Dim AliCrv As Curve = AliInf.HorOid.GetObject(OpenMode.ForRead)
            Dim BlkRec As BlockTableRecord = BlockRecByName(ActDbs, BlkLst.Text, OpenMode.ForRead)
            Dim CurBtr As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            ' The application name must be registered before extended data that names it is set.
            RegAppAdd(ActDbs, "DSMW_UPDATE")
            ' With a start of 0, an end of 250 and an interval of 100, the stations are 0, 100,
            ' 200 and 250.
            For Each StaVal As Double In AliCmdUtils.Stations(AliInf, IntDst)
                Dim InsPnt As Point3d, CrvPnt As Point3d
                Alignments.PointAt(AliInf, StaVal, OfsDst, InsPnt)
                ' The direction is taken at the centreline point, because the offset point lies
                ' off the curve.
                Alignments.PointAt(AliInf, StaVal, 0, CrvPnt)
                Dim CrvDir As Vector3d = AliCrv.GetFirstDerivative(CrvPnt)
                ' Atan2 gives radians, turned into degrees here; a tangent of (0,1) gives 90.
                Dim NewBrf As BlockReference = AddInsert(CurBtr, BlkRec, InsPnt, 1.0, Math.Atan2(CrvDir.Y, CrvDir.X) * 180 / Math.PI, Nothing)
                Dim AttDic As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(NewBrf)
                If AttDic.ContainsKey("STATION") OrElse AttDic.ContainsKey("OFFSET") Then
                    ' The extended data holds the application name (1001), the update code SO1
                    ' (1000) and the alignment curve's handle (1005).
                    NewBrf.XData = New ResultBuffer(New TypedValue(1001, "DSMW_UPDATE"), New TypedValue(1000, "SO1"), New TypedValue(1005, AliInf.HorOid.Handle))
                    AppCommand.ObjectUpdate(NewBrf.ObjectId)
                End If
                BlkCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Blocks Placed: " & BlkCnt, True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntVal", IntVal.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "OfsVal", OfsVal.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        IntVal.Text = RegGetValue("TaltaZa", ObjKey, "IntVal", "100.0")
        OfsVal.Text = RegGetValue("TaltaZa", ObjKey, "OfsVal", "0.0")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(Alignments.GetList.ToArray)
            BlkLst.Items.AddRange(BlockList(ActDbs, False, False).ToArray)
        End Using
        ' Only the alignment gets a default choice, so a block must still be picked before Accept.
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
