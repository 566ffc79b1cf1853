' Handles the main window's ribbon, menu and grid events for setting up and running account
' reports. Action sequences are read from XML files on a background thread, and the results are
' passed back to the UI thread, where a sorted view is bound to two menus. Domain names, usernames
' and container paths are remembered between sessions through SettingsEditor, and container paths
' are kept per lowercased domain in RememberedContainersByDomain. Filter dialogs share
' _TemporaryFilter so that a deleted or empty choice falls back to the earlier filter.
' Credentials, the filter and other choices live in _CurrentSettings.
Imports Prinovan.ActiveDirectory
Imports Prinovan.ActiveDirectory.Dialogs
Imports Prinovan.ADTidy.Shared
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media.Animation
Imports Infragistics.Controls.Grids
Imports Infragistics.Windows.Ribbon
Imports Infragistics.Documents.Report
Imports System.Threading

Partial Public Class MainWindow
    Inherits XamRibbonWindow

#Region " Action Sequences "

    ''' <summary>
    ''' Reload the action sequences list
    ''' </summary>
    Private Sub RefreshAvailableActionSequences()
        ' The list is emptied on the UI thread first, so the background load fills it only from
        ' what is in the folder now.
        ActionSequences.Clear()

        Dim SeqThread As New Thread(New ThreadStart(AddressOf LoadSequences))
        ' A background thread does not keep the process alive, so closing the window is not held
        ' up by a slow folder read.
        SeqThread.IsBackground = True
        SeqThread.Name = "LOAD_SEQUENCES_THREAD"
        SeqThread.Start()
    End Sub

    ''' <summary>
    ''' Loads every *.xml file in ActionSequenceFileFolder into ActionSequences. A file that fails
    ''' to load adds one line to Errors, and the loop goes on to the next file. For example, two bad
    ''' files out of five give three sequences and two error lines. A blank or missing folder adds
    ''' nothing and reports no error, because Errors stays empty.
    ''' </summary>
    Private Sub LoadSequences()
        Dim Errors As String = String.Empty

        Try
            Dim NewSeq As ActionSequence

            If Not String.IsNullOrWhiteSpace(ActionSequenceFileFolder) Then
                If IO.Directory.Exists(ActionSequenceFileFolder) Then
                    For Each FilePath As String In IO.Directory.GetFiles(ActionSequenceFileFolder, "*.xml")
                        Try
                            NewSeq = ActionSequence.LoadFromFile(FilePath)
                            ' The path is stored on the loaded sequence so that each entry records
                            ' which file it came from.
                            NewSeq.FilePath = FilePath
                            ActionSequences.Add(NewSeq)
                        Catch ex As Exception
                            Errors &= "Error loading file " & FilePath & " : " & ex.Message.Trim & vbNewLine
                        End Try
                    Next
                End If
            End If
        Catch ex As Exception
            ' This catch handles failures that happen outside the per-file loop, such as reading
            ' the folder listing, so no file name is added to the message.
            Errors &= ex.Message.Trim
        Finally
            ' This runs in Finally, so the menus are rebound and errors are reported whether the
            ' load succeeded, failed or found nothing.
            LoadSequencesFinished(Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the UI with new data after loading the action sequences is complete
    ''' </summary>
    Private Sub LoadSequencesFinished(ByVal ErrorMessage As String)
        ' When called from the loader thread, this method calls itself again through
        ' Dispatcher.Invoke, which blocks the loader until the UI thread has run it. If the window
        ' is not loaded, the menus are not bound and any error text is dropped.
        If Dispatcher.CheckAccess() Then
            If IsLoaded Then
                Dim SwView As ComponentModel.ICollectionView = CollectionViewSource.GetDefaultView(ActionSequences)
                ' The default view belongs to the collection and outlives each refresh, so the
                ' Name sort is added only once; without this check, each refresh would stack
                ' another identical sort.
                If SwView.SortDescriptions.Count = 0 Then
                    SwView.SortDescriptions.Add(New ComponentModel.SortDescription("Name", ComponentModel.ListSortDirection.Ascending))
                End If
                ' The ribbon button and the right-click menu share one view, so they always show
                ' the same sorted list.
                SequencesBtn.ItemsSource = SwView

                ActionSequencesRightClickMenu.ItemsSource = SwView

                If Not String.IsNullOrWhiteSpace(ErrorMessage) Then
                    MessageBox.Show("Error loading action sequences: " & ErrorMessage, "Error Loading Sequences", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End If
        Else
            Dispatcher.Invoke(New Action(Of String)(AddressOf LoadSequencesFinished), ErrorMessage)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The clicked menu element's DataContext must be an AccountAction; its Type is passed to
    ''' PerformAction. A DataContext of any other type throws an InvalidCastException, which the
    ''' Catch shows in a message box.
    ''' </summary>
    Private Sub ActionRightClickMenuItem_Click(ByVal Sender As Object, ByVal e As RoutedEventArgs)
        Try
            If Sender IsNot Nothing Then
                Dim ClickedControl = DirectCast(Sender, FrameworkElement)
                If ClickedControl.DataContext IsNot Nothing Then
                    Dim AccountAction = DirectCast(ClickedControl.DataContext, AccountAction)
                    PerformAction(AccountAction.Type)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Error starting action sequence: " & ex.Message, "Error Starting Sequence", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Works like the account action handler, but the DataContext must be an ActionSequence, which
    ''' is passed whole to PerformActionSequence.
    ''' </summary>
    Private Sub ActionSequenceRightClickMenuItem_Click(ByVal Sender As Object, ByVal e As RoutedEventArgs)
        Try
            If Sender IsNot Nothing Then
                Dim ClickedControl = DirectCast(Sender, FrameworkElement)
                If ClickedControl.DataContext IsNot Nothing Then
                    PerformActionSequence(DirectCast(ClickedControl.DataContext, ActionSequence))
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Error starting action sequence: " & ex.Message, "Error Starting Sequence", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Each contextual ribbon tab is visible only while its matching main tab is selected, and the
    ''' ribbon switches to it. Any other main tab sends the ribbon back to the Home tab.
    ''' </summary>
    Private Sub MainTabControl_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles MainTabControl.SelectionChanged
        AutoRulesRibbonTabContext.IsVisible = AutomatedTab.IsSelected
        CmdLineRibbonTabContext.IsVisible = CommandLineTab.IsSelected

        If AutomatedTab.IsSelected Then
            MainRibbonMenu.SelectedTab = AutoRulesRibbonTab
        ElseIf CommandLineTab.IsSelected Then
            MainRibbonMenu.SelectedTab = CmdLineRibbonTab
        Else
            MainRibbonMenu.SelectedTab = HomeRibbonTab
        End If
    End Sub

    ''' <summary>
    ''' CType is applied to the sender's DataContext, so a non-ActionSequence context throws and is
    ''' shown in the error box; there is no DataContext check before the call here.
    ''' </summary>
    Private Sub ActionSequenceMenuItem_Clicked(ByVal sender As Object, ByVal Args As System.Windows.RoutedEventArgs)
        Try
            If sender IsNot Nothing Then
                Dim Sw As ActionSequence = CType(DirectCast(sender, FrameworkElement).DataContext, ActionSequence)
                PerformActionSequence(Sw)
            End If
        Catch ex As Exception
            MessageBox.Show("Error starting action sequence: " & ex.Message, "Error Starting Sequence", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' The IsLoaded guard stops the slide storyboard and the expander changes from running while
    ''' the window is still being built. The storyboard is looked up by key in the window's
    ''' resources.
    ''' </summary>
    Private Sub ShowChartsBtn_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ShowChartsRibbonBtn.Checked
        If IsLoaded Then
            CType(FindResource("SlideChartsInSB"), Storyboard).Begin()
            ChartVisibilityChanged()
        End If
    End Sub

    ''' <summary>
    ''' The same as the Checked handler, but it plays the slide-out storyboard;
    ''' ChartVisibilityChanged then collapses every chart expander.
    ''' </summary>
    Private Sub ShowChartsBtn_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ShowChartsRibbonBtn.Unchecked
        If IsLoaded Then
            CType(FindResource("SlideChartsOutSB"), Storyboard).Begin()
            ChartVisibilityChanged()
        End If
    End Sub

    ''' <summary>
    ''' Clears the placeholder text while the empty box has focus; DomainCombo_LostFocus puts it
    ''' back if the box is left empty.
    ''' </summary>
    Private Sub DomainCombo_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If IsLoaded Then
            If String.IsNullOrWhiteSpace(DomainCombo.Text) Then
                DomainCombo.NullText = String.Empty
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each recent item's Tag holds a settings file path, which is converted with CStr and loaded.
    ''' Items with no Tag are ignored.
    ''' </summary>
    Private Sub RecentItem_Clicked(sender As Object, e As RoutedEventArgs)
        Try
            If sender IsNot Nothing Then
                Dim ClickedTool As ButtonTool = DirectCast(sender, ButtonTool)
                If ClickedTool.Tag IsNot Nothing Then
                    LoadReportSettings(CStr(ClickedTool.Tag))
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Error getting file path from recent item: " & ex.Message, "Recent Item Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#Region " Credentials "

    ''' <summary>
    ''' Saves any new or entered values out to file
    ''' </summary>
    Private Sub UpdateRememberedItems()
        ' Each of the four saves is in its own Try, so a failure in one is only written to the
        ' debug log and does not stop the others. Domains are stored lowercased, so "Corp.Local"
        ' and "corp.local" count as one remembered entry.
        Try
            'Remember the domain name if it is entered
            If Not String.IsNullOrWhiteSpace(DomainCombo.Text) Then
                If Not RememberedDomains.Contains(DomainCombo.Text.ToLower) Then
                    RememberedDomains.Add(DomainCombo.Text.ToLower)
                    ' ToList passes a new list built from RememberedDomains to the settings.
                    SettingsEditor.RememberedDomains = RememberedDomains.ToList
                End If
            End If
        Catch ex As Exception
            Log.WriteDebugEntry("Error saving domains: " & ex.Message)
        End Try

        Try
            'Remember the username if one has been entered
            If Not String.IsNullOrWhiteSpace(_CurrentSettings.Username) Then
                ' Usernames are compared and stored lowercased, in the same way as domains.
                If Not RememberedUsernames.Contains(_CurrentSettings.Username.ToLower) Then
                    RememberedUsernames.Add(_CurrentSettings.Username.ToLower)
                    SettingsEditor.RememberedUsernames = RememberedUsernames
                End If
            End If

        Catch ex As Exception
            Log.WriteDebugEntry("Error saving usernames: " & ex.Message)
        End Try

        Try
            'If the specific OU radio is selected then add the OU entered into memory if it doesn't exist. We don't add the naming
            'context container structures here, only OUs that have been manually entered.
            If SpecificOuRadio.IsChecked.GetValueOrDefault Then
                ' The check ignores case, so "OU=Staff" is not added again when "ou=staff" is
                ' already in the list.
                If Not _ContainerList.Contains(ContainerPathCombo.Text, StringComparer.CurrentCultureIgnoreCase) Then
                    _ContainerList.Add(ContainerPathCombo.Text)
                End If

                'Add the full list of containers to be saved
                AddContainerToRememberedList(DomainCombo.Text.ToLower, ContainerPathCombo.Text)
                ' The container is remembered under the lowercased domain. NewDomainSelected looks
                ' up containers with the same lowercased key.
                SaveContainers()
            End If
        Catch ex As Exception
            Log.WriteDebugEntry("Error saving container path: " & ex.Message)
        End Try

        Try
            'Update the app settings with the last domain settings used
            SettingsEditor.LastDomainName = DomainCombo.Text
            SettingsEditor.LastDomainNameAltCredentials = _CurrentSettings.Username
        Catch ex As Exception
            Log.WriteDebugEntry("Error saving last domain name used: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the filter folder if it does not exist; CreateDirectory also creates any missing
    ''' parent folders. A failure is shown only once the window is loaded, and is ignored silently
    ''' before that.
    ''' </summary>
    Private Sub CheckFilterLocation()
        Try
            If Not IO.Directory.Exists(FilterFilesLocation) Then
                IO.Directory.CreateDirectory(FilterFilesLocation)
            End If
        Catch ex As Exception
            If IsLoaded Then
                MessageBox.Show("Error checking/creating specified filters directory (" & FilterFilesLocation & ") : " & ex.Message, "Error Confirming Filter Location", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The dialog is filled in with the current domain and credentials. The credentials are
    ''' replaced only when it returns True; Cancel, or a Nothing result through GetValueOrDefault,
    ''' leaves them as they were.
    ''' </summary>
    Private Sub SpecifyCredentials()
        Dim Dlg As New EnterCredentialsDialog
        Dlg.Domain = DomainCombo.Text
        Dlg.Username = _CurrentSettings.Username
        Dlg.Password = _CurrentSettings.Password

        If Dlg.ShowDialog.GetValueOrDefault Then
            _CurrentSettings.Username = Dlg.Username
            _CurrentSettings.Password = Dlg.Password
        End If
    End Sub

    ''' <summary>
    ''' A non-blank domain reloads the container list for that domain each time the box loses focus.
    ''' </summary>
    Private Sub DomainCombo_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If IsLoaded Then
            If String.IsNullOrWhiteSpace(DomainCombo.Text) Then
                DomainCombo.NullText = "Enter domain name"
            Else
                NewDomainSelected()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is called when the domain name combo selection is changed. The name of the selected base container is
    ''' kept and the containers list reloaded with containers saved against the selected domain.
    ''' </summary>
    Private Sub NewDomainSelected()
        'If a new domain has been selected then cache the remembered list of containers for the new domain
        Dim WorkingContainer As String = ContainerPathCombo.Text

        'Clear the list of base containers as this will be reloaded from cache
        'It's then set to the previously selected base container
        _ContainerList.Clear()

        'Load the containers list for the new domain from memory
        If RememberedContainersByDomain.ContainsKey(DomainCombo.Text.ToLower) Then
            ' Keys are lowercased domain names, matching the key that UpdateRememberedItems passes
            ' to AddContainerToRememberedList.
            Dim NewContainers As List(Of String) = RememberedContainersByDomain.Item(DomainCombo.Text.ToLower)

            If NewContainers IsNot Nothing Then
                ' This sorts the stored list itself, so the dictionary entry also stays in sorted
                ' order.
                NewContainers.Sort()

                For Each ContainerPath As String In NewContainers
                    _ContainerList.Add(ContainerPath)
                Next
            End If
        End If

        'Set the selected container to the previous selection
        ContainerPathCombo.Text = WorkingContainer
    End Sub

    Private Sub AltCredentialsBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles AltCredentialsBtn.Click
        SpecifyCredentials()
    End Sub

    ''' <summary>
    ''' Clears the remembered usernames and also the username and password used by the current
    ''' session.
    ''' </summary>
    Private Sub ForgetCredentialsBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ForgetCredentialsBtn.Click
        RememberedUsernames.Clear()
        SettingsEditor.RememberedUsernames = RememberedUsernames
        _CurrentSettings.Username = Nothing
        _CurrentSettings.Password = Nothing
        MessageBox.Show("Remembered usernames have been removed", "Credentials Cleared", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    ''' <summary>
    ''' The domain check uses IsNullOrEmpty. On OK, the last-logon calculation method and the chosen
    ''' domain controllers are both replaced from the dialog.
    ''' </summary>
    Private Sub LastLogonBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LastLogonBtn.Click
        If String.IsNullOrEmpty(DomainCombo.Text) Then
            MessageBox.Show("Please select a domain from the domain list first", "No Domain Selected", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If

        Dim Dlg As New SelectLastLogonSettingsDialog
        Dlg.Username = _CurrentSettings.Username
        Dlg.Password = _CurrentSettings.Password
        Dlg.Domain = DomainCombo.Text
        Dlg.SelectedDomainControllers = _CurrentSettings.SelectedDomainControllers
        Dlg.SelectedLastLogonCalculationMethod = _CurrentSettings.LastLogonCalculation

        If Dlg.ShowDialog.GetValueOrDefault Then
            _CurrentSettings.LastLogonCalculation = Dlg.SelectedLastLogonCalculationMethod
            _CurrentSettings.SelectedDomainControllers = Dlg.SelectedDomainControllers
        End If
    End Sub

    ''' <summary>
    ''' Clears every domain's remembered containers and saves the empty set. _ContainerList keeps
    ''' its current entries until the next domain change reloads it from the now-empty dictionary.
    ''' </summary>
    Private Sub ForgetContainersBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ForgetContainersBtn.Click
        Try
            RememberedContainersByDomain.Clear()
            SaveContainers()
            MessageBox.Show("Remembered container/OU paths have been removed", "Containers Cleared", MessageBoxButton.OK, MessageBoxImage.Information)
        Catch ex As Exception
            MessageBox.Show("Error saving containers: " & ex.Message, "Error Saving Remembered Containers", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

#End Region

#Region " Filters "

    ''' <summary>
    ''' The current filter and credentials are passed to the dialog; the edited filter replaces the
    ''' current one only when the dialog returns True.
    ''' </summary>
    Private Sub EditFilterBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles EditFilterBtn.Click
        Dim Dlg As New ConfigureFilterDialog
        Dlg.ConfiguredFilter = _CurrentSettings.Filter
        Dlg.Domain = DomainCombo.Text
        Dlg.Username = _CurrentSettings.Username
        Dlg.Password = _CurrentSettings.Password

        If Dlg.ShowDialog.GetValueOrDefault Then
            _CurrentSettings.Filter = Dlg.ConfiguredFilter
        End If
    End Sub

    ''' <summary>
    ''' _TemporaryFilter is refreshed only when the current filter is unsaved. If it is saved,
    ''' _TemporaryFilter keeps whatever value an earlier call stored. An OK with no selection, or
    ''' deleting the filter in use, reverts to that value. For example, with unsaved filter A in
    ''' use, opening the dialog and deleting A sets the current filter back to the copy of A.
    ''' </summary>
    Private Sub SelectFilterBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SelectFilterBtn.Click
        'Displays the filter selection dialog and opens the selected filter 
        Dim Dlg As New SelectFilterDialog
        Dlg.Domain = DomainCombo.Text
        Dlg.Username = _CurrentSettings.Username
        Dlg.Password = _CurrentSettings.Password
        Dlg.SelectedFilter = _CurrentSettings.Filter

        'Save the current filter before changing so that it can be reverted by the user if needed
        If _CurrentSettings.Filter.Unsaved Then
            _TemporaryFilter = _CurrentSettings.Filter.Copy
        End If

        If Dlg.ShowDialog.GetValueOrDefault Then
            If Dlg.SelectedFilter Is Nothing Then
                _CurrentSettings.Filter = _TemporaryFilter
            Else
                _CurrentSettings.Filter = Dlg.SelectedFilter
            End If
        End If

        'If the filter that was in use has been deleted then instead set the filter back to the one
        'before was selected.
        If Dlg.InUseFilterDeleted Then
            _CurrentSettings.Filter = _TemporaryFilter
        End If
    End Sub

    ''' <summary>
    ''' In manage mode the dialog result is ignored, and only deleting the filter in use changes
    ''' anything. No copy is taken here, so the revert uses the _TemporaryFilter left by an earlier
    ''' SelectFilterBtn_Click.
    ''' </summary>
    Private Sub ManageFiltersBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ManageFiltersBtn.Click
        Dim Dlg As New SelectFilterDialog
        Dlg.IsInManageMode = True
        Dlg.SelectedFilter = _CurrentSettings.Filter
        Dlg.ShowDialog()

        'If the selected filter has been deleted then revert to any temporary filter that was active
        If Dlg.InUseFilterDeleted Then
            _CurrentSettings.Filter = _TemporaryFilter
        End If
    End Sub

#End Region

#Region " Charts "

    ''' <summary>
    ''' When shown, only enabled expanders are opened, so a disabled chart stays collapsed. When
    ''' hidden, all three are collapsed whether enabled or not. The arrow label points the way the
    ''' panel will move next.
    ''' </summary>
    Private Sub ChartVisibilityChanged()
        If ShowChartsRibbonBtn.IsChecked.GetValueOrDefault Then
            HideShowChartsBtnLbl.Text = ">>"
            If ExpiryDateChartExpander.IsEnabled Then
                ExpiryDateChartExpander.IsExpanded = True
            End If
            If LastLogonDateChartExpander.IsEnabled Then
                LastLogonDateChartExpander.IsExpanded = True
            End If
            If LastLogonDcChartExpander.IsEnabled Then
                LastLogonDcChartExpander.IsExpanded = True
            End If
        Else
            HideShowChartsBtnLbl.Text = "<<"
            LastLogonDcChartExpander.IsExpanded = False
            LastLogonDateChartExpander.IsExpanded = False
            ExpiryDateChartExpander.IsExpanded = False
        End If
    End Sub

    ''' <summary>
    ''' Not on the nullable IsChecked leaves Nothing as Nothing. ChartVisibilityChanged only sets
    ''' values from the current state, so calling it here as well as from the check handlers gives
    ''' the same result.
    ''' </summary>
    Private Sub HideShowChartsBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HideShowChartsBtn.Click
        ShowChartsRibbonBtn.IsChecked = Not ShowChartsRibbonBtn.IsChecked
        ChartVisibilityChanged()
    End Sub

#End Region

#Region " Ribbon "

    Private Sub StartReportRibbonBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles StartReportRibbonBtn.Click
        RunReport()
    End Sub

    Private Sub LoadSettingsBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles LoadSettingsBtn.Click
        LoadReportSettings()
    End Sub

    Private Sub ProgramOptionsBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ProgramOptionsBtn.Click
        ShowOptions(OptionsWindow.TabSelection.General)
    End Sub

    Private Sub ConfigProxyBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ConfigProxyBtn.Click
        ' Copies the app's debug flag into the updater's log before its proxy dialog opens, so the
        ' updater logs at the same level.
        Prinovan.Updater.Log.DebugEnabled = Log.DebugEnabled
        Prinovan.Updater.UpdateManager.ShowProxySettingsDialog()
    End Sub

    Private Sub ExportChartsBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ExportCharts()
    End Sub

    Private Sub ExportSettingsBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ExportSettingsBtn.Click
        ExportCurrentSettings()
    End Sub

    ''' <summary>
    ''' While _IgnoreDnsCheck is set, the box can be checked without the dialog. On Cancel the box
    ''' is unchecked, which raises Unchecked rather than Checked, so the dialog does not open again.
    ''' </summary>
    Private Sub CheckDNSChk_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckDNSChk.Checked
        If Not _IgnoreDnsCheck Then
            Dim Dlg As New SelectDnsTypeDialog()
            Dlg.DomainName = DomainCombo.Text
            Dlg.DnsReplicationType = _CurrentSettings.DnsZoneType

            Dim Result = Dlg.ShowDialog()
            If Result.GetValueOrDefault Then
                _CurrentSettings.DnsZoneType = Dlg.DnsReplicationType
            Else
                'Set the checked state to false if cancel is clicked.
                CheckDNSChk.IsChecked = False
            End If
        End If
    End Sub

    Private Sub CheckForUpdatesBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckForUpdatesBtn.Click
        CheckForUpdatesAsync()
    End Sub

    ''' <summary>
    ''' The last domain and its alternate username are also cleared, along with the remembered
    ''' domain list.
    ''' </summary>
    Private Sub ForgetDomainsBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ForgetDomainsBtn.Click
        Try
            RememberedDomains.Clear()
            SettingsEditor.RememberedDomains = RememberedDomains.ToList
            SettingsEditor.LastDomainName = String.Empty
            SettingsEditor.LastDomainNameAltCredentials = String.Empty
            MessageBox.Show("Remembered domain names have been removed", "Domains Cleared", MessageBoxButton.OK, MessageBoxImage.Information)
        Catch ex As Exception
            MessageBox.Show("Error saving settings: " & ex.Message, "Error Saving Domain Settings", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Needs a non-blank domain. Credentials are passed only when both username and password are
    ''' set; otherwise the dialog runs with the current user. The chosen path goes straight into the
    ''' container box.
    ''' </summary>
    Private Sub BrowseOUBtn_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BrowseOUBtn.Click
        If String.IsNullOrWhiteSpace(DomainCombo.Text) Then
            MessageBox.Show("Please select a domain from the domain box in the Report tab of the ribbon menu first",
                            "No Domain Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If

        Dim Dlg As New SelectContainerDialog()
        Dlg.DomainName = DomainCombo.Text
        Dlg.Title = "Please select the container/OU to be used as the root for your search"

        If Not String.IsNullOrWhiteSpace(_CurrentSettings.Username) AndAlso Not String.IsNullOrWhiteSpace(_CurrentSettings.Password) Then
            'Only set the username and password if both are set. Otherwise use the current users credentials if this has
            'been left blank
            Dlg.Username = _CurrentSettings.Username
            Dlg.Password = _CurrentSettings.Password
        End If

        Dim Result = Dlg.ShowDialog()
        If Result.GetValueOrDefault Then
            ContainerPathCombo.Text = Dlg.SelectedContainer
        End If
    End Sub

#End Region

#Region " Grid "

    Private Sub ManageColumnsBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ManageColumnsBtn.Click
        ManageColumns()
    End Sub

    Private Sub SelectColumnsRightClickItem_Click(sender As Object, e As RoutedEventArgs)
        ManageColumns()
    End Sub

    ''' <summary>
    ''' The active cell's column Tag holds its AdAttribute, and UniqueId is the key into the row
    ''' item's Properties. Multi-valued data is joined by new lines with the last one trimmed, so
    ''' values "a" and "b" copy as "a", new line, "b". A column with no Tag, or a value of Nothing,
    ''' leaves the clipboard unchanged.
    ''' </summary>
    Private Sub CopyCellRightClickItem_Click(sender As Object, e As RoutedEventArgs)
        If ResultsGrid.ActiveCell IsNot Nothing Then
            Try
                Dim Item = DirectCast(ResultsGrid.ActiveCell.Row.Data, ReportResultItem)
                If ResultsGrid.ActiveCell.Column.Tag IsNot Nothing Then
                    Dim Attribute As AdAttribute = DirectCast(ResultsGrid.ActiveCell.Column.Tag, AdAttribute)
                    Dim AttributeName = Attribute.UniqueId

                    If Item.Properties(AttributeName) IsNot Nothing Then
                        If Attribute.IsMultiValued Then
                            Dim PropertyList As String = String.Empty
                            For Each Prop In DirectCast(Item.Properties(AttributeName), IEnumerable)
                                PropertyList &= CStr(Prop) & vbNewLine
                            Next
                            My.Computer.Clipboard.SetText(PropertyList.Trim)
                        Else
                            My.Computer.Clipboard.SetText(CType(Item.Properties(AttributeName), String))
                        End If
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("Error setting clipboard text: " & ex.Message, "Error Copying Cell", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies the active cell's row, not the selected rows, as one tab-separated line in grid
    ''' column order, skipping columns with no Tag. Multi-valued data is joined with "; ", keeping
    ''' the final separator, and a missing value becomes one space. For example, name "jo", groups A
    ''' and B, and no mail give "jo", tab, "A; B; ", tab, space, tab.
    ''' </summary>
    Private Sub CopyRowRightClickItem_Click(sender As Object, e As RoutedEventArgs)
        If ResultsGrid.ActiveCell IsNot Nothing Then
            Try
                Dim Item = DirectCast(ResultsGrid.ActiveCell.Row.Data, ReportResultItem)
                Dim SelectedText As New Text.StringBuilder
                ' Columns are read by grid position, so the copied order follows any column
                ' reordering in the grid.
                For i = 0 To ResultsGrid.Columns.Count - 1
                    If ResultsGrid.Columns(i).Tag IsNot Nothing Then
                        Dim Attribute = DirectCast(ResultsGrid.Columns(i).Tag, AdAttribute)
                        Dim AttributeName = Attribute.UniqueId

                        If Item.Properties(AttributeName) IsNot Nothing Then
                            If Attribute.IsMultiValued Then
                                Dim PropertyList As String = String.Empty
                                For Each Prop In DirectCast(Item.Properties(AttributeName), IEnumerable)
                                    PropertyList &= CStr(Prop) & "; "
                                Next
                                SelectedText.Append(PropertyList)
                            Else
                                SelectedText.Append(CType(Item.Properties(AttributeName), String))
                            End If
                        Else
                            SelectedText.Append(" ")
                        End If

                        SelectedText.Append(vbTab)
                    End If
                Next
                My.Computer.Clipboard.SetText(SelectedText.ToString)
            Catch ex As Exception
                MessageBox.Show("Error setting clipboard text: " & ex.Message, "Error Copying Row", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End If
    End Sub

    Private Sub SelectAllRightClickItem_Click(sender As Object, e As RoutedEventArgs)
        SelectAllRows()
    End Sub

    Private Sub DeselectAllRightClickItem_Click(sender As Object, e As RoutedEventArgs)
        DeselectAllRows()
    End Sub

#End Region

End Class
