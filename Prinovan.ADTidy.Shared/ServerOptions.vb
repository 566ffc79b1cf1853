''' <summary>
''' Holds server configuration as plain auto-properties with no defaults or validation, so
''' AllowedSIDs and EmailServerSettings stay Nothing until they are assigned.
''' </summary>
Public Class ServerOptions
    Public Sub New()

    End Sub

    Public Property PortNumber As Integer

    Public Property AllowedSIDs As List(Of String)

    Public Property RuleProcessingInterval As Integer

    Public Property DebugEnabled As Boolean

    Public Property EmailServerSettings As SmtpServerSettings

    Public Property ProcessRulesOnlaunch As Boolean

    Public Property ActionReversalFileLocation As String

    Public Property EmailOnModifyRecipient As String

    Public Property DebugLocation As String

End Class
