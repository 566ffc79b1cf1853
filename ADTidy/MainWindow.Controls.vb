Imports System.Windows.Controls
Imports System.Windows.Documents
Imports Infragistics.Windows.Ribbon

Partial Public Class MainWindow
  Inherits XamRibbonWindow

#Region "Controls"

#End Region

End Class
