Imports Prinovan.ADTidy

Public Class StartTests

    <Fact>
    Public Sub MainFormOpensWithComputerPreference()
        Ui.Run(Sub()
                   Dim titles As List(Of String) = Nothing
                   Using frm As New ADTidy.MainForm
                       titles = Ui.WithModals(Sub()
                                                  frm.Show()
                                                  Ui.WaitUntil(Function() frm.Visible)
                                              End Sub)
                       Assert.Equal("All user accounts (including disabled accounts)", frm.FindLbl.Text)
                   End Using
                   Assert.Contains(titles, Function(t) t.StartsWith("Error Accessing Domain"))
               End Sub)
    End Sub

End Class
