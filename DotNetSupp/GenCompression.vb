Option Explicit On

Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Zip archives: packing a folder, unpacking an archive, and taking one file out of an
''' archive (a zip may carry another extension, such as .bin or .kmz).
''' </summary>
Public Module GenCompression

    ''' <summary>
    ''' Packs the contents of a folder, with its subfolders, into a zip file, replacing an
    ''' existing file. Entry names are relative to the folder, so a KMZ package gets its
    ''' doc.kml at the top level.
    ''' </summary>
    Public Sub CompressZip(SrcFol As String, ZipFil As String)
        If File.Exists(ZipFil) Then File.Delete(ZipFil)
        ZipFile.CreateFromDirectory(SrcFol, ZipFil, CompressionLevel.Optimal, False)
    End Sub

    ''' <summary>
    ''' Unpacks every entry of a zip file into a folder, creating the folder and subfolders and
    ''' replacing files already there. Entries that would land outside the folder are skipped.
    ''' </summary>
    Public Sub DecompressZip(ZipFil As String, TgtFol As String)
        Directory.CreateDirectory(TgtFol)
        Dim RotFol As String = Path.GetFullPath(TgtFol).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Using ZipArc As ZipArchive = ZipFile.OpenRead(ZipFil)
            For Each ZipEnt As ZipArchiveEntry In ZipArc.Entries
                Dim OutFil As String = Path.GetFullPath(Path.Combine(TgtFol, ZipEnt.FullName))
                If Not OutFil.StartsWith(RotFol, StringComparison.OrdinalIgnoreCase) Then Continue For
                If ZipEnt.Name.Length = 0 Then
                    Directory.CreateDirectory(OutFil)
                Else
                    Directory.CreateDirectory(Path.GetDirectoryName(OutFil))
                    ZipEnt.ExtractToFile(OutFil, True)
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Takes one named file out of a zip archive into a folder, replacing a file already there.
    ''' The name is matched without regard to case or to the folder inside the archive. Nothing
    ''' is written when the archive or the entry is missing.
    ''' </summary>
    Public Sub DecompressFile(ZipFil As String, EntNam As String, TgtFol As String)
        If String.IsNullOrWhiteSpace(EntNam) OrElse Not File.Exists(ZipFil) Then Exit Sub
        Using ZipArc As ZipArchive = ZipFile.OpenRead(ZipFil)
            For Each ZipEnt As ZipArchiveEntry In ZipArc.Entries
                If String.Equals(ZipEnt.Name, EntNam, StringComparison.OrdinalIgnoreCase) Then
                    Directory.CreateDirectory(TgtFol)
                    ZipEnt.ExtractToFile(Path.Combine(TgtFol, ZipEnt.Name), True)
                    Exit For
                End If
            Next
        End Using
    End Sub

End Module
