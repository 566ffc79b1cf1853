' Runs an action sequence against a list of accounts on a background thread and shows a
' per-account status grid and a detailed message log. The caller sets the properties before the
' window loads. Window_Loaded then builds one row per account, subscribes to the sequence's events
' and starts the worker thread. Progress events and the final summary are re-invoked on the UI
' thread through the Dispatcher before they touch bound collections or controls. Until
' ActionsFinished or the Close button sets _AllowClose, an attempt to close the window becomes a
' cancellation request; cancellation only sets the sequence's Cancelled flag.
Imports Prinovan.ADTidy.Shared
Imports Prinovan.ActiveDirectory
Imports Prinovan.ActiveDirectory.Paths
Imports Prinovan.WpfCommon
Imports System.IO
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media

Class ActionProgressWindow
    'Window to display progress whilst performing actions

#Region "Fields"
    ''' <summary>
    ''' Source accounts: each one gets one progress row at load, and their count is the denominator
    ''' in every final summary message.
    ''' </summary>
    Private _TargetAccounts As List(Of ReportResultItem)
    ''' <summary>
    ''' The sequence run on the worker thread; its Cancelled flag is the only state shared between
    ''' the cancel prompt and the running actions, and its three events feed this window.
    ''' </summary>
    Private _ActionsToPerform As ActionSequence
    ''' <summary>
    ''' Domain and credentials are held as given and passed unchanged to the sequence's
    ''' PerformActions call.
    ''' </summary>
    Private _Domain As String
    Private _Username As String
    Private _Password As String
    ''' <summary>
    ''' Copied onto every progress row built at load.
    ''' </summary>
    Private _AccountType As DomainInfo.AdObjectType
    ''' <summary>
    ''' Detailed messages bound to DetailsBox; entries are only added on the UI thread, and their
    ''' order here is the order used by the export.
    ''' </summary>
    Private _DetailedProgressLog As New SortableObservableCollection(Of ActionResultItem)
    ''' <summary>
    ''' Filled completely before it is bound to the grid; later updates change properties of its
    ''' items, not the list itself, and rows are found by Id.
    ''' </summary>
    Private _ActionProgressList As New List(Of ActionResultItem)
    ''' <summary>
    ''' False from construction until ActionsFinished or CloseBtn_Click sets it; while false,
    ''' Closing cancels the close.
    ''' </summary>
    Private _AllowClose As Boolean 'Whether window can be closed using cancel
    Private _ReversalSet As New ActionReversalSet 'Reversal data for actions performed
#End Region

#Region "Properties"
    ''' <summary>
    ''' These properties must be set before the window loads; Window_Loaded closes the window at
    ''' once if TargetAccounts or ActionsToPerform is Nothing.
    ''' </summary>
    Public Property TargetAccounts As List(Of ReportResultItem)
        Get
            Return _TargetAccounts
        End Get
        Set(ByVal value As List(Of ReportResultItem))
            _TargetAccounts = value
        End Set
    End Property

    Public Property ActionsToPerform As ActionSequence
        Get
            Return _ActionsToPerform
        End Get
        Set(ByVal value As ActionSequence)
            _ActionsToPerform = value
        End Set
    End Property

    Public Property Domain As String
        Get
            Return _Domain
        End Get
        Set(ByVal value As String)
            _Domain = value
        End Set
    End Property

    Public Property Username As String
        Get
            Return _Username
        End Get
        Set(ByVal value As String)
            _Username = value
        End Set
    End Property

    Public Property Password As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    Public Property AccountType As DomainInfo.AdObjectType
        Get
            Return _AccountType
        End Get
        Set(ByVal value As DomainInfo.AdObjectType)
            _AccountType = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Goes through the same confirmation as a close attempt, so both paths behave alike.
    ''' </summary>
    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CancelBtn.Click
        ConfirmCancellation()
    End Sub

    ''' <summary>
    ''' Once closing is allowed, the three handlers are detached so the sequence's events no longer
    ''' call into this window; removal errors are only logged and do not stop the close.
    ''' </summary>
    Private Sub ActionProgressWindow_Closing(ByVal sender As System.Object, ByVal e As CancelEventArgs) Handles Me.Closing
        If _AllowClose Then
            'Remove action event handlers
            If Me.ActionsToPerform IsNot Nothing Then
                Try
                    RemoveHandler ActionsToPerform.ProgressChanged, AddressOf Actions_ProgressChanged
                    RemoveHandler ActionsToPerform.DetailedProgressChanged, AddressOf Actions_DetailedProgressChanged
                    RemoveHandler ActionsToPerform.ReversalActionGenerated, AddressOf Actions_ReversalActionGenerated
                Catch ex As Exception
                    Log.WriteDebugEntry("Error removing action progress window event handlers: " & ex.Message)
                End Try
            End If
        Else
            ' The close is cancelled before prompting, so the window stays open whatever the
            ' answer is.
            e.Cancel = True
            ConfirmCancellation()
        End If
    End Sub

    ''' <summary>
    ''' A second request after Cancelled is set only shows a wait notice. On Yes the flag is set and
    ''' the button disabled, but the window stays open until the worker returns and ActionsFinished
    ''' allows closing.
    ''' </summary>
    Private Sub ConfirmCancellation()
        If ActionsToPerform.Cancelled Then
            MessageBox.Show("Please wait for the report to cancel", "Report Cancellation In Progress", MessageBoxButton.OK, MessageBoxImage.Information)
        ElseIf MessageBox.Show("Are you sure you want to cancel the current report?", "Cancel", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
            ActionsToPerform.Cancelled = True 'Set as cancelled
            Me.CancelBtn.IsEnabled = False
        End If
    End Sub

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' Without accounts or a sequence there is nothing to run, so no row, handler or thread
            ' is created.
            If Me.TargetAccounts Is Nothing OrElse Me.ActionsToPerform Is Nothing Then
                MessageBox.Show("Internal error: No target accounts or action sequence passed to action progress window", "Internal Error", MessageBoxButton.OK, MessageBoxImage.Warning)
                Me.Close()
                Return
            End If

            'Check if executing one or more actions
            If ActionsToPerform.Actions.Count > 1 Then
                Me.Title = "Executing Action Sequence"
                TitleLbl.Text = "Executing Action Sequence"
            End If

            'Set column width of grid
            Me.ActionResultsGrid.ColumnWidth = Infragistics.Controls.Grids.ColumnWidth.SizeToCells

            'Bind details box
            DetailsBox.ItemsSource = _DetailedProgressLog

            'Set progress state
            Me.TaskbarItemInfo.ProgressState = Shell.TaskbarItemProgressState.Indeterminate

            'Add accounts to be actioned / progress list
            For Each account As ReportResultItem In Me.TargetAccounts
                ' The per-account Try shows a warning for a failing account and moves on; that
                ' account has no row, so its progress updates later match nothing.
                Try
                    'Check if can be added, determine if CN is available
                    If Not String.IsNullOrEmpty(account.DistinguishedName) Then
                        'Have DN
                        _ActionProgressList.Add(New ActionResultItem With {.Id = account.Id,
                                                                            .AccountType = AccountType,
                                                                            .DistinguishedName = account.DistinguishedName,
                                                                            .Account = Paths.GetCnFromDistinguishedName(account.DistinguishedName)})
                    Else
                        'No DN - just add item
                        _ActionProgressList.Add(New ActionResultItem With {.Id = account.Id,
                                                                            .AccountType = AccountType,
                                                                            .Account = "No name found"})
                    End If
                Catch ex As Exception
                    MessageBox.Show("Error adding account to results grid: " & ex.Message, "Error Adding Account", MessageBoxButton.OK, MessageBoxImage.Warning)
                End Try
            Next

            'Bind items to perform actions grid
            Me.ActionResultsGrid.ItemsSource = _ActionProgressList

            'Add action event handlers
            AddHandler ActionsToPerform.ProgressChanged, AddressOf Actions_ProgressChanged
            ' All three handlers are attached before the worker thread starts, so no event from
            ' the run can be missed.
            AddHandler ActionsToPerform.DetailedProgressChanged, AddressOf Actions_DetailedProgressChanged
            AddHandler ActionsToPerform.ReversalActionGenerated, AddressOf Actions_ReversalActionGenerated

            'Starts the process of performing the actions in a thread
            Dim processOperation As New System.Threading.Thread(AddressOf PerformActions)
            ' The thread is not marked as background, so a running sequence keeps the process
            ' alive even if the window goes away.
            processOperation.Name = "PERFORM_ACTIONS_THREAD"
            processOperation.Start()

        Catch ex As Exception
            MessageBox.Show("Unexpected error loading action progress window: " & ex.Message, "Unexpected Error", MessageBoxButton.OK, MessageBoxImage.Error)
            ' Setting DialogResult closes a window opened with ShowDialog.
            Me.DialogResult = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs on whichever thread raises the event; unlike the other handlers it does not dispatch to
    ''' the UI thread.
    ''' </summary>
    Private Sub Actions_ReversalActionGenerated(ByVal ReversalItem As ActionReversalItem)
        _ReversalSet.ReversalItems.Add(ReversalItem)
    End Sub

    Private Sub Actions_DetailedProgressChanged(ByVal Type As ActionResultItem.ActionStatus, ByVal Details As String)
        ' Off the UI thread the method re-invokes itself through the Dispatcher with the same
        ' arguments, and that second call takes this branch. Invoke blocks the worker until the
        ' entry is added, so log order matches the order in which events were raised.
        If Me.Dispatcher.CheckAccess Then
            'Allowed to access, update results
            If Me.IsLoaded Then
                _DetailedProgressLog.Add(New ActionResultItem With {.Status = Type, .Details = Details})
            End If
        Else
            'Cannot access; dispatch back to Main thread
            Me.Dispatcher.Invoke(New Action(Of ActionResultItem.ActionStatus, String)(AddressOf Actions_DetailedProgressChanged), Type, Details)
        End If
    End Sub

    Private Sub Actions_ProgressChanged(ByVal Type As ActionResultItem.ActionStatus, ByVal Details As String, ByVal Id As Guid)
        If Me.Dispatcher.CheckAccess Then
            'Allowed to access, update results
            If Me.IsLoaded Then
                If Id <> Nothing OrElse Id = Guid.Empty Then
                    'Find item to update
                    For Each Item As ActionResultItem In _ActionProgressList
                        ' Linear scan: the first row with a matching Id is updated and Exit For
                        ' stops the search; an Id with no row changes nothing.
                        If Item.Id = Id Then
                            'Update item
                            If Type <> ActionResultItem.ActionStatus.Working Then
                                ' A Working message replaces only Details, so the row keeps its
                                ' previous status; for example, a row at an earlier final status
                                ' that then gets Working plus new text still shows that status
                                ' with the new text.
                                Item.Status = Type
                            End If
                            Item.Details = Details
                            Exit For
                        End If
                    Next
                End If
            End If
        Else
            'Cannot access; dispatch back to Main thread
            Me.Dispatcher.Invoke(New Action(Of ActionResultItem.ActionStatus, String, Guid)(AddressOf Actions_ProgressChanged), Type, Details, Id)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. If PerformActions throws, ModifiedAccounts stays 0 and the
    ''' exception text is passed on, so a fatal error reports 0/N. The Finally makes ActionsFinished
    ''' run in every case, which is what finally allows the window to close.
    ''' </summary>
    Private Sub PerformActions()
        Dim ErrorMessage As String = String.Empty
        Dim ModifiedAccounts As Integer = 0

        Try
            'Perform the actions
            ModifiedAccounts = ActionsToPerform.PerformActions(Me.TargetAccounts, Me.Domain, Me.Username, Me.Password, False)
        Catch ex As Exception
            ErrorMessage = ex.Message
        Finally
            ActionsFinished(ErrorMessage, ModifiedAccounts)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches itself to the UI thread like the event handlers and does nothing if the window
    ''' has unloaded. Cancellation is checked before errorMessage, so a cancelled run reports
    ''' cancellation even if an error also occurred.
    ''' </summary>
    Private Sub ActionsFinished(ByVal errorMessage As String, ByVal ModifiedAccounts As Integer)
        If Me.Dispatcher.CheckAccess Then
            If Me.IsLoaded Then
                Try
                    'Enable closing and canceling
                    _AllowClose = True
                    'Hide progress and cancel
                    ProgBar.Visibility = Windows.Visibility.Collapsed
                    CancelBtn.Visibility = Windows.Visibility.Collapsed
                    CloseBtn.Visibility = Windows.Visibility.Visible

                    'Stop progress flag in taskbar
                    TaskbarItemInfo.ProgressState = Shell.TaskbarItemProgressState.None

                    'Check if cancelled
                    If ActionsToPerform.Cancelled Then
                        'Report was cancelled
                        Me.Title = "Cancelled"
                        TitleLbl.Text = "Cancelled"
                        TitleImage.Source = New Imaging.BitmapImage(New Uri("\..\Images\hijack_48.png", UriKind.Relative))
                        MessageBox.Show(ModifiedAccounts & "/" & TargetAccounts.Count & " accounts already successfully completed all actions before cancellation was requested. If you have enabled reversal file saving then you can reverse these modifications using the reversal file", "Actions Cancelled", MessageBoxButton.OK, MessageBoxImage.Information)
                    Else
                        'Finished normally
                        Me.Title = "Finished"
                        If String.IsNullOrEmpty(errorMessage) Then
                            TitleLbl.Text = "Actions Complete"
                            TitleImage.Source = New Imaging.BitmapImage(New Uri("\..\Images\ok_48.png", UriKind.Relative))
                            ' Success is judged only by count: with 10 targets and 7 modified and
                            ' no error message, the warning reads "Errors encountered... 7/10
                            ' accounts".
                            If ModifiedAccounts = TargetAccounts.Count Then
                                'No failures
                                MessageBox.Show("Successfully performed all requested actions on " & ModifiedAccounts & "/" & TargetAccounts.Count & " accounts", "Action Operation Summary", MessageBoxButton.OK, MessageBoxImage.Information)
                            Else
                                'Failures
                                MessageBox.Show("Errors encountered. Successfully performed all requested actions on " & ModifiedAccounts & "/" & TargetAccounts.Count & " accounts", "Action Operation Summary", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End If
                        Else
                            'Error message - fatal error occured
                            TitleLbl.Text = "Errors Encountered"
                            TitleImage.Source = New Imaging.BitmapImage(New Uri("\..\Images\close_b_48.png", UriKind.Relative))
                            MessageBox.Show("Fatal error encountered whilst performing actions: " & errorMessage & vbCrLf & "Successfully performed all requested actions on " & ModifiedAccounts & "/" & TargetAccounts.Count & " accounts", "Fatal Error Encountered", MessageBoxButton.OK, MessageBoxImage.Error)
                        End If
                    End If

                    'Update taskbar item
                    Me.Icon = TitleImage.Source
                Catch ex As Exception
                    MessageBox.Show("Unexpected error encountered after action sequence completed: " & ex.Message, "Unexpected Error", MessageBoxButton.OK, MessageBoxImage.Error)
                End Try
            End If
        Else
            'Cannot access; dispatch back to Main thread
            Me.Dispatcher.Invoke(New Action(Of String, Integer)(AddressOf ActionsFinished), errorMessage, ModifiedAccounts)
        End If
    End Sub

    ''' <summary>
    ''' Setting _AllowClose first makes Closing detach the handlers instead of cancelling the close
    ''' and prompting.
    ''' </summary>
    Private Sub CloseBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CloseBtn.Click
        _AllowClose = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies only the active cell, and only for the Account, Status or Details columns; any other
    ''' column key copies nothing.
    ''' </summary>
    Private Sub CopyCellMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If ActionResultsGrid.ActiveCell IsNot Nothing Then
            Try
                Dim item As ActionResultItem = CType(ActionResultsGrid.ActiveCell.Row.Data, ActionResultItem)
                If ActionResultsGrid.ActiveCell.Column.Key = "Account" Then
                    My.Computer.Clipboard.SetText(item.Account)
                ElseIf ActionResultsGrid.ActiveCell.Column.Key = "Status" Then
                    My.Computer.Clipboard.SetText(item.Status.ToString)
                ElseIf ActionResultsGrid.ActiveCell.Column.Key = "Details" Then
                    My.Computer.Clipboard.SetText(item.Details)
                End If
            Catch ex As Exception
                MessageBox.Show("Error copying to clipboard: " & ex.Message, "Error Copying Cell", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End If
    End Sub

    Private Sub CopyRowMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If ActionResultsGrid.ActiveCell IsNot Nothing Then
            Try
                Dim item As ActionResultItem = CType(ActionResultsGrid.ActiveCell.Row.Data, ActionResultItem)
                ' One tab-separated line in the same column order as the cell menu: account,
                ' status name, details.
                My.Computer.Clipboard.SetText(item.Account & vbTab & item.Status.ToString & vbTab & item.Details)
            Catch ex As Exception
                MessageBox.Show("Error copying to clipboard: " & ex.Message, "Error Copying Row", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End If
    End Sub

    Private Sub CopyDetailsListItemMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If DetailsBox.SelectedItem IsNot Nothing Then
            Try
                ' Only the Details text of the selected log entry is copied, not its status.
                My.Computer.Clipboard.SetText(CType(DetailsBox.SelectedItem, ActionResultItem).Details)
            Catch ex As Exception
                MessageBox.Show("Error setting clipboard text: " & ex.Message, "Error Copying Text", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If
    End Sub

    Private Sub ExportBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ExportBtn.Click
        ' FileMode.Create below overwrites an existing file of the chosen name without a further
        ' prompt.
        Dim FileDialog As New Microsoft.Win32.SaveFileDialog With {.Filter = "Text Files (*.txt)|*.txt", .FileName = "AD Tidy Action Log.txt"}
        If FileDialog.ShowDialog.GetValueOrDefault Then
            'Export the detailed progress log
            Try
                Using fstream As New FileStream(FileDialog.FileName, FileMode.Create)
                    Using writer As New StreamWriter(fstream)
                        'Loop through items
                        For i = 0 To _DetailedProgressLog.Count - 1
                            ' Each line is the status name, a space, a tab, then the details; the
                            ' loop runs on the UI thread, the same thread that adds entries.
                            writer.WriteLine(_DetailedProgressLog(i).Status.ToString & " " & vbTab & _DetailedProgressLog(i).Details)
                        Next
                    End Using
                End Using
                MessageBox.Show("Log export complete", "Operation Complete", MessageBoxButton.OK, MessageBoxImage.Information)
            Catch ex As Exception
                MessageBox.Show("Error exporting log: " & ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If
    End Sub

End Class
