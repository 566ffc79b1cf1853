' Holds two one-way converters for the status of a reversal item, one giving its icon and the
' other its display text. Both list the same seven ReversalStatus values and return Nothing for
' anything else, so the icon and text stay blank together for an unlisted status. A null value
' also yields Nothing, and neither converter supports converting back.
Imports System.Windows.Data
Imports Prinovan.ADTidy.Shared

''' <summary>
''' LocatingAccount and ReversingAction share next_16.png, so the two in-progress states look alike; only
''' the text converter tells them apart.
''' </summary>
<ValueConversion(GetType(ActionReversalItem.ReversalStatus), GetType(System.Windows.Media.Imaging.BitmapFrame))>
Public Class ReversalStatusToIconConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        End If

        ' A boxed value of a type other than ReversalStatus makes DirectCast throw
        ' InvalidCastException, because only null is turned into Nothing above.
        Dim _type As ActionReversalItem.ReversalStatus = DirectCast(value, ActionReversalItem.ReversalStatus)
        Select Case _type
            Case ActionReversalItem.ReversalStatus.Cancelled
                ' Cancelled and CompletedSuccessfully use the same icons as the matching ActionStatus values,
                ' so results and reversals look consistent side by side.
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\hijack_16.png", UriKind.Relative))
            Case ActionReversalItem.ReversalStatus.CompletedSuccessfully
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\ok_16.png", UriKind.Relative))
            Case ActionReversalItem.ReversalStatus.ErrorEncountered
                ' ErrorEncountered reuses close_16.png, which ActionStatusToIconConverter gives to
                ' ErrorsEncountered, so a failed reversal looks like a failed action.
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\close_16.png", UriKind.Relative))
            Case ActionReversalItem.ReversalStatus.LocatingAccount
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\next_16.png", UriKind.Relative))
            Case ActionReversalItem.ReversalStatus.Ready
                ' Ready shows the info icon, while Pending shows the sand clock that
                ' ActionStatusToIconConverter also uses for its Pending, so the two waiting states
                ' look different from each other.
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\info_16.png", UriKind.Relative))
            Case ActionReversalItem.ReversalStatus.Pending
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\sandclock_16.png", UriKind.Relative))
            Case ActionReversalItem.ReversalStatus.ReversingAction
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri("\..\Images\next_16.png", UriKind.Relative))
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' This returns Nothing whatever the input, so a two-way binding would have no status to write
    ''' back.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

<ValueConversion(GetType(ActionReversalItem.ReversalStatus), GetType(String))>
Public Class ReversalStatusToTextConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        End If

        Dim _type As ActionReversalItem.ReversalStatus = DirectCast(value, ActionReversalItem.ReversalStatus)
        ' These texts use sentence case: for example, CompletedSuccessfully becomes "Completed
        ' successfully", whereas ActionStatusToDisplayTextConverter writes "Completed
        ' Successfully". The two sets of labels are kept separately.
        Select Case _type
            Case ActionReversalItem.ReversalStatus.Cancelled
                Return "Cancelled"
            Case ActionReversalItem.ReversalStatus.CompletedSuccessfully
                Return "Completed successfully"
            Case ActionReversalItem.ReversalStatus.ErrorEncountered
                Return "Error encountered"
            Case ActionReversalItem.ReversalStatus.LocatingAccount
                Return "Locating account"
            Case ActionReversalItem.ReversalStatus.Ready
                Return "Ready"
            Case ActionReversalItem.ReversalStatus.Pending
                Return "Pending"
            Case ActionReversalItem.ReversalStatus.ReversingAction
                Return "Reversing action"
            Case Else
                ' An unlisted status returns Nothing here, just as in the icon converter above, so
                ' both bindings go blank together.
                Return Nothing
        End Select
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
