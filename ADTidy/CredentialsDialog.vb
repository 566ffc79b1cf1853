''' <summary>
''' Dialog that asks whether to use the current account or an entered username and password, and
''' closes with OK or Cancel. The radio handler switches the credential fields and the OK button
''' between the two options, and the text handler re-enables OK once a username is typed. OK also
''' refuses to close without a username when the alternate account is chosen.
''' </summary>
Public Class CredentialsDialog

#Region "Event Handlers"
    Private Sub CancelBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub OKBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        ' Second guard behind the disabled button, so OK never returns with the alternate account
        ' chosen and an empty username.
        If (Me.AlternateUserRadio.Checked = True) AndAlso (Me.UsernameBox.TextLength < 1) Then
            MessageBox.Show("Please enter a username or select the option to use the security context of the account that is running this application", "No Username Entered", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both when this option becomes checked and when it becomes unchecked, so
    ''' one handler covers moving either way.
    ''' </summary>
    Private Sub CurrentUserChk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrentUserRadio.CheckedChanged

        If Me.CurrentUserRadio.Checked Then
            ' if current user is checked, then clear username and password and disable
            Me.UsernameBox.Clear()
            Me.PasswordBox.Clear()
        End If
       
        Me.UserLbl.Enabled = Me.AlternateUserRadio.Checked
        Me.UsernameBox.Enabled = Me.AlternateUserRadio.Checked
        Me.PassLbl.Enabled = Me.AlternateUserRadio.Checked
        Me.PasswordBox.Enabled = Me.AlternateUserRadio.Checked

        ' Choosing the alternate account disables OK, and UsernameBox_TextChanged turns it back on
        ' once a username has text.
        Me.OKBtn.Enabled = Me.CurrentUserRadio.Checked

    End Sub
#End Region

    Private Sub UsernameBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsernameBox.TextChanged
        If Me.AlternateUserRadio.Checked Then
            Me.OKBtn.Enabled = Me.UsernameBox.TextLength > 0
        End If
    End Sub

    ''' <summary>
    ''' Lets a caller prefill the username before showing the dialog, so the user only has to type
    ''' the password.
    ''' </summary>
    Private Sub CredentialsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' if a username is present, then set focus to password
        If Me.UsernameBox.TextLength > 0 Then Me.PasswordBox.Select()
    End Sub
End Class
