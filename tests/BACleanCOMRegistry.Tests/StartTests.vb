Imports System.Diagnostics
Imports Xunit

Public Class StartTests

    <Fact>
    Public Sub ProgramStartsAndKeepsRunning()
        Dim exe As String = GetType(BA_Clean_COM_Registry.Form1).Assembly.Location
        ' Starts the built assembly under mono, quoting its path so paths with spaces still work.
        Using program As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False})
            Try
                ' WaitForExit returns False when the program is still running after five seconds,
                ' which passes.
                Assert.False(program.WaitForExit(5000), "the program ended within five seconds")
            Finally
                ' Kills the still-running program so it does not outlive the test.
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

End Class
