Imports ADTidy
Imports Prinovan.ADTidy

''' <summary>
''' Search settings, help, About, Select Columns and the actions, driven through MainForm.
''' </summary>
Public Class DialogTests

    ''' <summary>
    ''' Every search option is set through the settings dialog. The test then checks the label text
    ''' that MainForm builds from those options and the values kept by its Searcher.
    ''' </summary>
    <Fact>
    Public Sub SearchSettingsFollowInTheMainLabels()
        Ui.Run(Sub()
                   Using frm As MainForm = MainFormHelpers.OpenMainForm()
                       Dim titles As List(Of String) = Ui.WithModals(
                           Sub() frm.EditSearchBtn.PerformClick(),
                           Sub(f)
                               If TypeOf f Is SearchSettingsDialog Then
                                   Dim dlg As SearchSettingsDialog = DirectCast(f, SearchSettingsDialog)
                                   dlg.DomainBox.Text = "corp.example"
                                   dlg.ComputerRadio.Checked = True
                                   dlg.OnlyFindChk.Checked = True
                                   dlg.DaysBox.Text = "90"
                                   dlg.ContainerChk.Checked = True
                                   dlg.ContainerBox.Text = "OU=Staff,DC=corp,DC=example"
                                   dlg.ExcludeBtn.PerformClick()
                                   dlg.OKBtn.PerformClick()
                               ElseIf TypeOf f Is ExclusionsDialog Then
                                   Dim dlg As ExclusionsDialog = DirectCast(f, ExclusionsDialog)
                                   ' A blank name and PC02$ are added alongside PC01$.
                                   ' ExcludedAccounts is expected to end up holding only PC01$,
                                   ' with the blank one never kept and PC02$ removed.
                                   For Each name As String In {"PC01$", " ", "PC02$"}
                                       dlg.AccountNameBox.Text = name
                                       dlg.AddBtn.PerformClick()
                                   Next
                                   dlg.UsernameListbox.SelectedItem = "PC02$"
                                   dlg.RemoveBtn.PerformClick()
                                   dlg.OKBtn.PerformClick()
                               Else
                                   Ui.Answer(f, DialogResult.OK)
                               End If
                           End Sub)

                       Assert.Equal("All computer accounts (including disabled accounts) that have not logged on for 90 days, excluding specified account names", frm.FindLbl.Text)
                       ' The label shows only the first RDN's value, Staff, and not the full
                       ' distinguished name typed in.
                       Assert.Equal("The Staff container within the corp.example domain", frm.LocationLbl.Text)
                       Dim searcher As AccountSearcher = DirectCast(Ui.GetMember(frm, "Searcher"), AccountSearcher)
                       Assert.Equal({"PC01$"}, searcher.ExcludedAccounts)
                       ' The days text "90" is kept as the number 90.
                       Assert.Equal(90, searcher.NotLoggedOnFor)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub HelpButtonShowsThatPartsHelpText()
        Ui.Run(Sub()
                   Using frm As MainForm = MainFormHelpers.OpenMainForm()
                       Dim summary As String = Nothing
                       Dim description As String = Nothing
                       ' The help button belongs to the actions area, so the summary and
                       ' description are those of the actions.
                       Ui.WithModals(Sub() frm.ActionHelpBtn.PerformClick(),
                                     Sub(f)
                                         Dim dlg As HelpDialog = DirectCast(f, HelpDialog)
                                         summary = dlg.SummaryLbl.Text
                                         description = dlg.DescriptionBox.Text
                                         dlg.OKBtn.PerformClick()
                                     End Sub)
                       Assert.Equal("Actions that can be performed against selected accounts", summary)
                       Assert.Contains("Perform Multiple Actions", description)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTheProgramVersion()
        Ui.Run(Sub()
                   Using frm As MainForm = MainFormHelpers.OpenMainForm()
                       Dim version As String = Nothing
                       Ui.WithModals(Sub() frm.AboutToolStripMenuItem.PerformClick(),
                                     Sub(f)
                                         version = DirectCast(f, AboutForm).VersionLbl.Text
                                         DirectCast(f, AboutForm).CloseBtn.PerformClick()
                                     End Sub)
                       Assert.Equal("1.0.0.0", version)
                   End Using
               End Sub)
    End Sub

    ''' <summary>
    ''' The dialog is run twice with the same untick of Surname. Cancel must leave the column
    ''' visible, and OK must hide it.
    ''' </summary>
    <Fact>
    Public Sub SelectColumnsHidesUntickedColumnsOnOkOnly()
        Ui.Run(Sub()
                   Using frm As MainForm = MainFormHelpers.OpenMainForm()
                       Dim listed As New List(Of String)
                       ' Cancel runs first, so the OK round starts from a grid that the first
                       ' round left unchanged.
                       For Each result As DialogResult In {DialogResult.Cancel, DialogResult.OK}
                           Ui.WithModals(Sub() frm.SelectColumnsToolStripMenuItem.PerformClick(),
                                         Sub(f)
                                             Dim dlg As SelectColumnsDialog = DirectCast(f, SelectColumnsDialog)
                                             ' listed keeps the items of the last round, which the
                                             ' checks after the loop use.
                                             listed = dlg.ColumnsListBox.Items.Cast(Of String).ToList()
                                             ' The index is looked up by name, so the untick does
                                             ' not depend on where Surname sits in the list.
                                             dlg.ColumnsListBox.SetItemChecked(listed.IndexOf("Surname"), False)
                                             If result = DialogResult.OK Then dlg.OKBtn.PerformClick() Else dlg.CancelBtn.PerformClick()
                                         End Sub)
                           ' Visible is expected to be True after Cancel and False after OK.
                           Assert.Equal(result = DialogResult.Cancel, frm.ResultsDGV.Columns("SurnameCol").Visible)
                       Next
                       ' The tick column and UserOrComputer are never offered in the list, so they
                       ' cannot be hidden from this dialog.
                       Assert.DoesNotContain("Select", listed)
                       Assert.DoesNotContain("UserOrComputer", listed)
                       ' A column that was never unticked stays visible after OK.
                       Assert.True(frm.ResultsDGV.Columns("FirstNameCol").Visible)
                   End Using
               End Sub)
    End Sub

End Class
