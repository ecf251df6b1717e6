Imports System.Runtime.CompilerServices
Imports Teigha.DatabaseServices

''' <summary>
''' Image definitions of a drawing, kept by name in its image dictionary: loading, finding and
''' purging them.
''' </summary>
Public Module ExtRasterDef

    ''' <summary>
    ''' The definition of an image file under a name (empty: the file name without extension),
    ''' added to the drawing and to its top transaction when the name is new.
    ''' </summary>
    <Extension()>
    Public Function ImageLoad(CurDbs As Database, FilNam As String, ImgNam As String) As RasterImageDef
        If String.IsNullOrEmpty(ImgNam) Then ImgNam = IO.Path.GetFileNameWithoutExtension(FilNam)
        Dim DicOid As ObjectId = RasterImageDef.CreateImageDictionary(CurDbs)
        Dim ImgDic As DBDictionary = DicOid.GetObject(OpenMode.ForWrite)
        If ImgDic.Contains(ImgNam) Then Return ImgDic.GetAt(ImgNam).GetObject(OpenMode.ForWrite)
        Dim NewDef As New RasterImageDef
        NewDef.SourceFileName = FilNam
        NewDef.Load()
        ImgDic.SetAt(ImgNam, NewDef)
        CurDbs.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(NewDef, True)
        Return NewDef
    End Function

    ''' <summary>True when the drawing holds an image definition of this name</summary>
    <Extension()>
    Public Function HasImage(CurDbs As Database, ImgNam As String) As Boolean
        Dim DicOid As ObjectId = RasterImageDef.GetImageDictionary(CurDbs)
        If DicOid.IsNull Then Return False
        Dim ImgDic As DBDictionary = DicOid.GetObject(OpenMode.ForRead)
        Return ImgDic.Contains(ImgNam)
    End Function

    ''' <summary>
    ''' Erase the image definition of this name from the active drawing, with the images that show
    ''' it, and free its name.
    ''' </summary>
    Public Sub PurgeByName(ImgNam As String)
        Dim DicOid As ObjectId = RasterImageDef.GetImageDictionary(ActDbs)
        If DicOid.IsNull Then Exit Sub
        Dim ImgDic As DBDictionary = DicOid.GetObject(OpenMode.ForWrite)
        If Not ImgDic.Contains(ImgNam) Then Exit Sub
        Dim DefOid As ObjectId = ImgDic.GetAt(ImgNam)
        ' * Images of the definition go first, so none is left without its file
        Dim ModSpc As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForRead)
        For Each EntOid As ObjectId In ModSpc
            Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
            If TypeOf CurEnt Is RasterImage AndAlso CType(CurEnt, RasterImage).ImageDefId = DefOid Then
                CurEnt.UpgradeOpen()
                CurEnt.Erase()
            End If
        Next
        ImgDic.Remove(ImgNam)
        DefOid.GetObject(OpenMode.ForWrite).Erase()
    End Sub

End Module
