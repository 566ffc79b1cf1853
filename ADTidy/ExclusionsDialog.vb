''' <summary>
''' The caller loads UsernameListbox before showing the form and reads its items back only after OK,
''' so Cancel leaves the caller's exclusion list as it was.
''' </summary>
Public Class ExclusionsDialog

    Private _UsersOrComputers As Boolean = True
    ''' <summary>
    ''' True for user accounts, False for computer accounts. Only the wording and picture follow it;
    ''' names are kept exactly as typed either way.
    ''' </summary>
    Property UsersOrComputers() As Boolean
        Get
            Return _UsersOrComputers
        End Get
        Set(ByVal value As Boolean)
            _UsersOrComputers = value
        End Set
    End Property

    Private Sub ExclusionsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The designer holds the user account wording, so only computers need new text. A computer's
        ' account name (sAMAccountName) ends with a $, and the search matches on that name.
        If Not UsersOrComputers Then
            DescriptionLbl.Text = "Specify the computer accounts that should not be included in your search results (account names end with $, e.g. PC01$)"
            PromptLbl.Text = "Computer name:"
            MainImage.Image = My.Resources.Resources.monitor_zoom_48
        End If
    End Sub

    ''' <summary>
    ''' AddBtn is the AcceptButton, so Enter in the name box adds the name instead of closing the form.
    ''' An empty name is not added.
    ''' </summary>
    Private Sub AddBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddBtn.Click
        Dim AccountName As String = AccountNameBox.Text.Trim()

        If AccountName.Length > 0 Then
            UsernameListbox.Items.Add(AccountName)
        End If

        AccountNameBox.Clear()
        AccountNameBox.Focus()
    End Sub

    Private Sub RemoveBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveBtn.Click
        ' With nothing selected SelectedIndex is -1 and the list is left alone.
        If UsernameListbox.SelectedIndex >= 0 Then
            UsernameListbox.Items.RemoveAt(UsernameListbox.SelectedIndex)
        End If
    End Sub

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
