Imports Prinovan.ADTidy

Public Class ActionProgressForm
    Private Busy As Boolean = True 'Assume we are initially busy performing an action
    Private WithEvents _SpecifiedAction As AccountAction
    Private _Cancelled As Boolean
    Private Sub ActionProgressForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Busy stays True until Finished runs, so closing is refused while the action runs and the
        ' user is offered cancellation instead.
        If Busy = True Then
            e.Cancel = True
            CancellationRoutine()
        End If
    End Sub

    Public Property SpecifiedAction As AccountAction
        Get
            Return _SpecifiedAction
        End Get
        Set(ByVal value As AccountAction)
            _SpecifiedAction = value
        End Set
    End Property

    Public Property Cancelled As Boolean
        Get
            Return _Cancelled
        End Get
        Set(ByVal value As Boolean)
            _Cancelled = value
        End Set
    End Property


    Private Sub ActionProgressForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If _SpecifiedAction Is Nothing Then
            MessageBox.Show("No action passed to progress form. This is an internal program error, please restart the program and report the issue to support@maker.example")
            Return
        End If

        'Perform the action in an external thread so that the UI remains responsive to any interraction from the user
        Dim ActionThread As New Threading.Thread(AddressOf PerformActionAsync)
        ' The thread is not a background thread, so the process stays alive until PerformAction
        ' returns.
        ActionThread.Start()
    End Sub

    Private Sub PerformActionAsync()
        _SpecifiedAction.PerformAction()
    End Sub

    Private Sub CancellationRoutine()
        'Check if the user wants to cancel the current operation
        If MessageBox.Show("Are you sure you want to cancel the requested action?" & vbNewLine & "Any changes that have already been made to Active Directory accounts will not be reversed but no further changes will be made", "Cancel Operation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' Cancel only asks the action to stop; the form stays busy until the action raises
            ' Completed.
            SpecifiedAction.Cancel()
            Cancelled = True
            CancelBtn.Text = "Cancelling..."
            CancelBtn.Enabled = False
            Utility.WriteDebugEntry("User requested cancellation of action currently in progress (" & _SpecifiedAction.ToString & ")")
        End If
    End Sub

    ''' <summary>
    ''' The Cancelled argument is the action's own report and shadows the form's property of the
    ''' same name.
    ''' </summary>
    Private Sub _SpecifiedAction_Completed(ByVal Sender As Object, ByVal Cancelled As Boolean, ByVal NumberOfAccountsModified As Integer) Handles _SpecifiedAction.Completed
        Finished(Cancelled, NumberOfAccountsModified)
    End Sub

    Private Sub Finished(ByVal Cancelled As Boolean, ByVal NumberOfAccountsModified As Integer)
        ' Completed is raised on the worker thread; Invoke waits until the UI thread has applied
        ' the update.
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean, Integer)(AddressOf Finished), Cancelled, NumberOfAccountsModified)
        Else
            'The action has completed, change controls on this form appropriately (enable the close button, update title text etc)
            Busy = False
            ProgBar.Style = ProgressBarStyle.Blocks
            CancelBtn.Enabled = True
            CancelBtn.Text = "Close"
            Me.Text = "Operation Complete"

            If Cancelled = True Then
                AppendToLog("Operation cancelled by user - " & NumberOfAccountsModified & " accounts modified.")
            Else
                AppendToLog("Operation complete - " & NumberOfAccountsModified & " accounts modified. Review this log for any warnings or errors")
            End If
        End If
    End Sub

    Private Sub _SpecifiedAction_ProgressUpdated(ByVal sender As Object, ByVal e As Prinovan.ADTidy.AccountActionEventArgs) Handles _SpecifiedAction.ProgressUpdated
        'The ProgressUpdated event can be fired to indicate if a warning or error has occured, or progress has been made 
        'log the information accordingly
        If e.InformationDetails <> String.Empty Then
            AppendToLog(e.InformationDetails)
        ElseIf e.WarningDetails <> String.Empty Then
            AppendToLog("WARNING: " & e.WarningDetails)
        ElseIf e.ErrorDetails <> String.Empty Then
            AppendToLog("ERROR: " & e.ErrorDetails)
        End If
    End Sub

    Private Sub AppendToLog(ByVal Message As String)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf AppendToLog), Message)
        Else
            ' Each entry is trimmed and prefixed with the local time. The untrimmed message goes
            ' to the debug log.
            LogBox.AppendText(Now.ToString & " " & Message.Trim & vbNewLine)
            Utility.WriteDebugEntry(Message)
        End If
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        ' Behaviour depends on the button text, so these strings must match those set in
        ' CancellationRoutine and Finished; "Cancelling..." matches neither.
        If CancelBtn.Text = "Cancel Action" Then 'Button text will show Close when the operation has completed
            CancellationRoutine()
        ElseIf CancelBtn.Text = "Close" Then
            ' Busy is False once Finished has run, so FormClosing lets this close go through.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub SaveBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveBtn.Click
        Using Dialog As New SaveFileDialog
            Dialog.Filter = "Text Files (*.txt)|*.txt"
            Dialog.FileName = "AdTidyActionLog.txt" 'Provide default name for save file
            If Dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Try
                    IO.File.WriteAllText(Dialog.FileName, Me.LogBox.Text) 'Attempt to save the file
                Catch ex As Exception 'Handle any exceptions that may occur whilst saving the file
                    MessageBox.Show("The following error was encountered whilst trying to save the file: " & ex.Message, "Error Saving File", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using
    End Sub
End Class
