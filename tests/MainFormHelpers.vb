Imports Prinovan.ADTidy

''' <summary>
''' Helpers for the tests that drive MainForm: a shown MainForm, results put in its grid, and
''' message boxes and Mono's file dialogs answered as a user would, by their buttons.
''' </summary>
Friend Module MainFormHelpers

    ''' <summary>
    ''' Shows a new MainForm (no domain look-up at start; no update check unless asked) and runs
    ''' body with it on the UI thread. Modal forms opened meanwhile go to respond. Returns their
    ''' titles as Ui.WithModals does. The saved settings are reset afterwards.
    ''' </summary>
    Function WithMainForm(ByVal body As Action(Of ADTidy.MainForm), ByVal respond As Action(Of Form), Optional ByVal checkForUpdates As Boolean = False) As List(Of String)
        Dim titles As List(Of String) = Nothing
        Ui.Run(Sub()
                   Dim settings As ADTidy.My.MySettings = ADTidy.My.MySettings.Default
                   settings.GetDomainAtStartup = False
                   settings.CheckForUpdatesOnLaunch = checkForUpdates
                   Try
                       Using frm As New ADTidy.MainForm
                           titles = Ui.WithModals(Sub()
                                                      frm.Show()
                                                      Ui.WaitUntil(Function() frm.Visible)
                                                      body(frm)
                                                  End Sub, respond)
                       End Using
                   Finally
                       settings.Reset()
                   End Try
               End Sub)
        Return titles
    End Function

    ''' <summary>Shows a MainForm, closing the start-up domain warning Mono gives.</summary>
    Function OpenMainForm() As ADTidy.MainForm
        Dim frm As New ADTidy.MainForm
        Ui.WithModals(Sub()
                          frm.Show()
                          Ui.WaitUntil(Function() frm.Visible)
                      End Sub)
        Return frm
    End Function

    ''' <summary>Clicks the first button of f found with one of these texts, tried in order.</summary>
    Sub Press(ByVal f As Form, ParamArray texts As String())
        Dim buttons As IEnumerable(Of Button) = f.Controls.OfType(Of Button)()
        texts.Select(Function(t) buttons.FirstOrDefault(Function(b) b.Text = t)).First(Function(b) b IsNot Nothing).PerformClick()
    End Sub

    ''' <summary>Answers message boxes with Yes (or OK) and file dialogs with the path path() gives.</summary>
    Function Respond(ByVal path As Func(Of String)) As Action(Of Form)
        Return Sub(f)
                   If Ui.IsMessageBox(f) Then
                       Press(f, "Yes", "OK")
                   Else
                       ChooseFile(f, path())
                   End If
               End Sub
    End Function

    ''' <summary>Types path into the file name box of Mono's open or save dialog and presses its button.</summary>
    Sub ChooseFile(ByVal f As Form, ByVal path As String)
        ' Mono's dialogs start in the folder last used, else the desktop folder, and refuse to
        ' take a path while that folder is missing, as it is on a new machine.
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        f.Controls.OfType(Of ComboBox).Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
        Press(f, "Save", "Open")
    End Sub

    ''' <summary>Puts these user accounts in the grid through the program's own ShowResultsInGrid.</summary>
    Sub ShowUsers(ByVal frm As ADTidy.MainForm, ParamArray accounts As Account())
        Ui.Invoke(frm, "ShowResultsInGrid", accounts.ToDictionary(Function(a) a.AccountName))
    End Sub

    ''' <summary>The account names of the ticked rows, in grid order.</summary>
    Function Ticked(ByVal frm As ADTidy.MainForm) As String()
        Return frm.ResultsDGV.Rows.Cast(Of DataGridViewRow).Where(Function(r) CBool(r.Cells("SelectedCol").Value)).Select(Function(r) CStr(r.Cells("AccountNameCol").Value)).ToArray()
    End Function

End Module
