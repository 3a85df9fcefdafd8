Imports Microsoft.Win32

Module mRegistry

    ''' <summary>The value, or strDefault when the key or the value is missing.</summary>
    Public Function ReadFromRegistry(ByVal lngRoot As RegistryHive, ByVal strKeyName As String, ByVal strValueName As String, ByVal strDefault As String) As String
        ' OpenSubKey opens the key read-only and gives Nothing when the key is missing.
        Using objKey As RegistryKey = RegistryKey.OpenBaseKey(lngRoot, RegistryView.Default).OpenSubKey(strKeyName)
            If objKey Is Nothing Then Return strDefault
            ' GetValue falls back to strDefault when the value is missing, and CStr turns a number
            ' value, such as a DWORD, into text.
            Return CStr(objKey.GetValue(strValueName, strDefault))
        End Using
    End Function

    ''' <summary>Writes the value as text, making the key when missing.</summary>
    Public Sub WriteToRegistry(ByVal lngRoot As RegistryHive, ByVal strKeyName As String, ByVal strValueName As String, ByVal strValue As String)
        ' CreateSubKey opens the key for writing and creates it, with any missing parent keys,
        ' first.
        Using objKey As RegistryKey = RegistryKey.OpenBaseKey(lngRoot, RegistryView.Default).CreateSubKey(strKeyName)
            ' A String value is stored as REG_SZ.
            objKey.SetValue(strValueName, strValue)
        End Using
    End Sub

    Public Function KeyExists(ByVal lngRoot As RegistryHive, ByVal strKeyName As String) As Boolean
        ' Only whether the key opens matters here.
        Using objKey As RegistryKey = RegistryKey.OpenBaseKey(lngRoot, RegistryView.Default).OpenSubKey(strKeyName)
            Return objKey IsNot Nothing
        End Using
    End Function

End Module
