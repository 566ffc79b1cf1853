' Holds two one-way converters over the same action status: one gives the label shown beside a
' result, the other gives its 16-pixel icon. Both switch on the six listed statuses and return
' Nothing for any other value, so a status added to the enum shows blank text and no icon until
' both converters are extended. Neither supports converting back.
Imports System.Windows.Data
Imports Prinovan.ADTidy.Shared

<ValueConversion(GetType(ActionResultItem.ActionStatus), GetType(String))>
Public Class ActionStatusToDisplayTextConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        End If

        ' The check above catches a null value, but a value of another type makes DirectCast throw
        ' rather than reach Case Else.
        Dim _type As ActionResultItem.ActionStatus = DirectCast(value, ActionResultItem.ActionStatus)
        Select Case _type
            Case ActionResultItem.ActionStatus.Cancelled
                Return "Cancelled"
            Case ActionResultItem.ActionStatus.CompletedSuccessfully
                ' These labels use title case ("Completed Successfully"), unlike the sentence case
                ' of ReversalStatusToTextConverter, so changing one set does not change the other.
                Return "Completed Successfully"
            Case ActionResultItem.ActionStatus.ErrorsEncountered
                Return "Errors Encountered"
            Case ActionResultItem.ActionStatus.Informational
                Return "Informational"
            Case ActionResultItem.ActionStatus.Pending
                Return "Pending"
            Case ActionResultItem.ActionStatus.Running
                Return "Running"
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' This always returns Nothing, so the converter only fits one-way bindings from status to
    ''' text.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class


<ValueConversion(GetType(ActionResultItem.ActionStatus), GetType(System.Windows.Media.Imaging.BitmapFrame))>
Public Class ActionStatusToIconConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        End If

        Dim _type As ActionResultItem.ActionStatus = DirectCast(value, ActionResultItem.ActionStatus)
        ' Each call builds a new BitmapImage from a relative URI, so repeated evaluations of a
        ' binding get separate image objects.
        Select Case _type
            Case ActionResultItem.ActionStatus.Cancelled
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\hijack_16.png", UriKind.Relative))
            Case ActionResultItem.ActionStatus.CompletedSuccessfully
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\ok_16.png", UriKind.Relative))
            ' ErrorsEncountered uses close_16.png, the same icon ErrorLevelToIconConverter shows
            ' for ProgressType.Error and ReversalStatusToIconConverter shows for ErrorEncountered.
            Case ActionResultItem.ActionStatus.ErrorsEncountered
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\close_16.png", UriKind.Relative))
            Case ActionResultItem.ActionStatus.Informational
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\info_16.png", UriKind.Relative))
            Case ActionResultItem.ActionStatus.Pending
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\sandclock_16.png", UriKind.Relative))
            Case ActionResultItem.ActionStatus.Running
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\next_16.png", UriKind.Relative))
            Case Else
                Return Nothing
        End Select
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
