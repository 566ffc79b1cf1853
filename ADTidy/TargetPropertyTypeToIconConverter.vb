' Gives each filter target property a 32-pixel icon chosen by the kind of property it describes.
' Unlike the other converters here, it receives a FilterTargetProperty object and switches on its
' Type member rather than on the bound value itself. Several kinds share an image, and an unlisted
' kind yields Nothing.
Imports System.Windows.Data
Imports Prinovan.ADTidy.Shared

<ValueConversion(GetType(FilterTargetProperty), GetType(System.Windows.Media.Imaging.BitmapFrame))>
Public Class TargetPropertyTypeToIconConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        End If

        ' DirectCast requires the bound value to be a FilterTargetProperty, so a different object
        ' makes it throw; the check above only handles null.
        Dim _type As FilterTargetProperty = DirectCast(value, FilterTargetProperty)
        ' Only Type decides the icon, so two properties of the same kind always show the same
        ' image, whatever their other members hold.
        Select Case _type.Type
            Case FilterTargetProperty.TargetPropertyType.AdCategory
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\folder_32.png", UriKind.Relative))
            Case FilterTargetProperty.TargetPropertyType.AdDate
                ' All four date kinds (AdDate, ExpirationDate, InactivityDate and
                ' ModificationDate) map to calendar_32.png, so an ExpirationDate property and a
                ' ModificationDate property show identical icons.
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\calendar_32.png", UriKind.Relative))
            Case FilterTargetProperty.TargetPropertyType.AdString
                ' AdString, PropertyName and TargetOu all share text_32.png.
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\text_32.png", UriKind.Relative))
            Case FilterTargetProperty.TargetPropertyType.Domain
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\dns_32.png", UriKind.Relative))
            Case FilterTargetProperty.TargetPropertyType.ExpirationDate
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\calendar_32.png", UriKind.Relative))
            Case FilterTargetProperty.TargetPropertyType.FailureType
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\administrator_close_32.png", UriKind.Relative))
            Case FilterTargetProperty.TargetPropertyType.InactivityDate
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\calendar_32.png", UriKind.Relative))
            Case FilterTargetProperty.TargetPropertyType.ModificationDate
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\calendar_32.png", UriKind.Relative))
            Case FilterTargetProperty.TargetPropertyType.OrganizationalUnit
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\book_config_32.png", UriKind.Relative))
            Case FilterTargetProperty.TargetPropertyType.Os
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\group_32.png", UriKind.Relative))
            Case FilterTargetProperty.TargetPropertyType.PropertyName
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\text_32.png", UriKind.Relative))
            Case FilterTargetProperty.TargetPropertyType.Status
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\ping_32.png", UriKind.Relative))
            Case FilterTargetProperty.TargetPropertyType.TargetOu
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\text_32.png", UriKind.Relative))
            Case Else
                ' An unlisted kind gives no image rather than a default, so a new
                ' TargetPropertyType value shows a blank icon until a case is added here.
                Return Nothing
        End Select
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
