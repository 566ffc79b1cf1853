' Runs a report on a worker thread while a dialog shows its progress, collects warnings and
' errors, and closes with a dialog result. Window_Loaded hands the settings and the SaveCpu flag
' to the Reporter, hooks its two progress events and starts the thread. The thread fills Results
' and always ends in Finished. Each callback from the worker re-enters itself on the UI thread
' through the Dispatcher before touching controls. Closing is refused until Finished, or a Loaded
' with no settings, sets _AllowClose; cancelling only sets the Reporter's Cancelled flag and then
' waits for its RunReport to return.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports Prinovan.ADTidy.Shared
Imports Prinovan.ActiveDirectory

Partial Public Class ReportProgressWindow

    Private _Settings As ReportSettings
    ''' <summary>
    ''' RunReport replaces this with a fresh collection and fills it on the worker thread, not the
    ''' UI thread.
    ''' </summary>
    Private _Results As WpfCommon.SortableObservableCollection(Of ReportResultItem)

    Private _Reporter As New Reporter
    ''' <summary>
    ''' Set by any progress item that is not a status update, or by an exception from the report; it
    ''' decides whether Finished may auto-close and which title it shows.
    ''' </summary>
    Private _ErrorsOrWarningsEncountered As Boolean = False
    ''' <summary>
    ''' Gate checked in Closing; it stays False for the whole time the worker runs.
    ''' </summary>
    Private _AllowClose As Boolean = False
    ''' <summary>
    ''' Set only by a FatalError progress item, so an exception thrown from RunReport sets
    ''' _ErrorsOrWarningsEncountered but not this, and that run is titled "Report Completed with
    ''' Errors".
    ''' </summary>
    Private _FatalErrorEncountered As Boolean = False
    ''' <summary>
    ''' Bound to WarningsListBox in Loaded and added to only from ProgressChanged on the UI thread.
    ''' </summary>
    Private _ErrorList As New WpfCommon.SortableObservableCollection(Of ProgressUpdateItem)
    ''' <summary>
    ''' Copied into the Reporter in Loaded, so changing it after the window has loaded does not
    ''' affect the run.
    ''' </summary>
    Private _SaveCpu As Boolean

#Region " Properties "

    ''' <summary>
    ''' Specify the settings to show the report with
    ''' </summary>
    Public Property Settings() As ReportSettings
        Get
            Return _Settings
        End Get
        Set(value As ReportSettings)
            _Settings = value
        End Set
    End Property

    ''' <summary>
    ''' On screen close these results will be returned through this 
    ''' property if the report was completed successfully
    ''' </summary>
    Public Property Results() As WpfCommon.SortableObservableCollection(Of ReportResultItem)
        Get
            Return _Results
        End Get
        Set(value As WpfCommon.SortableObservableCollection(Of ReportResultItem))
            _Results = value
        End Set
    End Property

    Public Property SaveCpu() As Boolean
        Get
            Return _SaveCpu
        End Get
        Set(value As Boolean)
            _SaveCpu = value
        End Set
    End Property

#End Region

#Region " Cancel "

    Private Sub CancelBtn_Click(sender As Object, e As RoutedEventArgs) Handles CancelBtn.Click
        CancelReport()
    End Sub

    ''' <summary>
    ''' Reached from the button and from a refused close. A request made while the flag is already
    ''' set only shows a wait message; the first confirmed request sets the flag and disables the
    ''' button.
    ''' </summary>
    Private Sub CancelReport()
        If _Reporter.Cancelled Then
            MessageBox.Show("Please wait for the report to cancel", "Report Cancellation In Progress", MessageBoxButton.OK, MessageBoxImage.Information)
        Else
            If MessageBox.Show("Are you sure you want to cancel the current report?", "Cancel", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                _Reporter.Cancelled = True
                Me.CancelBtn.IsEnabled = False
            End If
        End If
    End Sub

#End Region

#Region " On Closing & Close Button "

    ''' <summary>
    ''' While the report runs, closing is refused and turned into a cancel prompt. Finished sets
    ''' _AllowClose, so the window cannot close until the report thread has returned; Loaded sets it
    ''' when no settings were given, as no report then starts.
    ''' </summary>
    Private Sub ReportProgressWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If _AllowClose Then
            Try
                ' Saved to both settings holders on every permitted close, including an auto-close
                ' from Finished; a failure is only logged so it never blocks the close.
                SettingsEditor.AutoCloseProgressWindow = Me.AutoCloseChk.IsChecked
                Core.AutoCloseProgressWindow = Me.AutoCloseChk.IsChecked
            Catch ex As Exception
                Log.WriteDebugEntry("Error saving auto close progress window preference: " & ex.Message)
            End Try

            ' A cancelled report, or none, returns False, so the caller should not read Results as
            ' complete.
            If _Reporter.Cancelled OrElse Settings Is Nothing Then
                Me.DialogResult = False
            Else
                Me.DialogResult = True
            End If
        Else
            ' Cancelling the event keeps the window open and offers the user a cancel instead.
            e.Cancel = True
            CancelReport()
        End If
    End Sub

    Private Sub CloseBtn_Click(sender As Object, e As RoutedEventArgs) Handles CloseBtn.Click
        Me.Close()
    End Sub

