' Shows the shared Core.ActionSequences collection through its default collection view, sorted by
' name and filtered by the search box, and lets the user create, edit and delete sequences. New
' and Edit both open ConfigureActionSequenceDialog and pass on the Domain, Username and Password
' that the caller must set on this window first. A confirmed edit swaps the selected item for the
' dialog's sequence. The filter is installed on load, re-run on each search text change and
' removed on close.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Data
Public Class ManageSequencesWindow

    Public Property Domain As String

    Public Property Username As String

    Public Property Password As String

    ''' <summary>
    ''' Filter predicate for the default view. Empty or whitespace search text lets every item
    ''' through; otherwise an item is kept when its Name contains the text, ignoring case, so
    ''' "clean" keeps "Nightly Cleanup". If the cast or the Name lookup throws, a warning is shown
    ''' and the item is hidden.
    ''' </summary>
    Private Function SearchChanged(ByVal Arg As Object) As Boolean
        Try
            If String.IsNullOrWhiteSpace(XamSearchBox.Text) Then Return True
            Return DirectCast(Arg, Prinovan.ADTidy.Shared.ActionSequence).Name.IndexOf(XamSearchBox.Text, 0, StringComparison.CurrentCultureIgnoreCase) > -1
        Catch ex As Exception
            MessageBox.Show("Error applying search filter: " & ex.Message, "Error Applying Search Filter", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return False
    End Function

    Private Sub CloseBtn_Click(sender As Object, e As RoutedEventArgs) Handles CloseBtn.Click
        Me.Close()
    End Sub

    Private Sub EditSelectedSequence()
        If Me.SequencesListBox.SelectedItem IsNot Nothing Then
            Dim ActionSequenceDialog As New ConfigureActionSequenceDialog
            ActionSequenceDialog.IsInEditMode = True
            ActionSequenceDialog.Sequence = DirectCast(Me.SequencesListBox.SelectedItem, Prinovan.ADTidy.Shared.ActionSequence)
            ActionSequenceDialog.Domain = Me.Domain
            ActionSequenceDialog.Username = Me.Username
            ActionSequenceDialog.Password = Me.Password
            ' Only a True dialog result commits. The old item is removed before the dialog's
            ' Sequence is added, so the edit replaces the entry rather than adding a second one.
            If ActionSequenceDialog.ShowDialog Then
                Core.ActionSequences.Remove(DirectCast(Me.SequencesListBox.SelectedItem, Prinovan.ADTidy.Shared.ActionSequence))
                Core.ActionSequences.Add(ActionSequenceDialog.Sequence)
            End If
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            Dim cw = CollectionViewSource.GetDefaultView(Core.ActionSequences)
            ' The default view belongs to the shared collection and survives between openings of
            ' this window, so the sort is added only once. The filter is assigned each time and
            ' taken off again in Window_Closed.
            If cw.SortDescriptions.Count = 0 Then cw.SortDescriptions.Add(New SortDescription("Name", ListSortDirection.Ascending))
            cw.Filter = New Predicate(Of Object)(AddressOf SearchChanged)
            ' Binding to the view rather than the raw collection is what makes the sort and the
            ' search filter apply to the list.
            Me.SequencesListBox.ItemsSource = cw
        Catch ex As Exception
            MessageBox.Show("Error loading action sequence management window: " & ex.Message, "Error Loading Window", MessageBoxButton.OK, MessageBoxImage.Error)
            Me.Close()
        End Try
    End Sub

    Private Sub Window_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        ' The filter reads this window's search box, so it must not outlive the window.
        CollectionViewSource.GetDefaultView(Core.ActionSequences).Filter = Nothing
    End Sub

    ''' <summary>
    ''' Edits the current selection, which the double-click has just set. The sender is not used.
    ''' </summary>
    Private Sub ListBoxItem_DoubleClick(ByVal Sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.EditSelectedSequence()
    End Sub

    Private Sub XamSearchBox_TextChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of String))
        ' Before Loaded the filter is not yet installed on the view, so a text change raised
        ' during start-up skips the refresh.
        If Me.IsLoaded Then
            Try
                Dim CW = CollectionViewSource.GetDefaultView(Core.ActionSequences)
                CW.Refresh()
            Catch ex As Exception
                MessageBox.Show("Error applying search filter: " & ex.Message, "Error Applying Search Filter", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End If
    End Sub

    Private Sub XamSearchBox_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Clears the placeholder and switches to black text so the user types over an empty box.
        If String.IsNullOrEmpty(Me.XamSearchBox.Text) Then
            Me.XamSearchBox.NullText = Nothing
            Me.XamSearchBox.Foreground = System.Windows.Media.Brushes.Black
        End If
    End Sub

    Private Sub XamSearchBox_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Puts the gray "Search..." placeholder back only when the box was left empty.
        If String.IsNullOrEmpty(Me.XamSearchBox.Text) Then
            Me.XamSearchBox.NullText = "Search..."
            Me.XamSearchBox.Foreground = System.Windows.Media.Brushes.Gray
        End If
    End Sub

    Private Sub EditBtn_Click(sender As Object, e As RoutedEventArgs) Handles EditBtn.Click
        Me.EditSelectedSequence()
    End Sub

    Private Sub DeleteBtn_Click(sender As Object, e As RoutedEventArgs) Handles DeleteBtn.Click
        Try
            If Me.SequencesListBox.SelectedItem IsNot Nothing Then
                Dim Action = DirectCast(Me.SequencesListBox.SelectedItem, Prinovan.ADTidy.Shared.ActionSequence)
                ' Without a path only a warning is shown, but the sequence is still removed from
                ' the collection below. If File.Delete throws, control jumps to the Catch and the
                ' entry stays in the list.
                If String.IsNullOrWhiteSpace(Action.FilePath) Then
                    MessageBox.Show("No file path is associated with this sequence so the file cannot be deleted", "No File Path", MessageBoxButton.OK, MessageBoxImage.Warning)
                Else
                    File.Delete(Action.FilePath)
                End If
                Core.ActionSequences.Remove(Action)
            End If
        Catch ex As Exception
            MessageBox.Show("Error deleting action sequence: " & ex.Message, "Error Deleting Sequence", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub SequencesListBox_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles SequencesListBox.SelectionChanged
        ' Edit and Delete need a selected item, so both buttons follow whether anything is
        ' selected.
        Me.EditBtn.IsEnabled = Me.SequencesListBox.SelectedItem IsNot Nothing
        Me.DeleteBtn.IsEnabled = Me.SequencesListBox.SelectedItem IsNot Nothing
    End Sub

    Private Sub NewBtn_Click(sender As Object, e As RoutedEventArgs) Handles NewBtn.Click
        ' IsInEditMode and Sequence are left unset here, unlike in EditSelectedSequence, so the
        ' dialog opens as it does for a new sequence.
        Dim ActionSequenceDialog As New ConfigureActionSequenceDialog
        ActionSequenceDialog.Domain = Me.Domain
        ActionSequenceDialog.Username = Me.Username
        ActionSequenceDialog.Password = Me.Password
        If ActionSequenceDialog.ShowDialog Then
            Core.ActionSequences.Add(ActionSequenceDialog.Sequence)
        End If
    End Sub

End Class
