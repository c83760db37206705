' Stand-in for the device's registry library: it hands on to Microsoft.Win32.Registry.
Namespace PocketSudoku

Public Class Registry

    Public Enum RootKey
        CurrentUser
    End Enum

    Public Function GetString(ByVal root As RootKey, ByVal keyName As String, ByVal valueName As String) As String
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyName)
        If key Is Nothing Then Return ""
        Return CStr(key.GetValue(valueName, ""))
    End Function

End Class
End Namespace
