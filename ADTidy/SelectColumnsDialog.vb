''' <summary>
''' MainForm fills ColumnsListBox with the results grid's column headers before showing the form and
''' applies the ticks itself after OK, so Cancel leaves the grid as it was.
''' </summary>
Public Class SelectColumnsDialog

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
