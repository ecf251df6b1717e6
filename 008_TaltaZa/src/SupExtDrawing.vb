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

End Module
