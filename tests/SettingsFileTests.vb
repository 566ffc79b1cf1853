Imports System.IO
Imports Prinovan.ADTidy

Public Class SettingsFileTests

    <Fact>
    Public Sub SaveAndLoadKeepEverySetting()
        ' A random name ending in .xml; the file does not exist until Save writes it.
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".xml")
        Try
            Dim titles As List(Of String) = MainFormHelpers.WithMainForm(
                Sub(frm)
                    ' MainForm's private Searcher is read by reflection and changed in place, so
                    ' Save writes these values.
                    Dim s As AccountSearcher = DirectCast(Ui.GetMember(frm, "Searcher"), AccountSearcher)
                    s.DomainName = "localhost"
                    s.ContainerPath = "OU=Staff,DC=localhost"
                    s.IncludeSubContainers = False
                    ' With current credentials off, the username goes into the file, and the
                    ' comment below notes the password does not.
                    s.UseCurrentCredentials = False
                    s.ConnectAsUsername = "admin"
                    s.LastLogonCollectionMethod = AccountSearcher.LastLogonQueryMode.SpecificDomainControllers
                    s.DomainControllers.AddRange({"127.0.0.1", "127.0.0.2"})
                    s.UsersOrComputers = False
                    s.DoPingTest = True
                    s.NotLoggedOnFor = 90
                    s.IncludeDisabled = False
                    s.IncludeNeverLoggedOn = False
                    s.ExcludedAccounts.AddRange({"guest", "krbtgt"})
                    frm.SaveBtn.PerformClick()
                    ' Changing the domain after saving shows that the values checked below come
                    ' from the file and not from the old object.
                    s.DomainName = "changed"
                    ' Load opens the Open dialog and reports completion. Because the file turns
                    ' off current credentials, the credentials dialog also opens, and the
                    ' responder types the password there.
                    frm.LoadBtn.PerformClick()

                    Dim loaded As AccountSearcher = DirectCast(Ui.GetMember(frm, "Searcher"), AccountSearcher)
                    ' Loading replaces Searcher with a new object rather than filling the old one.
                    Assert.NotSame(s, loaded)
                    ' "pw" comes from the credentials dialog, since the password is not read from
                    ' the file.
                    Assert.Equal({"localhost", "OU=Staff,DC=localhost", "admin", "pw", "127.0.0.1 127.0.0.2", "guest krbtgt"},
                                 {loaded.DomainName, loaded.ContainerPath, loaded.ConnectAsUsername, loaded.ConnectAsPassword, String.Join(" ", loaded.DomainControllers), String.Join(" ", loaded.ExcludedAccounts)})
                    ' OnlyDisabled was never set, so it stays False after the round trip.
                    Assert.Equal({False, False, False, True, False, False, False},
                                 {loaded.IncludeSubContainers, loaded.UseCurrentCredentials, loaded.UsersOrComputers, loaded.DoPingTest, loaded.OnlyDisabled, loaded.IncludeDisabled, loaded.IncludeNeverLoggedOn})
                    Assert.Equal(90, loaded.NotLoggedOnFor)
                    Assert.Equal(AccountSearcher.LastLogonQueryMode.SpecificDomainControllers, loaded.LastLogonCollectionMethod)
                    ' UsersOrComputers False gives computer accounts, and the 90 days and the
                    ' excluded names also appear in the label.
                    Assert.Equal("All computer accounts (not including disabled accounts) that have not logged on for 90 days, excluding specified account names", frm.FindLbl.Text)
                    Assert.Equal("The Staff container within the localhost domain", frm.LocationLbl.Text)
                End Sub,
                Sub(f)
                    ' The password is not in the file, so loading asks for it.
                    Dim credentials As ADTidy.CredentialsDialog = TryCast(f, ADTidy.CredentialsDialog)
                    ' Any form other than the credentials dialog goes to Respond: file dialogs get
                    ' the path, and message boxes get Yes or OK.
                    If credentials Is Nothing Then MainFormHelpers.Respond(Function() file)(f) : Return
                    credentials.PasswordBox.Text = "pw"
                    credentials.OKBtn.PerformClick()
                End Sub)
            ' The credentials dialog is recorded last, after the Load Complete box.
            Assert.Equal({"Save As", "Settings Saved: Settings saved successfully", "Open", "Load Complete: Settings loaded successfully", "Enter Active Directory Credentials"}, titles)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' A file with no DomainName is rejected as an invalid settings file. A non-Boolean value for
    ''' IncludeDisabledAccounts is rejected as invalid XML.
    ''' </summary>
    <Theory>
    <InlineData("<SearchSettings><ContainerPath>OU=Staff,DC=localhost</ContainerPath></SearchSettings>", "Invalid Settings File")>
    <InlineData("<SearchSettings><DomainName>localhost</DomainName><IncludeDisabledAccounts>Maybe</IncludeDisabledAccounts></SearchSettings>", "Invalid XML File")>
    Public Sub RejectedFileLeavesTheSettingsUntouched(ByVal xml As String, ByVal title As String)
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, xml)
        Try
            Dim titles As List(Of String) = MainFormHelpers.WithMainForm(
                Sub(frm)
                    Dim before As Object = Ui.GetMember(frm, "Searcher")
                    ' LoadSettings is called directly with the path, so no Open dialog appears,
                    ' only the error message box.
                    Ui.Invoke(frm, "LoadSettings", file)
                    ' A rejected file leaves the very same Searcher object in place, and no domain
                    ' is set.
                    Assert.Same(before, Ui.GetMember(frm, "Searcher"))
                    Assert.Equal("No domain specified", frm.LocationLbl.Text)
                End Sub, Sub(f) Ui.Answer(f, DialogResult.OK))
            ' Exactly one modal form may appear; its title is the text before the first colon of
            ' the recorded "title: text".
            Assert.Equal(title, titles.Single().Split(":"c)(0))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
