Imports System.Windows
Imports System.Windows.Media.Imaging
Imports Prinovan.ADTidy.Shared
Imports Prinovan.ActiveDirectory
Imports Prinovan.ActiveDirectory.Dialogs
Imports Microsoft.Win32
Imports Prinovan.ActiveDirectory.DomainInfo

''' <summary>
''' One dialog serves several account actions. EditingType must be set before the window loads,
''' because Loaded builds the layout from it. SpecifiedText and Arguments both pre-fill the controls
''' and carry the result back.
''' </summary>
Public Class EnterTextParameterDialog
    Inherits EntryDialogBase

    Public Property SpecifiedText As String

    Public Property Arguments As String

    Public Property EditingType As AccountAction.ActionType

#Region "Event Handlers"

    Private Sub CancelBtn_Click(sender As Object, e As RoutedEventArgs) Handles CancelBtn.Click
        Me.DialogResult = False
    End Sub

    Private Sub OKBtn_Click(sender As Object, e As RoutedEventArgs) Handles OKBtn.Click
        ' Only the types listed below refuse an empty value. Other types reach the assignment
        ' further down with an empty string. Text made only of spaces is not empty, so it passes.
        If String.IsNullOrEmpty(Me.ValueBox.Text) Then
            '
            ' If the user hasn't entered a valid string, then
            ' demand that they do
            '
            If EditingType = AccountAction.ActionType.SetDescription Then
                MessageBox.Show("Please enter a text value to set the new description to. If you want to set the description to nothing then consider using the Clear LDAP Attribute Value action instead and specifying ""description"" as the LDAP attribute to be cleared", "No Text Entered", MessageBoxButton.OK, MessageBoxImage.Warning)
                ' Exit Sub without setting DialogResult keeps the dialog open.
                Exit Sub
            ElseIf EditingType = AccountAction.ActionType.ClearLdapAttribute Then
                MessageBox.Show("Please enter the name of the LDAP attribute you would like to clear the value from", "No LDAP Attribute Name Entered", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            ElseIf EditingType = AccountAction.ActionType.AddToGroup OrElse _
                   EditingType = AccountAction.ActionType.RemoveFromGroup Then
                MessageBox.Show("Please select a group from the domain by using the Browse button", "No Group Selected", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            ElseIf EditingType = AccountAction.ActionType.ExternalScript Then
                MessageBox.Show("Please specify a script file path", "No Script Specified", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            ElseIf EditingType = AccountAction.ActionType.Move Then
                MessageBox.Show("Please select the container to move accounts to by using the Select Container button", "No Container Selected", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            ElseIf EditingType = AccountAction.ActionType.ExportToFile Then
                MessageBox.Show("Please specify the file to export to", "No File Specified", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If
        End If

        ' Arguments is written only for scripts. Other types leave any earlier Arguments value
        ' untouched.
        If EditingType = AccountAction.ActionType.ExternalScript Then
            '
            ' Once entry is recognsied beign valid then update the text value
            ' and return true as the result
            '
            Me.SpecifiedText = Me.ValueBox.Text
            Me.Arguments = Me.ArgumentBox.Text
            Me.DialogResult = True
        Else
            Me.SpecifiedText = Me.ValueBox.Text
            Me.DialogResult = True
        End If
    End Sub

    Private Sub EntryDialogBase_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        '
        ' First change title, icon and group box hedaer title which depends
        ' on what action it is that is editing a textvalue
        '
        If EditingType = AccountAction.ActionType.ClearLdapAttribute Then
            Me.Title = "Clear LDAP Attribute Value"
            ' Relative URI, resolved against the application, so the image files must stay at this
            ' path.
            Me.TitleImg.Source = New BitmapImage(New Uri("\..\Images\book_close_48.png", UriKind.Relative))
            '
            ' This action also does not suppor the expansion of variables, so
            ' disable the variables expander
            '
            Me.VariablesExpander.Visibility = Windows.Visibility.Collapsed
            '
            ' Set the message to display and display warning against 
            ' clearing important LDAP attributes
            '
            Me.PromptLbl.Text = "Name of LDAP attribute to clear for each account: "
            ' The warning label is shown only for this type and ExternalScript. Every other type
            ' keeps it collapsed from the XAML.
            Me.WarningLbl.Text = "WARNING: Using this feature to erase the contents of important LDAP attributes can cause problems for the affected accounts. Please research the attribute you are clearing and perform this action on test accounts first"
            Me.WarningLbl.Visibility = Windows.Visibility.Visible
            '
            ' Allow selection of attribute from schema
            '
            Me.BrowseBtn.Visibility = Windows.Visibility.Visible
            ' Don't change select attribute from schema dialog to only
            ' show attributes that can be set to clear, since we want to
            ' clear ANY attributes
            '
        ElseIf EditingType = AccountAction.ActionType.AddToGroup Then
            Me.Title = "Add To Group"
            Me.TitleImg.Source = New BitmapImage(New Uri("\..\Images\group_add_48.png", UriKind.Relative))
            Me.PromptLbl.Text = "Add each account to the following group: "
            ' With the box disabled, the group can only come from the Browse result. This keeps
            ' the value a distinguished name rather than free text.
            Me.ValueBox.IsEnabled = False
            '
            ' This action also does not suppor the expansion of variables, so
            ' disable the variables expander
            '
            Me.VariablesExpander.Visibility = Windows.Visibility.Collapsed
            '
            ' Allow browsing of domain to select groups
            '
            Me.BrowseBtn.Visibility = Windows.Visibility.Visible
            Me.BrowseBtnLbl.Text = "Select From Domain"
            Me.OrgImg.Source = Prinovan.ActiveDirectory.Icons.OrgImage
        ElseIf EditingType = AccountAction.ActionType.RemoveFromGroup Then
            Me.Title = "Remove From Group"
            Me.TitleImg.Source = New BitmapImage(New Uri("\..\Images\group_close_48.png", UriKind.Relative))
            Me.PromptLbl.Text = "Remove each account from the following group: "
            Me.ValueBox.IsEnabled = False
            '
            ' This action also does not suppor the expansion of variables, so
            ' disable the variables expander
            '
            Me.VariablesExpander.Visibility = Windows.Visibility.Collapsed
            '
            ' Allow browsing of domain to select groups
            '
            Me.BrowseBtn.Visibility = Windows.Visibility.Visible
            Me.BrowseBtnLbl.Text = "Select From Domain"
            Me.OrgImg.Source = Prinovan.ActiveDirectory.Icons.OrgImage
        ElseIf EditingType = AccountAction.ActionType.ExternalScript Then
            Me.Title = "External Script"
            Me.TitleImg.Source = New BitmapImage(New Uri("\..\Images\window_next_48.png", UriKind.Relative))
            Me.PromptLbl.Text = "Run the following script (script will be run once for each account) : "
            '
            ' Display warning about speech marks needed for arguments containing
            ' spaces
            '
            Me.WarningLbl.Text = "Be sure to enclose arguments in speech marks if they contain spaces or when using a variable that could contain spaces (e.g enter ""%PATH%"" instead of just %PATH%)"
            Me.WarningLbl.Visibility = Windows.Visibility.Visible
            '
            ' We will provide some extra icons and information
            ' for this dialog - i.e. description related variables
            ' won't work, but script variables will and we can
            ' provide a step by step explanation with the image
            '
            Me.DescriptionVariablesPanel.Visibility = Windows.Visibility.Collapsed
            ' Script arguments get their own variable list in place of the description one.
            Me.ScriptVariablesPanel.Visibility = Windows.Visibility.Visible
            '
            ' Enable the Browse button for selecting the path
            ' to the executable
            '
            Me.BrowseBtn.Visibility = Windows.Visibility.Visible

            ' 
            ' Allow entering of arguments
            '
            Me.ArgumentsPanel.Visibility = Windows.Visibility.Visible
            ' Arguments is only restored here, to match its only write in OKBtn_Click.
            Me.ArgumentBox.Text = Me.Arguments
        ElseIf EditingType = AccountAction.ActionType.Move Then
            Me.Title = "Move Accounts"
            Me.TitleImg.Source = New BitmapImage(New Uri("\..\Images\folder_next_48.png", UriKind.Relative))
            Me.PromptLbl.Text = "Move each account to the following container: "
            Me.ValueBox.IsEnabled = False
            '
            ' This action also does not suppor the expansion of variables, so
            ' disable the variables expander
            '
            Me.VariablesExpander.Visibility = Windows.Visibility.Collapsed
            '
            ' Allow browsing of domain to select groups
            '
            Me.BrowseBtn.Visibility = Windows.Visibility.Visible
            Me.BrowseBtnLbl.Text = "Select Container"
            Me.OrgImg.Source = Prinovan.ActiveDirectory.Icons.OrgImage
        ElseIf EditingType = AccountAction.ActionType.ExportToFile Then
            Me.Title = "Export To File"
            Me.TitleImg.Source = New BitmapImage(New Uri("\..\Images\csv_48.png", UriKind.Relative))
            Me.PromptLbl.Text = "Export visibile columns for each account to the following file: "
            '
            ' This action also does not suppor the expansion of variables, so
            ' disable the variables expander
            '
            Me.VariablesExpander.Visibility = Windows.Visibility.Collapsed
            '
            ' Allow browsing for a file name to export CSV data to
            '
            Me.BrowseBtn.Visibility = Windows.Visibility.Visible
        End If
        '
        ' Once all title info has been updated then
        ' copy to the window properties
        '
        Me.Icon = Me.TitleImg.Source
        ' Runs after the branches so it picks up the title they set. A type not handled above
        ' keeps the XAML title "Enter Value".
        Me.TitleLbl.Text = Me.Title
        '
        ' Populate the value box from the specified text
        ' in the settings window
        '
        If String.IsNullOrEmpty(Me.SpecifiedText) = False Then
            ' The pre-fill comes after layout setup. An empty SpecifiedText leaves the box as it
            ' is.
            Me.ValueBox.Text = Me.SpecifiedText
        End If
    End Sub

#End Region

    Private Sub BrowseBtn_Click(sender As Object, e As RoutedEventArgs) Handles BrowseBtn.Click
        ' Any exception raised while browsing, for example when the domain cannot be reached, is
        ' shown to the user and the value box is left unchanged.
        Try
            If EditingType = AccountAction.ActionType.AddToGroup OrElse EditingType = AccountAction.ActionType.RemoveFromGroup Then
                '
                ' When selecting a group, use the select from domain
                ' dialog which allow browsing for groups in AD
                '
                Dim browseDialog As New SelectAdObjectDialog()
                ' Pass the dialog's own domain and credentials so browsing queries the same
                ' directory the action will change.
                browseDialog.DefaultDomain = Me.Domain
                browseDialog.Username = Me.Username
                browseDialog.Password = Me.Password
                browseDialog.Title = "Select Group"
                browseDialog.AllowedTypes = New List(Of AdObjectType)(New AdObjectType() {AdObjectType.Group})
                ' ShowDialog returns Nullable(Of Boolean). If treats Nothing as False, so only a
                ' confirmed choice updates the box.
                If browseDialog.ShowDialog() Then
                    ' Only the first selected object is kept, stored by its distinguished name.
                    Me.ValueBox.Text = browseDialog.SelectedAccounts(0).DistinguishedName
                End If
            ElseIf EditingType = AccountAction.ActionType.ClearLdapAttribute Then
                '
                ' When selecting a attribute to clear, enure to select an attribute with a single value syntax
                ' since removing values from attributes with multiple values requires another LDAP
                ' action
                '
                Dim attributeDialog As New AddLdapAttributeDialog()
                attributeDialog.Domain = Me.Domain
                attributeDialog.Username = Me.Username
                attributeDialog.Password = Me.Password
                attributeDialog.AttributeNameOnlyMode = True

                If attributeDialog.ShowDialog() Then
                    ' Stores the LDAP name, which is what the action later clears.
                    Me.ValueBox.Text = attributeDialog.SelectedLdapAttribute.LdapName
                End If
            ElseIf EditingType = AccountAction.ActionType.ExternalScript Then
                '
                ' When selecting a script to run, use the OpenFileDialog
                ' to browse to the file
                '
                Dim browseDialog As New OpenFileDialog()
                browseDialog.Filter = "Scripts (*.exe,*.vbs,*.bat,*.ps1)|*.exe;*.vbs;*.bat;*ps1"
                ' As above, a cancelled file dialog leaves the current path in place.
                If browseDialog.ShowDialog Then
                    Me.ValueBox.Text = browseDialog.FileName
                End If
            ElseIf EditingType = AccountAction.ActionType.Move Then
                '
                ' When selecting a container to move to, given the user the option of
                ' selecting from the domain (but containers only)
                '
                Dim browseDialog As New SelectContainerDialog()
                browseDialog.DomainName = Me.Domain
                browseDialog.Username = Me.Username
                browseDialog.Password = Me.Password
                browseDialog.Title = "Select the location that accounts should be moved to"

                If browseDialog.ShowDialog() Then
                    ' The container string is stored exactly as the dialog returns it, and that
                    ' value is the move target.
                    Me.ValueBox.Text = browseDialog.SelectedContainer
                End If
            ElseIf EditingType = AccountAction.ActionType.ExportToFile Then
                '
                ' To expor to file, use a SaveFileDialog to allow
                ' then specify file name and also autogenerate
                '
                Dim browseDialog As New SaveFileDialog()
                browseDialog.Filter = "CSV Files (*.csv)|*.csv"
                If browseDialog.ShowDialog() Then
                    ' The chosen path is only stored here; nothing is written to the file at this
                    ' point.
                    Me.ValueBox.Text = browseDialog.FileName
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Error encountered: " & ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

End Class
