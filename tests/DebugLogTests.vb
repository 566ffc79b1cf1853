Imports System.IO

Public Class DebugLogTests

    ''' <summary>
    ''' Starts ADTidy.exe with /debug under its own home folder and waits for the log entry the
    ''' launch writes. MONO_IOMAP=all lets Mono follow the backslash in the log's path.
    ''' </summary>
    <Fact>
    Public Sub DebugSwitchWritesTheLog()
        Dim home As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim log As String = Path.Combine(home, ".config", "PrinoVan", "ADTidy", "ADTidyDebug.txt")
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ADTidy.exe") & """ /debug") With {.UseShellExecute = False}
        start.EnvironmentVariables("HOME") = home
        start.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(home, ".config")
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(start)
            Try
                Dim limit As Date = Now.AddSeconds(60)
                Do Until File.Exists(log) AndAlso File.ReadAllText(log).Contains(" - ####### Application Launched #######")
                    Assert.True(Now < limit AndAlso Not program.HasExited, "no launch entry in " & log)
                    Threading.Thread.Sleep(100)
                Loop
            Finally
                If Not program.HasExited Then program.Kill()
                Directory.Delete(home, True)
            End Try
        End Using
    End Sub

End Class
