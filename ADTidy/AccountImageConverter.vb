' Turns an Active Directory object type into a 16-pixel icon for WPF data binding. User, Computer
' and Group each get their own image, and any other value yields no image. SidTypeToImageConverter
' reuses the same three icons, so both kinds of principal look alike on screen.
Imports System.Windows.Data
Imports Prinovan.ActiveDirectory.DomainInfo

<ValueConversion(GetType(AdObjectType), GetType(System.Windows.Media.Imaging.BitmapFrame))>
Public Class AccountImageConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        End If

        ' DirectCast unboxes the value, so a boxed value of an unrelated type throws
        ' InvalidCastException instead of falling through to Case Else.
        Dim _type As AdObjectType = DirectCast(value, AdObjectType)
        Select Case _type
            Case AdObjectType.User
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\user_16.png", UriKind.Relative))
            Case AdObjectType.Computer
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\monitor_16.png", UriKind.Relative))
            Case AdObjectType.Group
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\group_16.png", UriKind.Relative))
            Case Else
                Return Nothing
        End Select
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
