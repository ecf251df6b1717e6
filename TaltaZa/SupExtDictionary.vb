Imports Teigha.DatabaseServices

''' <summary>
''' Helpers for dictionaries of drawing object ids keyed by name.
''' </summary>
Public Module SupExtDictionary

    ''' <summary>Return the dictionary turned around: id to name; an id listed twice keeps its first name</summary>
    Public Function Reversed(OidDic As Dictionary(Of String, ObjectId)) As Dictionary(Of ObjectId, String)
        Dim RevDic As New Dictionary(Of ObjectId, String)
        For Each OidKvp As KeyValuePair(Of String, ObjectId) In OidDic
            If Not RevDic.ContainsKey(OidKvp.Value) Then RevDic.Add(OidKvp.Value, OidKvp.Key)
        Next
        Return RevDic
    End Function

    ''' <summary>Return the ids of the dictionary in entry order</summary>
    Public Function ToList(OidDic As Dictionary(Of String, ObjectId)) As List(Of ObjectId)
        Return New List(Of ObjectId)(OidDic.Values)
    End Function

    ''' <summary>Return True when the drawing dictionary holds an entry under the key</summary>
    Public Function Includes(CurDic As DBDictionary, KeyNam As String) As Boolean
        Return CurDic.Contains(KeyNam)
    End Function

End Module
