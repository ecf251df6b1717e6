Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Lookups in lists of survey points: by point number, block or location, and the lowest and
''' highest point numbers.
''' </summary>
Public Module PointList

    ''' <summary>Index of the point with a number (case ignored), -1 when none</summary>
    Public Function IndexOf(PntLst As List(Of SurveyPoint), PntNam As String) As Integer
        Return PntLst.FindIndex(Function(SurPnt) String.Equals(SurPnt.Point, PntNam, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Index of the point of a block, -1 when none</summary>
    Public Function IndexOf(PntLst As List(Of SurveyPoint), PntOid As ObjectId) As Integer
        Return PntLst.FindIndex(Function(SurPnt) SurPnt.ObjectId.Equals(PntOid))
    End Function

    ''' <summary>Index of the point at a location, -1 when none</summary>
    Public Function IndexOf(PntLst As List(Of SurveyPoint), PntLoc As Point3d) As Integer
        Return PntLst.FindIndex(Function(SurPnt) SurPnt.Location.IsEqualTo(PntLoc))
    End Function

    ''' <summary>The lowest whole point number of the list (0 when it has none)</summary>
    Public Function LowNumber(PntLst As List(Of SurveyPoint)) As Integer
        Dim NumLst As List(Of Integer) = Numbers(PntLst)
        Return If(NumLst.Count = 0, 0, NumLst.Min)
    End Function

    ''' <summary>The highest whole point number of the list (0 when it has none)</summary>
    Public Function HighNumber(PntLst As List(Of SurveyPoint)) As Integer
        Dim NumLst As List(Of Integer) = Numbers(PntLst)
        Return If(NumLst.Count = 0, 0, NumLst.Max)
    End Function

    Private Function Numbers(PntLst As List(Of SurveyPoint)) As List(Of Integer)
        Numbers = New List(Of Integer)
        For Each SurPnt As SurveyPoint In PntLst
            Dim PntNum As Integer
            If Integer.TryParse(SurPnt.Point, PntNum) Then Numbers.Add(PntNum)
        Next
    End Function

End Module
