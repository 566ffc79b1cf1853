' Fetches a status snapshot from the ADTidy server on a background thread and shows it in the
' window. Loading the window or pressing refresh disables the refresh button, shows the busy panel
' and starts a worker. The worker reports back through GetServerStatusFinished, which moves to the
' UI thread, restores the controls, shows any error and binds the status and its activity log. A
' context menu item copies the selected activity entry's details to the clipboard.
Imports System.Threading
Imports System.Windows
Imports Prinovan.ADTidy.Shared

''' <summary>
''' Window for showing the current ADTidy server status and activity
''' </summary>
Public Class ServerStatusWindow

#Region " Methods - Event Handlers "

    ''' <summary>
    ''' Closes the window
    ''' </summary>
    Private Sub CloseBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CloseBtn.Click

        Me.Close()
    End Sub

    ''' <summary>
    ''' Refresh status data
    ''' </summary>
    Private Sub RefreshBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RefreshBtn.Click

        RefreshData()
    End Sub

    ''' <summary>
    ''' Window load handler
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        RefreshData()
    End Sub

    ''' <summary>
    ''' Copy current activity item details to the clipboard
    ''' </summary>
    Private Sub CopyMenuItem_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If ActivityListBox.SelectedItem IsNot Nothing Then
            Try
                ' The cast relies on the list holding ProgressUpdateItem objects; any exception
                ' here, including a failed cast, ends in the message box below.
                My.Computer.Clipboard.SetText(DirectCast(ActivityListBox.SelectedItem, ProgressUpdateItem).Details)
            Catch ex As Exception
                MessageBox.Show("Error setting clipboard text: " & ex.Message, "Error Copying", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End If
    End Sub

#End Region

#Region " Methods - Helper "

    ''' <summary>
    ''' Refresh the server status details
    ''' </summary>
    Private Sub RefreshData()

        ' Refresh stays disabled until GetServerStatusFinished re-enables it, so requests cannot
        ' overlap.
        RefreshBtn.IsEnabled = False
        StatusPanel.Visibility = Windows.Visibility.Visible

        Dim statusThread As New Thread(AddressOf GetServerStatus)
        ' As a background thread, a request still in progress does not keep the process running
        ' after the app exits.
        statusThread.IsBackground = True
        statusThread.Name = "GET_SERVER_STATUS_THREAD"
        statusThread.Start()
    End Sub

    ''' <summary>
    ''' Gets the current server status
    ''' </summary>
    Private Sub GetServerStatus()
        Dim ErrorMessage As String = String.Empty
        Dim Status As ServerStatus = Nothing
        Try
            Using client As New ADTidyServerClient(Core.ServerName, Core.ServerPortNumber)
                ' If the compatibility check throws, Status stays Nothing and only the error
                ' message is reported.
                Core.ValidateClientServerCompatibility(client)
                Status = client.GetServerStatus()
            End Using
        Catch ex As Exception
            ErrorMessage = ex.Message
        Finally
            ' Placed in Finally so the UI is restored on both success and failure; an empty
            ' ErrorMessage means no error occurred.
            GetServerStatusFinished(Status, ErrorMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the server status details once they have been retrieved
    ''' </summary>
    Private Sub GetServerStatusFinished(Status As ServerStatus, ErrorMessage As String)
        If Me.Dispatcher.CheckAccess() = False Then
            ' Re-enters this same method on the UI thread with the same arguments, and the worker
            ' waits until it returns.
            Me.Dispatcher.Invoke(New Action(Of ServerStatus, String)(AddressOf GetServerStatusFinished), Status, ErrorMessage)
        Else
            ' Skips all UI updates if the window was closed while the request was running.
            If Me.IsLoaded Then
                RefreshBtn.IsEnabled = True
                StatusPanel.Visibility = Windows.Visibility.Collapsed
                If String.IsNullOrEmpty(ErrorMessage) = False Then
                    MessageBox.Show("Error getting status details from server: " & ErrorMessage, "Error Getting Status", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
                ' After a failure Status is Nothing, so the previously bound data stays on screen.
                If Status IsNot Nothing Then
                    StatusGrid.DataContext = Status
                    ActivityListBox.ItemsSource = Status.ActivityLog
                End If
            End If
        End If
    End Sub

#End Region

End Class
