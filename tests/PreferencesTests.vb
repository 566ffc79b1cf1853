''' <summary>
''' Checks that OK on the Preferences dialog saves its choices and that the main window applies them
''' at once by hiding its help buttons. The menu click opens the dialog as a modal form. The
''' responder sets its controls and presses OK. A new settings object then reads back what was
''' stored.
''' </summary>
Public Class PreferencesTests

    <Fact>
    Public Sub OkSavesThePreferencesAndTheMainWindowAppliesThem()
        Dim titles As List(Of String) = MainFormHelpers.WithMainForm(
            Sub(frm)
                Assert.True(frm.ActionHelpBtn.Visible AndAlso frm.SelectionHelpBtn.Visible)
                frm.PreferencesToolStripMenuItem.PerformClick()
                Assert.False(frm.ActionHelpBtn.Visible OrElse frm.SelectionHelpBtn.Visible)

                ' As after a restart: a new settings object reads what was saved.
                Dim saved As New ADTidy.My.MySettings
                ' GetDomainAtStartup and CheckForUpdatesOnLaunch read False because WithMainForm
                ' set them so before the form opened.
                Assert.Equal({False, False, False, False, False, True, False},
                             {saved.GetDomainAtStartup, saved.DefaultUserOrComputer, saved.IncludeDisabledAccounts, saved.ActionPrompt, saved.ShowHelpBtns, saved.PrimaryGroup, saved.CheckForUpdatesOnLaunch})
            End Sub,
            Sub(f)
                Dim prefs As ADTidy.PreferencesForm = DirectCast(f, ADTidy.PreferencesForm)
                prefs.DefaultComputerRadio.Checked = True
                prefs.IncludeDisabledChk.Checked = False
                prefs.ActionPromptChk.Checked = False
                prefs.HelpChk.Checked = False
                prefs.OKBtn.PerformClick()
            End Sub)
        Assert.Equal({"Preferences"}, titles)
    End Sub

End Class
