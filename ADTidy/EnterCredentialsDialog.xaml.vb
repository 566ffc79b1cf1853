Imports System.Windows

''' <summary>
''' Dialog that prompts the user to enter credentials to use an alternative logon context.
''' </summary>
Public Class EnterCredentialsDialog

    ''' <summary>
    ''' The entered username
    ''' </summary>
    Private _Username As String

    ''' <summary>
    ''' The entered password
    ''' </summary>
    Private _Password As String

    ''' <summary>
    ''' Only shown in DomainLbl when not blank; the dialog never changes it.
    ''' </summary>
    Private _Domain As String

#Region "PUBLIC PROPERTIES"

    ''' <summary>
    ''' Getter and setter for username
    ''' </summary>
    Public Property Username As String
        Get
            Return _Username
        End Get
        Set(value As String)
            _Username = value
        End Set
    End Property

    ''' <summary>
    ''' Getter and setter for Password
    ''' </summary>
    Public Property Password As String
        Get
            Return _Password
        End Get
        Set(value As String)
            _Password = value
        End Set
    End Property

    ''' <summary>
    ''' Getter and setter for Domain
    ''' </summary>
    Public Property Domain As String
        Get
            Return _Domain
        End Get
        Set(value As String)
            _Domain = value
        End Set
    End Property

#End Region


#Region "EVENT HANDLERS"

    ''' <summary>
    ''' Handles the window loaded event. Controls display of previously entered credentials.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If Not String.IsNullOrWhiteSpace(Me.Domain) Then
            Me.DomainLbl.Text = Me.Domain
        End If

        ' A preset username switches to the alternative credentials and moves focus to the
        ' password, since only the password is usually left to type. The password is restored only
        ' together with a username.
        If Not String.IsNullOrWhiteSpace(Username) Then
            Me.AltRadio.IsChecked = True
            Me.UsernameCombo.Text = Me.Username
            Me.PassBox.Focus()

            If Not String.IsNullOrWhiteSpace(Me.Password) Then
                Me.PassBox.Password = Me.Password
            End If
        End If

        ' Remembered usernames are offered as choices; the typed text remains what is saved.
        Me.UsernameCombo.ItemsSource = Core.RememberedUsernames

    End Sub

    ''' <summary>
    ''' Handles the click event for the OK button.
    ''' </summary>
    Private Sub OKBtn_Click(sender As Object, e As RoutedEventArgs) Handles OKBtn.Click

        ' IsChecked is a nullable Boolean; a Nothing value counts as not checked here.
        If Me.AltRadio.IsChecked Then
            'If this radio button is checked the user has chosen to enter an alternative username and password.

            'Check they have entered a username and a password.
            If String.IsNullOrWhiteSpace(Me.UsernameCombo.Text) OrElse String.IsNullOrWhiteSpace(Me.PassBox.Password) Then

                'Show a warning message and stop the OK button function by returning
                MessageBox.Show("Please enter a username and password or choose to use your current logon credentials", "No Username or Password Specified", MessageBoxButton.OK, MessageBoxImage.Warning)
                ' Returning without setting DialogResult keeps the dialog open for correction.
                Return

            End If

            'Save the entered username and password
            If String.IsNullOrWhiteSpace(Me.UsernameCombo.Text) Then
                Me.Username = Nothing
                Me.Password = Nothing
            Else
                ' The text is stored as typed, without trimming surrounding spaces.
                Me.Username = Me.UsernameCombo.Text
                Me.Password = Me.PassBox.Password
            End If

        Else
            'If the LogonRadio is checked, set the username and password to nothing.
            Me.Username = Nothing
            ' Username and Password both Nothing is how this dialog reports that the current logon
            ' was chosen.
            Me.Password = Nothing
        End If

        ' Setting DialogResult closes the window and makes ShowDialog return True.
        Me.DialogResult = True
    End Sub

#End Region


End Class
