Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Palette of the SurLidEdt command: the LiDAR points of a LAS file inside a picked window are
''' shown as points (layer LID-EDT) and counted by class; the points of the classes chosen in
''' the list (all when none is chosen) are given a new class, and the file is written back.
''' </summary>
Public Class SurLidarEdit

#Region " Class Members "

    ''' <summary>Layer of the points shown</summary>
    Const LidLay As String = "LID-EDT"
    ''' <summary>The records of the file as read (with the classes edited so far) and its name</summary>
    Dim RecLst As New List(Of CloudSupport.CloudPoint)
    Dim RecFil As String = ""
    ''' <summary>Indices of the records inside the window</summary>
    Dim WinIdx As New List(Of Integer)
    ''' <summary>The points drawn for the window</summary>
    Dim ShoOid As New List(Of ObjectId)

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub LasBrw_Click(sender As Object, e As EventArgs) Handles LasBrw.Click
        LasFil.Text = SurFormUtils.BrowseFile(LasFil.Text, New List(Of String) From {"LiDAR Files (*.las;*.laz)|*.las;*.laz"}, False)
    End Sub

    Private Sub SelWin_Click(sender As Object, e As EventArgs) Handles SelWin.Click
        If Application.DocumentManager.Count <= 0 Then Exit Sub
        If Not SurFormUtils.FileValid(LasFil.Text, True) Then Exit Sub
        ' * The file is read again when another is named
        If RecFil <> LasFil.Text AndAlso Not ReadFile(LasFil.Text) Then Exit Sub
        ' * The palette is modeless, so the document is locked for the picks and the transaction
        Using DocLck As DocumentLock = ActDoc.LockDocument
            Dim PntRes As PromptPointResult = ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> First Corner: "))
            If PntRes.Status <> PromptStatus.OK Then Exit Sub
            Dim CorRes As PromptPointResult = ActEdt.GetCorner(New PromptCornerOptions(vbLf & "DS> Other Corner: ", PntRes.Value))
            If CorRes.Status <> PromptStatus.OK Then Exit Sub
            Dim MinX As Double = Math.Min(PntRes.Value.X, CorRes.Value.X), MaxX As Double = Math.Max(PntRes.Value.X, CorRes.Value.X)
            Dim MinY As Double = Math.Min(PntRes.Value.Y, CorRes.Value.Y), MaxY As Double = Math.Max(PntRes.Value.Y, CorRes.Value.Y)
            WinIdx = Enumerable.Range(0, RecLst.Count).Where(Function(RecIdx) RecLst(RecIdx).X >= MinX AndAlso RecLst(RecIdx).X <= MaxX AndAlso
                                                                 RecLst(RecIdx).Y >= MinY AndAlso RecLst(RecIdx).Y <= MaxY).ToList
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                ' * The points of an earlier window go first
                For Each OldOid As ObjectId In ShoOid
                    If Not OldOid.IsErased Then OldOid.GetObject(OpenMode.ForWrite).Erase()
                Next
                ShoOid.Clear()
                For Each RecIdx As Integer In WinIdx
                    Dim ShoPnt As New DBPoint(New Point3d(RecLst(RecIdx).X, RecLst(RecIdx).Y, RecLst(RecIdx).Z))
                    ShoOid.Add(SurFormUtils.AddEntity(ActTrn, ShoPnt, LidLay))
                Next
                ActTrn.Commit()
            End Using
        End Using
        ListClasses()
        EchoString(ActEdt, "DS> (" & WinIdx.Count & ") LiDAR Points in Window", True)
    End Sub

    Private Sub SetCls_Click(sender As Object, e As EventArgs) Handles SetCls.Click
        If WinIdx.Count = 0 Then Exit Sub
        ' * The chosen lines of the list name their class first
        Dim SelCls As List(Of Byte) = ClsLst.SelectedItems.Cast(Of String).Select(Function(ClsStr) CByte(ClsStr.Split(" "c)(0))).ToList
        Dim NewVal As Byte = CByte(NewCls.Value), SetCnt As Integer = 0
        For Each RecIdx As Integer In WinIdx
            Dim CurRec As CloudSupport.CloudPoint = RecLst(RecIdx)
            If SelCls.Count > 0 AndAlso Not SelCls.Contains(CloudSupport.ClassValue(CurRec.C)) Then Continue For
            ' * The flag bits above the class stay as they were
            CurRec.C = CByte((CurRec.C And 224) Or NewVal)
            RecLst(RecIdx) = CurRec
            SetCnt += 1
        Next
        ListClasses()
        EchoString(ActEdt, "DS> (" & SetCnt & ") Points Set to Class " & NewVal & " (" & CloudSupport.CldClassString(NewVal) & ")", True)
    End Sub

    Private Sub SavFil_Click(sender As Object, e As EventArgs) Handles SavFil.Click
        If RecLst.Count = 0 OrElse GenStrings.IsInvalid(RecFil) Then Exit Sub
        Using LasWtr As New LidarWriter
            LasWtr.CommandEcho = False
            LasWtr.HasIntensity = True
            LasWtr.HasColor = True
            For Each CurRec As CloudSupport.CloudPoint In RecLst
                LasWtr.SetPoint(CurRec.X, CurRec.Y, CurRec.Z)
                LasWtr.SetClass(CurRec.C)
                LasWtr.SetIntensity(CurRec.I)
                LasWtr.SetColor(CurRec.R, CurRec.G, CurRec.B)
                LasWtr.AddPoint()
            Next
            If Not LasWtr.SaveAs(RecFil) Then
                EchoString(ActEdt, "DS> File Not Written [" & IO.Path.GetFileName(RecFil) & "]", True)
                Exit Sub
            End If
        End Using
        EchoString(ActEdt, "DS> (" & RecLst.Count & ") Points Written [" & IO.Path.GetFileName(RecFil) & "]", True)
    End Sub

#End Region ' AutoCAD Procedures

#Region " Lidar Procedures "

    ''' <summary>Read every record of a LAS file; False when it can't be read</summary>
    Private Function ReadFile(FilNam As String) As Boolean
        RecLst.Clear() : WinIdx.Clear() : RecFil = ""
        Using LasRdr As New LidarReader
            If Not LasRdr.Open(FilNam) Then
                EchoString(ActEdt, "DS> File Not Read [" & IO.Path.GetFileName(FilNam) & "]", True)
                Return False
            End If
            For PntIdx As UInteger = 1 To LasRdr.PointCount
                RecLst.Add(LasRdr.GetRecord)
            Next
        End Using
        RecFil = FilNam
        Return True
    End Function

    ''' <summary>List the classes of the window's points with their counts, as "class name (count)"</summary>
    Private Sub ListClasses()
        ClsLst.Items.Clear()
        For Each ClsGrp In WinIdx.GroupBy(Function(RecIdx) CloudSupport.ClassValue(RecLst(RecIdx).C)).OrderBy(Function(CurGrp) CurGrp.Key)
            ClsLst.Items.Add(ClsGrp.Key & " " & CloudSupport.CldClassString(ClsGrp.Key) & " (" & ClsGrp.Count & ")")
        Next
    End Sub

#End Region ' Lidar Procedures

End Class
