' Maps an account action type to a menu icon by asking Core.GetSmallIconForAction for the image
' source and wrapping that source in a fresh Image control.
Imports System.Windows.Data
Imports Prinovan.ADTidy.Shared

<ValueConversion(GetType(AccountAction.ActionType), GetType(System.Windows.Controls.Image))>
Public Class ActionTypeToMenuIconConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        End If

        Dim _type As AccountAction.ActionType = DirectCast(value, AccountAction.ActionType)
        ' A new Image is made on each call because a WPF element can have only one parent, so a
        ' single instance could not sit in several menu items.
        Dim _image As New System.Windows.Controls.Image
        _image.Source = Core.GetSmallIconForAction(_type)
        Return _image
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
