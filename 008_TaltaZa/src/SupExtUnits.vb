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

End Module
