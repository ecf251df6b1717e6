Imports Framework
Imports Entities
Imports Connectivity
Imports Data
Imports ExtendedEntities
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp
Module NetCmdUtils
    '''<summary>Rename Network Model pipes and nodes
    ''' </summary>
    Public Sub NetworkRename()
        ' Clears the active editor's command help before the rename starts.
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt,"")
        Dim Command As String = "PipNetRen"

    End Sub

    ''' <summary>Import a pipe network from an EPA SWMM input file: junctions, outfalls and storage units
    ''' become structures at their coordinates, conduits become pipes between them. The network is
    ''' named after the file.
    ''' </summary>
    Public Sub Import()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim Command As String = "PipNetImp"
        Dim FilNam As String
        Using FilDlg As New OpenFileDialog
            FilDlg.Filter = "EPA SWMM Input File (*.inp)|*.inp"
            FilDlg.Title = "Select Input File"
            If Not FilDlg.ShowDialog = DialogResult.OK Then Exit Sub
            FilNam = FilDlg.FileName
        End Using
        ' * Rows of every section, comments and blank lines left out
        Dim SecDic As Dictionary(Of String, List(Of List(Of String))) = ReadSections(FilNam)
        Dim CrdDic As New Dictionary(Of String, Point2d)
        For Each RowLst As List(Of String) In SectionRows(SecDic, "[COORDINATES]", 3)
            If Not CrdDic.ContainsKey(RowLst(0)) Then CrdDic.Add(RowLst(0), New Point2d(GenStrings.ToDouble(RowLst(1)), GenStrings.ToDouble(RowLst(2))))
        Next
        ' * Structures: invert elevation as sump, plus the maximum depth as rim
        Dim StrDic As New Dictionary(Of String, NetStructure)
        For Each SecNam As String In {"[JUNCTIONS]", "[OUTFALLS]", "[STORAGE]"}
            For Each RowLst As List(Of String) In SectionRows(SecDic, SecNam, 2)
                If StrDic.ContainsKey(RowLst(0)) OrElse Not CrdDic.ContainsKey(RowLst(0)) Then Continue For
                Dim NewStr As New NetStructure(RowLst(0))
                NewStr.StrDes = SecNam.Trim("["c, "]"c)
                NewStr.RimLoc = CrdDic(RowLst(0))
                NewStr.SmpElv = GenStrings.ToDouble(RowLst(1))
                NewStr.InvInn = NewStr.SmpElv
                NewStr.InvOut = NewStr.SmpElv
                ' Outfalls carry an outfall type, not a depth, in their third column.
                NewStr.RimElv = NewStr.SmpElv + If(SecNam <> "[OUTFALLS]" AndAlso RowLst.Count > 2, GenStrings.ToDouble(RowLst(2)), 0.0)
                NewStr.StrDia = 1.0
                NewStr.TypNam = "Cylinder"
                StrDic.Add(NewStr.StrNam, NewStr)
            Next
        Next
        ' * Cross sections: shape and first dimension (the diameter of a circular conduit)
        Dim XscDic As New Dictionary(Of String, List(Of String))
        For Each RowLst As List(Of String) In SectionRows(SecDic, "[XSECTIONS]", 3)
            If Not XscDic.ContainsKey(RowLst(0)) Then XscDic.Add(RowLst(0), RowLst)
        Next
        ' * Pipes between two known structures; ends at the node invert plus the conduit offset
        Dim PipDic As New Dictionary(Of String, NetPipe)
        For Each RowLst As List(Of String) In SectionRows(SecDic, "[CONDUITS]", 3)
            If PipDic.ContainsKey(RowLst(0)) OrElse Not StrDic.ContainsKey(RowLst(1)) OrElse Not StrDic.ContainsKey(RowLst(2)) Then Continue For
            Dim NewPip As New NetPipe(RowLst(0))
            NewPip.PipDes = ""
            NewPip.PipMat = ""
            NewPip.BegStr = RowLst(1)
            NewPip.EndStr = RowLst(2)
            NewPip.BegPnt = StrDic(RowLst(1)).RimLoc
            NewPip.EndPnt = StrDic(RowLst(2)).RimLoc
            NewPip.BegElv = StrDic(RowLst(1)).SmpElv + If(RowLst.Count > 5, GenStrings.ToDouble(RowLst(5)), 0.0)
            NewPip.EndElv = StrDic(RowLst(2)).SmpElv + If(RowLst.Count > 6, GenStrings.ToDouble(RowLst(6)), 0.0)
            NewPip.TypNam = "Cylinder"
            If XscDic.ContainsKey(RowLst(0)) Then
                If Not XscDic(RowLst(0))(1).ToUpper.Equals("CIRCULAR") Then NewPip.TypNam = GenStrings.ToCase(XscDic(RowLst(0))(1), GenStrings.CaseMethod.Title)
                ' Pipe size is a half width: the 2D pipe is drawn that far to each side.
                NewPip.PipSiz = GenStrings.ToDouble(XscDic(RowLst(0))(2)) / 2
            End If
            PipDic.Add(NewPip.PipNam, NewPip)
        Next
        If StrDic.Count = 0 AndAlso PipDic.Count = 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Junctions or Conduits Found !!!", True)
            Exit Sub
        End If
        Dim NetNam As String = IO.Path.GetFileNameWithoutExtension(FilNam)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ComPipes.NetworkCreate(NetNam, StrDic, PipDic, ObjectId.Null, ObjectId.Null)
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Network " & NetNam & ": (" & StrDic.Count & ") Structures, (" & PipDic.Count & ") Pipes Imported.", True)
    End Sub

    ''' <summary>Read the rows of an input file by section: upper-case bracketed header, then the
    ''' rows split at blanks and tabs; comment (";") and blank lines are skipped</summary>
    Private Function ReadSections(FilNam As String) As Dictionary(Of String, List(Of List(Of String)))
        Dim SecDic As New Dictionary(Of String, List(Of List(Of String)))
        Dim SecNam As String = ""
        For Each InpStr As String In IO.File.ReadAllLines(FilNam)
            InpStr = InpStr.Trim
            If InpStr.Length = 0 OrElse InpStr.StartsWith(";") Then Continue For
            If InpStr.StartsWith("[") AndAlso InpStr.EndsWith("]") Then
                SecNam = InpStr.ToUpper
                If Not SecDic.ContainsKey(SecNam) Then SecDic.Add(SecNam, New List(Of List(Of String)))
            ElseIf SecNam.Length > 0 Then
                SecDic(SecNam).Add(New List(Of String)(InpStr.Split({" "c, vbTab(0)}, StringSplitOptions.RemoveEmptyEntries)))
            End If
        Next
        Return SecDic
    End Function

    ''' <summary>Return the rows of a section with at least MinCnt fields</summary>
    Private Function SectionRows(SecDic As Dictionary(Of String, List(Of List(Of String))), SecNam As String, MinCnt As Integer) As List(Of List(Of String))
        If Not SecDic.ContainsKey(SecNam) Then Return New List(Of List(Of String))
        Return SecDic(SecNam).Where(Function(RowLst) RowLst.Count >= MinCnt).ToList
    End Function

End Module
