Imports ADTidy
Imports Prinovan.ADTidy

''' <summary>
''' Performing actions. Mono has no System.DirectoryServices.ActiveDirectory, so an action's bind to
''' the domain fails here and shows its own error in the progress log; on Windows it runs.
''' </summary>
Public Class ActionTests

    ''' <summary>Shows a MainForm whose grid holds the named user accounts, none ticked.</summary>
    Private Shared Function MainFormWithAccounts(ParamArray names As String()) As MainForm
        Dim frm As MainForm = MainFormHelpers.OpenMainForm()
        ' Each name becomes an Account with only AccountName set, and the grid keeps the order of
        ' the names. That is why ticking row 0 selects alice and why the later check expects the
        ' keys alice then bob.
        MainFormHelpers.ShowUsers(frm, names.Select(Function(n) New Account With {.AccountName = n}).ToArray())
        Return frm
    End Function

    ''' <summary>
    ''' Three clicks go through the checks in turn. The first has no action chosen, and the second
    ''' has the disable action chosen but no row ticked. The third has one row ticked, and its
    ''' confirmation gets DialogResult.No, so no action is performed.
    ''' </summary>
    <Fact>
    Public Sub ActionAsksForAnActionTickedAccountsAndConfirmation()
        Ui.Run(Sub()
                   Using frm As MainForm = MainFormWithAccounts("alice", "bob")
                       Dim titles As List(Of String) = Ui.WithModals(Sub() frm.ActionBtn.PerformClick())
                       ' The index is found by type rather than by position, so the test does not
                       ' rely on the order of the combo box items. FindIndex gives -1 when no
                       ' AccountDisableAction is listed.
                       frm.ActionsCbo.SelectedIndex = frm.ActionsCbo.Items.Cast(Of Object).ToList.FindIndex(Function(a) TypeOf a Is AccountDisableAction)
                       titles.AddRange(Ui.WithModals(Sub() frm.ActionBtn.PerformClick()))
                       ' Ticking only row 0 leaves exactly one account selected, which matches the
                       ' "on 1 account(s)" expected in the third title.
                       frm.ResultsDGV.Rows(0).Cells("SelectedCol").Value = True
                       titles.AddRange(Ui.WithModals(Sub() frm.ActionBtn.PerformClick(), Sub(f) Ui.Answer(f, DialogResult.No)))
                       ' Each title is cut at its first colon, so only the caption is compared
                       ' here. The whole third title is then searched for the account count.
                       Assert.Equal({"No Action Selected", "No Accounts Selected", "Confirm Action"}, titles.Select(Function(t) t.Split(":"c)(0)))
                       Assert.Contains("on 1 account(s)", titles(2))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ProgressFormLogsTheActionAndSavesTheLog()
        ' A GUID file name in the temp folder keeps separate runs from reading each other's log.
        ' The file is read only after the form has been disposed.
        Dim logFile As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString & ".txt")
        Ui.Run(Sub()
                   Dim action As New TestAction
                   Using progress As New ActionProgressForm With {.SpecifiedAction = action}
                       progress.Show()
                       ' Mono's TextBox can fail when text arrives before it is first shown.
                       Ui.WaitUntil(Function() progress.LogBox.Visible)
                       ' Go is set only once the log box is visible, so TestAction's three report
                       ' lines reach a box that can already take text.
                       action.Go.Set()
                       ' The cancel button's caption turning to Close is the sign that the action
                       ' has completed.
                       Ui.WaitUntil(Function() progress.CancelBtn.Text = "Close")
                       Ui.WithModals(Sub() progress.SaveBtn.PerformClick(), Sub(f) MainFormHelpers.ChooseFile(f, logFile))
                       Assert.Equal("Operation Complete", progress.Text)
                   End Using
               End Sub)
        ' The expected lines show what the log adds to each AccountActionEventArgs field. The
        ' first field is written as is, the second gets WARNING and the third gets ERROR, each
        ' after a space. A closing line carries TestAction's count of 1.
        Dim log As String = IO.File.ReadAllText(logFile)
        Assert.Contains(" bob is now disabled", log)
        Assert.Contains(" WARNING: carol could not be found", log)
        Assert.Contains(" ERROR: the domain did not answer", log)
        Assert.Contains("Operation complete - 1 accounts modified", log)
    End Sub

    ''' <summary>
    ''' PerformAction runs on the test thread with no form, so plain handlers catch both events.
    ''' </summary>
    <Fact>
    Public Sub ActionReportsWhenItCannotBindToTheDomain()
        ' Without System.DirectoryServices.ActiveDirectory (Mono) every action ends here.
        Dim action As New AccountDisableAction With {.TargetAccounts = New Dictionary(Of String, String) From {{"bob", "Never"}}}
        Dim errors As New List(Of String)
        Dim outcome As String = Nothing
        ' Every progress event adds its ErrorDetails. Single then requires exactly one event,
        ' which means the bind error must be the only thing reported.
        AddHandler action.ProgressUpdated, Sub(s, e) errors.Add(e.ErrorDetails)
        ' Joining the two values gives a string such as "False 0". Completed passes the cancel
        ' flag and then the count, in the same order as OnCompleted(Me, False,
        ' Me.AccountsModified).
        AddHandler action.Completed, Sub(s, cancelled, modified) outcome = cancelled & " " & modified
        action.PerformAction()
        Assert.StartsWith("The following error was encountered whilst attempting to bind to the domain: ", errors.Single())
        Assert.Equal("False 0", outcome)
    End Sub

    ''' <summary>
    ''' An action that waits until the test lets it go, then reports a line of each kind and ends
    ''' having modified one account; or, cancelled first, ends as cancelled.
    ''' </summary>
    Private Class TestAction
        Inherits AccountAction
        ''' <summary>
        ''' The test sets this to release PerformAction. A ManualResetEventSlim stays set, so any
        ''' later wait on it returns at once.
        ''' </summary>
        Public ReadOnly Go As New Threading.ManualResetEventSlim
        Public Overrides ReadOnly Property Type As AccountActionType = AccountActionType.Disable
        Public Overrides Sub PerformAction()
            ' The loop waits in 20 ms slices, so a cancel is noticed even when Go is never set.
            ' Whichever comes first decides the outcome: Go reports three lines and ends with
            ' (False, 1), while Cancelled ends with (True, 0).
            Do Until Cancelled
                If Go.Wait(20) Then
                    OnProgressUpdated(Me, New AccountActionEventArgs("bob is now disabled", String.Empty, String.Empty))
                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "carol could not be found", String.Empty))
                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "the domain did not answer"))
                    OnCompleted(Me, False, 1)
                    Return
                End If
            Loop
            ' This line is reached only when Cancelled became true before Go was set. That is the
            ' case in MultipleActionsRunInTurnAndClearTheTicks, which never sets Go.
            OnCompleted(Me, True, 0)
        End Sub
    End Class

    ''' <summary>
    ''' Neither TestAction is ever released, so both end through the cancelled path. Each one
    ''' therefore produces one Cancel Operation question and one Continue With Remaining Actions
    ''' question.
    ''' </summary>
    <Fact>
    Public Sub MultipleActionsRunInTurnAndClearTheTicks()
        Ui.Run(Sub()
                   Using frm As MainForm = MainFormWithAccounts("alice", "bob")
                       ' Ticking every row first is what lets both actions target alice and bob,
                       ' and it gives the final check ticks to clear.
                       frm.SelectBtn.PerformClick()
                       Dim actions As AccountAction() = {New TestAction, New TestAction}
                       Dim logs As New List(Of String)
                       Dim titles As List(Of String) = Ui.WithModals(
                           Sub() frm.MultipleActionsBtn.PerformClick(),
                           Sub(f)
                               If TypeOf f Is MultipleActionsForm Then
                                   Dim dlg As MultipleActionsForm = DirectCast(f, MultipleActionsForm)
                                   ' Adding goes through MainForm.ConfigureSelectedAction, which needs
                                   ' System.DirectoryServices.ActiveDirectory; the list is filled here.
                                   For Each action As AccountAction In actions
                                       ' Both actions get the accounts that the dialog holds as
                                       ' selected, in place of the configuration step.
                                       action.TargetAccounts = dlg.SelectedAccounts
                                   Next
                                   dlg.ActionsListbox.Items.AddRange(actions)
                                   dlg.OKBtn.PerformClick()
                               ElseIf TypeOf f Is ActionProgressForm Then
                                   ' Each action is cancelled; the form then asks whether to go on.
                                   Dim progress As ActionProgressForm = DirectCast(f, ActionProgressForm)
                                   ' The first click cancels the running action. Once the caption
                                   ' reads Close, the second click closes the form.
                                   progress.CancelBtn.PerformClick()
                                   Ui.WaitUntil(Function() progress.CancelBtn.Text = "Close")
                                   logs.Add(progress.LogBox.Text)
                                   progress.CancelBtn.PerformClick()
                               Else
                                   ' Every other modal here is a question, and Yes both confirms
                                   ' each cancel and agrees to go on with the remaining action.
                                   Ui.Answer(f, DialogResult.Yes)
                               End If
                           End Sub)
                       Assert.All(actions, Sub(a) Assert.Equal({"alice", "bob"}, a.TargetAccounts.Keys))
                       Assert.Equal(2, titles.Where(Function(t) t.StartsWith("Cancel Operation")).Count)
                       Assert.Equal(2, titles.Where(Function(t) t.StartsWith("Continue With Remaining Actions")).Count)
                       ' The count of 0 comes from TestAction's cancelled ending, OnCompleted(Me,
                       ' True, 0).
                       Assert.All(logs, Sub(log) Assert.Contains("Operation cancelled by user - 0 accounts modified.", log))
                       Assert.All(frm.ResultsDGV.Rows.Cast(Of DataGridViewRow), Sub(r) Assert.False(CBool(r.Cells("SelectedCol").Value)))
                   End Using
               End Sub)
    End Sub

End Class
