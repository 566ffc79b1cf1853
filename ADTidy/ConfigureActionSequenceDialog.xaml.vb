' The dialog builds or edits an ordered list of account actions and then either saves it as an
' action sequence file or, in rule mode, just hands it back to the caller. The caller sets
' Sequence, Domain, Username, Password and the two mode flags before showing the window.
' Window_Loaded fills _ActionList and binds the list box to a default view sorted by Index. The
' add, remove, up and down handlers change Index values and then call FixIndexes, which keeps list
' order and Index in step. OKBtn_Click builds a new ActionSequence from the list, assigns it to
' Sequence and sets DialogResult to True.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Imports Prinovan.ADTidy.Shared
Imports Prinovan.WpfCommon

'''Interaction logic for ConfigureActionSequenceDialog.xaml
Partial Public Class ConfigureActionSequenceDialog

    ''' <summary>
    ''' Working list of actions shown in the dialog; each item's Index is its position, and
    ''' FixIndexes keeps the values as 0 to Count-1.
    ''' </summary>
    Private _ActionList As New SortableObservableCollection(Of AccountAction)

    ''' <summary>
    ''' Gets or sets the action sequence to be edited
    ''' </summary>
    Public Property Sequence As ActionSequence

    ''' <summary>
    ''' Gets or sets the domain containing accounts that the actions will be applied to
    ''' </summary>
    Public Property Domain As String

    ''' <summary>
    ''' Gets or sets the username used to connect to the domain when running actions
    ''' </summary>
    Public Property Username As String

    ''' <summary>
    ''' Gets or sets the password used to connect to the domain when running actions
    ''' </summary>
    Public Property Password As String

    ''' <summary>
    ''' Gets or sets the value indicating whether the selected sequence is being edited
    ''' </summary>
    Public Property IsInEditMode As Boolean

    ''' <summary>
    ''' Gets or sets the value indicating whether an action sequence is being created for use in a user-defined rule
    ''' </summary>
    Public Property IsInRuleMode As Boolean

    Private Sub CancelBtn_Click(sender As Object, e As RoutedEventArgs) Handles CancelBtn.Click

        ' Sequence is only replaced in OKBtn_Click, so cancelling leaves the property as the
        ' caller set it.
        Me.DialogResult = False

    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        Try
            If IsInEditMode = True Then
                Me.Title = "Edit Action Sequence"
                TitleLbl.Text = "Edit Action Sequence"
            End If
            ' A rule-mode sequence is neither named nor saved, so the name row is collapsed to
            ' zero height.
            If IsInRuleMode = True Then
                NameRow.Height = New GridLength(0)
            End If

            AvailableActionsCbo.ItemsSource = AccountAction.GetAvailableActions
            AvailableActionsCbo.SelectedIndex = 0

            If Not Sequence Is Nothing Then
                ' The list is filled from the result of Sequence.Copy rather than from Sequence
                ' itself.
                Dim seq = Sequence.Copy
                For i = 0 To seq.Actions.Count - 1
                    _ActionList.Add(seq.Actions(i))
                Next
                NameBox.Text = seq.Name
                ContinueOnErrorChk.IsChecked = seq.ContinueOnError
            End If

            Dim view As ICollectionView = CollectionViewSource.GetDefaultView(_ActionList)
            ' Adds the Index sort only when the view has no sort yet, so the same description is
            ' never added twice.
            If view.SortDescriptions.Count = 0 Then
                view.SortDescriptions.Add(New SortDescription("Index", ListSortDirection.Ascending))
            End If

            SequenceListBox.ItemsSource = view

        Catch ex As Exception
            MessageBox.Show("Error loading action sequence editor window: " & ex.Message, "Error Loading Window", MessageBoxButton.OK, MessageBoxImage.Error)
            ' A failed load shows the error and closes the dialog instead of leaving it half
            ' filled.
            Me.Close()
        End Try

    End Sub

    Private Sub AddActionBtn_Click(sender As Object, e As RoutedEventArgs) Handles AddActionBtn.Click

        If Not AvailableActionsCbo.SelectedItem Is Nothing Then
            Dim action = CType(AvailableActionsCbo.SelectedItem, AccountAction)
            Dim newAction = action.Copy
            If newAction.RequiresParameter = True Then
                ' In rule mode the value is always entered now, with no question. Otherwise Yes
                ' enters the value now and No sets the action to ask for a value each time the
                ' sequence runs.
                If IsInRuleMode = True OrElse MessageBox.Show("This action requires a parameter to be entered as input, would you like to enter a value now so that the same value is always used when this sequence is executed?" & vbCrLf & "Click Yes to hard code a value into the action sequence. Click No to be prompted to enter a value for the parameter each time you run the sequence", "Hard Code Parameter Value In Sequence?", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
                    newAction.PromptForValue = False
                    If Core.ShowActionParameterEntryDialog(newAction, Domain, Username, Password) = False Then
                        'User cancelled, so don't add action
                        Return
                    End If
                Else
                    newAction.PromptForValue = True
                End If
            End If
            ' Giving the new action Index = Count puts it last; with three actions in the list it
            ' gets Index 3.
            newAction.Index = _ActionList.Count
            _ActionList.Add(newAction)
            FixIndexes()
        Else
            MessageBox.Show("Please select an action from the list", "No Action Selected", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' Sorts the collection, renumbers it from 0, and refreshes the view so the list box order
    ''' matches. After a move, the moved item can share an Index with its neighbour (for example 0,
    ''' 1, 1). The collection's Sort decides which of the two comes first, and the loop then
    ''' restores 0, 1, 2.
    ''' </summary>
    Private Sub FixIndexes()
        _ActionList.Sort()
        For i = 0 To _ActionList.Count - 1
            _ActionList(i).Index = i
        Next
        CollectionViewSource.GetDefaultView(_ActionList).Refresh()
    End Sub

    Private Sub RemoveBtn_Click(sender As Object, e As RoutedEventArgs) Handles RemoveBtn.Click

        Try

            If Not SequenceListBox.SelectedItem Is Nothing Then
                ' RemoveAt uses the list box's SelectedIndex. This removes the right item because
                ' the collection is kept sorted and numbered in the same order as the Index-sorted
                ' view.
                _ActionList.RemoveAt(SequenceListBox.SelectedIndex)
                FixIndexes()
            End If

        Catch ex As Exception
            MessageBox.Show("Error removing action from sequence: " & ex.Message, "Error Removing Action", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub

    Private Sub UpBtn_Click(sender As Object, e As RoutedEventArgs) Handles UpBtn.Click

        Try
            If Not SequenceListBox.SelectedItem Is Nothing Then
                Dim action = CType(SequenceListBox.SelectedItem, AccountAction)
                ' The first action has no place above it, so it is left where it is.
                If action.Index <> 0 Then
                    action.Index -= 1
                    FixIndexes()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Error moving action up in sequence: " & ex.Message, "Error Moving Action", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub

    Private Sub OKBtn_Click(sender As Object, e As RoutedEventArgs) Handles OKBtn.Click

        ' A name is required only for saved sequences; rule-mode sequences have none.
        If IsInRuleMode = False AndAlso String.IsNullOrWhiteSpace(NameBox.Text) = True Then
            MessageBox.Show("Please enter a name for this action sequence", "No Name Entered", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If

        If _ActionList.Count = 0 Then
            MessageBox.Show("Please add at least one action to the sequence", "No Actions Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If

        Try

            ' This check runs before the mode is looked at, so it also applies in rule mode, where
            ' nothing is written.
            If String.IsNullOrWhiteSpace(Core.ActionSequenceFileFolder) = True Then
                MessageBox.Show("No location has been specified for action sequence files to be saved in. Please enter a location in the Options window", "No Sequences Location Found", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Return
            End If

            ' filePath stays empty in rule mode. In edit mode it is the existing sequence's path,
            ' so saving overwrites that file. A new sequence gets a GUID-named .xml file in the
            ' sequences folder.
            Dim filePath = String.Empty
            If IsInRuleMode = False Then
                If IsInEditMode = True Then
                    filePath = Sequence.FilePath
                Else
                    filePath = IO.Path.Combine(Core.ActionSequenceFileFolder, Guid.NewGuid.ToString & ".xml")
                End If
            End If

            Dim seq = New ActionSequence
            ' ToList captures the actions in their current order and Index values.
            seq.Actions = _ActionList.ToList
            seq.ContinueOnError = ContinueOnErrorChk.IsChecked

            If IsInRuleMode = False Then seq.Name = NameBox.Text
            If IsInRuleMode = False Then
                seq.FilePath = filePath
                seq.SaveToFile(filePath)
            End If
            ' Sequence now refers to the new object, which the caller reads after DialogResult is
            ' True.
            Sequence = seq
            Me.DialogResult = True

        Catch ex As Exception
            MessageBox.Show("Error saving action sequence to file: " & ex.Message, "Error Saving File", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub SequenceListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles SequenceListBox.SelectionChanged
        ' Remove, edit and move need a selected action, so these buttons are enabled only while
        ' one is selected.
        RemoveBtn.IsEnabled = Not SequenceListBox.SelectedItem Is Nothing
        EditBtn.IsEnabled = Not SequenceListBox.SelectedItem Is Nothing
        UpBtn.IsEnabled = Not SequenceListBox.SelectedItem Is Nothing
        DownBtn.IsEnabled = Not SequenceListBox.SelectedItem Is Nothing
    End Sub

    Private Sub DownBtn_Click(sender As Object, e As RoutedEventArgs) Handles DownBtn.Click
        Try
            If Not SequenceListBox.SelectedItem Is Nothing Then
                Dim action = CType(SequenceListBox.SelectedItem, AccountAction)
                ' There is no upper bound check here. For the last action Index becomes Count, and
                ' FixIndexes renumbers it back into 0 to Count-1.
                action.Index += 1
                FixIndexes()
            End If
        Catch ex As Exception
            MessageBox.Show("Error moving action down in sequence: " & ex.Message, "Error Moving Action", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub EditBtn_Click(sender As Object, e As RoutedEventArgs) Handles EditBtn.Click

        Try

            If Not SequenceListBox.SelectedItem Is Nothing Then
                Dim action = CType(SequenceListBox.SelectedItem, AccountAction)
                If action.RequiresParameter = True Then
                    ' An action set to ask at run time has no stored value to edit. Yes opens the
                    ' entry dialog, and the action becomes hard coded only if that dialog returns
                    ' True.
                    If action.PromptForValue = True Then
                        'Edit not allowed
                        If MessageBox.Show("This action is currently set to prompt for parameter entry each time the sequence is run and therefore cannot be edited. Would you like to change this to a hard coded value and enter the value now?", "Change Parameter Entry Type", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
                            If Core.ShowActionParameterEntryDialog(action, Domain, Username, Password) = True Then
                                action.PromptForValue = False
                            End If
                        End If
                    Else
                        ' The entry dialog edits the listed action directly, and its result is
                        ' ignored because a cancel leaves the existing value in place.
                        Core.ShowActionParameterEntryDialog(action, Domain, Username, Password)
                    End If
                Else
                    MessageBox.Show("The selected action has no parameters to edit", "Action Requires No Parameters", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Error editing action: " & ex.Message, "Error Editing Action", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

End Class
