' Chooses a 16-pixel icon for a security principal's SID type, using the same user, monitor and
' group images as AccountImageConverter. Unlike that converter, any other SID type gets
' help_16.png instead of no image, so unrecognised principals still show an icon.
Imports System.Windows.Data
Imports Prinovan.WindowsApi.NativeSecurity

<ValueConversion(GetType(SecurityPrincipalInfo.SidType), GetType(System.Windows.Media.Imaging.BitmapFrame))>
Public Class SidTypeToImageConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        End If

        ' Only a null value gives Nothing, while a non-null value of another type makes DirectCast
        ' throw before the Select is reached.
        Dim _type As SecurityPrincipalInfo.SidType = DirectCast(value, SecurityPrincipalInfo.SidType)
        Select Case _type
            Case SecurityPrincipalInfo.SidType.User
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\user_16.png", UriKind.Relative))
            Case SecurityPrincipalInfo.SidType.Computer
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\monitor_16.png", UriKind.Relative))
            Case SecurityPrincipalInfo.SidType.Group
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\group_16.png", UriKind.Relative))
            Case Else
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\help_16.png", UriKind.Relative))
        End Select
    End Function

    ''' <summary>
    ''' Converting back is not supported, and Nothing is returned for any input.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
