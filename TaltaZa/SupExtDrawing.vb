Imports Teigha.DatabaseServices

''' <summary>
''' Drawing file helpers.
''' </summary>
Public Module SupExtDrawing

    ''' <summary>Return the file format for a release year keyword ("2000" ... "2018"), the newest for any other</summary>
    Public Function DwgVersEnum(VerKey As String) As DwgVersion
        Select Case VerKey
            Case "2000" : Return DwgVersion.AC1015
            Case "2004" : Return DwgVersion.AC1018
            Case "2007" : Return DwgVersion.AC1021
            Case "2010" : Return DwgVersion.AC1024
            Case "2013" : Return DwgVersion.AC1027
            Case "2018" : Return DwgVersion.AC1032
            Case Else : Return DwgVersion.Current
        End Select
    End Function

    ''' <summary>
    ''' Read what a drawing file tells without opening it: the file's information, the format
    ''' version in its header and, when GetBmp, the preview image (BMP or PNG) stored in it.
    ''' </summary>
    Public Function DwgAllData(DwgFil As String, GetBmp As Boolean) As DwgDataCls
        Dim DwgDat As New DwgDataCls With {.FilInf = New IO.FileInfo(DwgFil)}
        If Not DwgDat.FilInf.Exists Then Return DwgDat
        Dim FilByt As Byte() = IO.File.ReadAllBytes(DwgFil)
        ' * The first six bytes name the format, e.g. AC1032
        Dim VerCod As String = If(FilByt.Length >= 6, System.Text.Encoding.ASCII.GetString(FilByt, 0, 6), "")
        DwgDat.VerInf.VerCod = VerCod
        Select Case VerCod
            Case "AC1009" : DwgDat.VerInf.VerStr = "AutoCAD R11/R12"
            Case "AC1012" : DwgDat.VerInf.VerStr = "AutoCAD R13"
            Case "AC1014" : DwgDat.VerInf.VerStr = "AutoCAD R14"
            Case "AC1015" : DwgDat.VerInf.VerStr = "AutoCAD 2000"
            Case "AC1018" : DwgDat.VerInf.VerStr = "AutoCAD 2004"
            Case "AC1021" : DwgDat.VerInf.VerStr = "AutoCAD 2007"
            Case "AC1024" : DwgDat.VerInf.VerStr = "AutoCAD 2010"
            Case "AC1027" : DwgDat.VerInf.VerStr = "AutoCAD 2013"
            Case "AC1032" : DwgDat.VerInf.VerStr = "AutoCAD 2018"
            Case Else : DwgDat.VerInf.VerStr = "Unknown Format"
        End Select
        If GetBmp AndAlso VerCod.StartsWith("AC10") AndAlso FilByt.Length > 17 Then
            Try
                ' * The preview block starts where the header's seeker (offset 13) points: a
                ' 16-byte sentinel, the block size, the image count, then code/start/size per image
                Dim PrvPos As Integer = BitConverter.ToInt32(FilByt, 13) + 16
                Dim ImgCnt As Integer = FilByt(PrvPos + 4)
                For ImgIdx As Integer = 0 To ImgCnt - 1
                    Dim EntPos As Integer = PrvPos + 5 + ImgIdx * 9
                    Dim ImgCod As Byte = FilByt(EntPos)
                    Dim ImgBeg As Integer = BitConverter.ToInt32(FilByt, EntPos + 1), ImgLen As Integer = BitConverter.ToInt32(FilByt, EntPos + 5)
                    If ImgCod = 2 Then
                        ' * A DIB without its file header: one is put in front
                        Dim HdrLen As Integer = BitConverter.ToInt32(FilByt, ImgBeg), BitCnt As Integer = BitConverter.ToInt16(FilByt, ImgBeg + 14)
                        Dim ClrCnt As Integer = BitConverter.ToInt32(FilByt, ImgBeg + 32)
                        If ClrCnt = 0 AndAlso BitCnt <= 8 Then ClrCnt = 1 << BitCnt
                        Using MemStm As New IO.MemoryStream
                            MemStm.Write({66, 77}, 0, 2)
                            MemStm.Write(BitConverter.GetBytes(14 + ImgLen), 0, 4)
                            MemStm.Write(BitConverter.GetBytes(0), 0, 4)
                            MemStm.Write(BitConverter.GetBytes(14 + HdrLen + ClrCnt * 4), 0, 4)
                            MemStm.Write(FilByt, ImgBeg, ImgLen)
                            MemStm.Position = 0
                            Using TmpBmp As New Bitmap(MemStm)
                                DwgDat.PrvBmp = New Bitmap(TmpBmp)
                            End Using
                        End Using
                        Exit For
                    ElseIf ImgCod = 6 Then
                        Using MemStm As New IO.MemoryStream(FilByt, ImgBeg, ImgLen)
                            Using TmpBmp As New Bitmap(MemStm)
                                DwgDat.PrvBmp = New Bitmap(TmpBmp)
                            End Using
                        End Using
                        Exit For
                    End If
                Next
            Catch ExcObj As System.Exception
                DwgDat.PrvBmp = Nothing
            End Try
        End If
        Return DwgDat
    End Function

End Module
