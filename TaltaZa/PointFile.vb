Imports System.Globalization
Imports Teigha.Geometry

''' <summary>
''' Reads and writes survey points as text files. A text file holds one point a line: its point,
''' northing, easting, elevation and description columns in the order of a format (letters P, N,
''' E, Z, D as in "PNEZD") split by a delimiter. Writing to a .kml file gives KML placemarks
''' (Easting as longitude, Northing as latitude) instead.
''' </summary>
Public Class PointFile

    Public Property SurveyPoints As New List(Of SurveyPoint)

    ''' <summary>Column order of the text file (letters P, N, E, Z, D)</summary>
    Public Property ColumnOrder As String = "PNEZD"

    ''' <summary>Column delimiter of the text file</summary>
    Public Property Delimiter As Char = ","c

    ''' <summary>Line numbers (from 1) of the lines the last read skipped</summary>
    Public Property Skipped As New List(Of Integer)

    ''' <summary>The column orders the point file dialogs offer</summary>
    Public Shared ReadOnly Formats As String() = {"PNEZD", "PENZD", "PNEZ", "PENZ", "NEZD", "ENZD", "NEZ", "ENZ"}

    ''' <summary>The delimiters the point file dialogs offer, by name</summary>
    Public Shared ReadOnly Delimiters As String() = {"Comma", "Space", "Tab"}

    ''' <summary>A point file of a format and a delimiter named as the dialogs offer them</summary>
    Public Sub New(Optional FilFmt As String = "PNEZD", Optional DelNam As String = "Comma")
        ColumnOrder = If(Formats.Contains(FilFmt.ToUpper), FilFmt.ToUpper, "PNEZD")
        Delimiter = DelimiterChar(DelNam)
    End Sub

    ''' <summary>The character of a delimiter name (comma when the name is unknown)</summary>
    Public Shared Function DelimiterChar(DelNam As String) As Char
        Select Case DelNam.ToUpper
            Case "SPACE" : Return " "c
            Case "TAB" : Return ControlChars.Tab
            Case Else : Return ","c
        End Select
    End Function

    ''' <summary>The format the settings name for point file operations (PNEZD while they name none of the offered ones)</summary>
    Public Shared Function DefaultFormat() As String
        Dim SetFmt As String = MapDefault.Current.PntTxtFmt
        If SetFmt IsNot Nothing AndAlso Formats.Contains(SetFmt.ToUpper) Then Return SetFmt.ToUpper
        Return "PNEZD"
    End Function

    ''' <summary>
    ''' Read the points of a text file into SurveyPoints (replacing them). Lines that do not read
    ''' as a point of the format (headings, short lines, text in a number column) are skipped
    ''' (listed in Skipped); their count is returned. Blank lines are passed over. A description
    ''' is the rest of its line. Points of a format without P are read without a point name.
    ''' </summary>
    Public Function Import(FilNam As String) As Integer
        Return Read(IO.File.ReadAllLines(FilNam))
    End Function

    ''' <summary>Read the points of the lines of a point text file (see Import); returns the count of lines skipped</summary>
    Public Function Read(LinArr As String()) As Integer
        SurveyPoints = New List(Of SurveyPoint)
        Skipped = New List(Of Integer)
        Dim ColCnt As Integer = ColumnOrder.Replace("D", "").Length
        For LinIdx As Integer = 0 To LinArr.Length - 1
            Dim CurLin As String = LinArr(LinIdx)
            If CurLin.Trim = "" Then Continue For
            Dim ColArr As String()
            If Delimiter = " "c Then
                ColArr = CurLin.Trim.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Else
                ColArr = CurLin.Split(Delimiter)
            End If
            If ColArr.Length < ColCnt Then
                Skipped.Add(LinIdx + 1) : Continue For
            End If
            Dim SurPnt As New SurveyPoint
            Dim NorVal As Double, EasVal As Double, ElvVal As Double
            Dim ValLin As Boolean = True
            For ColIdx As Integer = 0 To ColumnOrder.Length - 1
                Select Case ColumnOrder(ColIdx)
                    Case "P"c : SurPnt.Point = ColArr(ColIdx).Trim
                    Case "N"c : ValLin = ValLin And Double.TryParse(ColArr(ColIdx).Trim, NumberStyles.Float, CultureInfo.InvariantCulture, NorVal)
                    Case "E"c : ValLin = ValLin And Double.TryParse(ColArr(ColIdx).Trim, NumberStyles.Float, CultureInfo.InvariantCulture, EasVal)
                    Case "Z"c : ValLin = ValLin And Double.TryParse(ColArr(ColIdx).Trim, NumberStyles.Float, CultureInfo.InvariantCulture, ElvVal)
                    Case "D"c
                        ' * The description runs to the end of the line, delimiters and all
                        If ColArr.Length > ColIdx Then SurPnt.RawDescription = String.Join(Delimiter, ColArr.Skip(ColIdx)).Trim
                End Select
            Next
            If Not ValLin OrElse (ColumnOrder.Contains("P") AndAlso SurPnt.Point = "") Then
                Skipped.Add(LinIdx + 1) : Continue For
            End If
            SurPnt.FullDescription = SurPnt.RawDescription
            SurPnt.Location = New Point3d(EasVal, NorVal, ElvVal)
            SurveyPoints.Add(SurPnt)
        Next
        Return Skipped.Count
    End Function

    ''' <summary>Write SurveyPoints to a file: KML placemarks for .kml, otherwise lines of the format and delimiter</summary>
    Public Sub Export(FilNam As String)
        Using PntWtr As New IO.StreamWriter(FilNam, False, System.Text.Encoding.UTF8)
            If IO.Path.GetExtension(FilNam).ToUpper = ".KML" Then
                PntWtr.WriteLine("<?xml version=""1.0"" encoding=""UTF-8""?>")
                PntWtr.WriteLine("<kml xmlns=""http://www.opengis.net/kml/2.2""><Document>")
                For Each SurPnt As SurveyPoint In SurveyPoints
                    PntWtr.WriteLine("<Placemark><name>" & Security.SecurityElement.Escape(SurPnt.Point) & "</name>" &
                        If(String.IsNullOrEmpty(SurPnt.RawDescription), "", "<description>" & Security.SecurityElement.Escape(SurPnt.RawDescription) & "</description>") &
                        "<Point><coordinates>" & String.Format(CultureInfo.InvariantCulture, "{0:0.########},{1:0.########},{2:0.###}", SurPnt.Easting, SurPnt.Northing, SurPnt.Elevation) &
                        "</coordinates></Point></Placemark>")
                Next
                PntWtr.WriteLine("</Document></kml>")
            Else
                For Each SurPnt As SurveyPoint In SurveyPoints
                    Dim ColLst As New List(Of String)
                    For Each ColChr As Char In ColumnOrder
                        Select Case ColChr
                            Case "P"c : ColLst.Add(SurPnt.Point)
                            Case "N"c : ColLst.Add(SurPnt.Northing.ToString("0.000", CultureInfo.InvariantCulture))
                            Case "E"c : ColLst.Add(SurPnt.Easting.ToString("0.000", CultureInfo.InvariantCulture))
                            Case "Z"c : ColLst.Add(SurPnt.Elevation.ToString("0.000", CultureInfo.InvariantCulture))
                            Case "D"c : ColLst.Add(SurPnt.RawDescription)
                        End Select
                    Next
                    PntWtr.WriteLine(String.Join(Delimiter, ColLst))
                Next
            End If
        End Using
    End Sub

End Class
