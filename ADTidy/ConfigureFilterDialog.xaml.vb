Imports Prinovan.ADTidy.Shared
Imports System.Windows.Controls.Primitives
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Prinovan.WindowsApi

''' <summary>
''' Edits are made on a copy of ConfiguredFilter, and the caller's filter is replaced only when OK
''' succeeds. Cancel leaves it as it was.
''' </summary>
Public Class ConfigureFilterDialog

    'The filter to edit in the dialog; holds the updated filter when the dialog closes
    Private _ConfiguredFilter As Filter
    ''' <summary>
    ''' This is the working copy that the tree is bound to. Conditions(0) of it is treated
    ''' everywhere as the root of the condition tree.
    ''' </summary>
    Private _EditableFilter As Filter

    ''' <summary>
    ''' Set this before showing the dialog and read it after a True DialogResult. If it is Nothing,
    ''' the dialog starts from a new filter.
    ''' </summary>
    Property ConfiguredFilter() As Filter
        Get
            Return _ConfiguredFilter
        End Get
        Set(ByVal value As Filter)
            _ConfiguredFilter = value
        End Set
    End Property

    'Configure the credentials we should use when searching for filter
    'group memberships
    Property Domain() As String
    Property Username() As String
    Property Password() As String

    'Should we force the saving of this filter (not allowing unchecking of the
    'save controls)?
    Property ForceSave() As Boolean

    'Whether the dialog is being used to configure filter rules rather than standard filters.
    Property IsInRuleMode() As Boolean

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'If we are in rule mode, disable the saving controls and name box
        If IsInRuleMode Then
            SaveChk.Visibility = Visibility.Hidden
            ' Rule mode always leaves the box unchecked, including when it is hidden again below,
            ' so OK never writes a file in this mode.
            SaveChk.IsChecked = False
            NameGrid.Visibility = Visibility.Hidden
        End If

        'Create an editable copy of the input condition
        If ConfiguredFilter IsNot Nothing Then
            ' The rest of the dialog indexes Conditions(0), so the filter used here must hold at
            ' least one condition.
            _EditableFilter = ConfiguredFilter.Copy
        Else
            _EditableFilter = New Filter(True)
        End If

        'If we already have a filter name, or we've been told to force a save
        'disable the save controls
        If Not _EditableFilter.Unsaved Or ForceSave Then
            ' Hiding the box keeps its XAML default of checked, so an already saved or forced
            ' filter is always written again on OK. Only a new, unforced filter lets the user opt
            ' in.
            SaveChk.Visibility = Visibility.Hidden
        Else
            SaveChk.IsChecked = False
        End If

        NameBox.Text = _EditableFilter.Name
        ' The ID box stays empty until the filter has an ID. OK assigns one on the first save.
        If _EditableFilter.ID <> Nothing Then
            IdBox.Text = _EditableFilter.ID.ToString
        End If

        'Setup the tree
        FilterTreeView.ItemsSource = _EditableFilter.Conditions
        'To encourage users that they should probably be using nested groups
        'rather than just a list, expand the first group on load.
        _EditableFilter.Conditions(0).IsExpanded = True

    End Sub

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OKBtn.Click

        'If the filter is being saved, make sure we have at least specified a name (otherwise
        'we won't be able to reference the filter

        If SaveChk.IsChecked = True AndAlso String.IsNullOrWhiteSpace(NameBox.Text) Then
            MessageBox.Show("Please enter a name for this filter", "No Name Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If

        ' Empty groups are stripped before the name and ID are applied and before saving, so the
        ' saved file never holds them. This happens even if the save then fails.
        RemoveEmptyGroups(_EditableFilter.Conditions(0))
        _EditableFilter.Name = NameBox.Text

        'If we want to save this filter to file, save the filter to file
        Try
            ' IsChecked is a nullable Boolean, and only True causes a save.
            If SaveChk.IsChecked Then
                ' The file name is built from the ID alone, so renaming a filter keeps writing the
                ' same "<ID>.xml" file.
                _EditableFilter.Unsaved = False
                'Generate a GUID if we don't already have one
                If _EditableFilter.ID = Nothing Then _EditableFilter.ID = Guid.NewGuid
                'Determine the file path
                _EditableFilter.SaveToFile(Path.Combine(Core.FilterFilesLocation, _EditableFilter.ID.ToString & ".xml"))
            End If
        Catch ex As Exception
            ' On a save failure the dialog stays open and ConfiguredFilter keeps its old value.
            MessageBox.Show("Error saving filter to file: " & ex.Message, "Error Saving Filter", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End Try

        ' Setting DialogResult closes the dialog. ConfiguredFilter is assigned only on this path.
        ConfiguredFilter = _EditableFilter
        Me.DialogResult = True

    End Sub


    ''' <summary>
    ''' The buttons are enabled for any selection, including the root. Each handler rejects the root
    ''' itself.
    ''' </summary>
    Private Sub FilterTreeView_SelectedItemChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles FilterTreeView.SelectedItemChanged
        'Enable or disable the edit tree buttons depending on the selected status
        If Not FilterTreeView.SelectedItem Is Nothing Then
            UpBtn.IsEnabled = True
            DownBtn.IsEnabled = True
            EditBtn.IsEnabled = True
            ChangeOperatorBtn.IsEnabled = True
            RemoveBtn.IsEnabled = True
        Else
            UpBtn.IsEnabled = False
            DownBtn.IsEnabled = False
            ChangeOperatorBtn.IsEnabled = False
            EditBtn.IsEnabled = False
            RemoveBtn.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Nothing is added if either the type dialog or the condition dialog is cancelled.
    ''' </summary>
    Private Sub NewConditionBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles NewConditionBtn.Click
        Dim TypeDialog As New ConditionTypeDialog
        Dim NewItem As FilterCondition
        If TypeDialog.ShowDialog Then
            NewItem = EditCondition(New FilterCondition With {.TargetProperty = TypeDialog.SelectedConditionType}, False)
            If Not NewItem Is Nothing Then
                AddNewItemToTree(NewItem)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A selected group, or the root, receives the new item as its last child. A selected condition
    ''' gets the item inserted straight after it, under the same parent. With no selection, the root
    ''' is selected first.
    ''' </summary>
    Private Sub AddNewItemToTree(ByVal NewItem As FilterCondition)
        'The new item has been configured, make sure it is in the correct place in the tree
        'and set the index correctly
        Dim Parent As FilterCondition = Nothing
        'Set the selected item in the filter, if nothing is set we'll
        'just add to the end of the root list
        If FilterTreeView.SelectedItem Is Nothing Then
            _EditableFilter.Conditions(0).IsSelected = True
        End If
        Parent = DirectCast(FilterTreeView.SelectedItem, FilterCondition)
        'Ensure that we are adding the item immediately after the selected item
        'if the selected item is a group, we'll add it as the last child of that
        'group, if not, we'll add it immediately after the selected condition as a
        'child of its parent condition
        If Not Parent.IsGroup AndAlso Not Parent.IsRoot Then
            Parent = Parent.Parent
        End If
        NewItem.Parent = Parent
        ' This tests the selected item, not Parent, because Parent may have been replaced by the
        ' selected item's own parent above. The root is not flagged as a group but takes children
        ' the same way.
        If DirectCast(FilterTreeView.SelectedItem, FilterCondition).IsGroup OrElse DirectCast(FilterTreeView.SelectedItem, FilterCondition).IsRoot Then
            Parent.Children.Add(NewItem)
            Parent.IsExpanded = True
        Else
            ' Index must equal the item's position in Parent.Children. Every insert and remove in
            ' this class is followed by FixIndexes to keep that true.
            Parent.Children.Insert(DirectCast(FilterTreeView.SelectedItem, FilterCondition).Index + 1, NewItem)
        End If
        'Reset the indexes for all items in the group that the item was added to
        FilterCondition.FixIndexes(Parent, False)
        'If we've just added a group select the group and expand it
        If NewItem.IsGroup Then
            NewItem.IsSelected = True
            NewItem.IsExpanded = True
        End If
    End Sub

    ''' <summary>
    ''' Returns the configured condition when the user confirms. Returns Nothing on cancel, on an
    ''' unsupported type, or when no type is set (Type 0).
    ''' </summary>
    Private Function EditCondition(ByVal ConditionToEdit As FilterCondition, ByVal EditExisting As Boolean) As FilterCondition
        'Prompt the user for various bits of information based on the condition type
        If ConditionToEdit Is Nothing OrElse ConditionToEdit.TargetProperty Is Nothing OrElse ConditionToEdit.TargetProperty.Type = 0 Then
            MessageBox.Show("No filter condition type specified", "Internal Error", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return Nothing
        End If
        Dim ConditionDialog As EntryDialogBase = Nothing
        Select Case ConditionToEdit.TargetProperty.Type
            Case FilterTargetProperty.TargetPropertyType.AccountState, _
                FilterTargetProperty.TargetPropertyType.AccountName, _
                FilterTargetProperty.TargetPropertyType.LDAPAttributeValue, _
                    FilterTargetProperty.TargetPropertyType.LDAPDN
                ConditionDialog = New EnterStringDialog
            Case FilterTargetProperty.TargetPropertyType.LastPasswordChangeBeforeDate, _
                    FilterTargetProperty.TargetPropertyType.WhenCreatedBeforeDate, _
                    FilterTargetProperty.TargetPropertyType.LastLogonBeforeDate, _
                    FilterTargetProperty.TargetPropertyType.LastLogonAfterDate
                ConditionDialog = New EnterDateDialog
            Case FilterTargetProperty.TargetPropertyType.PasswordExpires, _
                    FilterTargetProperty.TargetPropertyType.LDAPAttributeIsSet, _
                    FilterTargetProperty.TargetPropertyType.LDAPAttributeIsNotSet
                ConditionDialog = New EnterBooleanDialog
            Case FilterTargetProperty.TargetPropertyType.LDAPAttributeExists
                ' This type is refused outright rather than being edited.
                MessageBox.Show("Filtering on LDAP attributes is only available in the Standard Edition of AD Tidy", _
                                "Feature Not Available", MessageBoxButton.OK, MessageBoxImage.Information)
                Return Nothing
            Case FilterTargetProperty.TargetPropertyType.GroupMembership
                ConditionDialog = New EnterGroupDialog
            Case Else
                ' Types this build does not know are refused, so they are not edited with the
                ' wrong dialog.
                MessageBox.Show("Unrecognised filter condition type " & ConditionToEdit.TargetProperty.ToString & vbNewLine & _
                                "Editing this filter may require a newer version of AD Tidy", "Invalid Type", MessageBoxButton.OK, MessageBoxImage.Error)
                Return Nothing
        End Select
        ' The credentials are passed through so the group dialog can search memberships with them.
        ConditionDialog.Condition = ConditionToEdit
        ConditionDialog.Domain = Domain
        ConditionDialog.Editing = EditExisting
        ConditionDialog.Username = Username
        ConditionDialog.Password = Password
        If ConditionDialog.ShowDialog Then
            Return ConditionDialog.Condition
        Else
            Return Nothing
        End If
    End Function

    Private Sub EditSelectedCondition()
        If FilterTreeView.SelectedItem IsNot Nothing Then
            Dim SelectedItem As FilterCondition = DirectCast(FilterTreeView.SelectedItem, FilterCondition)
            ' Groups and the root have no values to edit.
            If SelectedItem.IsGroup OrElse SelectedItem.IsRoot Then Exit Sub
            EditCondition(SelectedItem, True)
        End If
    End Sub

    Private Sub TreeContextMenu_Opening(sender As Object, e As System.Windows.Controls.ContextMenuEventArgs)
        ShowContextMenu()
    End Sub

    ''' <summary>
    ''' The preview handler selects the item under the pointer before any context menu logic reads
    ''' SelectedItem. That makes the menu act on the clicked item rather than on the previous
    ''' selection.
    ''' </summary>
    Private Sub TreeViewItem_MouseRightButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If sender Is Nothing Then Return
        Try
            DirectCast(sender, TreeViewItem).IsSelected = True
            DirectCast(sender, TreeViewItem).Focus()
        Catch ex As Exception
            MessageBox.Show("Error selecting tree view item: " & ex.Message, "Internal Error", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub TreeContextMenu_Opened(sender As Object, e As System.Windows.RoutedEventArgs)
        ShowContextMenu()
    End Sub

    ''' <summary>
    ''' Runs on both ContextMenuOpening and Opened. The root disables every item. Edit visibility is
    ''' reset on every run because a collapsed Edit item would otherwise stay hidden for later
    ''' conditions.
    ''' </summary>
    Private Sub ShowContextMenu()
        'When the context menu is opened, enable the correct items
        If FilterTreeView.SelectedItem Is Nothing Then
            'Disable all on an empty tree
            For Each Item As MenuItem In TreeContextMenu.Items
                Item.IsEnabled = False
            Next
        Else
            Dim SelectedItem As FilterCondition = DirectCast(FilterTreeView.SelectedItem, FilterCondition)
            If SelectedItem.IsRoot Then
                For Each Item As MenuItem In TreeContextMenu.Items
                    Item.IsEnabled = False
                Next
                Exit Sub
            Else
                For Each Item As MenuItem In TreeContextMenu.Items
                    Item.IsEnabled = True
                Next
            End If
            If SelectedItem.IsGroup Then
                EditContextMenuItem.Visibility = Windows.Visibility.Collapsed
            Else
                EditContextMenuItem.Visibility = Windows.Visibility.Visible
            End If
        End If
    End Sub

    Private Sub EditContextMenuItem_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        'Edit the item when the edit menu item is clicked
        EditSelectedCondition()
    End Sub

    Private Sub RemoveContextMenuItem_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        RemoveSelectedItem()
    End Sub

    Private Sub ChangeOperatorContextMenuItem_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ChangeSelectedItemOperator()
    End Sub

    Private Sub EditBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles EditBtn.Click
        EditSelectedCondition()
    End Sub

    Private Sub ChangeOperatorBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChangeOperatorBtn.Click
        ChangeSelectedItemOperator()
    End Sub

    Private Sub ChangeSelectedItemOperator()
        'Toggle the selected item operator to the other operator
        If FilterTreeView.SelectedItem IsNot Nothing Then
            Dim SelectedItem As FilterCondition = DirectCast(FilterTreeView.SelectedItem, FilterCondition)
            ' The first item in a group has no operator. For any other item, a value other than OR
            ' becomes OR.
            If SelectedItem.Index = 0 Then
                MessageBox.Show("As this condition is the first condition in this group, it does not have an operator combining it with a previous condition", "No Operator", MessageBoxButton.OK, MessageBoxImage.Information)
            ElseIf SelectedItem.OperatorToPrevious = FilterCondition.FilterCombinationOperator.OrOperator Then
                'Change OR to AND
                SelectedItem.OperatorToPrevious = FilterCondition.FilterCombinationOperator.AndOperator
            Else
                'Change AND to OR
                SelectedItem.OperatorToPrevious = FilterCondition.FilterCombinationOperator.OrOperator
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when nothing is selected, or when the selected group or root has no
    ''' children.
    ''' </summary>
    Private Function GetPreviousItem() As FilterCondition
        'Return the current item, or the last item within the group if the current selected item is
        'a group
        GetPreviousItem = Nothing
        If FilterTreeView.SelectedItem IsNot Nothing Then
            Dim SelectedItem As FilterCondition = DirectCast(FilterTreeView.SelectedItem, FilterCondition)
            If SelectedItem.IsGroup OrElse SelectedItem.IsRoot Then
                'Get the last item in the group if there is one
                If SelectedItem.Children.Count > 0 Then
                    GetPreviousItem = SelectedItem.Children(SelectedItem.Children.Count - 1)
                End If
            Else
                'Return the current item
                GetPreviousItem = SelectedItem
            End If
        End If
    End Function

    ''' <summary>
    ''' A group can only be added where the level already has an item. Selecting an empty group, or
    ''' having no selection, is refused.
    ''' </summary>
    Private Sub NewGroupBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles NewGroupBtn.Click
        Dim PreviousItem As FilterCondition = GetPreviousItem()
        If PreviousItem Is Nothing Then
            MessageBox.Show("Please add at least one filter item to the current level before attempting to add a group", "Group Cannot Be Added Here", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
        'Add the new item
        AddNewItemToTree(New FilterCondition With {.IsGroup = True, .OperatorToPrevious = FilterCondition.FilterCombinationOperator.AndOperator})
    End Sub

    Private Sub RemoveBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RemoveBtn.Click
        RemoveSelectedItem()
    End Sub

    Private Sub RemoveSelectedItem()
        If FilterTreeView.SelectedItem Is Nothing Then Exit Sub
        Dim SelectedItem As FilterCondition = DirectCast(FilterTreeView.SelectedItem, FilterCondition)
        'Remove the selected item if it isn't the root item
        If SelectedItem.IsRoot Then
            MessageBox.Show("The specified item cannot be removed as it is the root filter item", "Cannot Remove Root Item", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
        If SelectedItem.IsGroup Then
            ' An empty group is removed without asking.
            If SelectedItem.Children IsNot Nothing AndAlso SelectedItem.Children.Count > 0 Then
                If MessageBox.Show("Are you sure you want to delete the selected group and all " & SelectedItem.Children.Count & " filter items within it?", _
                                   "Confirm Group Removal", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then Exit Sub
            End If
        Else
            If MessageBox.Show("Are you sure you want to delete the selected item?", "Confirm Filter Item Removal", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then Exit Sub
        End If
        SelectedItem.Parent.Children.Remove(SelectedItem)
        FilterCondition.FixIndexes(SelectedItem.Parent, False)
    End Sub

    Private Sub MoveSelectedItemDown()
        'Try and move the selected item down. If the item is the last
        'item within a group, move it to the next item after the group
        'the item is in or to the start of a following group if one is present
        If FilterTreeView.SelectedItem Is Nothing Then Exit Sub
        Dim SelectedItem As FilterCondition = DirectCast(FilterTreeView.SelectedItem, FilterCondition)
        If SelectedItem.IsRoot Then
            'The root item is the only item that cannot be moved
            MessageBox.Show("The root filter item cannot be moved", "Invalid Item Selected", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
        ' Example: X is last in group G under the root. X is removed from G and inserted in the
        ' root's children straight after G.
        If SelectedItem.Index = SelectedItem.Parent.Children.Count - 1 Then
            'The selected item is the last item in the group, check if the item is within a group
            If SelectedItem.Parent.IsRoot Then
                'The item/group cannot be moved lower, nothing to swap with
                MessageBox.Show("The selected item/group cannot be moved any lower as it is already the last item at the root level", "Cannot Move Higher", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
            SelectedItem.Parent.Children.Remove(SelectedItem)
            FilterCondition.FixIndexes(SelectedItem.Parent, False)
            SelectedItem.Parent.Parent.Children.Insert(SelectedItem.Parent.Index + 1, SelectedItem)
            FilterCondition.FixIndexes(SelectedItem.Parent.Parent, False)
        Else
            SelectedItem.Parent.Children.Remove(SelectedItem)
            ' Index is read as X's position before removal, so Children(Index) is now the item
            ' that followed X. Example: [a, X, G] becomes [a, G], and Children(1) is G, so X goes
            ' to the start of G. If Children(1) were a plain condition b, X would be inserted at
            ' 2, giving [a, b, X].
            If SelectedItem.Parent.Children(SelectedItem.Index).IsGroup Then
                SelectedItem.Parent.Children(SelectedItem.Index).Children.Insert(0, SelectedItem)
                FilterCondition.FixIndexes(SelectedItem.Parent.Children(SelectedItem.Index), False)
            Else
                SelectedItem.Parent.Children.Insert(SelectedItem.Index + 1, SelectedItem)
            End If
            FilterCondition.FixIndexes(SelectedItem.Parent, False)
        End If
        ' The operator is re-checked after every move because the item's position, and possibly
        ' its parent, have changed.
        FilterCondition.FixOperator(SelectedItem)
    End Sub

    Private Sub MoveSelectedItemUp()
        'Try and move the selected item up. If the item is the first
        'item within a group, move it to the previous item after the group
        'the item is in or to the end of a preceding group if one is present
        If FilterTreeView.SelectedItem Is Nothing Then Exit Sub
        Dim SelectedItem As FilterCondition = DirectCast(FilterTreeView.SelectedItem, FilterCondition)
        If SelectedItem.IsRoot Then
            'The root item is the only item that cannot be moved
            MessageBox.Show("The root filter item cannot be moved", "Invalid Item Selected", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
        If SelectedItem.Index = 0 Then
            'The selected item is the first item in the group, check if the item is within a group
            If SelectedItem.Parent.IsRoot Then
                'The item/group cannot be moved higher, nothing to swap with
                MessageBox.Show("The selected item/group cannot be moved any higher as it is already the first item at the root level", "Cannot Move Higher", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
            SelectedItem.Parent.Children.Remove(SelectedItem)
            FilterCondition.FixIndexes(SelectedItem.Parent, False)
            ' The grandparent is re-indexed before Parent.Index is read. That places the item
            ' directly before the group it left.
            FilterCondition.FixIndexes(SelectedItem.Parent.Parent, False)
            SelectedItem.Parent.Parent.Children.Insert(SelectedItem.Parent.Index, SelectedItem)
            FilterCondition.FixIndexes(SelectedItem.Parent.Parent, False)
        Else
            ' Indexes are refreshed first so that SelectedItem.Index is current before it is used
            ' below.
            FilterCondition.FixIndexes(SelectedItem.Parent, False)
            SelectedItem.Parent.Children.Remove(SelectedItem)
            ' After removal, Children(Index - 1) is the item that preceded X. Example: [a, G, X]
            ' becomes [a, G], and X is appended to the end of G. With [a, b, X], X is inserted at
            ' 1, giving [a, X, b].
            If SelectedItem.Parent.Children(SelectedItem.Index - 1).IsGroup Then
                SelectedItem.Parent.Children(SelectedItem.Index - 1).Children.Insert(SelectedItem.Parent.Children(SelectedItem.Index - 1).Children.Count, SelectedItem)
                FilterCondition.FixIndexes(SelectedItem.Parent.Children(SelectedItem.Index - 1), False)
            Else
                SelectedItem.Parent.Children.Insert(SelectedItem.Index - 1, SelectedItem)
            End If
            FilterCondition.FixIndexes(SelectedItem.Parent, False)
        End If
        FilterCondition.FixOperator(SelectedItem)
    End Sub

    Private Sub UpBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles UpBtn.Click
        MoveSelectedItemUp()
    End Sub

    Private Sub DownBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DownBtn.Click
        MoveSelectedItemDown()
    End Sub

    ''' <summary>
    ''' Children are visited in reverse so that RemoveAt does not shift items that have not been
    ''' checked yet. Each group is cleaned before its own count is tested. Example: G1 holding only
    ''' an empty G2 loses G2 first, then G1 is removed as well. The message box is shown once for
    ''' every group removed.
    ''' </summary>
    Private Sub RemoveEmptyGroups(ByVal CurrentGroup As FilterCondition)
        'Prior to finishing, check through the filter groups and remove any empty filter groups
        For Index As Integer = CurrentGroup.Children.Count - 1 To 0 Step -1
            If CurrentGroup.Children(Index).IsGroup Then
                RemoveEmptyGroups(CurrentGroup.Children(Index))
                If CurrentGroup.Children(Index).Children.Count = 0 Then
                    MessageBox.Show("Empty filter groups were found and have been removed", "Empty Group Found", MessageBoxButton.OK, MessageBoxImage.Information)
                    ' The child's Index is used as the position, which relies on it matching the
                    ' loop variable.
                    CurrentGroup.Children.RemoveAt(CurrentGroup.Children(Index).Index)
                    FilterCondition.FixIndexes(CurrentGroup, False)
                End If
            End If
        Next
    End Sub

    Private Sub MoveUpContextMenuItem_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        MoveSelectedItemUp()
    End Sub

    Private Sub MoveDownContextMenuItem_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        MoveSelectedItemDown()
    End Sub

    Private Sub FilterPerfLink_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs)
        Dim ExplainWindow As New HelpExplainWindow
        ExplainWindow.HelpTitle = "Filter Performance"
        ExplainWindow.HelpText = _
            "To ensure your reports run as quickly as possible, you should try to order your filter conditions so that the quick/simple conditions are first before the more complex time consuming conditions. " & _
            "Checking to see if an account has specific text in its name or checking a plain text LDAP attribute is a relatively quick operation, whilst checking more complex attributes such " & _
            "as group membership or last logon dates can take considerably longer. " & vbNewLine & vbNewLine & _
            "If your domain is 2003 functional level or above then you can decrease the time it takes to calculate last logons considerably by using the LastLogonTimeStamp attribute option " & _
            "(which you can access by clicking the Last Logon Settings button on the Report ribbon tab on the main window)." & vbNewLine & vbNewLine & _
            "Also note that using the OR operator to combine filter conditions will cause reports to take slightly longer as AD Tidy will then perform all " & _
            "filter matching itself rather than using an LDAP query to perform any conditions that can be queried via LDAP."
        ExplainWindow.Show()
    End Sub

    Private Sub ImportBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImportBtn.Click
        ' Confirmation is needed only when the root already has conditions.
        If _EditableFilter.Conditions(0).Children IsNot Nothing AndAlso _EditableFilter.Conditions(0).Children.Count > 0 Then
            If MessageBox.Show("Are you sure you want to import conditions from another filter? This will overwrite the conditions " & _
                                "you have configured in the current filter", "Confirm Import", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then Exit Sub
        End If
        Dim FilterSelector As New SelectFilterDialog
        'Temporary filters cannot be selected for import
        FilterSelector.NoTempFilterSelectionAllowed = True
        If FilterSelector.ShowDialog Then
            ' The imported root replaces the whole condition tree. The name, ID and save settings
            ' of this filter are kept.
            _EditableFilter.Conditions.Clear()
            If FilterSelector.SelectedFilter.Conditions.Count > 0 Then
                _EditableFilter.Conditions.Add(FilterSelector.SelectedFilter.Conditions(0))
                FilterCondition.FixIndexes(_EditableFilter.Conditions(0), True)
            End If
        End If
    End Sub

End Class
