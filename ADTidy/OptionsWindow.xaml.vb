' Backs the options dialog. On load, each control is filled from the current values held by Core
' and Log. On OK, the two folder paths are checked, then each control's value is written both to
' SettingsEditor and to the matching Core or Log value before the dialog closes with a true
' result. The caller sets SelectedTab before showing the window to choose which tab opens first.
' The browse buttons fill the path boxes from a folder picker, and the proxy button hands off to
' UpdateManager.
Imports Prinovan.ADTidy.Shared
Imports Prinovan.WindowsApi
Imports Prinovan.Updater
Imports System.Windows

Public Class OptionsWindow
#Region "Enums"
    ''' <summary>
    ''' Read only by Window_Loaded. General is the first member, so it is the default value, and it
    ''' is also what the Case Else branch selects.
    ''' </summary>
    Friend Enum TabSelection
        General
        Updates
    End Enum
#End Region

#Region "Properties"
    ''' <summary>
    ''' Must be set before the Loaded event fires, because it is read only once, in Window_Loaded.
    ''' </summary>
    Friend Property SelectedTab As OptionsWindow.TabSelection
#End Region

#Region "Event Handlers"
    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) _
    Handles Me.Loaded
        Try
            Select Case SelectedTab
                Case OptionsWindow.TabSelection.Updates
                    Me.UpdatesTab.IsSelected = True
                Case Else
                    Me.GeneralTab.IsSelected = True
            End Select

            Me.FiltersLocationBox.Text = Core.FilterFilesLocation
            Me.LogLocationBox.Text = Log.LogPath
            Me.EnableDebugLogChk.IsChecked = Log.DebugEnabled
            Me.SafeSearchChk.IsChecked = Core.SafeSearch
            Me.UpdatesChk.IsChecked = Core.CheckUpdatesOnLaunch
            Me.AutoCloseProgressChk.IsChecked = Core.AutoCloseProgressWindow
            Me.ThrottleCpuChk.IsChecked = Core.SaveCpu
            ' The checkbox shows the opposite of the setting: for example,
            ' ShortenDistinguishedNames = True leaves "show full DN" unchecked. OKBtn_Click
            ' inverts it back the same way.
            Me.ShowFullDnChk.IsChecked = Not Core.ShortenDistinguishedNames
            Me.SequenceLocationBox.Text = Core.ActionSequenceFileFolder
        Catch ex As Exception
            MessageBox.Show("Error loading options window: " & ex.Message, "Error Loading Options", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub ViewLogFileBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) _
    Handles ViewLogFileBtn.Click
        Try
            ' A missing file gets an explanatory message instead of an error from Process.Start.
            If IO.File.Exists(Log.LogPath) = False Then
                MessageBox.Show("The log file has not been created yet. You must enable diagnostic logging and then restart the application for the logging options to take effect", "No Log File", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                ' Leaves the handler without trying to open the file.
                Exit Try
            End If

            System.diagnostics.Process.Start(Log.LogPath)
        Catch ex As Exception
            MessageBox.Show("Error opening log file " & Log.LogPath & " : " & ex.Message, "Error Opening Log File", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub ProxyBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) _
    Handles ProxyBtn.Click
        UpdateManager.ShowProxySettingsDialog()
    End Sub

    Private Sub OKBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) _
    Handles OKBtn.Click
        Try
            If String.IsNullOrWhiteSpace(Me.FiltersLocationBox.Text) = True Then
                MessageBox.Show("Please enter the directory path that filters should be stored in", "No Path Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                ' Leaving here skips every save and the DialogResult line, so the window stays
                ' open for the user to correct the path.
                Exit Try
            End If

            If String.IsNullOrWhiteSpace(Me.SequenceLocationBox.Text) = True Then
                MessageBox.Show("Please enter the directory path that action sequences should be stored in", _
                                "No Path Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Try
            End If

            ' From here on, each option is written twice: to SettingsEditor, and to the live Core
            ' or Log value that the rest of the program reads.
            Log.DebugEnabled = Me.EnableDebugLogChk.IsChecked
            SettingsEditor.DebugEnabled = Me.EnableDebugLogChk.IsChecked
            SettingsEditor.CheckForUpdates = Me.UpdatesChk.IsChecked
            Core.CheckUpdatesOnLaunch = Me.UpdatesChk.IsChecked
            SettingsEditor.SafeSearch = Me.SafeSearchChk.IsChecked
            Core.SafeSearch = Me.SafeSearchChk.IsChecked
            SettingsEditor.SaveCpu = Me.ThrottleCpuChk.IsChecked
            Core.SaveCpu = Me.ThrottleCpuChk.IsChecked
            ' Inverted to undo the negation applied on load.
            SettingsEditor.ShortenDistinguishedNames = Not Me.ShowFullDnChk.IsChecked
            Core.ShortenDistinguishedNames = Not Me.ShowFullDnChk.IsChecked
            SettingsEditor.ActionSequenceLocation = Me.SequenceLocationBox.Text
            Core.ActionSequenceFileFolder = Me.SequenceLocationBox.Text
            SettingsEditor.FilterFilesLocation = Me.FiltersLocationBox.Text
            Core.FilterFilesLocation = Me.FiltersLocationBox.Text
            SettingsEditor.AutoCloseProgressWindow = Me.AutoCloseProgressChk.IsChecked
            Core.AutoCloseProgressWindow = Me.AutoCloseProgressChk.IsChecked
            ' Set last, so the dialog reports success only when every assignment above ran without
            ' throwing. An exception shows the error and leaves the window open.
            Me.DialogResult = True
        Catch ex As Exception
            MessageBox.Show("Error saving settings: " & ex.Message, "Error Saving Settings", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub BrowseFiltersBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) _
    Handles BrowseFiltersBtn.Click
        ' Uses the Windows Forms folder picker; Using disposes it after the dialog closes.
        Using f As New Forms.FolderBrowserDialog
            ' Any result other than OK, such as Cancel, leaves the current path text unchanged.
            Select Case f.ShowDialog
                Case Forms.DialogResult.OK
                    Me.FiltersLocationBox.Text = f.SelectedPath
            End Select
        End Using
    End Sub

    Private Sub BrowseSequenceBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) _
    Handles BrowseSequenceBtn.Click
        Using f As New Forms.FolderBrowserDialog
            Select Case f.ShowDialog
                Case Forms.DialogResult.OK
                    Me.SequenceLocationBox.Text = f.SelectedPath
            End Select
        End Using
    End Sub
#End Region
End Class
