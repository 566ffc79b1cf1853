' Lets the user pick a filter condition type. OK and double-click share one selection check, which
' stores the choice and closes the dialog with a true result, while Cancel closes it with false.
Imports System.Windows
Imports System.Windows.Controls
Imports Prinovan.ADTidy.Shared

Public Class ConditionTypeDialog

#Region "Properties"
    ''' <summary>
    ''' Assigned only when a valid selection closes the dialog with a true result.
    ''' </summary>
    Property SelectedConditionType As FilterTargetProperty
#End Region

#Region "Event Handlers"
    Private Sub CancelBtn_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles CancelBtn.Click
        DialogResult = False
    End Sub

    Private Sub OKBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles OKBtn.Click
        ItemSelected()
    End Sub

    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        FilterTypeListBox.ItemsSource = FilterTargetProperty.GetAvailableTargetProperties()
    End Sub

    ''' <summary>
    ''' Double-clicking an item acts the same as pressing OK.
    ''' </summary>
    Private Sub ListBoxItem_DoubleClick(ByVal Sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ItemSelected()
    End Sub
#End Region

#Region "Local Routines"
    Private Sub ItemSelected()

        ' With nothing selected, the dialog stays open so the user can choose again.
        If FilterTypeListBox.SelectedItem Is Nothing Then
            MessageBox.Show("Please select the type of condition that you would like to filter on", "No Filter Type Selected", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If

        Dim prop As FilterTargetProperty = DirectCast(FilterTypeListBox.SelectedItem, FilterTargetProperty)

        ' The LDAP attribute type is refused here: a notice is shown and the dialog stays open
        ' with no property set.
        If prop.Type = FilterTargetProperty.TargetPropertyType.LDAPAttribute Then

            MessageBox.Show("The LDAP attribute filter condition can only be used in the Standard Edition of AD Tidy", "Feature Not Available", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub

        End If

        SelectedConditionType = prop

        ' The property is assigned before this line so that the caller can read it once the dialog
        ' has closed.
        DialogResult = True

    End Sub
#End Region

End Class
