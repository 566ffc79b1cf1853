' Lets the user choose which directory attributes appear as report columns and in what order. On
' load it fills two collections: the currently visible columns from Core, and the remaining
' built-in and standard attributes as available ones, with no attribute placed in both. The move
' buttons shift a selected attribute between the two lists, and the up, down, top and bottom
' handlers reorder the visible list in place. Only the OK handler writes back, replacing
' Core.VisibleColumns with the visible list in its displayed order and saving it, while cancel
' leaves Core untouched.
Imports Prinovan.ActiveDirectory
Imports Prinovan.ADTidy.Shared
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports Prinovan.WpfCommon

Class SelectColumnsDialog
    Private _Domain As String
    Private _Username As String
    Private _Password As String
    ''' <summary>
    ''' Attributes not currently shown. This list is bound through a grouped, sorted view, so the
    ''' collection's own item order does not matter.
    ''' </summary>
    Private _Available As New SortableObservableCollection(Of AdAttribute)
    ''' <summary>
    ''' Attributes currently shown. This list is bound directly, so its item order is the column
    ''' order that OK saves.
    ''' </summary>
    Private _Visible As New SortableObservableCollection(Of AdAttribute)

    ''' <summary>
    ''' Domain name of the directory
    ''' </summary>
    ''' <value>Domain name in long form i.e mycompany.local</value>
    Public Property Domain() As String
        Get
            Return _Domain
        End Get
        Set(value As String)
            _Domain = value
        End Set
    End Property

    ''' <summary>
    ''' Username to access directory services where loaded from
    ''' </summary>
    ''' <value>Sam account name of user to connect with</value>
    Public Property Username() As String
        Get
            Return _Username
        End Get
        Set(value As String)
            _Username = value
        End Set
    End Property

    ''' <summary>
    ''' Gets password to connect to directory service
    ''' </summary>
    ''' <value>Password of user</value>
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(value As String)
            _Password = value
        End Set
    End Property
