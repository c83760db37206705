' Stand-in for the device's process library: the device started its web browser through it.
' It hands the program and its argument on to the system, and where that program cannot be
' started here it writes the command line it was asked to run to the console instead.
Namespace PocketSudoku

Public Class Process

    Public Function CreateProc(ByVal program As String, ByVal arguments As String, ByVal info As Object) As Boolean
        Try
            System.Diagnostics.Process.Start(program, arguments)
            Return True
        Catch ex As Exception
            Console.WriteLine(program & " " & arguments)
            Return False
        End Try
    End Function

End Class
End Namespace
