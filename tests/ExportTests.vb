Imports System.IO
Imports Prinovan.ADTidy

Public Class ExportTests

    <Fact>
    Public Sub TickedAndAllResultsGoToCsv()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim file As String = Nothing
        Try
            ' The responder reads file when each Save As dialog opens, so the path is set before
            ' each click.
            Dim titles As List(Of String) = MainFormHelpers.WithMainForm(
                Sub(frm)
                    ' amy carries a quote and a comma, so the expected CSV shows both kinds of
                    ' escaping; bob and cat have only names.
                    MainFormHelpers.ShowUsers(frm, New Account With {.AccountName = "amy", .FirstName = "Amy ""AJ""", .Surname = "Smith, Jr", .Container = "OU=Staff,DC=localhost"},
                                   New Account With {.AccountName = "bob"}, New Account With {.AccountName = "cat"})

                    ' Ticked rows only, through the Export to CSV action.
                    frm.ResultsDGV.Rows(0).Cells("SelectedCol").Value = True
                    ' Picks the position of the single AccountExportCsvAction among the combo's
                    ' items; Single fails the test if there is none or more than one.
                    frm.ActionsCbo.SelectedIndex = frm.ActionsCbo.Items.OfType(Of AccountExportCsvAction).Select(Function(a) frm.ActionsCbo.Items.IndexOf(a)).Single()
                    file = Path.Combine(folder, "ticked.csv")
                    frm.ActionBtn.PerformClick()
                    ' Every field is quoted, inner quotes are doubled, and empty date fields are
                    ' written as a quoted space.
                    Assert.Equal({"Username,First Name,Surname,Disabled,Last Logon,Last Logon DC,Created On,Hidden From Exchange Address Lists,Container",
                                  """amy"",""Amy """"AJ"""""",""Smith, Jr"",""No"","" "","" "","" "",""No"",""OU=Staff,DC=localhost"""}, IO.File.ReadAllLines(file))

                    file = Path.Combine(folder, "all.csv")
                    frm.ExportAllBtn.PerformClick()
                    ' Skips the header and takes the first field of each row, which holds no comma
                    ' for these names.
                    Assert.Equal({"amy", "bob", "cat"}, IO.File.ReadAllLines(file).Skip(1).Select(Function(l) l.Split(","c)(0).Trim(""""c)))
                    ' After both exports no row stays ticked.
                    Assert.Empty(MainFormHelpers.Ticked(frm))
                End Sub, MainFormHelpers.Respond(Function() file))
            ' Each export opens a Save As dialog and then a message box, and Respond answers both.
            Assert.Equal({"Save As", "Operation Complete: CSV file saved successfully", "Save As", "Operation Complete: CSV file saved successfully"}, titles)
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