#Region "Control Events"
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' The visible list is filled first so the two loops below can exclude anything already
            ' shown. The third check also keeps an attribute that appears in both the built-in and
            ' standard sets from being listed twice.
            For Each attrib In Core.VisibleColumns
                _Visible.Add(attrib)
            Next

            For Each attrib In Core.BuiltInLdapAttributes
                If Not _Visible.Contains(attrib) Then _Available.Add(attrib)
            Next

            For Each attrib In Core.StandardColumns
                If Not _Visible.Contains(attrib) AndAlso Not _Available.Contains(attrib) Then
                    _Available.Add(attrib)
                End If
            Next

            ' Grouping and sorting are set on the default view, so items that the move handlers
            ' add later appear in their category group, sorted by name, without the collection
            ' itself being re-sorted.
            Dim availableView = CollectionViewSource.GetDefaultView(_Available)

            availableView.GroupDescriptions.Add(New PropertyGroupDescription("CategoryDisplayText"))

            availableView.SortDescriptions.Add(New SortDescription("CategoryDisplayText", ListSortDirection.Ascending))
            availableView.SortDescriptions.Add(New SortDescription("DisplayName", ListSortDirection.Ascending))

            AvailableListBox.ItemsSource = availableView
            VisibleListBox.ItemsSource = _Visible

        Catch ex As Exception
            MessageBox.Show("Error loading built in column definitions: " & ex.Message, "Error Loading Columns", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Private Sub CancelBtn_Click(sender As Object, e As RoutedEventArgs) Handles CancelBtn.Click
        ' Closes the dialog without touching Core.VisibleColumns, because only the OK handler
        ' copies the lists back.
        DialogResult = False
    End Sub

    Private Sub AddDefinitionBtn_Click(sender As Object, e As RoutedEventArgs) Handles AddDefinitionBtn.Click
        MessageBox.Show("Additional LDAP definitions can only be added in the Standard Edition of AD Tidy", "Feature Not Available", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Private Sub MoveToVisibleBtn_Click(sender As Object, e As RoutedEventArgs) Handles MoveToVisibleBtn.Click
        If AvailableListBox.SelectedItem IsNot Nothing Then
            ' The item is added before it is removed because removing it from the bound collection
            ' clears the list box selection, after which a second SelectedItem read would give
            ' Nothing. The item is appended, so it becomes the last visible column.
            _Visible.Add(CType(AvailableListBox.SelectedItem, AdAttribute))
            _Available.Remove(CType(AvailableListBox.SelectedItem, AdAttribute))
        End If
    End Sub

    Private Sub MoveToAvailableBtn_Click(sender As Object, e As RoutedEventArgs) Handles MoveToAvailableBtn.Click
        If VisibleListBox.SelectedItem IsNot Nothing Then
            ' Required attributes cannot be taken out of the visible list through this dialog.
            If CType(VisibleListBox.SelectedItem, AdAttribute).Type = AdAttribute.AttributeType.Required Then
                MessageBox.Show("This column is required and cannot be removed", "Required Column", MessageBoxButton.OK, MessageBoxImage.Warning)
            Else
                _Available.Add(CType(VisibleListBox.SelectedItem, AdAttribute))
                _Visible.Remove(CType(VisibleListBox.SelectedItem, AdAttribute))
            End If
        End If
    End Sub

    Private Sub OKBtn_Click(sender As Object, e As RoutedEventArgs) Handles OKBtn.Click
        ' An empty selection is refused and the dialog stays open.
        If _Visible.Count = 0 Then
            MessageBox.Show("Please select at least one column to be visible", "No Visible Columns", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            Try
                ' Core.VisibleColumns is replaced in place, in the order shown. If saving then
                ' throws, the in-memory list has already changed but the dialog stays open.
                Core.VisibleColumns.Clear()
                For i = 0 To _Visible.Count - 1
                    Core.VisibleColumns.Add(_Visible(i))
                Next

                Core.SaveVisibleColumns()

                ' This has its own Try so that a failure to read or write the warning flag is only
                ' logged. It does not stop the dialog from closing after a successful save.
                Try
                    ' The notice is shown once, and the flag is set only after the user dismisses
                    ' the message box.
                    If SettingsEditor.ColumnWarningShown = False Then
                        MessageBox.Show("To improve report performance, AD Tidy only retrieves values for the columns that are visible at the time you ran the report. So any changes to column visibility will not be seen until you run another report", "Column Visibility", MessageBoxButton.OK, MessageBoxImage.Information)
                        SettingsEditor.ColumnWarningShown = True
                    End If
                Catch ex As Exception
                    Log.WriteDebugEntry("Error checking/saving ColumnWarningShown registry entry: " & ex.Message)
                End Try

                DialogResult = True
            Catch ex As Exception
                MessageBox.Show("Error saving selected columns: " & ex.Message, "Error Saving Columns", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End If
    End Sub

    Private Sub MoveUpBtn_Click(sender As Object, e As RoutedEventArgs) Handles MoveUpBtn.Click
        MoveUp()
    End Sub

    Private Sub MoveDownBtn_Click(sender As Object, e As RoutedEventArgs) Handles MoveDownBtn.Click
        MoveDown()
    End Sub

    Private Sub MoveDown()
        If VisibleListBox.SelectedItem IsNot Nothing Then
            Dim i As Integer = VisibleListBox.SelectedIndex
            Dim a As AdAttribute = CType(VisibleListBox.SelectedItem, AdAttribute)
            ' For example, with three visible columns and index 1 selected, the item is removed
            ' and reinserted at index 2. The last index is skipped because, after RemoveAt,
            ' inserting at i + 1 would be past the end of the list.
            If i <> _Visible.Count - 1 Then
                _Visible.RemoveAt(VisibleListBox.SelectedIndex)
                _Visible.Insert(i + 1, a)
                ' Reselects the moved item because RemoveAt cleared the selection, so repeated
                ' clicks keep moving the same column.
                VisibleListBox.SelectedItem = a
            End If
        End If
    End Sub

    Private Sub MoveUp()
        If VisibleListBox.SelectedItem IsNot Nothing Then
            Dim i As Integer = VisibleListBox.SelectedIndex
            Dim a As AdAttribute = CType(VisibleListBox.SelectedItem, AdAttribute)
            ' Index 0 is skipped because inserting at -1 would throw. For example, index 2 of 4
            ' becomes index 1.
            If i <> 0 Then
                _Visible.RemoveAt(VisibleListBox.SelectedIndex)
                _Visible.Insert(i - 1, a)
                VisibleListBox.SelectedItem = a
            End If
        End If
    End Sub

    ''' <summary>
    ''' The menu handlers share MoveUp and MoveDown with the buttons, so both paths apply the same
    ''' bounds checks.
    ''' </summary>
    Private Sub MoveUpMenuItem_Click(sender As Object, e As RoutedEventArgs)
        MoveUp()
    End Sub

    Private Sub MoveDownMenuItem_Click(sender As Object, e As RoutedEventArgs)
        MoveDown()
    End Sub

    Private Sub MoveToTopMenuItem_Click(sender As Object, e As RoutedEventArgs)
        If VisibleListBox.SelectedItem IsNot Nothing Then
            Dim i As Integer = VisibleListBox.SelectedIndex
            Dim a As AdAttribute = CType(VisibleListBox.SelectedItem, AdAttribute)
            If i <> 0 Then
                _Visible.RemoveAt(VisibleListBox.SelectedIndex)
                ' The item goes to index 0 and the items that were before it each shift down by
                ' one.
                _Visible.Insert(0, a)
                VisibleListBox.SelectedItem = a
            End If
        End If
    End Sub

    Private Sub MoveToBottomMenuItem_Click(sender As Object, e As RoutedEventArgs)
        If VisibleListBox.SelectedItem IsNot Nothing Then
            Dim i As Integer = VisibleListBox.SelectedIndex
            Dim a As AdAttribute = CType(VisibleListBox.SelectedItem, AdAttribute)
            If i <> _Visible.Count - 1 Then
                _Visible.RemoveAt(VisibleListBox.SelectedIndex)
                ' Inserting at Count after the removal appends the item. For example, with four
                ' items and index 1 selected, Count is 3 after RemoveAt, so the item lands at
                ' index 3, the last position.
                _Visible.Insert(_Visible.Count, a)
                VisibleListBox.SelectedItem = a
            End If
        End If
    End Sub
#End Region

End Class
