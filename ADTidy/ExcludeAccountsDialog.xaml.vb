''' <summary>
''' Empty code-behind class that declares no fields, properties or handlers.
''' </summary>
Public Class ExcludeAccountsDialog
End Class