#End Region

#Region " Window Loaded "

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Nothing is started without settings. _AllowClose must be set before DialogResult,
        ' because setting DialogResult closes the window and Closing would otherwise refuse.
        If Settings Is Nothing Then
            MessageBox.Show("Internal error: No report settings specified", "Internal Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            _AllowClose = True
            Me.DialogResult = False
            Return
        End If

        ' Other account types keep the image given in the markup.
        If Settings.AccountType = DomainInfo.AdObjectType.User Then
            Me.AccountImg.Source = New BitmapImage(New Uri("\..\Images\user_48.png", UriKind.Relative))
        End If

        Me.WarningsListBox.ItemsSource = _ErrorList

        Me.AutoCloseChk.IsChecked = Core.AutoCloseProgressWindow

        ' Stays indeterminate until Finished clears it.
        Me.TaskbarItemInfo.ProgressState = System.Windows.Shell.TaskbarItemProgressState.Indeterminate

        _Reporter.Settings = Settings
        _Reporter.SaveCpu = SaveCpu
        ' Handlers are attached before the thread starts so early progress events are not missed.
        AddHandler _Reporter.ProgressChangedDetail, AddressOf ProgressChanged
        AddHandler _Reporter.ProgressChangedSummary, AddressOf ProgressChangedSummary

        ' A new Thread is a foreground thread by default, so the process stays alive until the
        ' report returns.
        Dim t As New System.Threading.Thread(AddressOf RunReport)
        t.Name = "RUN_REPORT_THREAD"
        t.Start()
    End Sub

#End Region

#Region " Update events "

    Private Sub RunReport()
        Dim ErrorMessage As String = String.Empty

        ' The Finally block makes Finished run on success, exception or cancel, and Finished is
        ' what allows the window to close. A Nothing result leaves Results empty.
        Results = New WpfCommon.SortableObservableCollection(Of ReportResultItem)
        Try
            Dim rslt As List(Of ReportResultItem) = _Reporter.RunReport         ' Run the report

            If rslt IsNot Nothing Then
                For Each r As ReportResultItem In rslt
                    Results.Add(r)
                Next
            End If
        Catch ex As Exception
            ' Only the message is kept; Finished shows it and counts it as an error.
            ErrorMessage = ex.Message
        Finally
            Finished(ErrorMessage)                              ' Report done
        End Try
    End Sub

    Private Sub ProgressChangedSummary(Stage As Reporter.StageType, Details As String)
        ' Invoke blocks the worker until the UI thread has run the re-entered call, where
        ' CheckAccess is True. Updates that arrive after the window has unloaded are dropped by
        ' the IsLoaded check.
        If Not Me.Dispatcher.CheckAccess Then
            Me.Dispatcher.Invoke(New Action(Of Reporter.StageType, String)(AddressOf ProgressChangedSummary), Stage, Details)
            Return
        Else
            If Me.IsLoaded Then
                Me.MajorStatusLbl.Text = Details
            End If
        End If
    End Sub

    Private Sub ProgressChanged(UpdateDetails As ProgressUpdateItem)
        If Not Me.Dispatcher.CheckAccess Then
            Me.Dispatcher.Invoke(New Action(Of ProgressUpdateItem)(AddressOf ProgressChanged), UpdateDetails)
            Return
        Else
            If Me.IsLoaded Then
                ' Any item that is not a StatusUpdate is trimmed and added to the list; a status
                ' update only replaces the detail label. A FatalError item is therefore both
                ' listed and shown in a message box.
                If Not UpdateDetails.Type = ProgressUpdateItem.ProgressType.StatusUpdate Then
                    _ErrorsOrWarningsEncountered = True
                    UpdateDetails.Details = UpdateDetails.Details.Trim
                    _ErrorList.Add(UpdateDetails)
                Else
                    Me.StatusLbl.Text = "Details:  " & UpdateDetails.Details.Trim
                End If

                If UpdateDetails.Type = ProgressUpdateItem.ProgressType.FatalError Then
                    _FatalErrorEncountered = True
                    ' The worker stays blocked in Invoke while this box is open.
                    MessageBox.Show("Fatal error encountered: " & UpdateDetails.Details.Trim, "Fatal Error", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End If
        End If
    End Sub

#End Region

#Region " Finished "

    Private Sub Finished(ErrorMessage As String)
        If Not Me.Dispatcher.CheckAccess Then
            Me.Dispatcher.Invoke(New Action(Of String)(AddressOf Finished), ErrorMessage)
            Return
        End If

        ' If the window has already unloaded, nothing here runs, _AllowClose included.
        If Me.IsLoaded Then
            _AllowClose = True
            Me.TaskbarItemInfo.ProgressState = Shell.TaskbarItemProgressState.None
            Me.AnimationGrid.Visibility = Windows.Visibility.Collapsed

            Try
                ' FindResource throws when the key is missing; the failure is only logged.
                CType(Me.FindResource("RunningSB"), Storyboard).Stop()
            Catch ex As Exception
                Log.WriteDebugEntry("Error stopping animation: " & ex.Message)
            End Try

            If Not String.IsNullOrEmpty(ErrorMessage) Then
                _ErrorsOrWarningsEncountered = True
                MessageBox.Show("Fatal error encountered during report execution: " & ErrorMessage, "Error Encountered", MessageBoxButton.OK, MessageBoxImage.Error)
            End If

            ' IsChecked is nullable, so an indeterminate box counts as unchecked. For example, a
            ' cancelled run with no warnings and the box checked closes at once with DialogResult
            ' False.
            If Not _ErrorsOrWarningsEncountered AndAlso Me.AutoCloseChk.IsChecked Then
                If _Reporter.Cancelled Then
                    Me.DialogResult = False
                Else
                    Me.DialogResult = True
                End If
            Else
                If _Reporter.Cancelled Then
                    Me.Title = "Report Cancelled"
                    Me.TitleImage.Source = New BitmapImage(New Uri("\..\Images\hijack_48.png", UriKind.Relative))
                Else
                    If _FatalErrorEncountered Then
                        Me.Title = "Report Failed"
                        Me.TitleImage.Source = New BitmapImage(New Uri("\..\Images\close_b_48.png", UriKind.Relative))
                    Else
                        If _ErrorsOrWarningsEncountered Then
                            Me.Title = "Report Completed with Errors"
                            Me.TitleImage.Source = New BitmapImage(New Uri("\..\Images\hijack_48.png", UriKind.Relative))
                        Else
                            ' Reached only on a clean, uncancelled success where the window stayed
                            ' open, which means the box was unchecked, so its text is reworded as
                            ' an offer for later runs.
                            Me.AutoCloseChk.Content = New TextBlock With {
                                .Text = "In future close this window when report completes successfully"
                            }

                            Me.Title = "Report Completed Successfully"
                            Me.TitleImage.Source = New BitmapImage(New Uri("\..\Images\ok_48.png", UriKind.Relative))
                        End If
                    End If
                End If

                ' The window icon follows the final status image.
                Me.Icon = Me.TitleImage.Source

                Me.StatusLbl.Visibility = Windows.Visibility.Collapsed
                Me.MajorStatusLbl.Text = "Finished"
            End If

            ' Runs whether or not the window is auto-closing.
            Me.TitleLbl.Text = Me.Title
            Me.CancelBtn.Visibility = Windows.Visibility.Collapsed
            Me.CloseBtn.Visibility = Windows.Visibility.Visible
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Copies only the Details of the selected entry; clipboard errors are shown to the user rather
    ''' than thrown.
    ''' </summary>
    Private Sub CopyRightClickItem_Click(sender As Object, e As RoutedEventArgs)
        If Me.WarningsListBox.SelectedItem IsNot Nothing Then
            Try
                My.Computer.Clipboard.SetText(CType(Me.WarningsListBox.SelectedItem, ProgressUpdateItem).Details)
            Catch ex As Exception
                MessageBox.Show("Error setting clipboard text: " & ex.Message, "Error Copying", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If
    End Sub

End Class
