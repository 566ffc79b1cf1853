Imports Prinovan.ActiveDirectory

''' <summary>The container browser: SelectAdContainerDialog and its AdTreeViewForm, against the stand-in.</summary>
<Collection("Stand-in DCs")>
Public Class ContainerBrowserTests

    ''' <summary>
    ''' The directory reached as localhost must hold Servers, Staff, Users and Workstations at its
    ''' root, with Leavers under Staff.
    ''' </summary>
    <Fact>
    Public Sub ChosenOuIsReturnedAndCancelReturnsNone()
        Ui.Run(Sub()
                   Dim dialog As New SelectAdContainerDialog With {.DomainName = "localhost", .Title = "Choose a container"}
                   Dim shown As New List(Of String)
                   Dim result As DialogResult
                   Dim failure As Exception = Nothing
                   Ui.WithModals(Sub() result = dialog.ShowDialog(),
                                 Sub(f)
                                     Try
                                         Dim tree As TreeView = DirectCast(f, AdTreeViewForm).ContainerTree
                                         Dim root As TreeNode = tree.Nodes.Cast(Of TreeNode).Single()
                                         ' Load has already expanded the root, so its children are
                                         ' there already. BeforeExpand finds no lone placeholder
                                         ' child and reads nothing more.
                                         root.Expand()
                                         shown.AddRange(root.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                                         Dim staff As TreeNode = root.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Staff")
                                         ' Staff still holds its empty placeholder child, so this
                                         ' expand is the step that reads Leavers from the
                                         ' directory.
                                         staff.Expand()
                                         tree.SelectedNode = staff.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Leavers")
                                         DirectCast(f, AdTreeViewForm).OKBtn.PerformClick()
                                     Catch ex As Exception ' e.g. a message box instead of the tree; it is closed and the test fails
                                         failure = If(failure, ex)
                                         Ui.Answer(f, DialogResult.Abort)
                                     End Try
                                 End Sub)
                   Assert.Null(failure)
                   ' The names are sorted before comparing, because nothing in BeforeExpand orders
                   ' the search results.
                   Assert.Equal({"Servers", "Staff", "Users", "Workstations"}, shown.OrderBy(Function(n) n))
                   Assert.Equal(DialogResult.OK, result)
                   ' The returned path is the chosen node's Tag, which holds its full
                   ' distinguished name rather than the shown text Leavers.
                   Assert.Equal("OU=Leavers,OU=Staff,DC=localhost", dialog.SelectedContainerPath)

                   ' Nothing listens on 127.0.0.3: the failed bind is shown, and then Cancel still closes the form.
                   dialog.DomainName = "127.0.0.3"
                   Dim cancel As Action(Of Form) = Nothing
                   ' While any message box is open, the handler posts itself again with
                   ' BeginInvoke instead of clicking Cancel. It does this until the error box from
                   ' Load has been answered and only the tree form remains.
                   cancel = Sub(f)
                                If Ui.IsMessageBox(f) Then
                                    Ui.Answer(f, DialogResult.OK)
                                ElseIf Application.OpenForms.Cast(Of Form).Any(AddressOf Ui.IsMessageBox) Then
                                    f.BeginInvoke(cancel, f) ' still in the form's Load, under its message box
                                Else
                                    DirectCast(f, AdTreeViewForm).CancelBtn.PerformClick()
                                End If
                            End Sub
                   Dim titles As List(Of String) = Ui.WithModals(Sub() result = dialog.ShowDialog(), cancel)
                   ' This caption comes from the catch in AdTreeViewForm's Load, where
                   ' RefreshCache forces the bind that fails.
                   Assert.Contains(titles, Function(t) t.StartsWith("Error Connecting To Domain: Unable to connect to the 127.0.0.3 domain"))
                   Assert.Equal(DialogResult.Cancel, result)
                   ' The result is expected to be empty even though the first round returned the
                   ' Leavers path, so the earlier choice must not carry over.
                   Assert.Equal("", dialog.SelectedContainerPath)
               End Sub)
    End Sub

End Class
