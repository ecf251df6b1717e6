Imports DotNetSupp

Public Module ShapeSupport

    Public Function ShapeDataType(ByVal FldObj As GenDataTable.DataField) As String
        ' Unlisted type codes fall back to String.
        ShapeDataType = "String"
        Select Case FldObj.FldTyp
            Case "C"
                ShapeDataType = "String"
            Case "F", "D"
                ShapeDataType = "Double"
            Case "L"
                ShapeDataType = "Long"
            Case "N"
                ' N fields with FldDec = 0 become Integer; any decimals, e.g. 2, give Double.
                If FldObj.FldDec = 0 Then
                    ShapeDataType = "Integer"
                Else
                    ShapeDataType = "Double"
                End If
        End Select
    End Function


    ''' <summary>
    ''' Z kinds are the base code plus 10 and M kinds plus 20, e.g. Polygon 5, PolygonZ 15, PolygonM
    ''' 25.
    ''' </summary>
    Public Enum ShapeType As Integer
        '    Shapes may be 2-dimensional, in which case the z values should be ignored, 
        '    3-dimensional (with the m values optional), in which case the m values 
        '    should be ignored, or 2-dimensional with optional measures (m). If present, 
        '    the m values must be finite, that is, NaN (Not a Number) and + / - Infinity 
        '    are not allowed.  Any measure value less than -10e38 is considered to be a 
        '    "no data" value and must be ignored by the application.
        '    Shape values of 0 are allowed, as is any shape value from -1 to -1x10**38.

        Null = 0
        Point = 1
        Polyline = 3
        Polygon = 5
        PointZ = 11         'PointZ consists of X, Y coordinates, a Z value and an optional M value
        PolylineZ = 13
        PolygonZ = 15
        PointM = 21
        PolylineM = 23
        PolygonM = 25
    End Enum

    ''' <summary>
    ''' Codes are matched one by one rather than cast, so an integer outside the enum never becomes
    ''' an undefined ShapeType value.
    ''' </summary>
    Public Function ShapeIntType(ByVal ShpTyp As Integer) As ShapeType
        Select Case ShpTyp
            Case 1 : Return ShapeType.Point
            Case 3 : Return ShapeType.Polyline
            Case 5 : Return ShapeType.Polygon
            Case 11 : Return ShapeType.PointZ
            Case 13 : Return ShapeType.PolylineZ
            Case 15 : Return ShapeType.PolygonZ
            Case 21 : Return ShapeType.PointM
            Case 23 : Return ShapeType.PolylineM
            Case 25 : Return ShapeType.PolygonM
            ' Any unlisted code, such as 8 or 31, returns Null, so callers cannot tell it from a
            ' real 0.
            Case Else : Return ShapeType.Null
        End Select
    End Function

End Module
