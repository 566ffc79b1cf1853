' Lists the saved filter files in a folder, either for choosing the filter a report uses or, in
' manage mode, for creating, editing and deleting them. When the window loads, each XML file in
' FilterFilesLocation is parsed into a Filter, and the Filter objects are held in _Filters.
' RefreshFiltersList re-sorts _Filters and rebinds the list after every add, edit or delete. The
' caller sets the mode flags and credentials before showing the dialog, then reads SelectedFilter
' and InUseFilterDeleted after it closes.
Imports Prinovan.WpfCommon
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports Prinovan.ADTidy.Shared

Public Class SelectFilterDialog
    ''' <summary>
    ''' Set only when the file deleted belongs to the filter passed in through SelectedFilter, so
    ''' the caller can tell that its current selection no longer exists.
    ''' </summary>
    Public Property InUseFilterDeleted As Boolean = False
    ''' <summary>
    ''' Input and output: on entry it picks the starting radio button and marks the in-use filter
    ''' for delete checks; on OK it holds the chosen saved filter, or Nothing when a temporary
    ''' filter was chosen.
    ''' </summary>
    Public Property SelectedFilter As Filter
    ''' <summary>
    ''' Backing list for FilterListBox; it holds only filters that loaded from a file or came back
    ''' from ConfigureFilterDialog.
    ''' </summary>
    Private _Filters As New SortableObservableCollection(Of Filter)
    ''' <summary>
    ''' Domain, Username and Password are not used here except to be copied into each
    ''' ConfigureFilterDialog this window opens.
    ''' </summary>
    Public Property Domain As String
    Public Property Username As String
    Public Property Password As String
    Public Property IsInManageMode As Boolean
    Public Property NoTempFilterSelectionAllowed As Boolean

    ''' <summary>
    ''' Predicate for the list's view: an empty or blank search shows every item, otherwise a
    ''' case-insensitive substring match on Name, e.g. "dis" keeps "Disabled Users" (IndexOf gives
    ''' 0) and hides "Stale" (IndexOf gives -1).
    ''' </summary>
    Private Function SearchChanged(Arg As Object) As Boolean
        Try
            If String.IsNullOrWhiteSpace(XamSearchBox.Text) Then
                Return True
            Else
                Return CType(Arg, Filter).Name.IndexOf(XamSearchBox.Text, 0, StringComparison.CurrentCultureIgnoreCase) > -1
            End If
        Catch ex As Exception
            ' After an error the message is shown and the code falls through to return False, so
            ' that item is hidden.
            MessageBox.Show("Error applying search filter: " & ex.Message, "Error Applying Search Filter", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return False
    End Function

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Manage mode takes priority; otherwise a filter that is already saved starts with the
        ' saved-filter option checked.
        If IsInManageMode Then
            OKBtn.Visibility = Windows.Visibility.Collapsed
            CancelBtn.Content = "Close"
            Me.Title = "Manage Filters"
            TitleLbl.Text = "Manage Filters"
            SelectionOptionsPanel.Visibility = Windows.Visibility.Hidden
            SavedFilterRadio.IsChecked = True
        ElseIf Not SelectedFilter Is Nothing AndAlso Not SelectedFilter.Unsaved Then
            SavedFilterRadio.IsChecked = True
        End If

        ' Applied after the mode settings so it wins over them: both radios are hidden and only a
        ' saved filter can be picked.
        If NoTempFilterSelectionAllowed Then
            TempFilterRadio.Visibility = Windows.Visibility.Hidden
            SavedFilterRadio.Visibility = Windows.Visibility.Hidden
            SavedFilterRadio.IsChecked = True
        End If

        Try
            ' Files are read every time the window loads, so the list always matches the folder
            ' contents.
            For Each filterFile In Directory.GetFiles(FilterFilesLocation, "*.xml")
                ' The per-file Try lets one bad file report its error while the remaining files
                ' still load; the outer Try covers a folder that cannot be listed.
                Try
                    Dim f As Filter
                    f = Filter.LoadFromFile(filterFile)
                    If Not f Is Nothing Then
                        ' The path is recorded so Delete can remove this exact file later.
                        f.FileLocation = filterFile

                        If f.Conditions IsNot Nothing Then
                            For Each condition In f.Conditions
                                Core.VerifyLdapAttributesInFilter(condition)
                            Next
                        End If
                        _Filters.Add(f)
                    End If
                Catch ex As Exception
                    MessageBox.Show("Error loading filter " & filterFile & " : " & vbCrLf & ex.Message & vbCrLf & vbCrLf & "This filter file may have been created by a newer version of AD Tidy, please ensure you are running the latest version", "Error Loading Filter", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try
            Next
        Catch ex As Exception
            MessageBox.Show("Error loading filters from directory " & FilterFilesLocation & " : " & ex.Message, "Error Loading Filters", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        RefreshFiltersList()
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CancelBtn.Click
        Me.DialogResult = False
    End Sub

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OKBtn.Click
        FilterSelectionConfirmed()
    End Sub

    Private Sub XamSearchBox_TextChanged(sender As System.Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of String))
        If Me.IsLoaded Then
            Try
                ' Assigning a new predicate makes the view filter again with the current text; the
                ' IsLoaded check skips events raised while the window is still being built.
                FilterListBox.Items.Filter = New Predicate(Of Object)(AddressOf SearchChanged)
            Catch ex As Exception
                MessageBox.Show("Error applying search filter: " & ex.Message, "Error Applying Search Filter", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End If
    End Sub

    Private Sub XamSearchBox_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        If String.IsNullOrEmpty(XamSearchBox.Text) Then
            ' Clears the grey "Search..." hint while the box is empty and focused; LostFocus puts
            ' it back only if nothing was typed.
            XamSearchBox.NullText = Nothing
            XamSearchBox.Foreground = Brushes.Black
        End If
    End Sub

    Private Sub XamSearchBox_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        If String.IsNullOrEmpty(XamSearchBox.Text) Then
            XamSearchBox.NullText = "Search..."
            XamSearchBox.Foreground = Brushes.Gray
        End If
    End Sub

    Private Sub NewBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles NewBtn.Click
        Dim FilterWindow As New ConfigureFilterDialog

        FilterWindow.Domain = Me.Domain
        FilterWindow.Username = Me.Username
        FilterWindow.Password = Me.Password
        ' ForceSave is set only for new filters, not in EditSelectedFilter.
        FilterWindow.ForceSave = True

        ' Only a confirmed dialog adds its filter; cancelling leaves the list unchanged.
        If FilterWindow.ShowDialog Then
            _Filters.Add(FilterWindow.ConfiguredFilter)
            RefreshFiltersList()
        End If
    End Sub

    Private Sub RefreshFiltersList()
        ' Sorting comes first because adds always append to the end; the ItemsSource reset then
        ' makes the list box show the new order.
        _Filters.Sort()

        If _Filters.Count = 0 Then
            NoFiltersPanel.Visibility = Windows.Visibility.Visible
        Else
            NoFiltersPanel.Visibility = Windows.Visibility.Hidden
        End If

        FilterListBox.ItemsSource = Nothing
        FilterListBox.ItemsSource = _Filters
    End Sub

    Private Sub EditBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles EditBtn.Click
        EditSelectedFilter()
    End Sub

    ''' <summary>
    ''' Shared by the Edit button and by double-click in manage mode.
    ''' </summary>
    Private Sub EditSelectedFilter()
        Dim filterToEdit As Filter
        Dim FilterWindow As ConfigureFilterDialog

        If FilterListBox.SelectedItem Is Nothing Then
            MessageBox.Show("Please select a filter from the list first", "No Filter Selected", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If

        filterToEdit = FilterListBox.SelectedItem
        FilterWindow = New ConfigureFilterDialog
        FilterWindow.Domain = Me.Domain
        FilterWindow.Username = Me.Username
        FilterWindow.Password = Me.Password
        FilterWindow.ConfiguredFilter = filterToEdit

        If FilterWindow.ShowDialog Then
            ' The originally selected object is removed and the dialog's ConfiguredFilter is
            ' added, which covers both a changed and a replacement object; Refresh then puts it
            ' back in sorted order.
            _Filters.Remove(filterToEdit)
            _Filters.Add(FilterWindow.ConfiguredFilter)
            RefreshFiltersList()
        End If
    End Sub

    Private Sub DeleteBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DeleteBtn.Click
        Dim filterToDelete As Filter
        Dim showDeleteConfirmation As Boolean

        If FilterListBox.SelectedItem Is Nothing Then
            MessageBox.Show("Please select a filter from the list first", "No Filter Selected", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If

        filterToDelete = FilterListBox.SelectedItem
        showDeleteConfirmation = True

        ' The in-use warning replaces the normal prompt, so the user is asked exactly once: e.g.
        ' if the selected item's ID equals SelectedFilter.ID, only the in-use question is shown.
        If Not SelectedFilter Is Nothing AndAlso SelectedFilter.ID = filterToDelete.ID Then
            showDeleteConfirmation = False
            If MessageBox.Show("This filter is selected in your current report settings, are you sure you want to delete it?", "Confirm Deletion", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) <> MessageBoxResult.Yes Then
                Return
            End If
        End If

        If showDeleteConfirmation Then
            If MessageBox.Show("Are you sure you want to delete the selected filter?", "Confirm Deletion", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) <> MessageBoxResult.Yes Then
                Return
            End If
        End If

        Try
            ' A filter without a path cannot be deleted from disk, so it stays in the list.
            If String.IsNullOrWhiteSpace(filterToDelete.FileLocation) Then
                MessageBox.Show("Internal error: No file path is associated with the currently selected filter", "Internal Error", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Return
            Else
                File.Delete(filterToDelete.FileLocation)
                ' showDeleteConfirmation is False only when the caller's current filter was deleted.
                If Not showDeleteConfirmation Then Me.InUseFilterDeleted = True
            End If

            ' The list is updated only after File.Delete succeeds; a failure to delete the file
            ' goes to the outer Catch and the filter stays listed.
            Try
                _Filters.Remove(filterToDelete)
                RefreshFiltersList()
            Catch ex As Exception
                Log.WriteDebugEntry("Error removing item from filter list: " & ex.Message)
            End Try
        Catch ex As Exception
            MessageBox.Show("Error deleting filter file: " & ex.Message, "Error Deleting Filter", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub FilterListBox_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles FilterListBox.SelectionChanged
        ' Edit and Delete are available only while an item is selected.
        EditBtn.IsEnabled = Not FilterListBox.SelectedItem Is Nothing
        DeleteBtn.IsEnabled = Not FilterListBox.SelectedItem Is Nothing
    End Sub

    Private Sub ListBoxItem_DoubleClick(Sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Double-click edits in manage mode and confirms the choice otherwise, matching the
        ' buttons visible in each mode.
        If Me.IsInManageMode Then
            EditSelectedFilter()
        Else
            FilterSelectionConfirmed()
        End If
    End Sub

    Private Sub FilterSelectionConfirmed()
        ' A saved choice needs a selected item; the temporary option needs none.
        If SavedFilterRadio.IsChecked AndAlso FilterListBox.SelectedItem Is Nothing Then
            MessageBox.Show("Please select a filter from the list of saved filters or select to use a temporary filter", "No Filter Selected", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If

        If TempFilterRadio.IsChecked Then
            ' Nothing here tells the caller to use a temporary filter instead of a saved one.
            Me.SelectedFilter = Nothing
        Else
            Me.SelectedFilter = FilterListBox.SelectedItem
        End If

        ' Setting DialogResult closes the modal window and makes ShowDialog return True to the
        ' caller.
        Me.DialogResult = True
    End Sub
End Class
