Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Represents the data passed back to the client when an account action performs an action (or encounters an error whilst trying to perform an action)
''' ( called by <see cref="AccountDisableAction">AccountDisableAction</see>, <see cref="AccountEnableAction">AccountEnableAction</see>, <see cref="AccountDeleteAction">AccountDeleteAction</see> etc )
''' </summary>
Public Class AccountActionEventArgs
Private _InformationDetails As String
Public Property InformationDetails() As String
    Get
        Return _InformationDetails
    End Get
    Set(ByVal value As String)
        _InformationDetails = value
    End Set
End Property

Private _WarningDetails As String
Public Property WarningDetails() As String
    Get
        Return _WarningDetails
    End Get
    Set(ByVal value As String)
        _WarningDetails = value
    End Set
End Property

Private _ErrorDetails As String
Public Property ErrorDetails() As String
    Get
        Return _ErrorDetails
    End Get
    Set(ByVal value As String)
        _ErrorDetails = value
    End Set
End Property

''' <summary>
''' Actions fill exactly one of the three texts and pass String.Empty for the others. Information
''' means success or no change, warning means a single account failed, and error means a failure
''' that stops the whole run.
''' </summary>
Sub New(ByVal Info As String, ByVal Warning As String, ByVal Errors As String)
    InformationDetails = Info
    WarningDetails = Warning
    ErrorDetails = Errors
End Sub
End Class
