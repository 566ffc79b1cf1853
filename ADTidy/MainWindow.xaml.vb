' Main ribbon window that gathers report settings, holds the report results and rebuilds the
' results grid to show them. The fields hold state shared across the window's handlers: the
' current ReportSettings, a temporary filter, the result items, the containers used, the last
' logon details and the automated rules. On load the window runs its start-up steps in a fixed
' order. AddVisibleColumns rebuilds the grid columns from Core.VisibleColumns. It then adds a
' Selected checkbox column and, depending on the current settings, DNS host name and ping columns.
#Region "Imports"

Imports Infragistics.Windows.Ribbon
Imports System.Windows
Imports System.Windows.Controls
Imports Prinovan.ADTidy.Dialogs
Imports Prinovan.WindowsApi.FileMgmt
Imports System.Configuration
Imports System.Net.Mail
Imports Prinovan.ADTidy.Shared
Imports Infragistics.Controls.Charts
Imports Prinovan.ADTidy.DomainBrowser
Imports Prinovan.ADTidy.Reporting
Imports System.ComponentModel
Imports Prinovan.Diagnostics
Imports Prinovan.WindowsApi
Imports Infragistics.Windows.Controls
Imports Infragistics.Shared
Imports System.Runtime.InteropServices
Imports Infragistics.Controls.Grids
Imports Infragistics.Windows.DockManager
Imports Prinovan.ActiveDirectory
Imports Prinovan.WpfCommon
Imports System.Collections.ObjectModel
Imports System.Windows.Documents
Imports Prinovan.ADTidy.Shared.Scripting
Imports Prinovan.ADTidy.Shared.Scripting.CompactSerializer
Imports Prinovan.Updater

#End Region ' Imports

#Region "Main Window"

Partial Public Class MainWindow
    Inherits XamRibbonWindow

