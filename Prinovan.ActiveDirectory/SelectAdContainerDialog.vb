' Lets a caller pick a directory container through a modal AdTreeViewForm. The caller sets
' credentials, domain and title first, ShowDialog passes them to a new form, and
' SelectedContainerPath is read afterwards. The path is kept only when the form closes with OK.
Imports System.Windows.Forms

Public Class SelectAdContainerDialog

    Private _SelectedContainerPath As String = String.Empty
    Private _Username As String = String.Empty
    Private _Password As String = String.Empty
    Private _DomainName As String = String.Empty
    Private _Title As String = String.Empty

    Public ReadOnly Property SelectedContainerPath() As String
        Get
            Return _SelectedContainerPath
        End Get
    End Property
    ''' <summary>
    ''' Credentials are write-only, so once set they can't be read back through this class.
    ''' </summary>
    Public WriteOnly Property Username() As String
        Set(ByVal value As String)
            _Username = value
        End Set
    End Property
    Public WriteOnly Property Password() As String
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property
    Public Property DomainName() As String
        Get
            Return _DomainName
        End Get
        Set(ByVal value As String)
            _DomainName = value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    ''' <summary>
    ''' A new form is built on each call and disposed by the Using block, so each call starts from
    ''' the current field values.
    ''' </summary>
    Public Function ShowDialog() As DialogResult
        Using frm As New AdTreeViewForm
            With frm
                .Username = _Username
                .Password = _Password
                .TitleLbl.Text = _Title
                .DomainName = _DomainName
            End With

            Dim result As DialogResult = frm.ShowDialog
            If result = Windows.Forms.DialogResult.OK Then
                _SelectedContainerPath = frm.SelectedContainerPath
            Else
                _SelectedContainerPath = String.Empty
            End If
            Return result
        End Using
    End Function

End Class
