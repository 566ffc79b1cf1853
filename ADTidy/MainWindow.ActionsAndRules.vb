' Handles the main window's ribbon, context-menu and grid commands: account actions, action
' sequences, exports, update options and the automated-rules tab. Every account action goes
' through PerformActionSequence. It gathers the checked rows from the results grid, validates each
' action against the last result set's domain and account type, collects any parameters, and then
' opens a modal progress window. The rules tab loads rules from a server on a background thread.
' RefreshRulesAsync sets the panels to their loading state, BG_RefreshRules fetches and sorts the
' rules, and RefreshRulesFinished moves back to the UI thread to restore the panels and fill the
' shared _AutomatedRules collection. Grid clicks toggle each row item's Checked flag, which is the
' selection the action path reads.
Imports System.DirectoryServices.ActiveDirectory
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Prinovan.ActiveDirectory.DomainInfo
Imports Prinovan.ADTidy.Shared
Imports Prinovan.Updater
Imports Infragistics.Controls.Grids
Imports Infragistics.Documents.Report
Imports Infragistics.Documents.Report.Core
Imports Infragistics.Documents.Report.Section
Imports Infragistics.Documents.Report.Text
Imports Infragistics.Windows.Ribbon
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits XamRibbonWindow

#Region "Action Buttons"

    ''' <summary>
    ''' Runs a sequence of actions against the checked accounts. Nothing is executed here; execution
    ''' happens inside ActionProgressWindow once every action has passed validation and has its
    ''' parameter.
    ''' </summary>
    Private Sub PerformActionSequence(ByVal Sequence As ActionSequence)
        ' Selection comes from each item's Checked flag, not from the grid's highlighted rows.
        ' Rows whose Data is Nothing are skipped.
        Dim SelectedAccounts As New List(Of ReportResultItem)
        For Each RowData As Row In ResultsGrid.Rows
            If RowData.Data IsNot Nothing Then
                If DirectCast(RowData.Data, ReportResultItem).Checked Then
                    SelectedAccounts.Add(DirectCast(RowData.Data, ReportResultItem))
                End If
            End If
        Next

        If SelectedAccounts.Count = 0 Then
            MessageBox.Show("Please select at least one account from the results grid to perform this action " & _
                            "on by using the checkboxes in the Selected column or by right clicking on a row and " & _
                            "using the Select All menu item",
                            "No Accounts Selected", MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End If

        ' Domain, credentials and account type come from the _Last* fields, not from DomainCombo
        ' or _CurrentSettings, so the actions target the context of the displayed results.
        If String.IsNullOrEmpty(_LastDomain) Then
            MessageBox.Show("Internal error: No domain associated with current result set", _
                            "Internal Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End If

        ' Every action is checked before any work starts. A refusal or a cancelled prompt leaves
        ' the method without opening the progress window, so a sequence of, say, Disable then
        ' ExternalScript runs neither action.
        Try
            For Each Action As AccountAction In Sequence.Actions
                ' A sequence containing an ExternalScript action is refused as a whole, even if
                ' its other actions are allowed.
                If Action.Type = AccountAction.ActionType.ExternalScript Then
                    MessageBox.Show("The External Script action is only available in the Standard Edition of AD " & _
                                    "Tidy", "Feature Not Available", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
                ' The account-type test uses the type of the whole result set, not of each
                ' selected account. A Computer result set therefore rejects any UserOnly action
                ' outright.
                If Action.UserOnly AndAlso _LastAccountType = AdObjectType.Computer Then
                    MessageBox.Show("The action " & Action.DisplayText & " can only be performed on user " & _
                                    "accounts", "Invalid Account Selection", MessageBoxButton.OK, MessageBoxImage.Warning)
                    Exit Sub
                End If

                ' When PromptForValue is set, the user is asked for a value on every run.
                ' Otherwise the stored ActionParameter is used, and the prompt appears only when
                ' that value is Nothing, after a warning.
                If Action.RequiresParameter Then
                    If Action.PromptForValue Then
                        If Not (Core.ShowActionParameterEntryDialog(Action, _LastDomain, _LastUsername, _
                                                                    _LastPassword)) Then
                            ' Return here behaves like Exit Sub: cancelling the parameter dialog
                            ' for one action abandons the entire sequence.
                            Return
                        End If
                    Else
                        If Action.ActionParameter Is Nothing Then
                            MessageBox.Show("The action " & Action.DisplayText & " is set to use a hard coded " & _
                                            "value but no value was found so you will now be prompted to enter a " & _
                                            "value", "No Value Found", MessageBoxButton.OK, MessageBoxImage.Warning)
                            If Not (Core.ShowActionParameterEntryDialog(Action, _LastDomain, _LastUsername, _
                                                                        _LastPassword)) Then
                                Return
                            End If
                        End If
                    End If
                End If
            Next


            Dim Progress As New ActionProgressWindow
            Progress.Domain = _LastDomain
            Progress.Username = _LastUsername
            Progress.Password = _LastPassword
            Progress.AccountType = _LastAccountType
            Progress.TargetAccounts = SelectedAccounts
            ' The progress window receives a new ActionSequence object, but its Actions property
            ' refers to the same list as the caller's sequence, because List is a reference type.
            Progress.ActionsToPerform = New ActionSequence With {.Actions = Sequence.Actions, .Name = Sequence.Name}
            Progress.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Error performing selected action(s): " & ex.Message, "Error Performing Action", _
                            MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps a single action type in a one-element sequence, so each single-action button goes
    ''' through the same selection, validation and parameter path as a saved sequence.
    ''' </summary>
    Private Sub PerformAction(ByVal Type As AccountAction.ActionType)
        Dim Sequence As New ActionSequence
        Sequence.Actions.Add(New AccountAction(Type))
        PerformActionSequence(Sequence)
    End Sub


    ''' <summary>
    ''' Each of the following handlers maps one button to one ActionType. Handlers without a Handles
    ''' clause are attached elsewhere, for example in markup.
    ''' </summary>
    Private Sub DisableBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles DisableBtn.Click
        PerformAction(AccountAction.ActionType.Disable)
    End Sub

    Private Sub EnableActionBtn_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        PerformAction(AccountAction.ActionType.Enable)
    End Sub

    Private Sub DeleteActionBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles DeleteActionBtn.Click
        PerformAction(AccountAction.ActionType.Delete)
    End Sub

    Private Sub RemoveAllGroupsActionBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles RemoveAllGroupsActionBtn.Click
        PerformAction(AccountAction.ActionType.RemoveFromAllGroups)
    End Sub

    Private Sub MoveActionBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles MoveActionBtn.Click
        PerformAction(AccountAction.ActionType.Move)
    End Sub

    Private Sub ConnectionSettingsBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ConnectionSettingsBtn.Click
    End Sub

    Private Sub ServerOptionsBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ServerOptionsBtn.Click
        EditServerSettings()
    End Sub

    Private Sub RemoveFromSingleGroupActionBtn_Click(ByVal sender As System.Object, _
                                                     ByVal e As System.Windows.RoutedEventArgs)
        PerformAction(AccountAction.ActionType.RemoveFromGroup)
    End Sub

    Private Sub ClearLdapValueActionBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        PerformAction(AccountAction.ActionType.ClearLdapAttribute)
    End Sub

    Private Sub PasswordNeverExpireActionBtn_Click(ByVal sender As System.Object, _
                                                   ByVal e As System.Windows.RoutedEventArgs)
        PerformAction(AccountAction.ActionType.SetPasswordNeverExpire)
    End Sub

    Private Sub DeleteHomeFolderActionBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        PerformAction(AccountAction.ActionType.DeleteHomeDrive)
    End Sub

    Private Sub HideFromGalActionBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        PerformAction(AccountAction.ActionType.HideFromGal)
    End Sub

    Private Sub SetDescriptionActionBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles SetDescriptionActionBtn.Click
        PerformAction(AccountAction.ActionType.SetDescription)
    End Sub

    Private Sub SetRandomPasswordActionBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles SetRandomPasswordActionBtn.Click
        PerformAction(AccountAction.ActionType.SetRandomPassword)
    End Sub

    Private Sub SetExpiryDateActionBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles SetExpiryDateActionBtn.Click
        PerformAction(AccountAction.ActionType.SetExpiryDate)
    End Sub

    ''' <summary>
    ''' The selection and domain checks in PerformActionSequence run first. This action type then
    ''' always ends in its not-available message.
    ''' </summary>
    Private Sub ExternalScriptActionBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ExternalScriptActionBtn.Click
        PerformAction(AccountAction.ActionType.ExternalScript)
    End Sub

    Private Sub AddToGroupActionBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles AddToGroupActionBtn.Click
        PerformAction(AccountAction.ActionType.AddToGroup)
    End Sub

    ''' <summary>
    ''' The dialog is seeded with DomainCombo.Text and _CurrentSettings credentials. If the sequence
    ''' is then run, it executes against the _Last* domain of the current results, which can differ.
    ''' </summary>
    Private Sub NewSequenceBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles NewSequenceBtn.Click
        Dim ConfigDialog As New ConfigureActionSequenceDialog
        ConfigDialog.Domain = DomainCombo.Text
        ConfigDialog.Username = _CurrentSettings.Username
        ConfigDialog.Password = _CurrentSettings.Password

        ' ShowDialog returns a nullable Boolean, and only True continues. The new sequence is
        ' added to Core.ActionSequences before the user is asked whether to run it, so declining
        ' still keeps it.
        If ConfigDialog.ShowDialog Then
            Core.ActionSequences.Add(ConfigDialog.Sequence)
            If MessageBox.Show("Would you like to perform the new action sequence on the selected accounts now?", _
                               "Perform New Action Sequence", MessageBoxButton.YesNo, _
                               MessageBoxImage.Question) = MessageBoxResult.Yes Then
                PerformActionSequence(ConfigDialog.Sequence)
            End If
        End If
    End Sub

#End Region

#Region "Global Ribbon Items"

    Private Sub AppMenuOptionsBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ShowOptions(OptionsWindow.TabSelection.General)
    End Sub

    Private Sub ManageLdapBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ManageLdapBtn.Click
        ' Only reports that the feature is unavailable; nothing is changed.
        MessageBox.Show("Additional LDAP attributes can only be added in the Standard Edition of AD Tidy", _
                        "Feature Not Available", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Private Sub ManageActionSequencesBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ManageActionSequencesBtn.Click
        Dim ManagerDialog As New ManageSequencesWindow
        ManagerDialog.Domain = DomainCombo.Text
        ManagerDialog.Username = _CurrentSettings.Username
        ManagerDialog.Password = _CurrentSettings.Password
        ManagerDialog.ShowDialog()
    End Sub

    Private Sub ExportCsvBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ExportCsvBtn.Click
        ExportResults(ResultsExporter.ExportFormat.Csv)
    End Sub

    Private Sub ExportExcelBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ExportExcelBtn.Click
        ExportResults(ResultsExporter.ExportFormat.Excel)
    End Sub

    Private Sub ReversalSettingsBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ReversalSettingsBtn.Click
        MessageBox.Show("Actions can only be reversed in the Standard Edition of AD Tidy", _
                        "Feature Not Available", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    ''' <summary>
    ''' Enables the four context-menu items only when at least one row is highlighted. A
    ''' SelectedRows of Nothing is treated the same as an empty selection.
    ''' </summary>
    Private Sub ResultsGrid_ContextMenuOpening(ByVal sender As Object, ByVal e As ContextMenuEventArgs)
        If ResultsGrid.SelectionSettings.SelectedRows Is Nothing OrElse _
        ResultsGrid.SelectionSettings.SelectedRows.Count = 0 Then
            ActionsRightClickMenu.IsEnabled = False
            ActionSequencesRightClickMenu.IsEnabled = False
            CopyCellRightClickItem.IsEnabled = False
            CopyRowRightClickItem.IsEnabled = False
        Else
            ActionsRightClickMenu.IsEnabled = True
            ActionSequencesRightClickMenu.IsEnabled = True
            CopyCellRightClickItem.IsEnabled = True
            CopyRowRightClickItem.IsEnabled = True
        End If
    End Sub

    Private Sub ReverseActionsBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ReverseActionsBtn.Click
        ' Shows the dialog unconditionally; the grid selection is not consulted.
        Dim ReverseDialog As New CannotBeReversedDialog
        ReverseDialog.ShowDialog()
    End Sub

    Private Sub ExitBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

#End Region

#Region "Template Ribbon Items"

    Private Sub LoadSettingsAppMenuBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        LoadReportSettings()
    End Sub

    Private Sub ExportSettingsAppMenuBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ExportCurrentSettings()
    End Sub

    ''' <summary>
    ''' Edits the last-logon filter.
    ''' </summary>
    Private Sub LastLogonFilterBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles LastLogonFilterBtn.Click
        Dim FilterDialog As New LastLogonFilterDialog

        ' The dialog is pre-filled only when the current filter is unsaved. A saved filter leaves
        ' the dialog at whatever state its own constructor sets.
        If _CurrentSettings.Filter.Unsaved Then
            FilterDialog.ConfiguredFilter = _CurrentSettings.Filter
        End If

        ' On confirmation, _TemporaryFilter and _CurrentSettings.Filter both end up referring to
        ' the same filter object. On cancel, neither is changed.
        If FilterDialog.ShowDialog Then
            _TemporaryFilter = FilterDialog.ConfiguredFilter
            _CurrentSettings.Filter = _TemporaryFilter
        End If
    End Sub

