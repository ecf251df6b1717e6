''' <summary>
''' What a drawing file tells without being opened: the file, the format version written in its
''' header and the preview image stored in it.
''' </summary>
Public Class DwgDataCls

    ''' <summary>The format version of a drawing file</summary>
    Public Class VerCls
        ''' <summary>Header code, e.g. AC1032</summary>
        Public VerCod As String = ""
        ''' <summary>Release name, e.g. AutoCAD 2018</summary>
        Public VerStr As String = ""
    End Class

    Public FilInf As IO.FileInfo
    Public VerInf As New VerCls
    ''' <summary>The preview image, Nothing when the file holds none</summary>
    Public PrvBmp As Bitmap

End Class
