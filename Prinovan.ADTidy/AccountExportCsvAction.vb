''' <summary>
''' Account action identified by the ExportCsv type; running it leaves accounts unchanged.
''' </summary>
Public Class AccountExportCsvAction
Inherits AccountAction

Public Overrides Sub PerformAction()
End Sub

Public Overrides ReadOnly Property Type() As AccountAction.AccountActionType
    Get
        Return AccountActionType.ExportCsv
    End Get
End Property
End Class
