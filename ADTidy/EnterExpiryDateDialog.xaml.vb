Imports System.Windows

''' <summary>
''' Returns either NeverExpire = True with SpecifiedDate cleared, or NeverExpire = False with a
''' SpecifiedDate one day after the picked date. Cancel leaves both unchanged.
''' </summary>
Public Class EnterExpiryDateDialog
    Inherits EntryDialogBase


    Public Property SpecifiedDate As DateTime

    Public Property NeverExpire As Boolean

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        '
        ' Check if account shoudl be set to never expire and set checkbox accordingly, otherwise
        ' set datepicker to the specified date, if it has one specified (i.e. greater than 0)
        '
        If Me.NeverExpire Then
            Me.NeverExpireChk.IsChecked = True
        Else
            ' Nothing for a DateTime is DateTime.MinValue, so an unset date leaves the picker
            ' empty. A stored date is one day after the date picked, so the picker shows the day
            ' before it.
            If Me.SpecifiedDate <> Nothing Then
                Me.DateBox.SelectedDate = Me.SpecifiedDate.AddDays(-1)
            End If
        End If
    End Sub

    Private Sub CancelBtn_Click(sender As Object, e As RoutedEventArgs) Handles CancelBtn.Click
        Me.DialogResult = False
    End Sub

    Private Sub OKBtn_Click(sender As Object, e As RoutedEventArgs) Handles OKBtn.Click
        If Me.NeverExpireChk.IsChecked Then
            '
            ' Mark Never Expire and set SpecifiedDate to 0
            '
            Me.NeverExpire = True
            ' MinValue here makes a reopened dialog start from the checkbox alone.
            SpecifiedDate = Nothing
            Me.DialogResult = True
        Else
            If DateBox.SelectedDate Is Nothing Then
                ' DialogResult is not set here, so the dialog stays open for another try.
                MessageBox.Show("Please select a date or set accounts to never expire", "Invalid Date Selected", MessageBoxButton.OK, MessageBoxImage.Warning)
            Else
                '
                ' Set specified date
                '
                Me.SpecifiedDate = DateBox.SelectedDate.Value.AddDays(1)
                Me.NeverExpire = False

                ' Picking 10 March stores 11 March 00:00.
                Me.DialogResult = True
            End If
        End If
    End Sub

End Class
