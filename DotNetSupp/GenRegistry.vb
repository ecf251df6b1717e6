' Reads and writes values under a fixed per-user registry base key, with one subkey for each
' application and group. The list and dictionary functions open the subkey through
' Registry.CurrentUser, while the single-value get and put use full path strings. A missing key
' gives an empty collection or the caller's default.
Option Explicit On

Imports Microsoft.Win32

Public Module GenRegistry

    ''' <summary>
    ''' RegGetKeys and RegDictionary build the same path relative to CurrentUser, so the two must
    ''' stay in step.
    ''' </summary>
    Private Const RegBas As String = "HKEY_CURRENT_USER\Software\AlreMex\"

    ''' <summary>
    ''' Returns value names, not subkeys; it opens the key read-only and returns an empty list if
    ''' the key is absent.
    ''' </summary>
    Public Function RegGetKeys(RegApp As String, RegGrp As String) As List(Of String)
        Dim KeyLst As New List(Of String)
        Dim SubKey As String = "Software\AlreMex\" & RegApp & "\" & RegGrp
        Dim nKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(SubKey)
        If (nKey IsNot Nothing) Then
            For Each keyName As String In nKey.GetValueNames
                KeyLst.Add(keyName)
            Next
            nKey.Close()
        End If

        Return KeyLst
    End Function

    Public Function RegGetValue(RegApp As String, RegGrp As Object, RegKey As Object, DefVal As Object) As Object
        Dim RetStr
        RegGrp = RegBas & RegApp & "\" & RegGrp
        ' Probing with a Nothing default catches both a missing key and a missing value, and
        ' either case returns DefVal.
        If My.Computer.Registry.GetValue(RegGrp, RegKey, Nothing) Is Nothing Then
            RetStr = DefVal
        Else
            RetStr = Registry.GetValue(RegGrp, RegKey, DefVal)
        End If
        Return RetStr
    End Function

    Public Sub RegPutValue(RegApp As String, RegGrp As Object, RegKey As Object, SetVal As Object)
        RegGrp = RegBas & RegApp & "\" & RegGrp
        ' Creates the key path if needed, and the registry value type follows the type of SetVal.
        My.Computer.Registry.SetValue(RegGrp, RegKey, SetVal)
    End Sub
    ''' <summary>
    ''' Each value is turned into text with ToString and sorted by name; a missing key gives an
    ''' empty dictionary.
    ''' </summary>
    Public Function RegDictionary(RegApp As String, RegGrp As String) As SortedDictionary(Of String, String)
        Dim KeyLst As New SortedDictionary(Of String, String)
        Dim SubKey As String = "Software\AlreMex\" & RegApp & "\" & RegGrp
        Dim nKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(SubKey)
        If (nKey IsNot Nothing) Then
            For Each keyName As String In nKey.GetValueNames
                KeyLst.Add(keyName, nKey.GetValue(keyName).ToString)
            Next
            nKey.Close()
        End If

        Return KeyLst
    End Function

    ''' <summary>
    ''' Writes each pair as its own value; names not in the dictionary are left in place.
    ''' </summary>
    Public Sub RegPutArray(RegApp As String, RegGrp As String, RegDic As Dictionary(Of String, String))
        For Each KV As KeyValuePair(Of String, String) In RegDic
            RegPutValue(RegApp, RegGrp, KV.Key, KV.Value)
        Next
    End Sub

End Module
