Imports System.Windows
Imports System.Windows.Controls
Imports Prinovan.ADTidy.Shared

''' <summary>
''' Read-only view of the available actions, split by whether they can be reversed. Closing always
''' yields a False dialog result.
''' </summary>
Public Class CannotBeReversedDialog

#Region "Properties"
    Property NoPromptMode As Boolean = False
    Property DoNotShowAgain As Boolean = False
#End Region

#Region "Event Handlers"
    Private Sub CancelBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CancelBtn.Click
        DialogResult = False
    End Sub
#End Region

#Region "Local Routines"
    ''' <summary>
    ''' Any failure while loading is shown in a message box and leaves both lists unset; the dialog
    ''' stays open.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try

            ' get all the actions available
            Dim actions As List(Of AccountAction) = AccountAction.GetAvailableActions

            Dim canBeReversedActions As New List(Of AccountAction)
            Dim cannotBeReversedActions As New List(Of AccountAction)

            ' loop through the actions and split into two lists, those that can
            ' be reversed and those that can't
            For Each act As AccountAction In actions

                ' Each action goes into exactly one of the two lists.
                If act.CanBeReversed Then
                    canBeReversedActions.Add(act)
                Else
                    cannotBeReversedActions.Add(act)
                End If

            Next

            ' set the lists as the item sources for the list boxes
            CanBeReversedListBox.ItemsSource = canBeReversedActions
            CannotBeReversedListBox.ItemsSource = cannotBeReversedActions

        Catch ex As Exception

            MessageBox.Show(String.Format("Error loading actions: {0}", ex.Message), "Error Loading Actions", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try

    End Sub
#End Region

End Class
