' Moves report settings between XML files, the ReportSettings object held in _CurrentSettings, and
' the window's controls, and keeps the ribbon's list of recently used settings files. Loading
' reads a file, records its path, copies its values into the controls, and resolves its FilterId
' against the saved filter files. Exporting goes the other way: UpdateCurrentSettings first copies
' the controls into _CurrentSettings, and the result is then written out. Both paths call
' AddAndSaveRecentReportSettingsItem, which stores new paths through SettingsEditor and rebuilds
' the ribbon menu, keeping only the ten newest entries.
Imports System.Security.AccessControl
Imports System.Windows
Imports System.Windows.Controls
Imports Prinovan.ActiveDirectory
Imports Prinovan.ADTidy.Shared
Imports Prinovan.WindowsApi
Imports Infragistics.Windows.Ribbon

Partial Public Class MainWindow
    Inherits XamRibbonWindow

    ''' <summary>
    ''' Any error not caught by the inner Try blocks ends the load with one message box, and
    ''' controls already set before the failure keep their new values.
    ''' </summary>
    Private Sub LoadReportSettings(FilePath As String)

        Try

            ' A missing file only raises a warning, and neither _CurrentSettings nor any control
            ' is changed.
            If Not IO.File.Exists(FilePath) Then
                MessageBox.Show("The file " & FilePath & " does not exist", "File Not Found", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If

            _CurrentSettings = ReportSettings.LoadFromFile(FilePath)

            ' A failure to record the recent item is only logged, so the settings still load.
            Try
                AddAndSaveRecentReportSettingsItem(FilePath)
            Catch ex As Exception
                Log.WriteDebugEntry("Error saving recent settings item: " & ex.Message)
            End Try

            DomainCombo.Text = _CurrentSettings.DomainName

            If _CurrentSettings.AccountType = DomainInfo.AdObjectType.Computer Then

                ComputersRadio.IsChecked = True

                ' _IgnoreDnsCheck is True only while CheckDNSChk is set from the file, and is
                ' cleared straight after.
                _IgnoreDnsCheck = True
                CheckDNSChk.IsChecked = _CurrentSettings.CheckDns
                _IgnoreDnsCheck = False

                PingChk.IsChecked = _CurrentSettings.DoPing

            Else

                ' User reports never use DNS or ping checks, so both boxes are cleared whatever
                ' the file holds.
                UsersRadio.IsChecked = True
                CheckDNSChk.IsChecked = False
                PingChk.IsChecked = False

            End If

            ' An empty list is turned into Nothing, so afterwards SelectedDomainControllers is
            ' either Nothing or non-empty.
            If _CurrentSettings.SelectedDomainControllers IsNot Nothing AndAlso _CurrentSettings.SelectedDomainControllers.Count = 0 Then _CurrentSettings.SelectedDomainControllers = Nothing

            ' A new filter is made on every load and becomes the active filter when the settings
            ' name no filter or the named one cannot be found.
            _TemporaryFilter = New Filter(True)

            If _CurrentSettings.FilterId = Guid.Empty Then

                _CurrentSettings.Filter = _TemporaryFilter

            Else

                Dim FilterFound As Boolean = False

                Try

                    ' The search loads each XML file in FilterFilesLocation until one has a
                    ' matching ID; the first match wins.
                    For Each FilterFilePath In IO.Directory.GetFiles(FilterFilesLocation, "*.xml")

                        ' A file that fails to load is logged and skipped, so one bad file does
                        ' not stop the search.
                        Try

                            Dim CurrentFilter = Filter.LoadFromFile(FilterFilePath)

                            If CurrentFilter.ID = _CurrentSettings.FilterId Then
                                FilterFound = True
                                _CurrentSettings.Filter = CurrentFilter
                                If CurrentFilter.Conditions IsNot Nothing Then

                                    For Each TopLevelCondition In CurrentFilter.Conditions

                                        VerifyLdapAttributesInFilter(TopLevelCondition)

                                    Next

                                End If
                                Exit For

                            End If

                        Catch ex As Exception
                            Log.WriteDebugEntry("Error loading filter from file " & FilterFilePath & " : " & ex.Message)
                        End Try

                    Next

                Catch ex As Exception
                    MessageBox.Show("Error loading filters: " & ex.Message, "Error Loading Filters", MessageBoxButton.OK, MessageBoxImage.Error)
                    ' Marking the filter as found stops a second, misleading "not found" warning
                    ' after the directory error has already been shown.
                    FilterFound = True
                End Try

                If Not FilterFound Then
                    MessageBox.Show("The filter ID referenced by the report settings could not be found. This filter may have been deleted since the settings were exported", "Filter Not Found", MessageBoxButton.OK, MessageBoxImage.Warning)
                    _TemporaryFilter = New Filter(True)
                    _CurrentSettings.Filter = _TemporaryFilter
                End If

            End If

            ' A null or empty RootOuPath means a whole-domain search, and in that case
            ' IncludeSubChk keeps its current state.
            If String.IsNullOrEmpty(_CurrentSettings.RootOuPath) Then
                EntireDomainRadio.IsChecked = True
            Else
                SpecificOuRadio.IsChecked = True
                ContainerPathCombo.Text = _CurrentSettings.RootOuPath
                IncludeSubChk.IsChecked = _CurrentSettings.IncludeSubContainers
            End If

            ' Credentials are only requested when the settings file holds a user name.
            If Not String.IsNullOrEmpty(_CurrentSettings.Username) Then SpecifyCredentials()

        Catch ex As Exception
            MessageBox.Show("Error encountered whilst loading report settings from file " & FilePath & vbCrLf & ex.Message, "Error Loading Settings", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Only paths not already in the list are added, so reopening a file neither moves it nor
    ''' rebuilds the menu.
    ''' </summary>
    Private Sub AddAndSaveRecentReportSettingsItem(RecentItem As String)

        If Not RecentlyAccessedReportSettings.Contains(RecentItem) Then

            Try
                RecentlyAccessedReportSettings.Add(RecentItem)
                SettingsEditor.RecentReportSettings = RecentlyAccessedReportSettings
            Catch ex As Exception
                MessageBox.Show("Error saving recent item: " & ex.Message, "Recent Item Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Me.RefreshRecentItems()

        End If

    End Sub

    Private Sub RefreshRecentItems()

        Try

            ' The newest items are at the end of the list. Walking backwards keeps the last ten
            ' and removes the rest; with 12 items, indices 11 to 2 stay and 1 and 0 go. The
            ' trimmed list is then saved.
            If RecentlyAccessedReportSettings.Count > 10 Then

                Dim ItemsProcessed = 0

                For i = RecentlyAccessedReportSettings.Count - 1 To 0 Step -1
                    ItemsProcessed += 1
                    If ItemsProcessed > 10 Then RecentlyAccessedReportSettings.RemoveAt(i)
                Next

                SettingsEditor.RecentReportSettings = RecentlyAccessedReportSettings

            End If

            ' Working backwards keeps the RemoveAt indices valid, and each Click handler is
            ' detached before its button is dropped.
            For i = MainRibbonMenu.ApplicationMenu.RecentItems.Count - 1 To 0 Step -1
                RemoveHandler DirectCast(MainRibbonMenu.ApplicationMenu.RecentItems(i), ButtonTool).Click, AddressOf RecentItem_Clicked
                MainRibbonMenu.ApplicationMenu.RecentItems.RemoveAt(i)
            Next

            ' Items are added from the end of the list, so the newest path goes into the menu
            ' first.
            For i = RecentlyAccessedReportSettings.Count - 1 To 0 Step -1
                AddRecentReportSettingItem(RecentlyAccessedReportSettings(i))
            Next

        Catch ex As Exception
            Log.WriteDebugEntry("Error loading recent saved report settings: " & ex.Message)
        End Try

    End Sub

    Private Sub AddRecentReportSettingItem(RecentItem As String)

        ' The full path is kept in Tag and in the tooltip, while the caption shows only the file
        ' name.
        Dim NewItem = New ButtonTool() With {
             .Caption = IO.Path.GetFileName(RecentItem),
             .Tag = RecentItem,
             .ToolTip = RecentItem
        }

        AddHandler NewItem.Click, AddressOf RecentItem_Clicked

        MainRibbonMenu.ApplicationMenu.RecentItems.Add(NewItem)


    End Sub

    Private Sub LoadReportSettings()

        Dim OpenDialog As New Microsoft.Win32.OpenFileDialog()
        OpenDialog.Filter = "XML Files (*.xml)|*.xml"

        ' ShowDialog returns a nullable Boolean, so Nothing and False are both treated as a
        ' cancel.
        If OpenDialog.ShowDialog = True Then LoadReportSettings(OpenDialog.FileName)

    End Sub

    Private Sub ExportCurrentSettings()

        Try

            ' The controls are copied in first, so the export matches what is on screen.
            Me.UpdateCurrentSettings()

            ' The warning appears only for an unsaved filter whose first condition has children.
            ' An empty temporary filter is exported without a word, and the export goes on after
            ' the warning either way.
            If _CurrentSettings.Filter IsNot Nothing AndAlso _CurrentSettings.Filter.Unsaved AndAlso _CurrentSettings.Filter.Conditions IsNot Nothing AndAlso _CurrentSettings.Filter.Conditions.Count <> 0 AndAlso _CurrentSettings.Filter.Conditions(0).Children.Count <> 0 Then
                MessageBox.Show("The filter you are currently using is a temporary filter and therefore cannot be exported as part of the report settings." & vbCrLf & vbCrLf &
                                "If you would like to include a filter in the exported report settings file then please save the filter to your saved filter list first.",
                                "Temporary Filter Warning", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

            Dim SaveDialog As New Microsoft.Win32.SaveFileDialog()
            SaveDialog.Filter = "XML Files (*.xml)|*.xml"
            SaveDialog.FileName = "AD Tidy Report Settings.xml"

            If SaveDialog.ShowDialog = True Then

                ' If the save fails, the outer Catch reports it and no recent item is added.
                _CurrentSettings.SaveToFile(SaveDialog.FileName)

                MessageBox.Show("Settings saved successfully", "Export Complete", MessageBoxButton.OK, MessageBoxImage.Information)

                Try
                    AddAndSaveRecentReportSettingsItem(SaveDialog.FileName)
                Catch ex As Exception
                    Log.WriteDebugEntry("Error saving recent report settings item: " & ex.Message)
                End Try

            End If

        Catch ex As Exception
            MessageBox.Show("Error saving current report settings to file: " & ex.Message, "Error Saving Settings", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub UpdateCurrentSettings()

        _CurrentSettings.DomainName = DomainCombo.Text
        ' IsChecked is nullable, so Nothing falls through to the Else branch just like False.
        If SpecificOuRadio.IsChecked Then
            _CurrentSettings.RootOuPath = ContainerPathCombo.Text
            _CurrentSettings.IncludeSubContainers = IncludeSubChk.IsChecked
        Else
            _CurrentSettings.RootOuPath = String.Empty
            ' A whole-domain search is always stored with IncludeSubContainers set to True.
            _CurrentSettings.IncludeSubContainers = True
        End If

        If ComputersRadio.IsChecked Then

            ' _LastAccountType is kept in step with the account type saved in the settings.
            _LastAccountType = DomainInfo.AdObjectType.Computer
            _CurrentSettings.AccountType = DomainInfo.AdObjectType.Computer
            _CurrentSettings.CheckDns = CheckDNSChk.IsChecked
            _CurrentSettings.DoPing = PingChk.IsChecked

        Else

            _LastAccountType = DomainInfo.AdObjectType.User
            _CurrentSettings.AccountType = DomainInfo.AdObjectType.User
            _CurrentSettings.CheckDns = False
            _CurrentSettings.DoPing = False

        End If

        ' IncludedAttributes is rebuilt from VisibleColumns on every call, so attributes added by
        ' earlier calls do not pile up.
        _CurrentSettings.IncludedAttributes.Clear()
        _CurrentSettings.IncludedAttributes.AddRange(VisibleColumns)

        ' The DNS and IP address attributes are added only when their check is on, so their
        ' columns come with the exported settings.
        If _CurrentSettings.CheckDns Then
            _CurrentSettings.IncludedAttributes.Add(AdAttribute.FromType(AdAttribute.AttributeType.FoundDnsEntry))
        End If

        If _CurrentSettings.DoPing Then
            _CurrentSettings.IncludedAttributes.Add(AdAttribute.FromType(AdAttribute.AttributeType.IpAddress))
        End If

        _CurrentSettings.ShortenDistinguishedNames = ShortenDistinguishedNames
        _CurrentSettings.SafeSearch = SafeSearch

    End Sub


End Class
