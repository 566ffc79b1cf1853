''' <summary>
''' Shows the about box: loading fills the version and build-date labels, the close button closes
''' the form, and the link label opens the product website, showing a warning instead if the launch
''' throws.
''' </summary>
Public Class AboutForm

    Private Sub AboutForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Shows the running assembly's version, the same value the update check compares against.
        VersionLbl.Text = My.Application.Info.Version.ToString
        BuildDateLbl.Text = "20th October 2011"
    End Sub


    Private Sub CloseBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseBtn.Click
        Me.Close()
    End Sub

    Private Sub WebLinkLbl_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WebLinkLbl.LinkClicked
        Try
            ' Passing a URL to Process.Start lets the shell open it in the default browser.
            System.Diagnostics.Process.Start("http://www.toolmaker.example")

        Catch ex As Exception
            MessageBox.Show("Unable to launch default web browser - please manually navigate to www.toolmaker.example", "Error Launching Browser", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub
End Class
