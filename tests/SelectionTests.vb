Imports Prinovan.ADTidy

Public Class SelectionTests

    <Fact>
    Public Sub SelectAllNoneHighlightedAndDoubleClick()
        Assert.Empty(Jobs.WithMainForm(Sub(frm)
                              Jobs.ShowUsers(frm, New Account With {.AccountName = "amy"}, New Account With {.AccountName = "bob"}, New Account With {.AccountName = "cat"})
                              frm.SelectBtn.PerformClick()
                              Assert.Equal({"amy", "bob", "cat"}, Jobs.Ticked(frm))
                              frm.DeselectBtn.PerformClick()
                              Assert.Empty(Jobs.Ticked(frm))

                              ' The right-click menu: highlighted rows, then all and none.
                              frm.ResultsDGV.ClearSelection()
                              frm.ResultsDGV.Rows(0).Selected = True
                              frm.ResultsDGV.Rows(2).Selected = True
                              frm.SelectHighlightedAccountsToolStripMenuItem.PerformClick()
                              Assert.Equal({"amy", "cat"}, Jobs.Ticked(frm))
                              frm.ResultsDGV.Rows(0).Selected = False
                              frm.DeselectHighlightedAccountsToolStripMenuItem.PerformClick()
                              Assert.Equal({"amy"}, Jobs.Ticked(frm))
                              frm.SelectAllToolStripMenuItem.PerformClick()
                              Assert.Equal(3, Jobs.Ticked(frm).Length)
                              frm.DeselectAllToolStripMenuItem.PerformClick()
                              Assert.Empty(Jobs.Ticked(frm))

                              ' A double-click on a row's cell toggles its tick.
                              Dim doubleClick As New DataGridViewCellMouseEventArgs(2, 1, 5, 5, New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))
                              Ui.Invoke(frm.ResultsDGV, "OnCellMouseDoubleClick", doubleClick)
                              Assert.Equal({"bob"}, Jobs.Ticked(frm))
                              Ui.Invoke(frm.ResultsDGV, "OnCellMouseDoubleClick", doubleClick)
                              Assert.Empty(Jobs.Ticked(frm))
                          End Sub, Sub(f) Ui.Answer(f, DialogResult.OK)))
    End Sub

End Class
