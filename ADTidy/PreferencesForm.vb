''' <summary>
''' Lets the user view and change application preferences kept in My.Settings. On load each check
''' box and the computer radio button are filled from the saved settings. OK copies the controls
''' back and persists them with Save, while Cancel closes the dialog without writing anything.
''' </summary>
Public Class PreferencesForm

    Private Sub PreferencesForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            GetDomainAtStartup.Checked = My.Settings.GetDomainAtStartup
            ' DefaultUserOrComputer is True for user, so the computer radio takes its inverse; on
            ' save the user radio is read back instead.
            DefaultComputerRadio.Checked = Not My.Settings.DefaultUserOrComputer
            IncludeDisabledChk.Checked = My.Settings.IncludeDisabledAccounts
            ActionPromptChk.Checked = My.Settings.ActionPrompt
            HelpChk.Checked = My.Settings.ShowHelpBtns
            PrimaryGroupChk.Checked = My.Settings.PrimaryGroup
            CheckUpdatesChk.Checked = My.Settings.CheckForUpdatesOnLaunch
        Catch ex As Exception
            MessageBox.Show("Unable to load settings due to the following error: " & ex.Message, "Error Loading Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        Try
            My.Settings.GetDomainAtStartup = GetDomainAtStartup.Checked
            My.Settings.DefaultUserOrComputer = DefaultUserRadio.Checked
            My.Settings.IncludeDisabledAccounts = IncludeDisabledChk.Checked
            My.Settings.ActionPrompt = ActionPromptChk.Checked
            My.Settings.ShowHelpBtns = HelpChk.Checked
            My.Settings.PrimaryGroup = PrimaryGroupChk.Checked
            My.Settings.CheckForUpdatesOnLaunch = CheckUpdatesChk.Checked

            ' Save persists the values assigned above; until it runs they exist only in memory.
            My.Settings.Save()

        Catch ex As Exception
            MessageBox.Show("Unable to save settings due to the following error: " & ex.Message, "Error Saving Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Set outside the Try, so the dialog closes with OK even when saving failed.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
