Public Class DateEntryForm
    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        ' Only the date parts are compared, so today is accepted whatever time the picker holds.
        ' Yesterday is rejected and the dialog stays open.
        If Me.ExpiryDatePicker.Value.Date < Today.Date Then 'Have to make sure that the date selected is in the future
            MessageBox.Show("Please select either today's date or a date in the future", "Invalid Expiry Date", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            'All OK so close the form and return dialogresult of Ok
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
End Class