#End Region

#Region "About Ribbon Tab Items"

    Private Sub AboutBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles AboutBtn.Click
        Dim AboutDialog As New AboutWindow

        'Show AboutDialog modally
        AboutDialog.ShowDialog()
    End Sub

#Region "Check For Updates Option"

    ''' <summary>
    ''' The _ApplyingOptionsChange guard keeps programmatic changes to the checkbox from being
    ''' written back. User clicks update both the SettingsEditor value and the Core runtime flag, so
    ''' they stay in step.
    ''' </summary>
    Private Sub CheckForUpdatesOnLaunchChk_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles CheckForUpdatesOnLaunchChk.Checked
        Try
            If _ApplyingOptionsChange = False Then
                SettingsEditor.CheckForUpdates = True
                Core.CheckUpdatesOnLaunch = True
            End If
        Catch ex As Exception
            MessageBox.Show("Error saving check for updates setting: " & ex.Message, _
                            "Error Saving Setting", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the Checked handler. Any exception from writing the setting is shown to the user,
    ''' and the checkbox stays in its new state.
    ''' </summary>
    Private Sub CheckForUpdatesOnLaunchChk_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles CheckForUpdatesOnLaunchChk.Unchecked
        Try
            If _ApplyingOptionsChange = False Then
                SettingsEditor.CheckForUpdates = False
                Core.CheckUpdatesOnLaunch = False
            End If
        Catch ex As Exception
            MessageBox.Show("Error saving check for updates setting: " & ex.Message, _
                            "Error Saving Setting", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Opens the default mail handler with the running version in the subject. If no handler can be
    ''' started, the user is told to send feedback manually.
    ''' </summary>
    Private Sub FeedbackBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles FeedbackBtn.Click
        Try
            Process.Start("mailto:support@vendor.example?Subject=AD Tidy Free Edition Feedback " & _
                          "(Version: " & My.Application.Info.Version.ToString & ")")
        Catch ex As Exception
            MessageBox.Show("Unable to create email message, please manually send your feedback" & _
                            " support@vendor.example", "Error Creating Email", MessageBoxButton.OK, _
                            MessageBoxImage.Exclamation)
        End Try
    End Sub

#End Region

#Region "Automated Rules Tab"

    Private Sub ConnectionSettingsRibbonBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ConnectionSettingsRibbonBtn.Click
    End Sub

    ''' <summary>
    ''' Starts a rules refresh. _AutomatedRules is cleared up front, so stale rules disappear even
    ''' when the fetch later fails.
    ''' </summary>
    Private Sub RefreshRulesAsync()
        _ServerConnectionAttempted = True

        _AutomatedRules.Clear()

        ' With no server name configured, only the no-server panel is shown and no thread is
        ' started.
        If String.IsNullOrWhiteSpace(Core.ServerName) Then
            NoServerPanel.Visibility = System.Windows.Visibility.Visible
            RulesPanel.Visibility = System.Windows.Visibility.Collapsed
            LoadingRulesPanel.Visibility = System.Windows.Visibility.Collapsed
        Else
            NoServerPanel.Visibility = System.Windows.Visibility.Collapsed
            RulesPanel.Visibility = System.Windows.Visibility.Collapsed
            LoadingRulesPanel.Visibility = System.Windows.Visibility.Visible
            ' The refresh button is disabled while a fetch runs, which prevents overlapping
            ' fetches. RefreshRulesFinished re-enables it.
            RefreshRulesBtn.IsEnabled = False
            Dim GetRulesThread As New Thread(AddressOf BG_RefreshRules)
            ' A background thread does not keep the process alive, so closing the window does not
            ' wait for a slow server.
            GetRulesThread.IsBackground = True
            GetRulesThread.Name = "REFRESH_RULES_THREAD"
            GetRulesThread.Start()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and touches no controls. Results travel to the UI only through
    ''' RefreshRulesFinished.
    ''' </summary>
    Private Sub BG_RefreshRules()
        Dim NewRules As List(Of AutomatedRule) = Nothing
        Dim ErrorMessage As String = String.Empty

        Try
            Using Client As New ADTidyServerClient(Core.ServerName, Core.ServerPortNumber)
                ' The compatibility check runs before GetRules. If it throws, no rules are
                ' requested and its message is reported instead.
                Core.ValidateClientServerCompatibility(Client)

                NewRules = Client.GetRules()
                ' Sorting uses the default comparer for AutomatedRule. If GetRules succeeds but
                ' Sort throws, NewRules is non-Nothing and unsorted while ErrorMessage is also
                ' set, so the user sees the error and the unsorted rules.
                NewRules.Sort()
            End Using
        Catch ex As Exception
            ErrorMessage = ex.Message
            Log.WriteDebugEntry("Error getting rules from server: " & ex.Message)
        Finally
            ' Finally guarantees a completion call on both success and failure. On failure
            ' NewRules stays Nothing and ErrorMessage carries the exception text.
            RefreshRulesFinished(NewRules, ErrorMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Completes a rules refresh on the UI thread.
    ''' </summary>
    Private Sub RefreshRulesFinished(ByVal Rules As List(Of AutomatedRule), ByVal ErrorMessage As String)
        ' When called from the worker, CheckAccess is False. Dispatcher.Invoke then calls this
        ' method again on the UI thread and blocks the worker until that call finishes.
        If Me.Dispatcher.CheckAccess Then
            ' If the window is no longer loaded, nothing is updated, and the panels and button are
            ' left as they were.
            If Me.IsLoaded Then
                LoadingRulesPanel.Visibility = System.Windows.Visibility.Collapsed
                RulesPanel.Visibility = System.Windows.Visibility.Visible
                RefreshRulesBtn.IsEnabled = True

                ' The error is shown before any rules are added, so a partial result (see the Sort
                ' case in BG_RefreshRules) appears only after the message is dismissed.
                If Not (String.IsNullOrWhiteSpace(ErrorMessage)) Then
                    'An error was experienced refreshing the rules
                    MessageBox.Show("Error refreshing automated rules: " & ErrorMessage, _
                                    "Error Loading Rules", MessageBoxButton.OK, MessageBoxImage.Error)
                End If

                If Rules IsNot Nothing Then
                    'Assign the rules returned to the rules list
                    For Each Action As AutomatedRule In Rules
                        _AutomatedRules.Add(Action)
                    Next
                End If
            End If
        Else
            'Invoke the method in the UI thread to avoid cross thread violations
            Me.Dispatcher.Invoke(New Action(Of List(Of AutomatedRule), String)(AddressOf RefreshRulesFinished), _
                                 Rules, ErrorMessage)
        End If
    End Sub

    ''' <summary>
    ''' Triggers one automatic refresh on the first visit to tab index 1 when a server name is set.
    ''' Later visits do not refetch; the refresh button always does. SelectionChanged is a bubbling
    ''' routed event, so selection changes in nested selectors also reach this handler. The
    ''' SelectedIndex check keeps them from having any effect beyond reading the tab index.
    ''' </summary>
    Private Sub MainTabControl_SelectionChanged_1(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If Not (_ServerConnectionAttempted) Then
            If MainTabControl.SelectedIndex = 1 AndAlso Not (String.IsNullOrWhiteSpace(Core.ServerName)) Then
                'Try connect to the server to update the rules and server status
                _ServerConnectionAttempted = True
                RefreshRulesAsync()
            End If
        End If
    End Sub

    Private Sub RefreshRulesBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles RefreshRulesBtn.Click
        RefreshRulesAsync()
    End Sub

    Private Sub ConfigureServerBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ConfigureServerBtn.Click
        EditServerSettings()
    End Sub

    Private Sub EditServerSettings()
    End Sub

    Private Sub NewRuleBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles NewRuleBtn.Click
    End Sub

    Private Sub RulesListBox_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        EditSelectedRule()
    End Sub

    ''' <summary>
    ''' Selection changes raised before the window has loaded are ignored. Edit and Delete are
    ''' enabled exactly when a rule is selected.
    ''' </summary>
    Private Sub RulesListBox_SelectionChanged(ByVal sender As System.Object, _
                                              ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If Me.IsLoaded Then
            EditRuleBtn.IsEnabled = RulesListBox.SelectedItem IsNot Nothing
            DeleteRuleBtn.IsEnabled = RulesListBox.SelectedItem IsNot Nothing
        End If
    End Sub

    Private Sub EditRuleBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles EditRuleBtn.Click
        EditSelectedRule()
    End Sub

    Private Sub EditSelectedRule()
    End Sub

    Private Sub DeleteRuleBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles DeleteRuleBtn.Click
    End Sub

    Private Sub CreateCmdLineBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles CreateCmdLineBtn.Click
    End Sub

    Private Sub ServerStatusBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles ServerStatusBtn.Click
    End Sub

#End Region


    Private Sub EditCmdLineBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
        Handles EditCmdLineBtn.Click
    End Sub

    Private Sub CreateSmtpFileBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
        Handles CreateSmtpFileBtn.Click
    End Sub

    Private Sub EditSmtpFileBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
        Handles EditSmtpFileBtn.Click
    End Sub

    ''' <summary>
    ''' Shows the stored update error text. Answering Yes opens the proxy settings dialog; because
    ''' this handler already runs on the UI thread, Dispatcher.Invoke calls it synchronously.
    ''' </summary>
    Private Sub UpdateDetailsLnk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If MessageBox.Show("Error checking for updates: " & _LastUpdateDetails & (vbCrLf & _
                           vbCrLf & "Would you like to configure proxy settings?"), _
                           "Error Checking For Updates", MessageBoxButton.YesNo, _
                           MessageBoxImage.Error) = MessageBoxResult.Yes Then
            Dispatcher.Invoke(New Action(AddressOf UpdateManager.ShowProxySettingsDialog))
        End If
    End Sub

    Private Sub CloseUpdatesPanelBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
        Handles CloseUpdatesPanelBtn.Click
        ' Looks up the storyboard by resource key. FindResource throws if the key is missing, and
        ' DirectCast throws if the resource is not a Storyboard.
        DirectCast(FindResource("InstantHideUpdatesPanelSB"), Animation.Storyboard).Begin()
    End Sub

    ''' <summary>
    ''' A double-click on any cell toggles that row's Checked flag. A row whose Data is Nothing is
    ''' left alone.
    ''' </summary>
    Private Sub ResultsGrid_CellDoubleClicked(ByVal sender As Object, ByVal e As CellClickedEventArgs)
        Try
            If e.Cell IsNot Nothing AndAlso e.Cell.Row IsNot Nothing AndAlso e.Cell.Row.Data IsNot Nothing Then
                DirectCast(e.Cell.Row.Data, ReportResultItem).Checked = _
                    Not (DirectCast(e.Cell.Row.Data, ReportResultItem).Checked)
            End If
        Catch ex As Exception
            MessageBox.Show("Error selecting row: " & ex.Message, "Error Selecting Row", MessageBoxButton.OK, _
                            MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' A single click toggles Checked only in the column keyed "Checked". Clicks elsewhere only
    ''' highlight the row.
    ''' </summary>
    Private Sub ResultsGrid_CellClicked(ByVal sender As Object, ByVal e As CellClickedEventArgs)
        Try
            If e.Cell IsNot Nothing AndAlso e.Cell.Column IsNot Nothing AndAlso _
            e.Cell.Column.Key = "Checked" Then
                DirectCast(e.Cell.Row.Data, ReportResultItem).Checked = Not DirectCast(e.Cell.Row.Data, _
                                                                                       ReportResultItem).Checked
            End If
        Catch ex As Exception
            MessageBox.Show("Error marking row as selected: " & ex.Message, "Error Selecting Row", _
                            MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub ExportChartsRibbonBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
        Handles ExportChartsRibbonBtn.Click
        ExportCharts()
    End Sub

    ''' <summary>
    ''' Opens the product information page in the default browser. If the launch fails, the address
    ''' is shown so the user can open it manually.
    ''' </summary>
    Private Sub PurchaseBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
        Handles PurchaseBtn.Click
        Try
            System.Diagnostics.Process.Start("http://www.vendor.example/Software/ADTidy/Info.html")
        Catch ex As Exception
            MessageBox.Show("Error launching browser, please manually navigate to: " & _
                            "http://www.vendor.example/Software/ADTidy/Info.html", "Fail", MessageBoxButton.OK, _
                            MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the highlight into the Checked flag, so right-click selections become the set
    ''' PerformActionSequence acts on. It only ever sets True: rows that are already checked but not
    ''' highlighted stay checked.
    ''' </summary>
    Private Sub SelectHighlightedRightClickItem_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If ResultsGrid.SelectionSettings IsNot Nothing AndAlso ResultsGrid.SelectionSettings.SelectedRows IsNot Nothing Then
            For Each RowItem As Row In ResultsGrid.SelectionSettings.SelectedRows
                If RowItem.Data IsNot Nothing Then
                    DirectCast(RowItem.Data, ReportResultItem).Checked = True
                End If
            Next
        End If
    End Sub

End Class
