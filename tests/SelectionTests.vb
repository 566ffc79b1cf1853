Imports Prinovan.ADTidy

Public Class SelectionTests

    <Fact>
    Public Sub SelectAllNoneHighlightedAndDoubleClick()
        ' The returned titles must be empty, so none of these actions may open a modal form; the
        ' responder only closes one with OK if it does.
        Assert.Empty(MainFormHelpers.WithMainForm(Sub(frm)
                                         MainFormHelpers.ShowUsers(frm, New Account With {.AccountName = "amy"}, New Account With {.AccountName = "bob"}, New Account With {.AccountName = "cat"})
                                         ' SelectBtn ticks every row and DeselectBtn clears them
                                         ' all, checked through the grid's SelectedCol values.
                                         frm.SelectBtn.PerformClick()
                                         Assert.Equal({"amy", "bob", "cat"}, MainFormHelpers.Ticked(frm))
                                         frm.DeselectBtn.PerformClick()
                                         Assert.Empty(MainFormHelpers.Ticked(frm))

                                         ' The right-click menu: highlighted rows, then all and none.
                                         frm.ResultsDGV.ClearSelection()
                                         ' Highlighting rows 0 and 2 means amy and cat, in the
                                         ' order ShowUsers gave them.
                                         frm.ResultsDGV.Rows(0).Selected = True
                                         frm.ResultsDGV.Rows(2).Selected = True
                                         frm.SelectHighlightedAccountsToolStripMenuItem.PerformClick()
                                         Assert.Equal({"amy", "cat"}, MainFormHelpers.Ticked(frm))
                                         ' With amy no longer highlighted, only cat is
                                         ' highlighted, so deselecting the highlighted rows
                                         ' unticks cat and leaves amy ticked.
                                         frm.ResultsDGV.Rows(0).Selected = False
                                         frm.DeselectHighlightedAccountsToolStripMenuItem.PerformClick()
                                         Assert.Equal({"amy"}, MainFormHelpers.Ticked(frm))
                                         frm.SelectAllToolStripMenuItem.PerformClick()
                                         Assert.Equal(3, MainFormHelpers.Ticked(frm).Length)
                                         frm.DeselectAllToolStripMenuItem.PerformClick()
                                         Assert.Empty(MainFormHelpers.Ticked(frm))

                                         ' A double-click on a row's cell toggles its tick.
                                         Dim doubleClick As New DataGridViewCellMouseEventArgs(2, 1, 5, 5, New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))
                                         ' Row index 1 is bob's row, and the arguments describe a
                                         ' left double-click at 5,5 in that cell. The grid's own
                                         ' OnCellMouseDoubleClick is called, as a real
                                         ' double-click would call it.
                                         Ui.Invoke(frm.ResultsDGV, "OnCellMouseDoubleClick", doubleClick)
                                         Assert.Equal({"bob"}, MainFormHelpers.Ticked(frm))
                                         ' The same double-click again unticks bob, which shows
                                         ' the handler toggles the tick rather than setting it.
                                         Ui.Invoke(frm.ResultsDGV, "OnCellMouseDoubleClick", doubleClick)
                                         Assert.Empty(MainFormHelpers.Ticked(frm))
                                     End Sub, Sub(f) Ui.Answer(f, DialogResult.OK)))
    End Sub

End Class
