' Stand-in for the licence library: it reads and asks for a key, but refuses every key, so the
' trial stays in force.
Namespace PocketSudoku

Public Class Licencing

    Public Function ReadLicenceKey(ByVal fileName As String) As String
        If Not System.IO.File.Exists(fileName) Then Return ""
        Return System.IO.File.ReadAllText(fileName).Trim()
    End Function

    Public Function ValidKey(ByVal ownerName As String, ByVal key As String) As Boolean
        Return False
    End Function

    Public Function InputLicenceKey(ByVal fileName As String, ByVal ownerName As String) As String
        Dim key As String = InputBox("Enter the registration key for " & ownerName, "Registration")
        If key.Length <> 0 Then System.IO.File.WriteAllText(fileName, key)
        Return key
    End Function

End Class
End Namespace
