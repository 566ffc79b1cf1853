' Runs the main window that searches for Active Directory user or computer accounts and acts on
' them. An AccountSearcher is configured from preferences, the search settings dialog or an XML
' settings file; its asynchronous search reports back through the ProgressUpdated and
' SearchComplete events, and the results fill a DataGridView. Rows ticked in the grid's
' SelectedCol feed three paths: the single-action path (StartAction, ConfigureSelectedAction,
' ActionProgressForm), the multiple-actions dialog and CSV export. The Searcher field is the
' shared state behind searches, labels, saved settings and action credentials. Searcher events and
' the background update check reach controls only through helpers that marshal onto the UI thread
' with Invoke.
Imports Prinovan.ADTidy
Imports System.Text
Imports Prinovan.ADTidy.ActiveDirectoryHelper
Imports System.DirectoryServices

''' <summary>
''' The form keeps no result state outside the grid itself. When an action or export runs, the tick,
''' the account type and the last-logon text are all read back from grid cells.
''' </summary>
Public Class MainForm

    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses on Searcher_ProgressUpdated and
    ''' Searcher_SearchComplete follow whichever instance is assigned. EditSearchBtn_Click and
    ''' LoadSettings replace the object, and the handlers move to the new instance without further
    ''' wiring.
    ''' </summary>
    Private WithEvents Searcher As New AccountSearcher

