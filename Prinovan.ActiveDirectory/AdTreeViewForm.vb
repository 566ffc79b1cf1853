Imports System.DirectoryServices

''' <summary>
''' Shows the containers and organizational units of one domain as a tree. Children of a node are
''' read from the directory only when the node is first expanded.
''' </summary>
Friend Class AdTreeViewForm

    Public Username As String = String.Empty
    Public Password As String = String.Empty
    Public DomainName As String = String.Empty
    Public SelectedContainerPath As String = String.Empty

    ''' <summary>
    ''' Binds with the given credentials, or with the current ones when no username is set.
    ''' </summary>
    Private Function GetEntry(ByVal DistinguishedName As String) As DirectoryEntry
        If Username = String.Empty Then
            Return New DirectoryEntry("LDAP://" & DomainName & "/" & DistinguishedName)
        Else
            Return New DirectoryEntry("LDAP://" & DomainName & "/" & DistinguishedName, Username, Password, AuthenticationTypes.Secure)
        End If
    End Function

    ''' <summary>
    ''' A node's Tag holds its distinguished name. A node that has not been read yet holds one empty
    ''' child, so that it can be expanded.
    ''' </summary>
    Private Function AddContainerNode(ByVal Nodes As TreeNodeCollection, ByVal Name As String, ByVal DistinguishedName As String) As TreeNode
        Dim Node As TreeNode = Nodes.Add(Name)
        Node.Tag = DistinguishedName
        Node.Nodes.Add(String.Empty)
        Return Node
    End Function

    Private Sub AdTreeViewForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' corp.example.com becomes DC=corp,DC=example,DC=com
            Dim DomainPath As String = "DC=" & DomainName.Replace(".", ",DC=")
            Using Root As DirectoryEntry = GetEntry(DomainPath)
                ' Reading the entry's properties makes the bind happen now, so a failure is shown here.
                Root.RefreshCache()
            End Using
            AddContainerNode(ContainerTree.Nodes, DomainName, DomainPath).Expand()
        Catch ex As Exception
            MessageBox.Show("Unable to connect to the " & DomainName & " domain due to the following error: " & ex.Message, "Error Connecting To Domain", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ContainerTree_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles ContainerTree.BeforeExpand
        ' Only a node still holding its empty placeholder child needs reading.
        If e.Node.Nodes.Count <> 1 OrElse e.Node.Nodes(0).Tag IsNot Nothing Then Exit Sub
        e.Node.Nodes.Clear()

        Try
            Using Parent As DirectoryEntry = GetEntry(CStr(e.Node.Tag))
                Using Searcher As New DirectorySearcher(Parent, "(|(objectClass=organizationalUnit)(objectClass=container))", New String() {"distinguishedName"}, SearchScope.OneLevel)
                    Using Results As SearchResultCollection = Searcher.FindAll
                        For Each Result As SearchResult In Results
                            Dim DistinguishedName As String = CStr(Result.Properties("distinguishedName")(0))
                            ' The name shown is the value of the first RDN: OU=Staff,DC=corp gives Staff.
                            Dim FirstRdn As String = DistinguishedName.Split(","c)(0)
                            AddContainerNode(e.Node.Nodes, FirstRdn.Substring(FirstRdn.IndexOf("="c) + 1), DistinguishedName)
                        Next
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("Unable to read the contents of " & CStr(e.Node.Tag) & " due to the following error: " & ex.Message, "Error Reading Container", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ContainerTree_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ContainerTree.AfterSelect
        Me.OKBtn.Enabled = Not (Me.ContainerTree.SelectedNode Is Nothing)
    End Sub

    Private Sub OKBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        SelectedContainerPath = CStr(ContainerTree.SelectedNode.Tag)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

End Class
