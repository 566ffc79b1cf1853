Option Strict On
Option Explicit On

Partial Public Class MainWindow
    Inherits Infragistics.Windows.Ribbon.XamRibbonWindow
    
    Friend WithEvents ForgetCredentialsBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents ManageColumnsBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents ShowChartsRibbonBtn As Global.Infragistics.Windows.Ribbon.ToggleButtonTool
    
    Friend WithEvents ProgramOptionsBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents ManageActionSequencesBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents ReversalSettingsBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents ManageFiltersBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents ManageLdapBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents ConnectionSettingsBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents ServerOptionsBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents CheckForUpdatesBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents ConfigProxyBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents CheckForUpdatesOnLaunchChk As Global.Infragistics.Windows.Ribbon.CheckBoxTool
    
    Friend WithEvents FeedbackBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents PurchaseBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents AboutBtn As Global.Infragistics.Windows.Ribbon.ButtonTool
    
    Friend WithEvents MainTabControl As Global.Infragistics.Windows.Controls.XamTabControl
    
    Friend WithEvents ManualTab As Global.Infragistics.Windows.Controls.TabItemEx
    
    Friend WithEvents dockPanel As Global.System.Windows.Controls.DockPanel
    
    Friend WithEvents EntireDomainRadio As Global.System.Windows.Controls.RadioButton
    
    Friend WithEvents DomainImage As Global.System.Windows.Controls.Image
    
    Friend WithEvents SpecificOuRadio As Global.System.Windows.Controls.RadioButton
    
    Friend WithEvents OuImage As Global.System.Windows.Controls.Image
    
    Friend WithEvents ContainerPathCombo As Global.System.Windows.Controls.ComboBox
    
    Friend WithEvents BrowseOUBtn As Global.System.Windows.Controls.Button
    
    Friend WithEvents OuImage2 As Global.System.Windows.Controls.Image
    
    Friend WithEvents IncludeSubChk As Global.System.Windows.Controls.CheckBox
    
    Friend WithEvents ChartGrid As Global.System.Windows.Controls.Grid
    
    Friend WithEvents HideShowChartsBtn As Global.System.Windows.Controls.Button
    
    Friend WithEvents HideShowChartsBtnLbl As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents stackPanel As Global.System.Windows.Controls.StackPanel
    
    Friend WithEvents ChartsStackPanel As Global.System.Windows.Controls.StackPanel
    
    Friend WithEvents LastLogonDateChartExpander As Global.System.Windows.Controls.Expander
    
    Friend WithEvents LastLogonChartLbl As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents LastLogonPieChart As Global.Infragistics.Controls.Charts.XamPieChart
    
    Friend WithEvents LastLogonLegend As Global.Infragistics.Controls.Charts.ItemLegend
    
    Friend WithEvents LastLogonDcChartExpander As Global.System.Windows.Controls.Expander
    
    Friend WithEvents DcPieChartLbl As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents DomainControllerPieChart As Global.Infragistics.Controls.Charts.XamPieChart
    
    Friend WithEvents DomainControllerLegend As Global.Infragistics.Controls.Charts.ItemLegend
    
    Friend WithEvents ExpiryDateChartExpander As Global.System.Windows.Controls.Expander
    
    Friend WithEvents ExpiryChartLbl As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents ExpiryDatePieChart As Global.Infragistics.Controls.Charts.XamPieChart
    
    Friend WithEvents ExpiryDateLegend As Global.Infragistics.Controls.Charts.ItemLegend
    
    Friend WithEvents ExportChartsBtn As Global.System.Windows.Controls.Button
    
    Friend WithEvents ResultsGrid As Global.Infragistics.Controls.Grids.XamGrid
    
    Friend WithEvents CopyCellRightClickItem As Global.System.Windows.Controls.MenuItem
    
    Friend WithEvents CopyRowRightClickItem As Global.System.Windows.Controls.MenuItem
    
    Friend WithEvents ActionsRightClickMenu As Global.System.Windows.Controls.MenuItem
    
    Friend WithEvents ActionSequencesRightClickMenu As Global.System.Windows.Controls.MenuItem
    
    Friend WithEvents SelectHighlightedRightClickItem As Global.System.Windows.Controls.MenuItem
    
    Friend WithEvents SelectAllRightClickItem As Global.System.Windows.Controls.MenuItem
    
    Friend WithEvents DeselectAllRightClickItem As Global.System.Windows.Controls.MenuItem
    
    Friend WithEvents SelectColumnsRightClickItem As Global.System.Windows.Controls.MenuItem
    
    Friend WithEvents ResultCountLbl As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents AutomatedTab As Global.Infragistics.Windows.Controls.TabItemEx
    
    Friend WithEvents NoServerPanel As Global.System.Windows.Controls.StackPanel
    
    Friend WithEvents LoadingRulesPanel As Global.System.Windows.Controls.StackPanel
    
    Friend WithEvents RulesPanel As Global.System.Windows.Controls.DockPanel
    
    Friend WithEvents RulesListBox As Global.System.Windows.Controls.ListBox
    
    Friend WithEvents CommandLineTab As Global.Infragistics.Windows.Controls.TabItemEx
    
    Friend WithEvents StatusPanel As Global.System.Windows.Controls.StackPanel
    
    Friend WithEvents StatusLbl As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents UpdatesPanel As Global.System.Windows.Controls.Border
    
    Friend WithEvents CloseUpdatesPanelBtn As Global.System.Windows.Controls.Button
    
    Friend WithEvents UpdateImg As Global.System.Windows.Controls.Image
    
    Friend WithEvents UpdateStatusLbl As Global.System.Windows.Controls.TextBlock
End Class
