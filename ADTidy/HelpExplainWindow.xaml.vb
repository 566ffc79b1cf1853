' Shows a help title and text that the caller sets before the window loads. Without text, it warns
' the user and closes at once.
Imports System.Windows

Class HelpExplainWindow

#Region "Private Variables"
    Private _HelpTitle As String
    Private _HelpText As String
#End Region


#Region "Public Properties"
    Public Property HelpTitle As String
        Get
            Return _HelpTitle
        End Get
        Set(value As String)
            _HelpTitle = value
        End Set
    End Property

    Public Property HelpText As String
        Get
            Return _HelpText
        End Get
        Set(value As String)
            _HelpText = value
        End Set
    End Property
#End Region


    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        'By default we will just close the window if there it not help text specified
        If String.IsNullOrEmpty(HelpText) Then
            MessageBox.Show("No help text specified", "No Help Text", MessageBoxButton.OK, MessageBoxImage.Exclamation)

            Close()
            Return
        End If

        'Update the title and help text values
        HelpTextLbl.Text = HelpText
        ' A missing or empty title leaves the label's existing text in place.
        If Not String.IsNullOrEmpty(HelpTitle) Then TitleLbl.Text = HelpTitle
    End Sub


    Private Sub CloseBtn_Click(sender As Object, e As RoutedEventArgs) Handles CloseBtn.Click
        Close()
    End Sub
End Class
