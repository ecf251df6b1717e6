Imports Teigha.DatabaseServices

''' <summary>
''' Drawing unit helpers.
''' </summary>
Public Module SupExtUnits

    ''' <summary>Return the name of an INSUNITS value, e.g. 6 gives "Meter"; 21 is the US survey foot</summary>
    Public Function UnitName(UniVal As Integer) As String
        Select Case UniVal
            Case 1 : Return "Inch"
            Case 2 : Return "Foot"
            Case 3 : Return "Mile"
            Case 4 : Return "Millimeter"
            Case 5 : Return "Centimeter"
            Case 6 : Return "Meter"
            Case 7 : Return "Kilometer"
            Case 21 : Return "US Survey Foot"
            Case Else : Return CType(UniVal, UnitsValue).ToString
        End Select
    End Function

    ''' <summary>Return the INSUNITS values with a known length, for picking a unit by its number</summary>
    Public Function UnitList() As List(Of Integer)
        Return New List(Of Integer) From {1, 2, 3, 4, 5, 6, 7, 21}
    End Function

    ''' <summary>Meters in one unit of an INSUNITS value; unitless and unknown values count as meters</summary>
    Private Function UnitMeters(UniVal As Integer) As Double
        Select Case UniVal
            Case 1 : Return 0.0254
            Case 2 : Return 0.3048
            Case 3 : Return 1609.344
            Case 4 : Return 0.001
            Case 5 : Return 0.01
            Case 7 : Return 1000.0
            Case 21 : Return 1200.0 / 3937.0
            Case Else : Return 1.0
        End Select
    End Function

    ''' <summary>
    ''' Return the factor that turns a length in one unit (INSUNITS value) into another; a negative
    ''' value stands for the drawing's units (INSUNITS). For example feet to meters gives 0.3048.
    ''' </summary>
    Public Function UnitScale(FroUni As Integer, TarUni As Integer) As Double
        If FroUni < 0 Then FroUni = SupExtEditor.InsUnits(SupExtEditor.ActEdt)
        If TarUni < 0 Then TarUni = SupExtEditor.InsUnits(SupExtEditor.ActEdt)
        Return UnitMeters(FroUni) / UnitMeters(TarUni)
    End Function

End Module