#Region "Event Handlers"

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close started by the user or by Task Manager is blocked during a search; other
        ' close reasons, such as system shutdown, go ahead. StartSearch also disables the Exit
        ' menu item, so this check mainly covers the title-bar close button.
        If e.CloseReason = CloseReason.UserClosing OrElse e.CloseReason = CloseReason.TaskManagerClosing Then
            If Searcher.IsSearching Then
                ' Setting Cancel keeps the form open; the user can cancel the search or wait for
                ' it and then close again.
                e.Cancel = True
                MessageBox.Show("Please wait for the current search to complete before exiting the application", "Search Running", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. Debug mode must be decided before the first WriteDebugEntry, and the
    ''' actions list must exist before SelectedIndex 0 can pick the "No action selected"
    ''' placeholder.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Enable debug mode if required
        If My.Application.CommandLineArgs.Count > 0 Then
            ' Only the first argument is checked, and the check ignores case, so "/DEBUG" also
            ' matches; the same switch in a later position is ignored.
            If My.Application.CommandLineArgs(0).ToLower = "/debug" Then
                DebugModeEnabled = True
            End If
        End If

        WriteDebugEntry("####### Application Launched #######")

        'Load the available actions into the actions combobox
        LoadAvailableActions()
        ' Index 0 is the placeholder string, which ActionBtn_Click treats as no action chosen.
        ActionsCbo.SelectedIndex = 0

        ' An exception from reading any preference lands in the outer Catch. The later steps in
        ' this block are then skipped, and their controls and searcher properties keep their prior
        ' values.
        Try
            ' The check runs on its own thread, so a slow network response does not hold up the
            ' form's appearance.
            If My.Settings.CheckForUpdatesOnLaunch Then CheckForUpdatesAsync()

            'Get the current users AD domain name if required
            If My.Settings.GetDomainAtStartup Then
                ' The inner Try stops a failed domain lookup from skipping the remaining
                ' preference steps. The empty DomainName it leaves behind is what SearchBtn_Click
                ' checks before it allows a search.
                Try
                    ' The same domain name is used for the search and for the location label, so
                    ' both agree until UpdateLabels rebuilds the label.
                    Searcher.DomainName = GetLocalDomainName()
                    LocationLbl.Text = "The " & Searcher.DomainName & " domain"
                Catch ex As Exception
                    Searcher.DomainName = String.Empty
                    LocationLbl.Text = "No domain specified"
                    WriteDebugEntry("Error getting user's domain name at application startup: " & ex.Message)
                    MessageBox.Show("Unable to get domain name of current user due to the following error: " & ex.Message.Trim & (vbCrLf & vbCrLf) & "To stop the application from attempting to do this when launching, turn the feature off from the Tools->Preferences window.", "Error Accessing Domain", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
            End If

            'Whether we are finding user or computer accounts
            If My.Settings.DefaultUserOrComputer Then
                ' The user branch leaves FindLbl's existing text in place, while the computer
                ' branch writes its own text. Both then receive the disabled-accounts suffix
                ' below.
                SetupUserColumns()
            Else
                ' Only the computer case assigns UsersOrComputers here, so the user case relies on
                ' the searcher's own initial value.
                Searcher.UsersOrComputers = False
                FindLbl.Text = "All computer accounts"
                UsersOrComputersIcon.Image = My.Resources.monitor_zoom_48
                SetupComputerColumns()
            End If

            'Whether to find disabled accounts or not
            If My.Settings.IncludeDisabledAccounts Then
                Searcher.IncludeDisabled = True
                FindLbl.Text &= " (including disabled accounts)"
            Else
                Searcher.IncludeDisabled = False
                FindLbl.Text &= " (not including disabled accounts)"
            End If

            'Action buttons
            If Not My.Settings.ShowHelpBtns Then
                ActionHelpBtn.Visible = False
            End If

        Catch ex As Exception
            MessageBox.Show("The following error occurred whilst trying to load user preferences: " & ex.Message, "Error Loading Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' This ticks SelectedCol only for highlighted rows. Row highlight and tick box are separate,
    ''' and actions and export read only the tick.
    ''' </summary>
    Private Sub SelectHighlightedAccountsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectHighlightedAccountsToolStripMenuItem.Click
        For Each row As DataGridViewRow In ResultsDGV.SelectedRows
            row.Cells("SelectedCol").Value = True
        Next
    End Sub

    Private Sub DeselectHighlightedAccountsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeselectHighlightedAccountsToolStripMenuItem.Click
        For Each row As DataGridViewRow In ResultsDGV.SelectedRows
            row.Cells("SelectedCol").Value = False
        Next
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Using About As New AboutForm
            About.ShowDialog()
        End Using
    End Sub

    Private Sub SelectionHelpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectionHelpBtn.Click
        ' ApplicationPart tells the shared help dialog which part of the window to describe.
        ShowHelpDialog(ApplicationPart.Selection)
    End Sub

    Private Sub DonateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DonateToolStripMenuItem.Click
        ' Process.Start hands the address to the shell's default handler. If launching fails, the
        ' user is shown the address to open by hand.
        Try
            Process.Start("http://www.toolmaker.example/Donate.html")
        Catch ex As Exception
            MessageBox.Show("Unable to launch default web browser - please manually navigate to http://www.toolmaker.example/Donate.html", "Error Launching Browser", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub SendMeAnEmailToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SendMeAnEmailToolStripMenuItem.Click
        Try
            ' The subject line carries the running assembly version, so each message identifies
            ' the build it came from.
            Process.Start("mailto:feedback@toolmaker.example?subject=ADTidy Feedback (Version " & My.Application.Info.Version.ToString & ")")
        Catch ex As Exception
            MessageBox.Show("Unable to launch default mail client - please manually send your email to feedback@toolmaker.example", "Error Launching Email Client", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub WwwcjwdevcoukToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WwwcjwdevcoukToolStripMenuItem.Click
        Try
            Process.Start("http://www.toolmaker.example")
        Catch ex As Exception
            MessageBox.Show("Unable to launch default web browser - please manually navigate to www.toolmaker.example", "Error Launching Browser", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub SearchBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchBtn.Click

        'Make sure we have a domain name set before searching
        If Searcher.DomainName = String.Empty Then
            MessageBox.Show("No domain name has been specified. Click the Edit Search Settings button to configure your search parameters and enter your domain name", "No Domain Specified", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        StartSearch()

    End Sub

    Private Sub ActionBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActionBtn.Click
        ' Index 0 holds a plain string rather than an AccountAction, so it must be rejected before
        ' StartAction casts SelectedItem.
        If ActionsCbo.SelectedIndex = 0 Then
            MessageBox.Show("Please select an available action", "No Action Selected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        StartAction()
    End Sub

    Private Sub LoadSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadSettingsToolStripMenuItem.Click
        LoadSearchSettings()
    End Sub

    Private Sub SaveSettingsAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveSettingsAsToolStripMenuItem.Click
        SaveSearchSettings()
    End Sub

    Private Sub OnlineDocumentationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlineDocumentationToolStripMenuItem.Click
        Try
            Process.Start("http://www.toolmaker.example/Software/ADTidy/Info.html")
        Catch ex As Exception
            MessageBox.Show("Unable to launch default browser, please manually browse to http://www.toolmaker.example/Software/ADTidy/Info.html", "Error Launching Browser", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub DeselectBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeselectBtn.Click
        DeselectAll()
    End Sub

    Private Sub SelectBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectBtn.Click
        SelectAll()
    End Sub

    Private Sub MultipleActionsBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MultipleActionsBtn.Click
        ' Maps each ticked account name to its last-logon text; Dictionary.Add throws if two
        ' ticked rows carry the same name.
        Dim SelectedAccounts As New Dictionary(Of String, String)
        Dim UsersOrComputers As Boolean = False

        For RowIndex As Integer = 0 To ResultsDGV.RowCount - 1
            If CBool(ResultsDGV.Rows.Item(RowIndex).Cells("SelectedCol").Value) Then
                ' Each ticked row overwrites this flag, so the value passed on is that of the last
                ' ticked row. ShowResultsInGrid gives every row of one search the same value, and
                ' StartSearch clears the grid between searches, so all rows agree.
                UsersOrComputers = CBool(ResultsDGV.Rows.Item(RowIndex).Cells("UserOrComputerCol").Value)

                ' CStr of an empty cell gives Nothing, so an account with no recorded logon is
                ' passed on as "Never".
                Dim LastLogon As String = CStr(ResultsDGV.Rows.Item(RowIndex).Cells("LastLogonCol").Value)
                If String.IsNullOrEmpty(LastLogon) Then LastLogon = "Never"

                SelectedAccounts.Add(CStr(ResultsDGV.Rows.Item(RowIndex).Cells("AccountNamecol").Value), LastLogon)
            End If
        Next

        ' With nothing ticked, the dialog is not opened at all.
        If SelectedAccounts.Count < 1 Then
            MessageBox.Show("Please select at least one account to perform an action on", "No Accounts Selected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Using Multiple As New MultipleActionsForm
            Multiple.UsersOrComputers = UsersOrComputers
            Multiple.SelectedAccounts = SelectedAccounts

            ' Only a confirmed dialog clears the ticks; cancelling keeps the selection for another
            ' attempt.
            If Multiple.ShowDialog = Windows.Forms.DialogResult.OK Then
                DeselectAll()
            End If
        End Using
    End Sub

    Private Sub EditSearchBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditSearchBtn.Click
        Using Settings As New SearchSettingsDialog
            ' The dialog receives the current searcher. On OK the field is replaced with the
            ' dialog's SearchSettings, which also rebinds the WithEvents handlers, and the labels
            ' are rebuilt from the new settings.
            Settings.SearchSettings = Searcher

            If Settings.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Searcher = Settings.SearchSettings
                UpdateLabels()
            End If
        End Using
    End Sub

    Private Sub ActionHelpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActionHelpBtn.Click
        ShowHelpDialog(ApplicationPart.Actions)
    End Sub

    Private Sub PreferencesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreferencesToolStripMenuItem.Click
        Using Preferences As New PreferencesForm
            If Preferences.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Both help buttons follow the saved preference once the Preferences dialog is
                ' confirmed; cancelling leaves them as they were.
                ActionHelpBtn.Visible = My.Settings.ShowHelpBtns
                SelectionHelpBtn.Visible = My.Settings.ShowHelpBtns
            End If
        End Using
    End Sub

    Private Sub ResultsDGV_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles ResultsDGV.CellMouseDoubleClick
        'Double clicking a cell toggles the selection of that row
        If e.RowIndex <> -1 Then
            ' CBool of an unset cell value gives False, so a row with no value yet is ticked by
            ' its first double-click.
            ResultsDGV.Rows.Item(e.RowIndex).Cells("SelectedCol").Value = Not CBool(ResultsDGV.Rows.Item(e.RowIndex).Cells("SelectedCol").Value)
        End If
    End Sub

    ''' <summary>
    ''' Raised by the searcher while it runs. The summary goes to the status bar through the
    ''' marshalling helper, and the detail text goes only to the debug log.
    ''' </summary>
    Private Sub Searcher_ProgressUpdated(ByVal Sender As Object, ByVal e As AccountLastLogonEventArgs) Handles Searcher.ProgressUpdated
        UpdateStatusLabel(e.UpdateSummary)
        WriteDebugEntry(e.UpdateDetails)
    End Sub

    Private Sub Searcher_SearchComplete(ByVal Sender As Object, ByVal Status As AccountSearcher.SearchResultStatus, ByVal e As AccountLastLogonEventArgs) Handles Searcher.SearchComplete
        'Update the status/progress label, and update the UI as appropraite
        If Status = AccountSearcher.SearchResultStatus.Success Then
            WriteDebugEntry("Search completed successfully, " & e.SearchResultsList.Count & " accounts found")
            EndSearch("Search completed successfully")
            UpdateStatusLabelImage(My.Resources.ok_16)
            ShowResultsInGrid(e.SearchResultsList)
        ElseIf Status = AccountSearcher.SearchResultStatus.Warnings Then
            WriteDebugEntry(e.UpdateDetails)
            EndSearch("Search completed with warnings")
            UpdateStatusLabelImage(My.Resources.text_bubble_16)
            ' With warnings, the partial results are still shown in the grid before the warning
            ' text is raised.
            ShowResultsInGrid(e.SearchResultsList)
            ShowAlert("Search completed but the following warnings were encountered: " & (vbCrLf) & e.UpdateSummary)
        ElseIf Status = AccountSearcher.SearchResultStatus.Errors Then
            WriteDebugEntry("Search failed - " & e.UpdateSummary)
            EndSearch("Search failed")
            UpdateStatusLabelImage(My.Resources.close_16)
            ShowAlert("Search failed due to the following reason: " & (vbCrLf) & e.UpdateSummary)
        End If
    End Sub

    Private Sub SelectAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllToolStripMenuItem.Click
        SelectAll()
    End Sub

    Private Sub DeselectAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeselectAllToolStripMenuItem.Click
        DeselectAll()
    End Sub

    ''' <summary>
    ''' Columns are listed by header text, which is unique within each column set. The hidden
    ''' SelectedCol and UserOrComputerCol are not offered, and the OK branch only touches listed
    ''' columns, so those two keep their visibility.
    ''' </summary>
    Private Sub SelectColumnsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SelectColumnsToolStripMenuItem.Click
        Using Columns As New SelectColumnsDialog
            For Each Col As DataGridViewColumn In ResultsDGV.Columns
                If Col.Name <> "SelectedCol" AndAlso Col.Name <> "UserOrComputerCol" Then
                    ' Each entry starts checked or unchecked according to the column's current
                    ' visibility.
                    Columns.ColumnsListBox.Items.Add(Col.HeaderText, Col.Visible)
                End If
            Next

            If Columns.ShowDialog = Windows.Forms.DialogResult.OK Then
                For Each Col As DataGridViewColumn In ResultsDGV.Columns
                    If Columns.ColumnsListBox.Items.Contains(Col.HeaderText) Then
                        Col.Visible = Columns.ColumnsListBox.CheckedItems.Contains(Col.HeaderText)
                    End If
                Next
            End If
        End Using
    End Sub

    Private Sub ExportAllBtn_Click(sender As System.Object, e As System.EventArgs) Handles ExportAllBtn.Click
        ' With no rows there is nothing to tick, so export is refused.
        If ResultsDGV.RowCount <= 0 Then
            MessageBox.Show("Please run a search that returns at least one result before attempting to use this feature", "No Results To Export", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            ' Export writes only ticked rows, so every row is ticked first. Export clears the
            ' ticks again afterwards, whether or not a file was saved.
            SelectAll()
            Export()
        End If
    End Sub

    Private Sub LoadBtn_Click(sender As System.Object, e As System.EventArgs) Handles LoadBtn.Click
        LoadSearchSettings()
    End Sub

    Private Sub SaveBtn_Click(sender As System.Object, e As System.EventArgs) Handles SaveBtn.Click
        SaveSearchSettings()
    End Sub

    Private Sub CheckForUpdatesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CheckForUpdatesToolStripMenuItem.Click
        Try
            ' A manual check reports both outcomes and shows any error. The startup check in
            ' CheckForUpdates prompts only when an update exists.
            If IsUpdateAvailable(False) Then
                ShowDownloadLatestVersionPrompt()
            Else
                MessageBox.Show("No update is available - you are running the latest version of AD Tidy", "No Updates Available", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("The following error was encountered whilst trying to check for updates: " & ex.Message, "Error Checking For Updates", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ADInfoLnk_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ADInfoLnk.LinkClicked
        Try
            Process.Start("http://www.toolmaker.example/Software/ADReportingTool/Info.html")
        Catch ex As Exception
            MessageBox.Show("Unable to launch default web browser - please manually browse to http://www.toolmaker.example/Software/ADReportingTool/Info.html", "Error Launching Browser", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub MainCancelBtn_Click(sender As System.Object, e As System.EventArgs) Handles MainCancelBtn.Click
        ' The form button and the status-bar button share one cancellation path.
        CancelSearch()
    End Sub

    Private Sub CancelBtn_ButtonClick(sender As System.Object, e As System.EventArgs) Handles CancelBtn.ButtonClick
        CancelSearch()
    End Sub

    Private Sub PrinovanLink_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles PrinovanLink.LinkClicked
        Try
            Process.Start("http://www.toolmaker.example/Software.html")
        Catch ex As Exception
            MessageBox.Show("Unable to launch default web browser - please manually browse to http://www.toolmaker.example/Software.html", "Error Launching Browser", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

#End Region

#Region "Saving and Loading Settings"

    Private Sub SaveSearchSettings()
        Using SaveDialog As New SaveFileDialog
            SaveDialog.Filter = "XML Files (*.xml)|*.xml"
            SaveDialog.FileName = "AdTidySettings"

            If SaveDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The file is written only after the dialog is confirmed; SaveSettings handles
                ' replacing an existing file.
                SaveSettings(SaveDialog.FileName)
            End If
        End Using
    End Sub

    Private Sub LoadSearchSettings()
        Using OpenFileDialog As New OpenFileDialog
            OpenFileDialog.Filter = "XML Files (*.xml)|*.xml"
            OpenFileDialog.FileName = "AdTidySettings.xml"

            If OpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Loading goes through LoadSettings, which changes the current search settings
                ' only when the whole file reads successfully.
                LoadSettings(OpenFileDialog.FileName)
            End If
        End Using
    End Sub

#End Region

#Region "Update Checking"

    ''' <summary>
    ''' The thread is neither joined nor tracked. Its only UI work goes through
    ''' ShowDownloadLatestVersionPrompt, which marshals itself onto the form's thread.
    ''' </summary>
    Private Sub CheckForUpdatesAsync()
        'Create our background thread
        Dim UpdateWorker As New Threading.Thread(AddressOf CheckForUpdates)

        'Mark as background thread so it doesn't prevent the application from closing
        UpdateWorker.IsBackground = True

        'Start the thread
        UpdateWorker.Start()
    End Sub

    ''' <summary>
    ''' This runs on the worker thread; any prompt is marshalled by the method it calls.
    ''' </summary>
    Private Sub CheckForUpdates()
        If IsUpdateAvailable(True) Then
            ShowDownloadLatestVersionPrompt()
        End If
    End Sub

    Private Sub ShowDownloadLatestVersionPrompt()
        ' Called from the UI thread by the manual check and from the worker thread by the startup
        ' check. Off the UI thread, the method re-enters itself through Invoke, which blocks the
        ' worker until the user answers.
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf ShowDownloadLatestVersionPrompt))
        Else
            If MessageBox.Show("A new version of AD Tidy is available, would you like to be taken to the page where it can be downloaded now?", "New Version Available", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Try
                    Process.Start("https://www.toolmaker.example/Software/ADTidy/Download.html")
                Catch ex As Exception
                    MessageBox.Show("Unable to launch default browser - please manually browse to https://www.toolmaker.example/Software/ADTidy/Download.html", "Error Launching Browser", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End If
    End Sub

#End Region

#Region "Helper Methods"

    ''' <summary>
    ''' Rebuilds FindLbl, DCsLbl, LocationLbl and the account-type icon purely from the Searcher; it
    ''' is called after the search settings dialog or a settings file replaces the searcher. A
    ''' disabled-only search skips the including/not-including suffix, since that choice is already
    ''' implied.
    ''' </summary>
    Private Sub UpdateLabels()
        'Update the labels to reflect the current search settings
        Dim SearchDescBuilder As New StringBuilder()
        If Searcher.OnlyDisabled Then
            If Searcher.UsersOrComputers Then
                SearchDescBuilder.Append("Disabled user accounts")
                UsersOrComputersIcon.Image = My.Resources.user_zoom_48
            Else
                SearchDescBuilder.Append("Disabled computer accounts")
                UsersOrComputersIcon.Image = My.Resources.monitor_zoom_48
            End If
        Else
            If Searcher.UsersOrComputers Then
                SearchDescBuilder.Append("All user accounts")
                UsersOrComputersIcon.Image = My.Resources.user_zoom_48
            Else
                SearchDescBuilder.Append("All computer accounts")
                UsersOrComputersIcon.Image = My.Resources.monitor_zoom_48
            End If
            If Searcher.IncludeDisabled Then
                SearchDescBuilder.Append(" (including disabled accounts)")
            Else
                SearchDescBuilder.Append(" (not including disabled accounts)")
            End If
        End If

        ' A value of zero adds no age clause. For example, a user search with NotLoggedOnFor 90
        ' and some excluded names reads "All user accounts (not including disabled accounts) that
        ' have not logged on for 90 days, excluding specified account names".
        If Searcher.NotLoggedOnFor > 0 Then SearchDescBuilder.Append(" that have not logged on for " & Searcher.NotLoggedOnFor & " days")
        If Searcher.ExcludedAccounts.Count > 0 Then SearchDescBuilder.Append(", excluding specified account names")

        FindLbl.Text = SearchDescBuilder.ToString

        ' Only the two known query modes update DCsLbl; any other value leaves the earlier text.
        If Searcher.LastLogonCollectionMethod = AccountSearcher.LastLogonQueryMode.EntireDomain Then
            DCsLbl.Text = "All domain controllers in the domain"
        ElseIf Searcher.LastLogonCollectionMethod = AccountSearcher.LastLogonQueryMode.SpecificDomainControllers Then
            DCsLbl.Text = "Specific domain controllers"
        End If

        If Searcher.DomainName = String.Empty Then
            LocationLbl.Text = "No domain specified"
        Else
            If Searcher.ContainerPath = String.Empty Then
                LocationLbl.Text = "The " & Searcher.DomainName & " domain"
            Else
                'Update the location label
                Dim FirstCommaIndex As Integer = 0

                ' Finds the comma that ends the leading RDN, skipping commas escaped with a
                ' backslash. For "OU=Staff,DC=corp,DC=local" that is index 8. For "OU=Sales\,
                ' East,OU=Staff,..." the escaped comma at index 9 is passed over and index 15 is
                ' used.
                For i As Integer = 0 To Searcher.ContainerPath.Length - 1
                    If i <> 0 AndAlso Searcher.ContainerPath(i) = ","c AndAlso Searcher.ContainerPath(i - 1) <> "\"c Then
                        FirstCommaIndex = i
                        Exit For
                    End If
                Next

                ' Cutting at that comma keeps the first RDN, and Remove(0, 3) drops a
                ' three-character prefix such as "OU=" or "CN=". With the domain corp.local,
                ' "OU=Staff,DC=corp,DC=local" becomes "The Staff container within the corp.local
                ' domain"; an escaped name keeps its backslash.
                LocationLbl.Text = "The " & Searcher.ContainerPath.Remove(FirstCommaIndex).Remove(0, 3) & " container within the " & Searcher.DomainName & " domain"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ticks every row, not just the visible or highlighted ones; ExportAllBtn_Click relies on this
    ''' before exporting.
    ''' </summary>
    Private Sub SelectAll()
        For RowIndex As Integer = 0 To ResultsDGV.RowCount - 1
            ResultsDGV.Rows.Item(RowIndex).Cells("SelectedCol").Value = True
        Next
    End Sub

    ''' <summary>
    ''' Clears every tick; after an action, an export or a confirmed multiple-actions dialog, this
    ''' is how the selection is reset.
    ''' </summary>
    Private Sub DeselectAll()
        For RowIndex As Integer = 0 To ResultsDGV.RowCount - 1
            ResultsDGV.Rows.Item(RowIndex).Cells("SelectedCol").Value = False
        Next
    End Sub

#End Region

#Region "Main Helper Functions"

#Region "Saving/Loading Search Settings To XML"

    ''' <summary>
    ''' Writes the searcher as one SearchSettings element whose child names are exactly those that
    ''' LoadSettings looks up. The password is never written, which is why LoadSettings asks for it
    ''' when a username is present.
    ''' </summary>
    Private Sub SaveSettings(ByVal XmlLocation As String)

        'Delete the existing file if it exists
        Try
            ' Any existing file is removed first. If that fails, nothing is written and the old
            ' file stays in place.
            If System.IO.File.Exists(XmlLocation) Then System.IO.File.Delete(XmlLocation)
        Catch ex As Exception
            MessageBox.Show("Error deleting existing XML file: " & ex.Message, "Error Deleting XML File", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        'Create the file and write the settings
        Dim XmlWriter As Xml.XmlWriter = Nothing
        Try
            XmlWriter = Xml.XmlWriter.Create(XmlLocation)

            With XmlWriter
                .WriteStartDocument()

                ' LoadSettings does not read this comment; it only labels the file with the build
                ' that wrote it.
                .WriteComment("AD Tidy Saved Settings - Version " & My.Application.Info.Version.ToString)

                .WriteStartElement("SearchSettings")

                .WriteElementString("DomainName", Searcher.DomainName)
                .WriteElementString("ContainerPath", Searcher.ContainerPath)

                .WriteStartElement("IncludeSubContainers")
                ' WriteValue on a Boolean writes "true" or "false", which CBool in LoadSettings
                ' accepts.
                .WriteValue(Searcher.IncludeSubContainers)
                .WriteEndElement()

                .WriteElementString("ConnectAsUsername", Searcher.ConnectAsUsername)

                .WriteStartElement("DomainControllers")
                ' One DomainControllerName child is written per controller. An empty list yields
                ' an empty element, which LoadSettings reads as the EntireDomain query mode.
                For Each DomainController As String In Searcher.DomainControllers
                    .WriteElementString("DomainControllerName", DomainController)
                Next
                .WriteEndElement()

                .WriteStartElement("FindUsers")
                ' The element is named FindUsers but holds UsersOrComputers: True means user
                ' accounts.
                .WriteValue(Searcher.UsersOrComputers)
                .WriteEndElement()

                .WriteStartElement("DoPingTest")
                .WriteValue(Searcher.DoPingTest)
                .WriteEndElement()

                .WriteStartElement("NotLoggedOnFor")
                .WriteValue(Searcher.NotLoggedOnFor)
                .WriteEndElement()

                ' OnlyDisabled is tested first, so it wins over IncludeDisabled. The three strings
                ' match the comparisons in LoadSettings, which ignore case.
                If Searcher.OnlyDisabled Then
                    .WriteElementString("IncludeDisabledAccounts", "Only")
                ElseIf Searcher.IncludeDisabled Then
                    .WriteElementString("IncludeDisabledAccounts", "Yes")
                Else
                    .WriteElementString("IncludeDisabledAccounts", "No")
                End If

                .WriteStartElement("NeverLoggedOn")
                .WriteValue(Searcher.IncludeNeverLoggedOn)
                .WriteEndElement()

                .WriteStartElement("ExcludedAccounts")
                ' Each excluded name gets its own AccountName child; an empty list gives an empty
                ' element, which LoadSettings reads as no exclusions.
                For Each Account As String In Searcher.ExcludedAccounts
                    .WriteElementString("AccountName", Account)
                Next
                .WriteEndElement()

                .WriteEndElement()
                .WriteEndDocument()

                ' Closing flushes the writer and releases the file before the success message
                ' appears.
                .Close()
            End With

            MessageBox.Show("Settings saved successfully", "Settings Saved", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("Error writing to XML file: " & ex.Message, "Error Saving Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' When writing fails, the writer is closed and the partly written file is removed so a
            ' truncated settings file is not left at the chosen path.
            Try
                If XmlWriter IsNot Nothing Then XmlWriter.Close()
                If System.IO.File.Exists(XmlLocation) Then System.IO.File.Delete(XmlLocation)
            Catch ex2 As Exception
                MessageBox.Show("Error deleting XML file: " & ex2.Message, "Error Deleting XML File", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh AccountSearcher from the file and assigns it to Searcher only after every
    ''' setting has been read. An early Exit Sub or an exception therefore leaves the current search
    ''' settings untouched. Missing optional elements take the defaults set in their Nothing
    ''' branches, while a missing DomainName or an unrecognised IncludeDisabledAccounts value
    ''' rejects the whole file.
    ''' </summary>
    Private Sub LoadSettings(ByVal XmlLocation As String)
        Try
            Dim NewSearcher As New AccountSearcher
            Dim XmlDoc As Xml.XmlDocument = New Xml.XmlDocument()
            ' With no resolver, DTDs or external entities referenced by the file are not fetched
            ' during loading.
            XmlDoc.XmlResolver = Nothing
            XmlDoc.Load(XmlLocation)

            With XmlDoc
                ' Each lookup uses "//", so the element is found at any depth; when a name appears
                ' more than once, the first one in document order is used.
                Dim DomainNameNode As Xml.XmlNode = .SelectSingleNode("//DomainName")
                If DomainNameNode Is Nothing Then
                    MessageBox.Show("Invalid settings file - XML file specified does not contain the DomainName setting. Current search settings have not been modified", "Invalid Settings File", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                NewSearcher.DomainName = DomainNameNode.InnerText

                Dim ContainerPathNode As Xml.XmlNode = .SelectSingleNode("//ContainerPath")
                If ContainerPathNode Is Nothing Then
                    NewSearcher.ContainerPath = String.Empty
                Else
                    NewSearcher.ContainerPath = ContainerPathNode.InnerText
                End If

                Dim DoPingTestNode As Xml.XmlNode = .SelectSingleNode("//DoPingTest")
                If DoPingTestNode Is Nothing Then
                    NewSearcher.DoPingTest = False
                Else
                    ' CBool accepts "true" or "false" in any case, as well as numeric text.
                    ' Anything else throws, and the outer Catch reports the file as unreadable.
                    NewSearcher.DoPingTest = CBool(DoPingTestNode.InnerText)
                End If

                Dim IncludeSubContainersNode As Xml.XmlNode = .SelectSingleNode("//IncludeSubContainers")
                If IncludeSubContainersNode Is Nothing Then
                    ' A file without this element searches sub-containers.
                    NewSearcher.IncludeSubContainers = True
                Else
                    NewSearcher.IncludeSubContainers = CBool(IncludeSubContainersNode.InnerText)
                End If

                Dim ConnectAsUsernameNode As Xml.XmlNode = .SelectSingleNode("//ConnectAsUsername")
                If ConnectAsUsernameNode Is Nothing Then
                    NewSearcher.ConnectAsUsername = String.Empty
                Else
                    NewSearcher.ConnectAsUsername = ConnectAsUsernameNode.InnerText
                End If

                ' A missing or empty username selects the current credentials. Any name switches
                ' to alternate credentials and triggers the password prompt further down.
                NewSearcher.UseCurrentCredentials = (NewSearcher.ConnectAsUsername = String.Empty)

                Dim DomainControllersNode As Xml.XmlNode = .SelectSingleNode("//DomainControllers")
                ' An absent or childless DomainControllers element means last-logon data comes
                ' from the whole domain. Otherwise the mode switches to named controllers, and
                ' each child node's text is added as one controller name.
                If DomainControllersNode Is Nothing OrElse DomainControllersNode.HasChildNodes = False Then
                    NewSearcher.LastLogonCollectionMethod = AccountSearcher.LastLogonQueryMode.EntireDomain
                Else
                    NewSearcher.LastLogonCollectionMethod = AccountSearcher.LastLogonQueryMode.SpecificDomainControllers

                    For Each childNode As Xml.XmlNode In DomainControllersNode.ChildNodes
                        NewSearcher.DomainControllers.Add(childNode.InnerText)
                    Next
                End If

                Dim UsersOrComputersNode As Xml.XmlNode = .SelectSingleNode("//FindUsers")
                If UsersOrComputersNode Is Nothing Then
                    ' A file without FindUsers searches user accounts.
                    NewSearcher.UsersOrComputers = True
                Else
                    NewSearcher.UsersOrComputers = CBool(UsersOrComputersNode.InnerText)
                End If

                Dim NotLoggedOnForNode As Xml.XmlNode = .SelectSingleNode("//NotLoggedOnFor")
                If NotLoggedOnForNode Is Nothing Then
                    NewSearcher.NotLoggedOnFor = 0
                Else
                    ' CInt rounds numeric text and throws on non-numeric text; the outer Catch
                    ' then reports the failure.
                    NewSearcher.NotLoggedOnFor = CInt(NotLoggedOnForNode.InnerText)
                End If

                Dim IncludeDisabledAccountsNode As Xml.XmlNode = .SelectSingleNode("//IncludeDisabledAccounts")
                ' A file without this element includes disabled accounts, but not as an
                ' only-disabled search.
                If IncludeDisabledAccountsNode Is Nothing Then
                    NewSearcher.OnlyDisabled = False
                    NewSearcher.IncludeDisabled = True
                Else
                    Dim IncludeDisabledAccounts As String = IncludeDisabledAccountsNode.InnerText
                    ' The comparisons ignore case, so "ONLY", "Yes" and "no" are all accepted.
                    If String.Compare(IncludeDisabledAccounts, "only", True) = 0 Then
                        NewSearcher.OnlyDisabled = True
                    ElseIf String.Compare(IncludeDisabledAccounts, "yes", True) = 0 Then
                        NewSearcher.IncludeDisabled = True
                    ElseIf String.Compare(IncludeDisabledAccounts, "no", True) = 0 Then
                        NewSearcher.IncludeDisabled = False
                    Else
                        MessageBox.Show("Unable to find valid value for IncludeDisabledAccounts setting. This setting should have a value of ""Only"", ""Yes"" or ""No"" - please correct the XML file and try again", "Invalid XML File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ' Leaving here skips the assignment to Searcher below, so the current
                        ' settings are kept.
                        Exit Sub
                    End If
                End If

                Dim NeverLoggedOnNode As Xml.XmlNode = .SelectSingleNode("//NeverLoggedOn")
                If NeverLoggedOnNode Is Nothing Then
                    ' A file without NeverLoggedOn includes accounts that have never logged on.
                    NewSearcher.IncludeNeverLoggedOn = True
                Else
                    NewSearcher.IncludeNeverLoggedOn = CBool(NeverLoggedOnNode.InnerText)
                End If

                Dim ExcludedAccountsNode As Xml.XmlNode = .SelectSingleNode("//ExcludedAccounts")
                If ExcludedAccountsNode Is Nothing OrElse ExcludedAccountsNode.HasChildNodes = False Then
                    NewSearcher.ExcludedAccounts.Clear()
                Else
                    ' Each child's text becomes one excluded name, added in file order.
                    For Each ExcludedAccountNode As Xml.XmlNode In ExcludedAccountsNode.ChildNodes
                        NewSearcher.ExcludedAccounts.Add(ExcludedAccountNode.InnerText)
                    Next
                End If
            End With

            ' Assigning the field rebinds the WithEvents handlers to the new searcher.
            Searcher = NewSearcher

            MessageBox.Show("Settings loaded successfully", "Load Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)

            'Alert the user to the password situation if not using our existing credentials
            If Searcher.UseCurrentCredentials = False Then
                Using CredInput As New CredentialsDialog
                    CredInput.DescriptionLbl.Text = "The password for the account used to connect to the domain is not stored in the settings file for security reasons. Please enter the password for the specified user account below"
                    CredInput.AlternateUserRadio.Checked = True
                    CredInput.UsernameBox.Text = Searcher.ConnectAsUsername
                    CredInput.PasswordBox.Focus()

                    If CredInput.ShowDialog = Windows.Forms.DialogResult.OK Then
                        ' The user may switch to current credentials in the dialog, so both radio
                        ' buttons are checked instead of assuming the alternate account.
                        If CredInput.CurrentUserRadio.Checked Then
                            Searcher.UseCurrentCredentials = True
                            Searcher.ConnectAsUsername = String.Empty
                            Searcher.ConnectAsPassword = String.Empty
                        ElseIf CredInput.AlternateUserRadio.Checked Then
                            Searcher.UseCurrentCredentials = False
                            Searcher.ConnectAsUsername = CredInput.UsernameBox.Text
                            Searcher.ConnectAsPassword = CredInput.PasswordBox.Text
                        End If
                    Else
                        Searcher.UseCurrentCredentials = True
                        Searcher.ConnectAsUsername = String.Empty
                        Searcher.ConnectAsPassword = String.Empty
                    End If
                End Using
            End If

            ' The labels are refreshed whether or not the credentials prompt was shown.
            UpdateLabels()
        Catch ex As Exception
            MessageBox.Show("Error loading settings from XML file: " & ex.Message, "Unable To Load Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Fills the combo with a placeholder string and one new instance of each AccountAction type,
    ''' then restores the previous index. StartAction calls this again after configuring an action,
    ''' so the combo holds fresh instances while the configured one lives on in StartAction's local
    ''' variable. On the first call the saved index is -1, meaning no selection, until MainForm_Load
    ''' sets 0.
    ''' </summary>
    Private Sub LoadAvailableActions()
        Try
            Dim CurrentIndex As Integer = ActionsCbo.SelectedIndex
            ActionsCbo.Items.Clear()

            ActionsCbo.Items.AddRange( _
            New Object() {
            "No action selected",
            New AccountAddToGroupAction,
            New AccountDeleteAction,
            New AccountDeleteHomeDriveAction,
            New AccountDisableAction,
            New AccountEnableAction,
            New AccountExportCsvAction,
            New AccountHideFromGALAction,
            New AccountMoveAction,
            New AccountRemoveAllGroupsAction,
            New AccountRemoveGroupAction,
            New AccountSetDescriptionAction,
            New AccountSetExpiryDateAction})

            ' The list is rebuilt with the same length and order each time, so the saved index
            ' points at the same action type.
            ActionsCbo.SelectedIndex = CurrentIndex
        Catch ex As Exception
            MessageBox.Show("Error loading available actions: " & ex.Message, "Error Loading Actions", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Locks every control that could change settings, start another search, act on results or
    ''' close the window, then hands control to the searcher. The form is unlocked only by EndSearch
    ''' once SearchComplete arrives.
    ''' </summary>
    Private Sub StartSearch()
        'Update the UI
        ResultsDGV.Rows.Clear()
        UsersOrComputersIcon.Enabled = False
        SelectBtn.Enabled = False
        MainToolStrip.Enabled = False
        ActionsGroupBox.Enabled = False
        ActionHelpBtn.Enabled = False
        ActionLbl.Enabled = False
        SelectionHelpBtn.Enabled = False
        ActionsCbo.Enabled = False
        MainCancelBtn.Show()
        ActionBtn.Enabled = False
        MultipleActionsBtn.Enabled = False
        DeselectBtn.Enabled = False
        ExitToolStripMenuItem.Enabled = False
        ResultsDGV.Enabled = False
        ProgBar.Visible = True
        CancelBtn.Visible = True
        CountLbl.Visible = False
        SearchGroupBox.Enabled = False
        SearchBtn.Enabled = False
        UpdateStatusLabelImage(My.Resources.gear_16)

        ' The columns are rebuilt for each search, so their names match the account type that
        ' ShowResultsInGrid will fill, and PingCol's visibility picks up the current DoPingTest.
        If Searcher.UsersOrComputers Then
            SetupUserColumns()
        Else
            SetupComputerColumns()
        End If

        WriteDebugEntry("Starting LDAP search")

        'Start the search!
        Searcher.GetSearchResultsAsync()
    End Sub

    ''' <summary>
    ''' Undoes StartSearch's locking, except for the action controls, which ShowResultsInGrid
    ''' enables only when at least one row arrives. Off the UI thread, the Invoke path re-enters
    ''' this method with the same text.
    ''' </summary>
    Private Sub EndSearch(ByVal StatusLblText As String)

        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf EndSearch), StatusLblText)

        Else
            'Update the GUI
            CountLbl.Visible = True
            UsersOrComputersIcon.Enabled = True
            CountLbl.Text = "No items loaded"
            ActionsGroupBox.Enabled = True
            MainToolStrip.Enabled = True
            SelectBtn.Enabled = True
            SelectionHelpBtn.Enabled = True
            MainCancelBtn.Hide()
            ' Both cancel controls are re-enabled here because CancelSearch disables them, so the
            ' next search starts with them usable.
            MainCancelBtn.Enabled = True
            CancelBtn.Enabled = True
            DeselectBtn.Enabled = True
            ActionHelpBtn.Enabled = True
            ExitToolStripMenuItem.Enabled = True
            ProgBar.Visible = False
            CancelBtn.Visible = False
            ResultsDGV.Enabled = True
            SearchGroupBox.Enabled = True
            SearchBtn.Enabled = True
            StatusLbl.Text = StatusLblText
        End If

    End Sub

    ''' <summary>
    ''' This only requests cancellation; the form stays locked until the searcher raises
    ''' SearchComplete and EndSearch runs. Disabling both cancel controls means the request is sent
    ''' just once.
    ''' </summary>
    Private Sub CancelSearch()
        StatusLbl.Text = "Cancelling. Please wait..."
        CancelBtn.Enabled = False
        MainCancelBtn.Enabled = False

        'Tell the searcher to cancel the search
        Searcher.CancelSearch()
    End Sub

    ''' <summary>
    ''' Same marshalling pattern as EndSearch: from another thread the call is re-sent through
    ''' Invoke, which waits for the UI thread to run it.
    ''' </summary>
    Private Sub UpdateStatusLabelImage(ByVal NewImage As Image)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Image)(AddressOf UpdateStatusLabelImage), NewImage)
        Else
            StatusLbl.Image = NewImage
        End If
    End Sub

    Private Sub UpdateStatusLabel(ByVal Message As String)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf UpdateStatusLabel), Message)
        Else
            StatusLbl.Text = Message
        End If
    End Sub

    ''' <summary>
    ''' Warnings and failures share this dialog, titled "Search Complete" in both cases.
    ''' </summary>
    Private Sub ShowAlert(ByVal Message As String)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf ShowAlert), Message)
        Else
            MessageBox.Show(Message, "Search Complete", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Appends one row per account using the column names built by SetupUserColumns or
    ''' SetupComputerColumns, so the branch taken must match the columns present; both follow
    ''' Searcher.UsersOrComputers. A Nothing dictionary shows "No items loaded" and leaves the
    ''' action controls disabled.
    ''' </summary>
    Private Sub ShowResultsInGrid(ByVal Accounts As Dictionary(Of String, Account))
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Dictionary(Of String, Account))(AddressOf ShowResultsInGrid), Accounts)
        Else
            Try
                'Display any updates and display the results 
                If Accounts Is Nothing Then
                    CountLbl.Text = "No items loaded"
                Else
                    If Searcher.UsersOrComputers Then 'Users
                        For Each Account As Account In Accounts.Values
                            ' Rows.Add appends at the end, so RowCount - 1 addresses the row just
                            ' added.
                            ResultsDGV.Rows.Add()
                            ' True marks a user row; StartAction and MultipleActionsBtn_Click read
                            ' this flag to tell users from computers.
                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("UserOrComputerCol").Value = True
                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("SelectedCol").Value = False
                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("AccountNameCol").Value = Account.AccountName
                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("FirstNameCol").Value = Account.FirstName
                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("SurnameCol").Value = Account.Surname

                            ' A LastLogon equal to its type's default leaves the cell empty, and
                            ' StartAction and MultipleActionsBtn_Click later read an empty cell as
                            ' "Never".
                            If Not Account.LastLogon = Nothing Then
                                ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("LastLogonCol").Value = Account.LastLogon
                            End If

                            If Not Account.CreatedOn = Nothing Then
                                ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("CreatedCol").Value = Account.CreatedOn
                            End If

                            If Account.IsDisabled = True Then
                                ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("DisabledCol").Value = "Yes"
                            Else
                                ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("DisabledCol").Value = "No"
                            End If

                            If Account.HiddenFromGal = True Then
                                ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("HideFromGalCol").Value = "Yes"
                            Else
                                ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("HideFromGalCol").Value = "No"
                            End If

                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("ContainerCol").Value = Account.Container
                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("LastLogonDcCol").Value = Account.LastLogonDC
                        Next
                    Else 'Computers
                        For Each Account As Account In Accounts.Values
                            ResultsDGV.Rows.Add()
                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("UserOrComputerCol").Value = False
                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("SelectedCol").Value = False
                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("AccountNameCol").Value = Account.AccountName
                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("DescriptionCol").Value = Account.Description
                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("OperatingSystemCol").Value = Account.OperatingSystem

                            If Not Account.LastLogon = Nothing Then
                                ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("LastLogonCol").Value = Account.LastLogon
                            End If

                            ' The column's visibility, set from DoPingTest when the columns were
                            ' built, decides whether PingResult is shown or replaced by a fixed
                            ' note.
                            If ResultsDGV.Columns("PingCol").Visible Then
                                If Account.PingResult = True Then
                                    ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("PingCol").Value = "Replied"
                                Else
                                    ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("PingCol").Value = "No Reply"
                                End If
                            Else
                                ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("PingCol").Value = "Ping test not requested"
                            End If

                            If Not Account.CreatedOn = Nothing Then
                                ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("CreatedCol").Value = Account.CreatedOn
                            End If

                            If Account.IsDisabled Then
                                ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("DisabledCol").Value = "Yes"
                            Else
                                ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("DisabledCol").Value = "No"
                            End If

                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("ContainerCol").Value = Account.Container
                            ResultsDGV.Rows.Item(ResultsDGV.RowCount - 1).Cells("LastLogonDcCol").Value = Account.LastLogonDC
                        Next

                    End If

                    CountLbl.Text = ResultsDGV.RowCount & " items loaded"
                    ' Columns are sized to their contents once, after all rows are in, and
                    ' resizing is then left to the user.
                    ResultsDGV.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

                    ResultsDGV.AllowUserToResizeColumns = True

                    'Sort the grid on username by default
                    ResultsDGV.Sort(ResultsDGV.Columns("AccountNameCol"), System.ComponentModel.ListSortDirection.Ascending)

                    'Don't enable the actions tool group until at least one result is returned
                    If ResultsDGV.RowCount > 0 Then
                        ActionsCbo.Enabled = True
                        ActionLbl.Enabled = True
                        ActionBtn.Enabled = True
                        MultipleActionsBtn.Enabled = True
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("The following error was encountered whilst trying to add the search results to the data grid: " & ex.Message, "Error Loading Results", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Accounts = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Column order is fixed, with SelectedCol at index 0 and the hidden UserOrComputerCol at index
    ''' 1; ExportToCsv relies on this by starting at index 2. Only SelectedCol is editable, so
    ''' ticking is the one change a user can make in the grid.
    ''' </summary>
    Private Sub SetupUserColumns()
        'Clear existing columns
        ResultsDGV.Columns.Clear()

        'Select
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.Name = "SelectedCol", .HeaderText = "Select", .FillWeight = 16, .CellTemplate = New DataGridViewCheckBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Hidden col used in grid for some functions
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "UserOrComputerCol", .HeaderText = "UserOrComputer", .Visible = False, .CellTemplate = New DataGridViewCheckBoxCell})

        'Username
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "AccountNameCol", .HeaderText = "Username", .FillWeight = 35, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'FirstName
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "FirstNameCol", .HeaderText = "First Name", .FillWeight = 35, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Surname
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "SurnameCol", .HeaderText = "Surname", .FillWeight = 35, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Disabled
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "DisabledCol", .HeaderText = "Disabled", .FillWeight = 25, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'LastLogon
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "LastLogonCol", .HeaderText = "Last Logon", .FillWeight = 50, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'LastLogonDC
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "LastLogonDcCol", .HeaderText = "Last Logon DC", .FillWeight = 40, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Created On
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "CreatedCol", .HeaderText = "Created On", .FillWeight = 50, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Hidden from GAL
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "HideFromGalCol", .HeaderText = "Hidden From Exchange Address Lists", .FillWeight = 25, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Location
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "ContainerCol", .HeaderText = "Container", .FillWeight = 40, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Specify the value types for sorting/comparing purposes
        ResultsDGV.Columns("LastLogonCol").ValueType = GetType(DateTime)
        ' Typed as DateTime, these columns compare by date when sorted rather than as text.
        ResultsDGV.Columns("CreatedCol").ValueType = GetType(DateTime)
    End Sub

    ''' <summary>
    ''' Keeps the same first two columns as the user layout, so selection, actions and export work
    ''' unchanged. The user-only name and address-list columns give way to Description, Ping and
    ''' Operating System, and PingCol is shown only when DoPingTest is set at build time.
    ''' </summary>
    Private Sub SetupComputerColumns()
        'Clear existing columns
        ResultsDGV.Columns.Clear()

        'Select
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.Name = "SelectedCol", .HeaderText = "Select", .FillWeight = 16, .CellTemplate = New DataGridViewCheckBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Hidden col used in grid for some functions
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "UserOrComputerCol", .HeaderText = "UserOrComputer", .Visible = False, .CellTemplate = New DataGridViewCheckBoxCell})

        'Name
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "AccountNameCol", .HeaderText = "Name", .FillWeight = 35, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Description
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "DescriptionCol", .HeaderText = "Description", .FillWeight = 40, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Ping
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "PingCol", .HeaderText = "Ping", .Visible = Searcher.DoPingTest, .FillWeight = 25, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'OperatingSystem
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "OperatingSystemCol", .HeaderText = "Operating System", .FillWeight = 40, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Disabled
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "DisabledCol", .HeaderText = "Disabled", .FillWeight = 20, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Last Logon
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "LastLogonCol", .HeaderText = "Last Logon", .FillWeight = 35, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'LastLogonDC
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "LastLogonDcCol", .HeaderText = "Last Logon DC", .FillWeight = 30, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Created On
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "CreatedCol", .HeaderText = "Created On", .FillWeight = 35, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Location
        ResultsDGV.Columns.Add(New DataGridViewColumn With {.ReadOnly = True, .Name = "ContainerCol", .HeaderText = "Container", .FillWeight = 30, .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})

        'Specify the value types for sorting/comparing purposes
        ResultsDGV.Columns("LastLogonCol").ValueType = GetType(DateTime)
        ResultsDGV.Columns("CreatedCol").ValueType = GetType(DateTime)
    End Sub

    ''' <summary>
    ''' Collects the ticked rows, confirms the action, lets ConfigureSelectedAction gather any extra
    ''' input, then runs the action in the modal ActionProgressForm. Every early exit keeps the
    ''' ticks, while a completed run or an export clears them.
    ''' </summary>
    Private Sub StartAction()

        'Now build a list of user names and their last logon time
        Dim SelectedAccounts As New Dictionary(Of String, String)

        Dim Action As AccountAction
        ' As in MultipleActionsBtn_Click, the last ticked row decides whether this is a user or a
        ' computer action.
        Dim IsUserAction As Boolean = False

        For RowIndex As Integer = 0 To ResultsDGV.RowCount - 1
            If CBool(ResultsDGV.Rows.Item(RowIndex).Cells("SelectedCol").Value) Then
                IsUserAction = CBool(ResultsDGV.Rows.Item(RowIndex).Cells("UserOrComputerCol").Value)

                ' The same "Never" rule as MultipleActionsBtn_Click applies to empty last-logon
                ' cells.
                Dim LastLogon As String = CStr(ResultsDGV.Rows.Item(RowIndex).Cells("LastLogonCol").Value)
                If String.IsNullOrEmpty(LastLogon) Then LastLogon = "Never"

                SelectedAccounts.Add(CStr(ResultsDGV.Rows.Item(RowIndex).Cells("AccountNamecol").Value), LastLogon)
            End If
        Next

        If SelectedAccounts.Count < 1 Then
            MessageBox.Show("Please select at least one account to perform an action on", "No Accounts Selected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'Get the action that is being performed
        Action = CType(ActionsCbo.SelectedItem, AccountAction)
        ' ActionBtn_Click already rejected the placeholder at index 0, so the cast above yields an
        ' AccountAction.
        WriteDebugEntry("Action """ & AccountAction.GetFriendlyName(Action.Type) & """ selected to be performed on " & SelectedAccounts.Count & " accounts")

        'Perform special actions
        If Action.Type = AccountAction.AccountActionType.ExportCsv Then
            ' Export works from the ticked rows directly, so confirmation, configuration and the
            ' progress form are skipped, and Export clears the ticks when done.
            Export()

            Exit Sub
        End If

        'Check the user hasn't disabled the action confirmation feature (in which case the action will start immediately)
        Try
            ' With AndAlso, the question is asked only when ActionPrompt is on, and any answer
            ' other than Yes stops the action. An error reading the setting also stops the action.
            If My.Settings.ActionPrompt AndAlso MessageBox.Show("Are you sure you want to perform the selected action on " & SelectedAccounts.Count & " account(s) ?", "Confirm Action", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.Yes Then
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show("Error checking user preferences (Action confirmation preference) : " & ex.Message, "Error Checking Preferences", MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteDebugEntry("Action cancelled due to error checking action confirmation preference: " & ex.Message)
            Exit Sub
        End Try

        'Perform any action specific configuration
        If Not ConfigureSelectedAction(Action, IsUserAction, True) Then
            ' False means the user cancelled a prompt or the action type applies only to user
            ' accounts.
            Exit Sub
        End If

        'Now set the target accounts parameter of the action
        Action.TargetAccounts = SelectedAccounts

        'Now reload the list of available actions to refresh the drop down list after a class might have been used before
        LoadAvailableActions()

        'Now that we have got the target user names and the action to be performed, we can start performing the action!
        Using Actioner As New ActionProgressForm
            ' This is the configured instance; LoadAvailableActions has already replaced the
            ' combo's items, so the next action gets a fresh object.
            Actioner.SpecifiedAction = Action

            WriteDebugEntry("Action parameters loaded and validated - starting selected action")

            'Show the progress form as modal
            Actioner.ShowDialog()
        End Using

        ' Ticks are cleared after the progress form closes, whatever the outcome.
        DeselectAll()

    End Sub

    ''' <summary>
    ''' Gathers any extra input an action type needs and stores it on the action. It returns True
    ''' when the action may run, and False when the user cancels or a user-only type meets
    ''' UsersOrComputers False. Every action first gets a DomainContext from the searcher's domain
    ''' and credentials. SingleAction controls only whether a cancellation is written to the debug
    ''' log.
    ''' </summary>
    Friend Function ConfigureSelectedAction(ByVal SelectedAction As AccountAction, ByVal UsersOrComputers As Boolean, ByVal SingleAction As Boolean) As Boolean
        SelectedAction.DomainContext = GetDomainContext(Searcher.DomainName, Searcher.ConnectAsUsername, Searcher.ConnectAsPassword)

        If SelectedAction.Type = AccountAction.AccountActionType.SetDescription Then
            Using DescriptionPrompt As New StringEntryForm
                ' The variables button is shown only for the description prompt.
                DescriptionPrompt.VariablesBtn.Visible = True

                If UsersOrComputers Then
                    DescriptionPrompt.MainImage.Image = My.Resources.user_write_48
                Else
                    DescriptionPrompt.MainImage.Image = My.Resources.monitor_write_48
                End If

                If DescriptionPrompt.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    SelectedAction.ParameterString = DescriptionPrompt.ParameterBox.Text
                    ' Description holds a readable summary of the configured action, built from
                    ' the text exactly as typed.
                    SelectedAction.Description = "Set description to " & SelectedAction.ParameterString
                Else
                    If SingleAction Then WriteDebugEntry("Action cancelled at user's request")
                    Return False
                End If
            End Using
        ElseIf SelectedAction.Type = AccountAction.AccountActionType.Move Then
            ' The searcher's domain and credentials are passed on, so the container browser binds
            ' with the same account the search uses.
            Dim moveDlg As New Prinovan.ActiveDirectory.SelectAdContainerDialog

            moveDlg.Title = "Select the container that you would like to move the account(s) to:"
            moveDlg.Username = Searcher.ConnectAsUsername
            moveDlg.Password = Searcher.ConnectAsPassword
            moveDlg.DomainName = Searcher.DomainName

            'Now find the target container and get our new distinguished name
            If moveDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                WriteDebugEntry("Locating a domain controller in the " & Searcher.DomainName & " domain...")

                'Connect with the current credentials or with the specified credentials
                If Searcher.UseCurrentCredentials Then
                    SelectedAction.ParameterDirectoryEntry = New DirectoryEntry("LDAP://" & GetSingleDomainController(Searcher.DomainName) & "/" & moveDlg.SelectedContainerPath)
                Else
                    ' Alternate credentials are used both to locate the controller and to bind the
                    ' entry, with Secure authentication.
                    SelectedAction.ParameterDirectoryEntry = New DirectoryEntry("LDAP://" & GetSingleDomainController(Searcher.DomainName, Searcher.ConnectAsUsername, Searcher.ConnectAsPassword) & "/" & moveDlg.SelectedContainerPath, Searcher.ConnectAsUsername, Searcher.ConnectAsPassword, System.DirectoryServices.AuthenticationTypes.Secure)
                End If

                SelectedAction.Description = "Move to " & moveDlg.SelectedContainerPath
            Else
                If SingleAction Then WriteDebugEntry("Action cancelled at user's request")
                Return False
            End If
        ElseIf SelectedAction.Type = AccountAction.AccountActionType.AddToGroup OrElse SelectedAction.Type = AccountAction.AccountActionType.RemoveFromGroup Then
            Using GroupPrompt As New StringEntryForm
                GroupPrompt.Text = "Specify Group Name"
                GroupPrompt.MainImage.Image = My.Resources.group_48

                If SelectedAction.Type = AccountAction.AccountActionType.AddToGroup Then
                    GroupPrompt.DescriptionLbl.Text = "Specify the name of the group that the accounts should be added to"
                Else
                    GroupPrompt.DescriptionLbl.Text = "Specify the name of the group that the accounts should be removed from"
                End If

                GroupPrompt.PromptLbl.Text = "Group:"

                If GroupPrompt.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The group name is stored as typed; it is not checked against the directory
                    ' here.
                    SelectedAction.ParameterString = GroupPrompt.ParameterBox.Text

                    If SelectedAction.Type = AccountAction.AccountActionType.AddToGroup Then
                        SelectedAction.Description = "Add to group " & SelectedAction.ParameterString
                    Else
                        SelectedAction.Description = "Remove from group " & SelectedAction.ParameterString
                    End If
                Else
                    If SingleAction Then WriteDebugEntry("Action cancelled at user's request")
                    Return False
                End If
            End Using
        ElseIf SelectedAction.Type = AccountAction.AccountActionType.RemoveFromAllGroups Then
            'Give the user an alert via a pop up if setting is enabled
            If My.Settings.PrimaryGroup Then MessageBox.Show("The selected accounts will not be removed from their primary group as Active Directory requires that all accounts have a Primary Group ID defined." & (vbCrLf & vbCrLf) & "This warning can be disabled from the Tools->Preferences window.", "Primary Group Alert", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf SelectedAction.Type = AccountAction.AccountActionType.Expire Then
            ' Computer accounts are rejected before the date prompt appears.
            If Not UsersOrComputers Then
                MessageBox.Show("The expiry date can only be set for user accounts and not computer accounts", "Users Only", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                If SingleAction Then WriteDebugEntry("Action cancelled as computers cannot have expiry date set")
                Return False
            End If

            Using ExpiryDate As New DateEntryForm
                If ExpiryDate.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The stored value is midnight at the start of the day after the picked date.
                    ' Picking 10 March stores 11 March 00:00, and the description then shows 11
                    ' March.
                    SelectedAction.ParameterDate = ExpiryDate.ExpiryDatePicker.Value.Date.AddDays(1)
                    SelectedAction.Description = "Set expiry date to " & SelectedAction.ParameterDate.ToShortDateString
                Else
                    If SingleAction Then WriteDebugEntry("Action cancelled at user's request")
                    Return False
                End If
            End Using
        ElseIf SelectedAction.Type = AccountAction.AccountActionType.HideFromAddressBook Then
            If Not UsersOrComputers Then
                MessageBox.Show("Computers cannot be hidden from Exchange address lists", "Users Only", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                If SingleAction Then WriteDebugEntry("Action cancelled as computers cannot be hidden from exchange address lists")
                Return False
            End If
        ElseIf SelectedAction.Type = AccountAction.AccountActionType.DeleteHomeDrive Then
            If Not UsersOrComputers Then
                MessageBox.Show("This action cannot be performed on Computer accounts as they do not have a home drive", "Users Only", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                If SingleAction Then WriteDebugEntry("Action cancelled as computers do not have a home drive")
                Return False
            End If
            ' Only a Yes answer sets the flag; No or closing the box leaves it False.
            SelectedAction.ParameterBoolean = MessageBox.Show("When a user's home drive is successfully deleted, would you like to also remove the home drive path from their Active Directory account?", "Clear Home Drive From AD Account", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes
        End If

        ' Types with no branch above reach here with nothing set but the DomainContext.
        Return True
    End Function

    ''' <summary>
    ''' Writes one header line, then one line per ticked row, covering every column from index 2 on
    ''' whether or not it is visible, so a hidden PingCol is exported too. Headers are written
    ''' unquoted. Each value is quoted with inner quotes doubled, so He said "hi" becomes "He said
    ''' ""hi""", and an empty value becomes a quoted single space.
    ''' </summary>
    Private Sub ExportToCsv(ByVal FilePath As String)
        Try
            Using WriteCsv As New System.IO.StreamWriter(FilePath)

                'Write the grid column headers as the CSV file column headers
                For i As Integer = 2 To ResultsDGV.ColumnCount - 1
                    ' The last column ends the line with CRLF instead of a comma.
                    If i <> ResultsDGV.ColumnCount - 1 Then
                        WriteCsv.Write(ResultsDGV.Columns.Item(i).HeaderText & ",")
                    Else
                        WriteCsv.Write(ResultsDGV.Columns.Item(i).HeaderText & vbCrLf)
                    End If
                Next

                'Now loop through checking to see if the item is selected, and if so write it to file
                For i As Integer = 0 To ResultsDGV.RowCount - 1
                    If CBool(ResultsDGV.Rows.Item(i).Cells("SelectedCol").Value) Then
                        'Now write the item
                        For ritem As Integer = 2 To ResultsDGV.ColumnCount - 1
                            ' CStr formats DateTime cells with the current culture's settings, so
                            ' the exported dates follow the machine's regional format.
                            Dim thisVal As String = CStr(ResultsDGV.Rows.Item(i).Cells(ritem).Value)
                            If String.IsNullOrEmpty(thisVal) Then
                                thisVal = " "
                            End If

                            If ritem <> ResultsDGV.ColumnCount - 1 Then
                                WriteCsv.Write("""" & thisVal.Replace("""", """""") & """,")
                            Else
                                WriteCsv.Write("""" & thisVal.Replace("""", """""") & """" & vbCrLf)
                            End If
                        Next
                    End If
                Next

                'Flush the stream
                WriteCsv.Flush()
                WriteCsv.Close()
            End Using

            ' The success message appears only after the Using block has closed the file.
            MessageBox.Show("CSV file saved successfully", "Operation Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Error saving file: " & ex.Message, "Unable To Save File", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a target file and writes the ticked rows to it; both ExportAllBtn_Click and the
    ''' ExportCsv action come through here.
    ''' </summary>
    Private Sub Export()
        Using SaveCsv As New SaveFileDialog
            SaveCsv.FileName = "AdTidyExport.csv"
            SaveCsv.Filter = "CSV Files (*.csv)|*.csv"

            If SaveCsv.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ExportToCsv(SaveCsv.FileName)
            Else
                WriteDebugEntry("Action cancelled at user's request")
            End If
        End Using

        ' The ticks are cleared even when the dialog is cancelled.
        DeselectAll()
    End Sub

#End Region

End Class
