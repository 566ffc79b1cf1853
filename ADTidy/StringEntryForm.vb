' A modal dialog that collects one line of text, refuses to close with OK while the box is empty,
' closes with Cancel at any time, and can list the placeholder variables the text may contain.
Option Explicit On
Option Strict On

Public Class StringEntryForm
    Private Sub OKBtn_Click(ByVal sender As System.Object, _
                             ByVal e As System.EventArgs) Handles OKBtn.Click
        'Validate input

        If ParameterBox.TextLength < 1 Then
            MessageBox.Show("Empty value is not allowed - please enter valid input or click the Cancel button to cancel the operation", "Invalid Input", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Leaving without setting DialogResult keeps the dialog open so the user can correct
            ' the entry.
            Exit Sub
        End If

        ' Setting DialogResult on a form shown modally closes it and returns OK from ShowDialog.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles CancelBtn.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Only shows information; it does not change the text box.
    ''' </summary>
    Private Sub VariablesBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VariablesBtn.Click
        'Display a brief list of variables that can be used within this textbox

        MessageBox.Show("You may use the following variables in this text entry window:" & vbCrLf & vbCrLf & _
                        "%ACCOUNTNAME% - The name of the user or computer account that the action is currently being performed on" & vbCrLf & vbCrLf & _
                        "%CURRENTDATE% - Today's date" & vbCrLf & vbCrLf & _
                        "%CURRENTTIME% - The current time" & vbCrLf & vbCrLf & _
                        "%LASTLOGON% - The last logon date (and time) for the account that the action is currently being performed on" & vbCrLf & vbCrLf & _
                        "%ADMIN% - The username of the account that is running AD Tidy and performing this action", _
                        "Variable Definitions", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
