' Dialog that fills a tree with the domains from ActiveDirectoryHelper.GetDomains as top-level
' nodes, each drawn with the domain icon, and closes with OK only when a node is selected. A
' failure to load the icon only shows an error, while a failure to load the domains shows an error
' and sets the result to Cancel.
Imports Prinovan.ADTidy

Public Class DomainDialog

    Private Sub CancelBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub OKBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        ' With no selection, DialogResult stays unset and the dialog stays open.
        If Me.DomainTree.SelectedNode IsNot Nothing Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub DomainDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' set up image list
        Try
            Me.DomainImage.Images.Add(ActiveDirectoryIcon.GetIcon(ActiveDirectoryIcon.ActiveDirectoryIconType.Domain))
        Catch ex As Exception
            MessageBox.Show("Unable to load domain icon due to the following error: " & ex.Message, "Error Loading Icon", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            ' load domains and add to tree
            Dim Domains As Generic.List(Of String) = ActiveDirectoryHelper.GetDomains

            For i = 0 To Domains.Count - 1
                ' The domain name serves as both the node key and its text. Image index 0 is the
                ' icon added above.
                Me.DomainTree.Nodes.Add(Domains(i), Domains(i), 0)
            Next
        Catch ex As Exception
            MessageBox.Show("Unable to load domains due to the following error: " & ex.Message, "Error Loading Domain", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Setting DialogResult here makes the caller get Cancel when domains cannot be listed.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Try
    End Sub

    Private Sub DomainTree_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles DomainTree.AfterSelect
        Me.OKBtn.Enabled = Me.DomainTree.SelectedNode IsNot Nothing
    End Sub
End Class
