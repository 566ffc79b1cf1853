Imports Prinovan.ADTidy

Public Class SearchSettingsDialog

    Private _SearchSettings As AccountSearcher

    Public Property SearchSettings() As AccountSearcher
        Get
            Return _SearchSettings
        End Get
        Set(ByVal value As AccountSearcher)
            _SearchSettings = value
        End Set
    End Property

#Region "Event Handlers"
    Private Sub BrowseBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContainerBrowseBtn.Click
        'Firstly check that we have a domain name to search
        If DomainBox.Text = String.Empty Then
            MessageBox.Show("You must enter the full DNS name of the domain that you want to search for accounts before you can select the container within the domain to search", "No Domain Specified", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The container picker is given the stored username and password whatever
        ' UseCurrentCredentials says. After choosing current credentials in the credentials
        ' dialog, both of these are empty strings.
        Dim SelectContainer As New Prinovan.ActiveDirectory.SelectAdContainerDialog()
        SelectContainer.Username = SearchSettings.ConnectAsUsername
        SelectContainer.Password = SearchSettings.ConnectAsPassword
        SelectContainer.DomainName = DomainBox.Text
        SelectContainer.Title = "Select the container that you would like to use as the root of your search"

        If SelectContainer.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ContainerBox.Text = SelectContainer.SelectedContainerPath
        End If
    End Sub

    ''' <summary>
    ''' SearchSettings must be assigned before the dialog is shown, because Load reads it straight
    ''' away. Each of the two Try blocks only reports its own failure, so loading carries on and the
    ''' controls are still filled from the settings.
    ''' </summary>
    Private Sub SearchSettingsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ContainerBrowseBtn.Image = Utility.OUIcon.ToBitmap()
            DomainBrowseBtn.Image = Utility.DomainIcon.ToBitmap()
            ComputerIcon.Image = Utility.ComputerIcon.ToBitmap()
            UserIcon.Image = Utility.UserIcon.ToBitmap()
        Catch ex As Exception
            MessageBox.Show("Error loading active directory icons: " & ex.Message, "Unable To Load All Icons", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        ' If the preference cannot be read, the help buttons simply stay visible.
        Try
            'If the user preference is set to do so then hide all of the help buttons
            If My.Settings.ShowHelpBtns = False Then
                DCsHelpBtn.Visible = False
                DomainHelpBtn.Visible = False
                LocationHelpBtn.Visible = False
                NeverLoggedOnHelpBtn.Visible = False
                NoLogonForDaysHelpBtn.Visible = False
            End If
        Catch ex As Exception
            MessageBox.Show("Error loading user preferences (ShowHelpBtns preference): " & ex.Message, "Unable To Load User Preferences", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        'First update the credentials label so that it holds the username and domain of the credentials that will be used
        If _SearchSettings.UseCurrentCredentials = True Then
            SetConnectAsLblToCurrentUser()
        Else
            ConnectAsLbl.Text = "Connect as: " & _SearchSettings.ConnectAsUsername
        End If

        'Cache the search settings object
        With SearchSettings
            'Add the domain name to the domain box
            DomainBox.Text = .DomainName

            'If we have a container path then enable the container options
            If .ContainerPath <> String.Empty Then
                ' Checking the box fires ContainerChk_CheckedChanged, which enables the path box,
                ' the browse button and SubChk before they are filled. When there is no path,
                ' SubChk keeps its default of True and IncludeSubContainers is not loaded.
                ContainerChk.Checked = True
                ContainerBox.Text = .ContainerPath
                SubChk.Checked = .IncludeSubContainers

            End If

            'Check the correct account type radio button
            ComputerRadio.Checked = Not .UsersOrComputers

            'If we are looking for computers then select whether or not to ping them
            If ComputerRadio.Checked = True Then
                ' ComputerRadio must already be set at this point. Checking it unchecks UserRadio,
                ' and UserRadio_CheckedChanged then enables PingChk. The ping option is only read
                ' back for computer searches.
                PingChk.Checked = .DoPingTest

            End If


            'If we have a valid number of days then enable the last logon filter
            If .NotLoggedOnFor > 0 Then
                ' A value of 0 or less leaves the filter unchecked, and DaysBox keeps its designer
                ' default of 30. Checking OnlyFindChk fires its handler, which enables the box.
                DaysBox.Text = .NotLoggedOnFor
                OnlyFindChk.Checked = True
            End If

            'Set which type of disabled accounts to include
            IncludeDisabledRadio.Checked = .IncludeDisabled
            ' The order of these three radio assignments matters. DisabledOnlyRadio is set last,
            ' so when OnlyDisabled is True it takes over and unchecks whichever of the first two
            ' was set. For example, IncludeDisabled=False with OnlyDisabled=True first checks
            ' NoDisabledRadio and then DisabledOnlyRadio.
            NoDisabledRadio.Checked = Not .IncludeDisabled
            DisabledOnlyRadio.Checked = .OnlyDisabled

            'Select whether or not to include accounts that have neve logged on
            NeverLoggedOnChk.Checked = .IncludeNeverLoggedOn

            'Update the exclusions label
            UpdateExclusionsLabel()

            'Update which domain controllers will be queried
            UpdateDCsLbl()
        End With

    End Sub

    Private Sub DCsHelpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DCsHelpBtn.Click
        Utility.ShowHelpDialog(Utility.ApplicationPart.SelectDomainControllers)
    End Sub

    Private Sub LocationHelpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocationHelpBtn.Click
        Utility.ShowHelpDialog(Utility.ApplicationPart.ContainerLocation)
    End Sub

    Private Sub SelectDCsBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectDCsBtn.Click
        'Firstly check that we have a domain name to search
        If DomainBox.Text = String.Empty Then
            MessageBox.Show("You must enter the full DNS name of the domain that you want to search for accounts before you can select the domain controllers to query for last logons", "No Domain Specified", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Using InputDialog As New SelectDCsDialog
            'Set the domain name that the DCs will be from
            InputDialog.DomainName = DomainBox.Text

            'Set the correct credentials to use for connecting to the DCs
            InputDialog.UseCurrentCredentials = _SearchSettings.UseCurrentCredentials

            ' The dialog gets the stored username and password only for alternate credentials.
            ' Otherwise it is given just the UseCurrentCredentials flag.
            If _SearchSettings.UseCurrentCredentials = False Then
                'Not using current credentials so add the connecet as username and password
                InputDialog.ConnectAsUsername = _SearchSettings.ConnectAsUsername
                InputDialog.ConnectAsPassword = _SearchSettings.ConnectAsPassword
            End If

            'Check whether all DCs or specific DCs are going to be checked for last logons
            If _SearchSettings.LastLogonCollectionMethod = AccountSearcher.LastLogonQueryMode.SpecificDomainControllers Then
                'Add the options to the dialog and select the correct radio button
                InputDialog.SelectedDomainControllers.AddRange(_SearchSettings.DomainControllers)
                ' The existing DC list is preloaded so that specific mode reopens with the earlier
                ' selection. If the mode is neither of the two handled values, no radio is preset.
                InputDialog.SpecificRadio.Checked = True
            ElseIf _SearchSettings.LastLogonCollectionMethod = AccountSearcher.LastLogonQueryMode.EntireDomain Then
                'Select the radio button to get data from all DCs in the domain
                InputDialog.LocalDomainRadio.Checked = True
            End If

            'Show the dialog
            If InputDialog.ShowDialog() = DialogResult.OK Then
                'Check the option that the user selected and copy it back to the search settings
                Dim tmpDC As String

                'Get the options that the user selected
                If InputDialog.LocalDomainRadio.Checked = True Then
                    'All DCs in the local domain must be queried
                    _SearchSettings.LastLogonCollectionMethod = AccountSearcher.LastLogonQueryMode.EntireDomain

                ElseIf InputDialog.SpecificRadio.Checked = True Then
                    'We need to look at specific DCs so empty the search settings DC list
                    _SearchSettings.DomainControllers.Clear()

                    'Loop through the checked items and add them to the domain controllers list in the search settings object
                    For Each tmpDC In InputDialog.DCListBox.CheckedItems
                        'Add the current item to the list
                        _SearchSettings.DomainControllers.Add(tmpDC)
                    Next

                    'Set to look at specific DCs
                    _SearchSettings.LastLogonCollectionMethod = AccountSearcher.LastLogonQueryMode.SpecificDomainControllers

                End If

                'Update the UI with the new DC settings
                UpdateDCsLbl()

            End If
        End Using
    End Sub

    ''' <summary>
    ''' Only the two query modes change the label. Any other mode leaves the previous text showing.
    ''' </summary>
    Private Sub UpdateDCsLbl()
        'Update the UI with the relevant DC information
        If _SearchSettings.LastLogonCollectionMethod = AccountSearcher.LastLogonQueryMode.EntireDomain Then
            DCsLbl.Text = "All DCs in the domain"

        ElseIf _SearchSettings.LastLogonCollectionMethod = AccountSearcher.LastLogonQueryMode.SpecificDomainControllers Then
            DCsLbl.Text = "Specific DCs in the domain"

        End If
    End Sub

    Private Sub OnlyFindChk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlyFindChk.CheckedChanged
        'Enable/disable the days box based on whether or not the checkbox is checked
        DaysBox.Enabled = OnlyFindChk.Checked
        DaysLbl.Enabled = OnlyFindChk.Checked
        CreationLbl.Enabled = OnlyFindChk.Checked
    End Sub

    Private Sub DomainBrowseBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DomainBrowseBtn.Click
        Using InputDialog As New DomainDialog

            If InputDialog.ShowDialog = DialogResult.OK Then
                DomainBox.Text = InputDialog.DomainTree.SelectedNode.Text
            End If

        End Using
    End Sub

    Private Sub DomainHelpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DomainHelpBtn.Click
        Utility.ShowHelpDialog(Utility.ApplicationPart.DomainLocation)
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        ' Cancel does not undo anything the credentials, DC or exclusion dialogs changed. Those
        ' handlers write straight into _SearchSettings as soon as their own dialog returns OK.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub ContainerChk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContainerChk.CheckedChanged
        'If the box is not checked then blank the containers box and reset the sub container checkbox
        If ContainerChk.Checked = False Then
            ' Clearing the path here guarantees that an unchecked container option saves an empty
            ' ContainerPath. SubChk goes back to its default of True.
            ContainerBox.Clear()
            SubChk.Checked = True
        End If

        'Enable or disable the container browser button and sub containers checkbox based on whether the clicked box is empty
        ContainerBox.Enabled = ContainerChk.Checked
        SubChk.Enabled = ContainerChk.Checked
        ContainerBrowseBtn.Enabled = ContainerChk.Checked
    End Sub

    Private Sub NeverLoggedOnBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NeverLoggedOnHelpBtn.Click
        Utility.ShowHelpDialog(Utility.ApplicationPart.NeverLoggedOn)
    End Sub

    Private Sub NoLogonForDaysHelpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoLogonForDaysHelpBtn.Click
        Utility.ShowHelpDialog(Utility.ApplicationPart.NoLogonForXDays)
    End Sub

    ''' <summary>
    ''' If the domain or user name cannot be read, the label shows an error text instead of leaving
    ''' the designer text in place.
    ''' </summary>
    Private Sub SetConnectAsLblToCurrentUser()
        'This function writes the username and domain of the user that owns this 
        'application to the UI so that they know the credentials that they are going to use

        Try
            ConnectAsLbl.Text = "Connect as: " & Environment.UserDomainName & "\" & Environment.UserName
        Catch ex As Exception
            MessageBox.Show("Unable to get current user's username or domain name due to the following error: " & ex.Message, "Error Getting User Information", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ConnectAsLbl.Text = "Error getting current username and domain name"
        End Try
    End Sub

    Private Sub EditCredentialsBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditCredentialsBtn.Click
        'This function collects input for the credentials to use when connecting to Active
        'Directory and then sets the label in the UI up correctly so that the user knows
        'which credentials are in use

        Using InputDialog As New CredentialsDialog

            'Set the previously used credentials value in the window
            With _SearchSettings
                If .UseCurrentCredentials = False Then
                    'User had supplied their own credentials so fill in the username and password boxes
                    'with these supplied values
                    InputDialog.AlternateUserRadio.Checked = True
                    InputDialog.UsernameBox.Text = .ConnectAsUsername
                    InputDialog.PasswordBox.Text = .ConnectAsPassword
                End If
            End With


            If InputDialog.ShowDialog() = DialogResult.OK Then
                If InputDialog.CurrentUserRadio.Checked = True Then
                    'The user wants to continue using the current users credentials so update the search settings object
                    _SearchSettings.ConnectAsUsername = String.Empty
                    _SearchSettings.ConnectAsPassword = String.Empty
                    _SearchSettings.UseCurrentCredentials = True
                    SetConnectAsLblToCurrentUser()

                Else
                    'The user wants to use a custom set of credentials 
                    _SearchSettings.UseCurrentCredentials = False
                    _SearchSettings.ConnectAsUsername = InputDialog.UsernameBox.Text
                    _SearchSettings.ConnectAsPassword = InputDialog.PasswordBox.Text
                    ConnectAsLbl.Text = "Connect as: " & _SearchSettings.ConnectAsUsername

                End If

            End If

        End Using
    End Sub

    Private Sub ExcludeBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExcludeBtn.Click
        Dim tmpUsername As String

        ' The Sort call reorders the stored ExcludedAccounts list itself, even if the exclusions
        ' dialog is then cancelled.
        Using inputDialog As New ExclusionsDialog()

            'Sort the list of accounts from the previous search into order
            SearchSettings.ExcludedAccounts.Sort()

            'Load the previously excluded accounts into the dialog box
            inputDialog.UsernameListbox.Items.AddRange(SearchSettings.ExcludedAccounts.ToArray())

            'Set whether to show user accounts or computer accounts in the account select dialog
            inputDialog.UsersOrComputers = UserRadio.Checked

            'Show the dialog and process the results if the user clicks ok
            If inputDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The list box contents replace the whole exclusion list. Cancelling the dialog
                ' keeps the previous list.
                SearchSettings.ExcludedAccounts.Clear()

                ' Each list box item is converted to String as it is read.
                For Each tmpUsername In inputDialog.UsernameListbox.Items
                    SearchSettings.ExcludedAccounts.Add(tmpUsername)
                Next

                'Update the exclusions label
                UpdateExclusionsLabel()

            End If

        End Using
    End Sub

    Private Sub UpdateExclusionsLabel()
        'The function updates the exclusion label based on whether there are currently excluded accounts

        If SearchSettings.ExcludedAccounts.Count > 0 Then
            ExclusionLbl.Text = "Specific account names excluded"
        Else
            ExclusionLbl.Text = "No account names are currently excluded"

        End If
    End Sub

    ''' <summary>
    ''' Every check below exits before the With block. A rejected input therefore keeps the dialog
    ''' open and leaves SearchSettings exactly as it was.
    ''' </summary>
    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        'Check that a domain name has been entered
        If DomainBox.Text = String.Empty Then
            MessageBox.Show("Please enter the full DNS name of your domain or click Cancel to discard any changes made in this window", "No Domain Specified", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub

        ElseIf Not DomainBox.Text.Contains(".") Then
            'Check if there is a "." in the domain name and warn the user if there is nto one

            If MessageBox.Show("The domain name you have entered does not have a suffix (.local, .com, etc). Whilst it is possible to have a DNS domain name that does not have a suffix, it is rare and not recommended so it is likely that you have entered the Netbios name of your domain. Please ensure you enter the full DNS name of your domain and not the Netbios name." & vbCrLf & vbCrLf & "Would you like to continue with this domain name?", "Potentially Invalid Domain Name", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
                'If the user doesn't want to continue on with the domain name then exit the function
                Exit Sub

            End If
        End If

        'If required check the container path is not blank, contains at least 1 "," and that it starts with OU= or CN=
        If ContainerChk.Checked = True Then
            ' A path passes only if it is non-empty, contains a comma and starts with OU= or CN=
            ' in any case. "OU=Staff,DC=corp,DC=local" passes. "OU=Staff" fails because it has no
            ' comma, and "DC=corp,DC=local" fails on its prefix.
            If ContainerBox.Text = String.Empty OrElse _
                Not (ContainerBox.Text.Contains(",") AndAlso _
                     (ContainerBox.Text.StartsWith("OU=", StringComparison.CurrentCultureIgnoreCase) OrElse _
                      ContainerBox.Text.StartsWith("CN=", StringComparison.CurrentCultureIgnoreCase))) _
                Then

                'No valid container path was entered
                MessageBox.Show("Please enter a valid container path or uncheck the ""Only search in this container"" option", "Invalid Container Specified", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If


        'Check that a valid number of days has been entered
        If OnlyFindChk.Checked = True Then
            ' IsNumeric accepts decimals, and CInt then rounds them. "0.4" becomes 0 and is
            ' rejected by the < 1 check, while "1.5" becomes 2 and is accepted. A value beyond
            ' Integer range is refused here, before CInt could overflow.
            If IsNumeric(DaysBox.Text) = False OrElse Math.Abs(CDbl(DaysBox.Text)) > Integer.MaxValue Then
                'Invalid number of days entered
                MessageBox.Show("Please enter a valid number of days or uncheck the ""Only find accounts that have not logged on for"" option", "Invalid Number Of Days Specified", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub

            ElseIf CInt(DaysBox.Text) < 1 Then
                'Number of days less than 1
                MessageBox.Show("You must specify a number of days larger than 0 in the ""Only find accounts that have not logged on for"" option", "Invalid Number Of Days Specified", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

        End If

        'Update the search settings object from the UI
        With SearchSettings
            'Domain name and container
            .DomainName = DomainBox.Text
            ' An empty path means no container restriction, and Load treats it the same way.
            ' IncludeSubContainers is saved even then. It is True in that case, because unchecking
            ' ContainerChk resets SubChk.
            .ContainerPath = ContainerBox.Text
            .IncludeSubContainers = SubChk.Checked

            'User or computer accounts
            .UsersOrComputers = UserRadio.Checked

            'Get the NotLoggedOnFor value
            If OnlyFindChk.Checked = True Then
                'A valid number of days has been entered in the box
                .NotLoggedOnFor = CInt(DaysBox.Text)
            Else
                'If not checked then clear the value
                .NotLoggedOnFor = 0
            End If

            'Set whether to do a ping test or not
            .DoPingTest = ComputerRadio.Checked AndAlso PingChk.Checked

            'Disabled accounts and never logged on accounts
            .IncludeDisabled = IncludeDisabledRadio.Checked
            ' The three radios share Panel1, so at most one of IncludeDisabled and OnlyDisabled is
            ' saved as True. "Do not include disabled accounts" is stored as both of them False.
            .OnlyDisabled = DisabledOnlyRadio.Checked
            .IncludeNeverLoggedOn = NeverLoggedOnChk.Checked

        End With

        ' Setting DialogResult on a modal form closes it. This handler only reaches this line
        ' after every check above has passed.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub UserRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserRadio.CheckedChanged
        'Enable or disable the ping check based on whether or not user account or computer accounts have been selected
        PingChk.Enabled = Not UserRadio.Checked

        ' Unchecking the ping option when users are selected stops a stale tick reappearing if the
        ' user switches back. DoPingTest is also ANDed with ComputerRadio on save.
        If UserRadio.Checked = True Then
            PingChk.Checked = False
        End If
    End Sub

#End Region

End Class
