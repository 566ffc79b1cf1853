' A dialog lets the user choose domain controllers for DomainName: either all controllers, or a
' checked subset from a list. The caller sets DomainName, the credential properties and any
' earlier SelectedDomainControllers before showing it. Load disables the choices and starts a
' worker thread that asks ActiveDirectoryHelper for the domain's controllers. SearchFinished then
' moves back to the UI thread, fills the checked list, re-enables the controls and drops earlier
' selections the search did not return. OK closes the dialog only when specific-list mode has at
' least one checked entry.
Imports Prinovan.ADTidy

Public Class SelectDCsDialog

    Private _DomainName As String
    Property DomainName() As String
        Get
            Return _DomainName
        End Get
        Set(ByVal value As String)
            _DomainName = value
        End Set
    End Property

    ''' <summary>
    ''' These are names the caller already had selected. SearchFinished checks the matching list
    ''' entries and removes, in place, any that the search did not return. Because the setter stores
    ''' the reference it is given, the caller's own list object is the one changed.
    ''' </summary>
    Private _SelectedDomainControllers As New List(Of String)
    Property SelectedDomainControllers() As List(Of String)
        Get
            Return _SelectedDomainControllers
        End Get
        Set(ByVal value As List(Of String))
            _SelectedDomainControllers = value
        End Set
    End Property

    ''' <summary>
    ''' When True, the lookup runs as the current user and ConnectAsUsername and ConnectAsPassword
    ''' are ignored. When False, both are passed to the lookup.
    ''' </summary>
    Private _UseCurrentCredentials As Boolean = True
    Property UseCurrentCredentials() As Boolean
        Get
            Return _UseCurrentCredentials
        End Get
        Set(ByVal value As Boolean)
            _UseCurrentCredentials = value
        End Set
    End Property

    Private _ConnectAsUsername As String
    Property ConnectAsUsername() As String
        Get
            Return _ConnectAsUsername
        End Get
        Set(ByVal value As String)
            _ConnectAsUsername = value
        End Set
    End Property

    Private _ConnectAsPassword As String = String.Empty
    Property ConnectAsPassword() As String
        Get
            Return _ConnectAsPassword
        End Get
        Set(ByVal value As String)
            _ConnectAsPassword = value
        End Set
    End Property

    ''' <summary>
    ''' Only specific-list mode allows checking controllers, so the list and both select buttons
    ''' follow this radio's state.
    ''' </summary>
    Private Sub SpecificRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpecificRadio.CheckedChanged
        DCListBox.Enabled = SpecificRadio.Checked

        If SpecificRadio.Checked Then
            DeselectAllBtn.Enabled = True
            SelectAllBtn.Enabled = True
        Else
            DeselectAllBtn.Enabled = False
            SelectAllBtn.Enabled = False
        End If
    End Sub

    Private Sub SelectDCsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The mode choices and OK stay disabled until SearchFinished re-enables them, so the user
        ' cannot confirm before the search has ended.
        LocalDomainRadio.Enabled = False
        SpecificRadio.Enabled = False
        OKBtn.Enabled = False

        'Should the user see the help buttons?
        Try
            ' If reading the setting throws, the error is shown and loading continues with the
            ' help button left visible.
            If My.Settings.ShowHelpBtns = False Then
                DCsHelpBtn.Visible = False
            End If
        Catch ex As Exception
            MessageBox.Show("Error loading user preferences (ShowHelpBtns preference): " & ex.Message, "Unable To Load User Preferences", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        'Start a new thread so UI is responsive while loading DCs from AD
        Dim LoadDCListThread As New Threading.Thread(AddressOf LoadDomainControllers)
        ' Start returns at once, and the thread runs LoadDomainControllers; its result reaches the
        ' form only through SearchFinished.
        LoadDCListThread.Start()

    End Sub

    ''' <summary>
    ''' Runs on the worker thread, so it touches no controls. Any exception from the lookup is
    ''' caught and becomes a failed result carrying its message, so SearchFinished is called once
    ''' whether the search worked or not.
    ''' </summary>
    Private Sub LoadDomainControllers()

        Dim DomainControllerNames As New List(Of String)
        'Default to success (if code throws an exception then we'll trap it below)
        Dim SearchSuccess As Boolean = True
        Dim SearchErrorDetails As String = String.Empty

        Try
            If UseCurrentCredentials Then
                DomainControllerNames.AddRange(ActiveDirectoryHelper.GetDomainControllers(DomainName))
            Else
                DomainControllerNames.AddRange(ActiveDirectoryHelper.GetDomainControllers(DomainName, ConnectAsUsername, ConnectAsPassword))
            End If
        Catch ex As Exception
            SearchSuccess = False
            SearchErrorDetails = ex.Message
        End Try

        SearchFinished(SearchSuccess, SearchErrorDetails, DomainControllerNames)

    End Sub

    ''' <summary>
    ''' Its signature matches SearchFinished so that Invoke can call that method again on the UI
    ''' thread.
    ''' </summary>
    Private Delegate Sub SearchFinishedDlgt(ByVal Success As Boolean, ByVal ErrorDetails As String, ByVal DCList As List(Of String))

    Private Sub SearchFinished(ByVal Success As Boolean, ByVal ErrorDetails As String, ByVal DCList As List(Of String))

        ' If the dialog was closed before the search ended, the result is dropped instead of being
        ' invoked on a disposed form.
        If Me.IsDisposed Then
            Exit Sub
        End If

        ' When called from the worker, InvokeRequired is True, and the same arguments are passed
        ' back through Invoke. The Else branch therefore runs only on the UI thread.
        If Me.InvokeRequired Then
            Me.Invoke(New SearchFinishedDlgt(AddressOf SearchFinished), New Object() {Success, ErrorDetails, DCList})
        Else

            LocalDomainRadio.Enabled = True
            SpecificRadio.Enabled = True
            OKBtn.Enabled = True
            ProgBar.Visible = False

            If Success Then
                ' The list box starts empty, so index i is also the item's position when
                ' SetItemChecked uses it. For example, {"B","A"} sorts to {"A","B"}, and "A" is
                ' added at index 0 and checked there if it was selected.
                DCList.Sort()

                For i As Integer = 0 To DCList.Count - 1
                    DCListBox.Items.Add(DCList(i))

                    'Mark user specified domain controllers as checked
                    If SelectedDomainControllers.Contains(DCList(i)) Then
                        DCListBox.SetItemChecked(i, True)
                    End If
                Next

                StatusLbl.Text = "Search complete. " & DCList.Count & " domain controllers found"

                'Check we found all the DCs specified by the user - if not, inform them
                Dim RemovedDomainControllers As New System.Text.StringBuilder()
                ' The loop walks backwards so that RemoveAt(i) does not shift entries still to be
                ' checked. With selections {X, Y} where only Y was found, i=1 keeps Y and i=0
                ' removes X, leaving {Y}.
                For i As Integer = SelectedDomainControllers.Count - 1 To 0 Step -1
                    If Not DCListBox.Items.Contains(SelectedDomainControllers(i)) Then
                        RemovedDomainControllers.Append(SelectedDomainControllers(i) & vbNewLine)
                        SelectedDomainControllers.RemoveAt(i)
                    End If
                Next

                If RemovedDomainControllers.Length > 0 Then
                    MessageBox.Show("The following domain controllers are currently selected but could not be found in the domain, so have been removed from " & _
                                    "the list of selected domain controllers:" & vbNewLine & RemovedDomainControllers.ToString & vbNewLine & "To accept these " & _
                                    "changes, click the OK button on the Select Domain Controllers window", "DC Not Found", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            Else
                StatusLbl.Text = "Error encountered during search for domain controllers"

                ' After a failure there is no list to pick from, so only the local-domain mode
                ' stays usable. A checked specific radio is moved to that mode, so that OK is
                ' accepted.
                SpecificRadio.Enabled = False
                DCListBox.Enabled = False

                If SpecificRadio.Checked Then
                    LocalDomainRadio.Checked = True
                End If

                MessageBox.Show("Unable to load list of all domain controllers in the domain due to the following error: " & ErrorDetails, "Error Loading Domain Controllers", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End If

    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click

        ' Only specific-list mode needs a checked entry; local-domain mode closes with OK
        ' regardless.
        If SpecificRadio.Checked AndAlso DCListBox.CheckedItems.Count < 1 Then
            MessageBox.Show("Please select at least 1 domain controller from the list or choose to use all domain controllers in the domain or forest", _
                            "No Domain Controllers Selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub DCsHelpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DCsHelpBtn.Click
        Utility.ShowHelpDialog(Utility.ApplicationPart.SelectDomainControllers)
    End Sub

    Private Sub LocalDomainRadio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LocalDomainRadio.CheckedChanged
        ' This uses the same rule as the SpecificRadio handler, so the list is enabled only while
        ' specific mode is checked.
        DCListBox.Enabled = SpecificRadio.Checked
    End Sub

    Private Sub SelectAllBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllBtn.Click
        ' Every entry is checked by index. If the search failed or found nothing, the loop body
        ' never runs.
        For i As Integer = 0 To DCListBox.Items.Count - 1
            DCListBox.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub DeselectAllBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeselectAllBtn.Click
        ' Every entry is cleared by index. This leaves the checked count at zero, which OK then
        ' rejects in specific-list mode.
        For i As Integer = 0 To DCListBox.Items.Count - 1
            DCListBox.SetItemChecked(i, False)
        Next
    End Sub

End Class
