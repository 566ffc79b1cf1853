''' <summary>
''' Utility.ShowHelpDialog sets SummaryLbl and DescriptionBox before showing this form, so the form
''' itself holds no help text.
''' </summary>
Public Class HelpDialog

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        ' OKBtn is both the AcceptButton and the CancelButton, so Enter and Escape close the form too.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
