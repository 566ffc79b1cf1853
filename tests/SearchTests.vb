Imports System.IO
Imports ADTidy
Imports Prinovan.ADTidy

''' <summary>Starts the stand-in domain controllers (stubs/ad-dc) for the tests that need them and stops them after.</summary>
Public Class StandInDCs
    Implements IDisposable

    ''' <summary>The checkout: the folder above the test assembly (its CodeBase: Location may be a shadow copy) that holds ADTidy.slnx.</summary>
    Public Shared ReadOnly Root As String = FindRoot(Path.GetDirectoryName(New Uri(GetType(StandInDCs).Assembly.CodeBase).LocalPath))

    Private Shared Function FindRoot(ByVal dir As String) As String
        Return If(File.Exists(Path.Combine(dir, "ADTidy.slnx")), dir, FindRoot(Path.GetDirectoryName(dir)))
    End Function

    Public Sub New()
        Script("start")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Script("stop")
    End Sub

    Private Shared Sub Script(ByVal verb As String)
        Using p As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(Root, "stubs/ad-dc/start.sh") & """ " & verb) With {.UseShellExecute = False})
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("stubs/ad-dc/start.sh " & verb & " failed")
        End Using
    End Sub

End Class

<CollectionDefinition("Stand-in DCs")>
Public Class StandInCollection
    Implements ICollectionFixture(Of StandInDCs)
End Class

''' <summary>The search against the stand-in domain localhost.</summary>
<Collection("Stand-in DCs")>
Public Class SearchTests

    Private Shared ReadOnly Sample As String = Path.Combine(StandInDCs.Root, "stubs/ad-dc/AdTidySettings.xml")

    ''' <summary>Opens MainForm and loads a settings file through its own LoadSettings (on the UI thread).</summary>
    Private Shared Function OpenWithSettings(ByVal xml As String) As MainForm
        Dim frm As MainForm = MainFormHelpers.OpenMainForm()
        Ui.WithModals(Sub() Ui.Invoke(frm, "LoadSettings", xml))
        Return frm
    End Function

    ''' <summary>Clicks Search and waits for the results to reach the grid; returns the grid's rows by account name.</summary>
    Private Shared Function SearchGrid(ByVal frm As MainForm) As Dictionary(Of String, DataGridViewRow)
        Ui.WithModals(Sub()
                          frm.SearchBtn.PerformClick()
                          WaitForSearch(frm)
                      End Sub)
        Return frm.ResultsDGV.Rows.Cast(Of DataGridViewRow).ToDictionary(Function(r) CStr(r.Cells("AccountNameCol").Value))
    End Function

    ''' <summary>Pumps messages until MainForm's search has ended and its completion handler has returned.</summary>
    Private Shared Sub WaitForSearch(ByVal frm As MainForm)
        Ui.WaitUntil(Function() frm.SearchBtn.Enabled AndAlso Not CBool(Ui.GetMember(Ui.GetMember(frm, "Searcher"), "IsSearching")))
    End Sub

    ''' <summary>
    ''' Searches the stand-in's users over both DCs with the changes configure makes. Returns the
    ''' account names found, sorted, or for any other status than Success the status and its message.
    ''' </summary>
    Private Shared Function Found(ByVal configure As Action(Of AccountSearcher)) As String
        Dim searcher As New AccountSearcher With {.DomainName = "localhost", .LastLogonCollectionMethod = AccountSearcher.LastLogonQueryMode.SpecificDomainControllers}
        searcher.DomainControllers.AddRange({"127.0.0.1", "127.0.0.2"})
        configure(searcher)
        Dim outcome As String = Nothing
        Dim done As New Threading.ManualResetEventSlim
        AddHandler searcher.SearchComplete, Sub(s, status, e)
                                                outcome = If(status = AccountSearcher.SearchResultStatus.Success, String.Join(" ", e.SearchResultsList.Keys.OrderBy(Function(k) k, StringComparer.Ordinal)), status.ToString & ": " & e.UpdateSummary)
                                                done.Set()
                                            End Sub
        searcher.GetSearchResultsAsync()
        Assert.True(done.Wait(TimeSpan.FromMinutes(1)), "the search did not complete")
        Return outcome
    End Function

    <Fact>
    Public Sub LargestFileTimeReadsAsNoDate()
        ' alice's accountExpires holds the largest Int64, the directory's "never".
        Using root As New DirectoryServices.DirectoryEntry("LDAP://127.0.0.1/DC=localhost"), search As New DirectoryServices.DirectorySearcher(root, "(sAMAccountName=alice)")
            Assert.Equal(Date.MinValue, ActiveDirectoryHelper.GetDateFromADInterval(search.FindOne(), "accountExpires"))
        End Using
    End Sub

    <Fact>
    Public Sub SearchFillsTheGridWithTheLatestLogonOfTheDCs()
        Ui.Run(Sub()
                   Using frm As MainForm = OpenWithSettings(Sample)
                       Dim rows As Dictionary(Of String, DataGridViewRow) = SearchGrid(frm)
                       Assert.Equal("Administrator alice bob carol dave erin frank grace", String.Join(" ", rows.Keys.OrderBy(Function(k) k, StringComparer.Ordinal)))
                       Assert.Equal("8 items loaded", frm.CountLbl.Text)
                       Assert.Equal("Search completed successfully", frm.StatusLbl.Text)
                       ' bob's later logon is on DC1, alice's (two days ago) on DC2.
                       Assert.Equal(New Date(2020, 6, 15, 14, 0, 0, DateTimeKind.Utc).ToLocalTime, rows("bob").Cells("LastLogonCol").Value)
                       Assert.Equal("127.0.0.1", rows("bob").Cells("LastLogonDcCol").Value)
                       Assert.InRange(CDate(rows("alice").Cells("LastLogonCol").Value), Now.AddDays(-3), Now.AddDays(-1))
                       Assert.Equal("127.0.0.2", rows("alice").Cells("LastLogonDcCol").Value)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ComputerSearchShowsThePingColumn()
        Dim xml As String = Path.GetTempFileName()
        File.WriteAllText(xml, File.ReadAllText(Sample).Replace("<FindUsers>true", "<FindUsers>false").Replace("<DoPingTest>false", "<DoPingTest>true"))
        Ui.Run(Sub()
                   Using frm As MainForm = OpenWithSettings(xml)
                       Dim rows As Dictionary(Of String, DataGridViewRow) = SearchGrid(frm)
                       Assert.Equal("PC01$ PC02$ PC03$ PC04$ SRV01$", String.Join(" ", rows.Keys.OrderBy(Function(k) k, StringComparer.Ordinal)))
                       Assert.True(frm.ResultsDGV.Columns("PingCol").Visible)
                       ' PC01.localhost and the rest are in no hosts file or DNS here, so none replies.
                       Assert.All(rows.Values, Sub(r) Assert.Equal("No Reply", r.Cells("PingCol").Value))
                   End Using
               End Sub)
        File.Delete(xml)
    End Sub

    <Fact>
    Public Sub CancelEndsTheSearchAndExitIsHeldBackMeanwhile()
        Ui.Run(Sub()
                   Using frm As MainForm = OpenWithSettings(Sample)
                       Dim titles As List(Of String) = Ui.WithModals(
                           Sub()
                               ' The searcher is marked running before its thread starts; the thread then
                               ' waits for this thread to pump messages to show its first progress.
                               frm.SearchBtn.PerformClick()
                               Assert.False(frm.ExitToolStripMenuItem.Enabled)
                               frm.MainCancelBtn.PerformClick()
                               frm.Close()
                               WaitForSearch(frm)
                           End Sub)
                       Assert.True(frm.Visible)
                       Assert.Equal({"Search Complete: Search failed due to the following reason: " & vbCrLf & "User cancelled search",
                                     "Search Running: Please wait for the current search to complete before exiting the application"}, titles.OrderBy(Function(t) t))
                       Assert.Equal("Search failed", frm.StatusLbl.Text)
                       Assert.True(frm.ExitToolStripMenuItem.Enabled)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub NotLoggedOnForDaysAndNeverLoggedOn()
        ' Administrator and alice (on DC2) logged on lately; frank was created two days ago.
        Assert.Equal("bob carol dave erin grace", Found(Sub(s) s.NotLoggedOnFor = 30))
        ' carol and frank never logged on.
        Assert.Equal("Administrator alice bob dave erin grace", Found(Sub(s) s.IncludeNeverLoggedOn = False))
    End Sub

    <Fact>
    Public Sub DisabledIncludedExcludedOrOnly()
        Assert.Equal("Administrator alice bob carol dave erin frank grace", Found(Sub(s) s.IncludeDisabled = True))
        Assert.Equal("Administrator alice bob carol frank grace", Found(Sub(s) s.IncludeDisabled = False))
        Assert.Equal("dave erin", Found(Sub(s) s.OnlyDisabled = True))
    End Sub

    <Fact>
    Public Sub ExcludedNamesAreLeftOut()
        Assert.Equal("Administrator carol dave erin frank grace", Found(Sub(s) s.ExcludedAccounts.AddRange({"alice", "bob"})))
    End Sub

    <Fact>
    Public Sub OneContainerWithAndWithoutSubContainers()
        Assert.Equal("alice bob carol dave erin frank", Found(Sub(s) s.ContainerPath = "OU=Staff,DC=localhost"))
        Assert.Equal("alice bob carol frank", Found(Sub(s)
                                                        s.ContainerPath = "OU=Staff,DC=localhost"
                                                        s.IncludeSubContainers = False
                                                    End Sub))
    End Sub

    <Fact>
    Public Sub DcThatDoesNotAnswerEndsInErrors()
        Assert.StartsWith("Errors: Error encountered whilst querying 127.0.0.3 - ", Found(Sub(s) s.DomainControllers = New List(Of String) From {"127.0.0.1", "127.0.0.3"}))
    End Sub

End Class