#Region "Variables"

    ' Used to track the containers that have been used in reports
    Private _ContainerList As New SortableObservableCollection(Of String)

    ' Variable for holding current settings for report generation
    Private _CurrentSettings As New ReportSettings

    ' Temp Filter Variable for holding filters
    Private _TemporaryFilter As New Filter(True)

    ' Result variable
    Private _Results As New SortableObservableCollection(Of ReportResultItem)

    ' Last used logon details
    Private _LastUsername As String
    Private _LastPassword As String
    Private _LastDomain As String
    Private _LastAccountType As DomainInfo.AdObjectType
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so it holds a usable value before any filter
    ''' name has been stored.
    ''' </summary>
    Private _LastFilterName As String = String.Empty
    Private _IgnoreDnsCheck As Boolean

    ' Applying options variable
    Private _ApplyingOptionsChange As Boolean

    ' Automated Rules Variables
    Private _AutomatedRules As New ObservableCollection(Of AutomatedRule)
    ''' <summary>
    ''' Starts False and records whether a connection to the server has been tried yet.
    ''' </summary>
    Private _ServerConnectionAttempted As Boolean = False

    ' Last update
    Private _LastUpdateDetails As String = String.Empty

#End Region ' Variables

#Region "Controls"

    ''' <summary>
    ''' The ribbon and window controls are declared WithEvents, so handlers in this partial class
    ''' can attach to their events with Handles clauses.
    ''' </summary>
    Friend WithEvents MainRibbonMenu As Infragistics.Windows.Ribbon.XamRibbon
    Friend WithEvents LoadSettingsAppMenuBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents ExportSettingsAppMenuBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents ExitBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents AppMenuOptionsBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents AutoRulesRibbonTabContext As Infragistics.Windows.Ribbon.ContextualTabGroup
    Friend WithEvents AutoRulesRibbonTab As Infragistics.Windows.Ribbon.RibbonTabItem
    Friend WithEvents ConnectionSettingsRibbonBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents ConfigureServerBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents ServerStatusBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents RefreshRulesBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents NewRuleBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents EditRuleBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents DeleteRuleBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents CmdLineRibbonTabContext As Infragistics.Windows.Ribbon.ContextualTabGroup
    Friend WithEvents CmdLineRibbonTab As Infragistics.Windows.Ribbon.RibbonTabItem
    Friend WithEvents CreateCmdLineBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents EditCmdLineBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents CreateSmtpFileBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents EditSmtpFileBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents HomeRibbonTab As Infragistics.Windows.Ribbon.RibbonTabItem
    Friend WithEvents StartReportRibbonBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents DomainCombo As Infragistics.Windows.Ribbon.ComboEditorTool
    Friend WithEvents AltCredentialsBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents UsersRadio As Infragistics.Windows.Ribbon.RadioButtonTool
    Friend WithEvents ComputersRadio As Infragistics.Windows.Ribbon.RadioButtonTool
    Friend WithEvents PingChk As Infragistics.Windows.Ribbon.CheckBoxTool
    Friend WithEvents CheckDNSChk As Infragistics.Windows.Ribbon.CheckBoxTool
    Friend WithEvents SelectFilterBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents LastLogonFilterBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents EditFilterBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents LastLogonBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents ExportSettingsBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents LoadSettingsBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents NewSequenceBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents SequencesBtn As Infragistics.Windows.Ribbon.MenuTool
    Friend WithEvents DisableBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents MoveActionBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents DeleteActionBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents SetRandomPasswordActionBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents SetDescriptionActionBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents SetExpiryDateActionBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents ExternalScriptActionBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents AddToGroupActionBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents RemoveAllGroupsActionBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents MoreActionsMenu As Infragistics.Windows.Ribbon.MenuTool
    Friend WithEvents RemoveFromSingleGroupActionBtn As Infragistics.Windows.Ribbon.ToolMenuItem
    Friend WithEvents ClearLdapValueActionBtn As Infragistics.Windows.Ribbon.ToolMenuItem
    Friend WithEvents PasswordNeverExpireActionBtn As Infragistics.Windows.Ribbon.ToolMenuItem
    Friend WithEvents DeleteHomeFolderActionBtn As Infragistics.Windows.Ribbon.ToolMenuItem
    Friend WithEvents HideFromGalActionBtn As Infragistics.Windows.Ribbon.ToolMenuItem
    Friend WithEvents EnableActionBtn As Infragistics.Windows.Ribbon.ToolMenuItem
    Friend WithEvents ReverseActionsBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents ExportCsvBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents ExportExcelBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents ExportChartsRibbonBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents ForgetContainersBtn As Infragistics.Windows.Ribbon.ButtonTool
    Friend WithEvents ForgetDomainsBtn As Infragistics.Windows.Ribbon.ButtonTool
    ''' <summary>
    ''' UpdatesDetailsLbl and UpdateDetailsLnk are the text block and hyperlink that present update
    ''' details, alongside _LastUpdateDetails.
    ''' </summary>
    Friend WithEvents UpdatesDetailsLbl As System.Windows.Controls.TextBlock
    Friend WithEvents UpdateDetailsLnk As System.Windows.Documents.Hyperlink

#End Region ' Controls

    ''' <summary>
    ''' InitializeComponent builds the XAML-defined tree and assigns the named control fields, so it
    ''' must run before any of those controls are touched.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs once the window has loaded and its controls exist. It checks the filter location, fills
    ''' the domains and then refreshes the available action sequences, in that order.
    ''' </summary>
    Private Sub MainWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        CheckFilterLocation()
        GetDomains()
        RefreshAvailableActionSequences()
    End Sub

    ''' <summary>
    ''' Rebuilds every results grid column from scratch. With both DNS and ping enabled and visible
    ''' columns A and B, the order ends as Selected, ping, DNS, A, B.
    ''' </summary>
    Private Sub AddVisibleColumns()
        ' A failure while building columns is reported in a message box rather than thrown, so the
        ' grid may be left with only the columns added before the error.
        Try
            ' Clear the columns first
            ResultsGrid.Columns.Clear()


            ' If nothing in the list, then use standard columns
            If Core.VisibleColumns.Count = 0 Then
                ' This changes Core.VisibleColumns itself, so the standard set stays as the
                ' visible set for later calls rather than being applied only to this grid build.
                Core.VisibleColumns.AddRange(Core.StandardColumns)
            End If


            ' Loop through the columns and add them
            For c = 0 To Core.VisibleColumns.Count - 1

                ' Work out if the attribute is mult-valued
                If Core.VisibleColumns(c).IsMultiValued Then

                    ' Add a combo column
                    Dim MV_col As New UnboundColumn
                    ' Multi-valued attributes use an unbound column with a converter and an item
                    ' template, so several values for one attribute can be shown in a single cell.
                    With MV_col
                        ' Set some properties
                        .HeaderText = Core.VisibleColumns(c).DisplayName
                        ' The key is an indexer path into each row item's Properties collection,
                        ' keyed by the attribute's UniqueId. The same pattern is used for every
                        ' attribute column so each binds to its own entry.
                        .Key = "Properties[" & Core.VisibleColumns(c).UniqueId & "]"
                        .VerticalContentAlignment = Windows.VerticalAlignment.Top
                        .HorizontalContentAlignment = Windows.HorizontalAlignment.Stretch
                        ' The converter receives the attribute definition through
                        ' ValueConverterParameter, so one converter type serves every multi-valued
                        ' column.
                        .ValueConverter = New MultiValueRowConverter
                        .ValueConverterParameter = Core.VisibleColumns(c)
                        .IsSortable = True
                        .IsReadOnly = True
                        .IsFilterable = True
                        .ItemTemplate = FindResource("MultiValueRowTemplate")
                        ' The attribute definition is stored in Tag, so code holding a column can
                        ' get back the attribute it shows.
                        .Tag = Core.VisibleColumns(c)
                    End With

                    ' Add the column to the results datagrid
                    ResultsGrid.Columns.Add(MV_col)

                Else

                    ' Create a new data column
                    Dim col As New TextColumn
                    ' Single-valued attributes get a plain read-only text column that uses the
                    ' shared DisplayFormatStyle.
                    With col

                        ' Set the display format
                        .TextBlockStyle = FindResource("DisplayFormatStyle")

                        ' Set some properties
                        .HeaderText = Core.VisibleColumns(c).DisplayName
                        .Key = "Properties[" & Core.VisibleColumns(c).UniqueId & "]"
                        .VerticalContentAlignment = Windows.VerticalAlignment.Top
                        .IsSortable = True
                        .IsReadOnly = True
                        .IsFilterable = True
                        .Tag = Core.VisibleColumns(c)

                    End With

                    ' Add the column to the results datagrid
                    ResultsGrid.Columns.Add(col)

                End If

            Next

            ' Always display the selected column as a first column
            Dim check_col As New CheckBoxColumn
            ' Bound to each row's Checked value. Unlike the attribute columns, IsReadOnly is not
            ' set here.
            With check_col
                .HeaderText = "Selected"
                .Key = "Checked"
                .VerticalContentAlignment = Windows.VerticalAlignment.Top
                .IsSortable = True
                .IsFilterable = True
            End With
            ' Inserted at index 0 only after the loop, so it ends up first whatever number of
            ' visible columns was added.
            ResultsGrid.Columns.Insert(0, check_col)

            ' If the check DNS option is set, then enable that
            If _CurrentSettings.CheckDns Then

                ' The DNS column is built from the DnsHostName attribute definition rather than
                ' from Core.VisibleColumns. It appears only when CheckDns is set in the current
                ' settings.
                Dim text_col As New TextColumn
                Dim attribute As AdAttribute = AdAttribute.FromType(AdAttribute.AttributeType.DnsHostName)
                With text_col

                    ' Set the display format
                    .HeaderText = attribute.DisplayName
                    .TextBlockStyle = FindResource("DisplayFormatStyle")

                    ' Set some properties
                    .Key = "Properties[" & attribute.UniqueId & "]"
                    .VerticalContentAlignment = Windows.VerticalAlignment.Top
                    .IsSortable = True
                    .IsReadOnly = True
                    .IsFilterable = True
                    .Tag = attribute
                End With

                ' Add the column to the results datagrid
                ResultsGrid.Columns.Insert(1, text_col)


            End If

            ' If the ping option is set, then enable that
            If _CurrentSettings.DoPing Then

                ' The ping column is built from the IsPingable attribute definition and appears
                ' only when DoPing is set.
                Dim text_col As New TextColumn
                Dim attribute As AdAttribute = AdAttribute.FromType(AdAttribute.AttributeType.IsPingable)
                With text_col

                    ' Set the display format
                    .HeaderText = attribute.DisplayName
                    .TextBlockStyle = FindResource("DisplayFormatStyle")

                    ' Set some properties
                    .Key = "Properties[" & attribute.UniqueId & "]"
                    .VerticalContentAlignment = Windows.VerticalAlignment.Top
                    .IsSortable = True
                    .IsReadOnly = True
                    .IsFilterable = True
                    .Tag = attribute
                End With

                ' Add the column to the results datagrid
                ResultsGrid.Columns.Insert(1, text_col)


            End If

        Catch ex As Exception
            ' Only the exception message is shown, with an exclamation icon. Processing continues
            ' with whatever columns the grid already has.
            MessageBox.Show("Error setting up columns: " & ex.Message, "Error Setting Up Columns", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub

End Class

#End Region ' Main Window
