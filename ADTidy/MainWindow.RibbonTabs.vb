Imports Infragistics.Windows.Themes

Imports System.Windows

Imports Prinovan.ADTidy.Shared
Imports System.IO
Imports Prinovan.ActiveDirectory
Imports System.Windows.Threading
Imports System.Windows.Interop


Partial Public Class MainWindow
    Inherits Infragistics.Windows.Ribbon.XamRibbonWindow


#Region "UI_RIBBON_HOME_TOOLS"


    
    ' Directory Combo Box..


#End Region


#Region "UI RIBBON SEQUENCE TOOLS"
#End Region

#Region "ACTIONS RIBBON CONTEXTUAL TAB"
#End Region

#Region "UI RIBBON REPORT TAB"
#End Region

#Region "UI RIBBON VIEW TAB"

#End Region
End Class
