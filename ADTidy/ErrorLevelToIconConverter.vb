' Picks the icon for a progress message by its ProgressType. Error, ErrorContinue and Security
' each get a distinct icon, and every other type, including new enum values, falls back to the
' info icon. As a result, this converter never returns Nothing for a non-null value of the right
' type.
Imports System.Windows.Data
Imports Prinovan.ADTidy.Shared

<ValueConversion(GetType(ProgressUpdateItem.ProgressType), GetType(System.Windows.Media.Imaging.BitmapFrame))>
Public Class ErrorLevelToIconConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        End If

        Dim _type As ProgressUpdateItem.ProgressType = DirectCast(value, ProgressUpdateItem.ProgressType)
        Select Case _type
            Case ProgressUpdateItem.ProgressType.Error
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\close_16.png", UriKind.Relative))
            Case ProgressUpdateItem.ProgressType.ErrorContinue
                ' ErrorContinue uses close_b_16.png rather than the close_16.png given to Error,
                ' so the two error kinds stay visually distinct.
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\close_b_16.png", UriKind.Relative))
            Case ProgressUpdateItem.ProgressType.Security
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\hijack_16.png", UriKind.Relative))
            Case Else
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\info_16.png", UriKind.Relative))
        End Select
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
