Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Public Class UpdateCheckTests

    Const NewVersion As String = "New Version Available: A new version of AD Tidy is available, would you like to be taken to the page where it can be downloaded now?"
    ' Yes to the prompt: Mono cannot open the download page, so the program's own message names it.
    Const NoBrowser As String = "Error Launching Browser: Unable to launch default browser - please manually browse to https://www.toolmaker.example/Software/ADTidy/Download.html"

    ''' <summary>
    ''' The maker's web site is the stand-in in stubs/update-site, reached through http_proxy:
    ''' a newer version at launch and from the Help menu, then the same version, then no answer.
    ''' </summary>
    <Fact>
    Public Sub CheckForUpdatesAtLaunchAndFromTheHelpMenu()
        Dim www As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim versionFile As String = Path.Combine(www, "Software", "ADTidy", "LatestVersion.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(versionFile))
        File.WriteAllText(versionFile, "1.1.0.0")
        Dim freePort As New Sockets.TcpListener(IPAddress.Loopback, 0)
        freePort.Start()
        Dim port As Integer = DirectCast(freePort.LocalEndpoint, IPEndPoint).Port
        freePort.Stop()
        Dim siteExe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateSite.exe")
        Dim site As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""", siteExe, port, www)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        site.StandardOutput.ReadLine() ' "Serving ...", once it listens
        ' The stand-in's own certificate is trusted, as cert-sync --user would trust it; any other
        ' fault in the certificate is still refused.
        Dim siteCertificate As New X509Certificate2(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site.crt"))
        Dim oldValidation As RemoteCertificateValidationCallback = ServicePointManager.ServerCertificateValidationCallback
        ServicePointManager.ServerCertificateValidationCallback = Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None OrElse (errors = SslPolicyErrors.RemoteCertificateChainErrors AndAlso certificate.GetRawCertData().SequenceEqual(siteCertificate.RawData))

        ' Mono reads http_proxy once per process, at its first web request; read it again here as a
        ' program started with it would.
        Dim oldVariable As String = Environment.GetEnvironmentVariable("http_proxy")
        Dim oldProxy As IWebProxy = WebRequest.DefaultWebProxy
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & port)
        WebRequest.DefaultWebProxy = WebRequest.GetSystemWebProxy()
        Try
            Dim answered As Integer = 0
            Dim titles As List(Of String) = MainFormHelpers.WithMainForm(
                Sub(frm)
                    Ui.WaitUntil(Function() answered = 2) ' the check at launch, on its own thread
                    frm.CheckForUpdatesToolStripMenuItem.PerformClick()
                    File.WriteAllText(versionFile, "1.0.0.0")
                    frm.CheckForUpdatesToolStripMenuItem.PerformClick()
                    site.Kill()
                    site.WaitForExit()
                    frm.CheckForUpdatesToolStripMenuItem.PerformClick()
                End Sub,
                Sub(f)
                    answered += 1
                    MainFormHelpers.Press(f, "Yes", "OK")
                End Sub, checkForUpdates:=True)
            Assert.Equal({NewVersion, NoBrowser, NewVersion, NoBrowser, "No Updates Available: No update is available - you are running the latest version of AD Tidy"}, titles.Take(5))
            Assert.StartsWith("Error Checking For Updates: The following error was encountered whilst trying to check for updates: ", titles(5))
        Finally
            If Not site.HasExited Then site.Kill()
            Environment.SetEnvironmentVariable("http_proxy", oldVariable)
            ServicePointManager.ServerCertificateValidationCallback = oldValidation
            WebRequest.DefaultWebProxy = oldProxy
            Directory.Delete(www, True)
        End Try
    End Sub

End Class
