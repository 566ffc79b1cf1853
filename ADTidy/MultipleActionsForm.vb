Option Explicit On
Option Strict On

Imports Prinovan.ADTidy

''' <summary>
''' Lets the user build an ordered list of configured actions for the chosen accounts and then runs
''' them one at a time. The list order is the run order.
''' </summary>
Public Class MultipleActionsForm
    ''' <summary>
    ''' Starts empty, so actions added before this is assigned get no accounts.
    ''' </summary>
    Private _SelectedAccounts As New Dictionary(Of String, String)
    Private _UsersOrComputers As Boolean

    Public Property SelectedAccounts() As Dictionary(Of String, String)
        Get
            Return _SelectedAccounts
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _SelectedAccounts = value
        End Set
    End Property

    Public Property UsersOrComputers() As Boolean
        Get
            Return _UsersOrComputers
        End Get
        Set(ByVal value As Boolean)
            _UsersOrComputers = value
        End Set
    End Property

    Private Sub MultipleActionsForm_Load(ByVal sender As System.Object, _
                                          ByVal e As System.EventArgs) Handles MyBase.Load
        'Initialise form

        LoadActions()
    End Sub

    ''' <summary>
    ''' Each call creates fresh action objects. The combobox never holds an object that is already
    ''' in the list.
    ''' </summary>
    Private Sub LoadActions()
        'Display list of account management actions that can be included in the list

        Try
            ActionsCbo.Items.Clear()
            ActionsCbo.Items.AddRange(New Object() {New AccountAddToGroupAction, New AccountDeleteHomeDriveAction, _
                                                    New AccountDisableAction, New AccountEnableAction, _
                                                    New AccountHideFromGALAction, New AccountMoveAction, _
                                                    New AccountRemoveAllGroupsAction, New AccountRemoveGroupAction, _
                                                    New AccountSetDescriptionAction, New AccountSetExpiryDateAction})
            ' The list always has ten entries, so index 0 is valid. After each Add, the selection
            ' goes back to the first action.
            ActionsCbo.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show("Error loading available actions: " & ex.Message, "Error Loading Actions", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles CancelBtn.Click
        'Close the dialog

        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub RemoveBtn_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles RemoveBtn.Click
        'Remove the selected action from the list of actions to be performed

        If ActionsListbox.SelectedItem IsNot Nothing Then
            'Remove action from action list
            ActionsListbox.Items.Remove(ActionsListbox.SelectedItem)
        End If
    End Sub

    Private Sub AddBtn_Click(ByVal sender As System.Object, _
                             ByVal e As System.EventArgs) Handles AddBtn.Click
        'Add the selected action to the list of actions to be performed
        'Allow the user to configure the action (if parameters are required)

        If ActionsCbo.SelectedItem IsNot Nothing Then
            'Cast selected item to AccountAction (all actions in the combobox should inherit from AccountAction, so this is safe)
            Dim NewAction As AccountAction = DirectCast(ActionsCbo.SelectedItem, AccountAction)
            ' Assign SelectedAccounts before any action is added, since each action takes the
            ' value held at that moment.
            NewAction.TargetAccounts = SelectedAccounts

            ' Only a configuration that returns True puts the object into the list. Otherwise it
            ' is discarded by the reload below.
            If MainForm.ConfigureSelectedAction(NewAction, UsersOrComputers, False) = True Then
                'Configuration is OK, add action to list
                ActionsListbox.Items.Add(ActionsCbo.SelectedItem)
            End If

            'Reload the available actions (to allow another action with the same parameters to be added)
            LoadActions()
        End If
    End Sub

    Private Sub OKBtn_Click(ByVal sender As System.Object, _
                             ByVal e As System.EventArgs) Handles OKBtn.Click
        'Perform actions in list

        'Perform actions
        If ActionsListbox.Items.Count > 0 Then
            ' The actions run one after another in list order. Each progress dialog is modal, so
            ' the next action waits for the last one.
            For n As Integer = 0 To ActionsListbox.Items.Count - 1
                'Show a progress form for each action in the list
                Using ActionForm As New ActionProgressForm
                    'Set the details for the form
                    ActionForm.SpecifiedAction = DirectCast(ActionsListbox.Items(n), AccountAction)
                    ActionForm.TitleLbl.Text = ActionsListbox.Items(n).ToString

                    ' Uses n + 1 so the log counts from one, e.g. "Starting action 1 of 3".
                    Utility.WriteDebugEntry("Starting action " & CStr(n + 1) & " of " & ActionsListbox.Items.Count & "...")
                    'Show form and perform action
                    ActionForm.ShowDialog()

                    'Check for cancellation
                    If ActionForm.Cancelled = True Then
                        'Ask user if they would like to cancel remaining actions
                        If MessageBox.Show("The last action was cancelled at your request - would you like to continue performing any remaining actions?", _
                                           "Continue With Remaining Actions", MessageBoxButtons.YesNo, MessageBoxIcon.Question) _
                            <> Windows.Forms.DialogResult.Yes Then
                            ' Actions already run are not undone, yet the dialog still reports
                            ' Cancel.
                            DialogResult = Windows.Forms.DialogResult.Cancel
                            Exit Sub
                        End If
                    End If
                End Using
            Next
        Else
            'No actions selected
            MessageBox.Show("Please add at least one action to the list of actions to be performed or click the Cancel button if " & _
                            "you do not wish to perform any actions", _
                            "No Actions Selected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' No DialogResult is set, so the form stays open for the user to add an action.
            Exit Sub
        End If

        'Close dialog
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
