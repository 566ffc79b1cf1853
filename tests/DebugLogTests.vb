Imports System.IO

''' <summary>
''' Each test points the program's config folder at a new random folder under temp and deletes it
''' afterwards, so no earlier log can satisfy the checks.
''' </summary>
Public Class DebugLogTests

    ''' <summary>
    ''' Starts ADTidy.exe with /debug under its own home folder and waits for the log entry the
    ''' launch writes. MONO_IOMAP=all lets Mono follow the backslash in the log's path.
    ''' </summary>
    <Fact>
    Public Sub DebugSwitchWritesTheLog()
        Dim home As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' The expected path places PrinoVan/ADTidy under the .config folder that XDG_CONFIG_HOME
        ' names below.
        Dim log As String = Path.Combine(home, ".config", "PrinoVan", "ADTidy", "ADTidyDebug.txt")
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ADTidy.exe") & """ /debug") With {.UseShellExecute = False}
        start.EnvironmentVariables("HOME") = home
        start.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(home, ".config")
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(start)
            Try
                ' The loop polls every 100 ms for up to 60 seconds. The assert fails at once if
                ' the program exits without writing the launch entry.
                Dim limit As Date = Now.AddSeconds(60)
                Do Until File.Exists(log) AndAlso File.ReadAllText(log).Contains(" - ####### Application Launched #######")
                    Assert.True(Now < limit AndAlso Not program.HasExited, "no launch entry in " & log)
                    Threading.Thread.Sleep(100)
                Loop
            Finally
                ' The program is killed before its folder is deleted, whether or not the entry
                ' appeared.
                If Not program.HasExited Then program.Kill()
                Directory.Delete(home, True)
            End Try
        End Using
    End Sub

    ''' <summary>The search, update and UI threads write to the log at the same time; no entry is lost.</summary>
    <Fact>
    Public Sub EntriesFromSeveralThreadsAllReachTheLog()
        Dim home As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim titles As List(Of String) = Nothing
        ' Setting XDG_CONFIG_HOME in this process sends the log to home/PrinoVan/ADTidy instead of
        ' the user's own folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
        ADTidy.Utility.DebugModeEnabled = True
        Try
            Ui.Run(Sub() titles = Ui.WithModals(
                       Sub()
                           ' Eight tasks writing 25 entries each give the 200 lines counted below,
                           ' as long as each entry takes one line.
                           Dim writers As Task = Task.WhenAll(Enumerable.Range(0, 8).Select(
                               Function(t) Task.Run(Sub()
                                                        For i As Integer = 1 To 25
                                                            ADTidy.Utility.WriteDebugEntry("entry " & t & "." & i)
                                                        Next
                                                    End Sub)))
                           Ui.WaitUntil(Function() writers.IsCompleted)
                       End Sub))
            ' An empty titles list means no dialog came up while the threads were writing.
            Assert.Empty(titles)
            Assert.Equal(200, File.ReadAllLines(Path.Combine(home, "PrinoVan", "ADTidy", "ADTidyDebug.txt")).Length)
        Finally
            ' Debug mode and the variable are reset even when an assert fails, so later tests do
            ' not write into the deleted folder.
            ADTidy.Utility.DebugModeEnabled = False
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
            Directory.Delete(home, True)
        End Try
    End Sub

End Class
