''' <summary>
''' Checks that MainForm applies the saved preferences as it opens. With users, disabled accounts
''' and help buttons all turned off, the find description, the grid's column header and the help
''' button follow those choices. The settings are changed on the shared default object before the
''' form is built. They are reset in Finally, so later tests start from the defaults.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MainFormOpensWithThePreferencesApplied()
        Ui.Run(Sub()
                   Dim settings As ADTidy.My.MySettings = ADTidy.My.MySettings.Default
                   settings.DefaultUserOrComputer = False
                   settings.IncludeDisabledAccounts = False
                   settings.ShowHelpBtns = False
                   Try
                       Using frm As New ADTidy.MainForm
                           Dim titles As List(Of String) = Ui.WithModals(Sub()
                                                                             frm.Show()
                                                                             Ui.WaitUntil(Function() frm.Visible)
                                                                         End Sub)
                           Assert.Equal("All computer accounts (not including disabled accounts)", frm.FindLbl.Text)
                           ' With computers chosen, this column is headed Operating System.
                           Assert.Equal("Operating System", frm.ResultsDGV.Columns("OperatingSystemCol").HeaderText)
                           Assert.False(frm.ActionHelpBtn.Visible)
                           ' Mono has no System.DirectoryServices.ActiveDirectory: the program's own warning.
                           Assert.Contains(titles, Function(t) t.StartsWith("Error Accessing Domain: Unable to get domain name"))
                           ' After that warning no domain is set, so the location label says so.
                           Assert.Equal("No domain specified", frm.LocationLbl.Text)
                       End Using
                   Finally
                       settings.Reset()
                   End Try
               End Sub)
    End Sub

End Class
