Imports Prinovan.ADTidy.Shared
Imports Prinovan.ActiveDirectory
Imports Prinovan.WindowsApi
Imports Infragistics.Controls.Charts
Imports System.Windows.Threading
Imports System.ComponentModel
Imports Infragistics.Windows.Ribbon
Imports System.Threading
Imports Microsoft.Win32
Imports System.IO
Imports Infragistics.Windows.Reporting
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging

Partial Public Class MainWindow
    Inherits XamRibbonWindow

#Region "Methods"

    Private Sub RunReport()

        Try

            ' The checks run in a fixed order and stop at the first failure, each with its own
            ' message, so nothing below runs unless a domain is given, at least one column is
            ' chosen and, for a specific OU search, a container path is filled in.
            If String.IsNullOrWhiteSpace(DomainCombo.Text) Then
                MessageBox.Show("Please enter a domain name or select one from the drop down list before attempting to run a report", "No Domain Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            ElseIf Not DomainCombo.Text.Contains(".") Then
                ' Only the presence of a dot is tested, so a name such as CORP is rejected while
                ' corp.local passes; no lookup of the name is made here.
                MessageBox.Show("It looks like you have entered a flat NetBIOS domain name rather than a fully qualified DNS domain name. Please enter a DNS domain name (e.g mycompany.local)", "Invalid Domain Name Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            ElseIf Core.VisibleColumns Is Nothing OrElse Core.VisibleColumns.Count = 0 Then
                MessageBox.Show("Invalid visible column selection. Please select at least one column", "Invalid Column Selection", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            ElseIf (SpecificOuRadio.IsChecked = True AndAlso String.IsNullOrWhiteSpace(ContainerPathCombo.Text)) Then
                MessageBox.Show("Please enter a container path or choose to search the entire domain", "No Container Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            ' Must run before anything below reads _CurrentSettings, since the password, username,
            ' domain and filter noted next, and the settings passed to the progress window, all
            ' come from it.
            UpdateCurrentSettings()

            'Clear any previous result count
            ResultCountLbl.Text = String.Empty

            'Update context menu
            UpdateRememberedItems()

            'First collapse and disable all chart expanders
            ExpiryDateChartExpander.IsEnabled = False
            LastLogonDateChartExpander.IsEnabled = False
            LastLogonDcChartExpander.IsEnabled = False
            ' Every chart expander starts disabled and collapsed; the chart step after a
            ' successful run re-enables only those whose source attribute was included, so a
            ' cancelled or failed run leaves them all off.
            ExpiryDateChartExpander.IsExpanded = False
            LastLogonDateChartExpander.IsExpanded = False
            LastLogonDcChartExpander.IsExpanded = False

            'Note last username, password and filter name. The password and username are used
            'when adding visible columns and the filter name is used when charting results
            _LastPassword = _CurrentSettings.Password
            ' These values are kept apart from _CurrentSettings so later steps such as chart
            ' export and the DC name trimming use the values of the run that produced the results,
            ' even if the ribbon has changed since.
            _LastUsername = _CurrentSettings.Username
            _LastDomain = _CurrentSettings.DomainName

            ' A filter with no name, or no filter at all, is labelled as a temporary filter in
            ' charts and exports.
            If _CurrentSettings.Filter IsNot Nothing AndAlso Not String.IsNullOrEmpty(_CurrentSettings.Filter.Name) Then
                _LastFilterName = _CurrentSettings.Filter.Name
            Else
                _LastFilterName = "Temporary filter"
            End If

        Catch ex As Exception
            ' A failure during validation or setup stops the report before any previous results or
            ' charts are cleared.
            MessageBox.Show("Error starting report: " & ex.Message, "Error Starting Report", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End Try

        ' This second block owns clearing old results and running the new report; its Finally
        ' always runs, so the result count label reflects whatever _Results holds at the end.
        Try

            'Clear any previous results
            If _Results IsNot Nothing Then
                ' Setting _Results to Nothing means a cancelled run leaves no results at all, and
                ' the Finally block then leaves the count label empty.
                _Results.Clear()
                _Results = Nothing
            End If

            'Clear charts
            DomainControllerPieChart.ItemsSource = Nothing
            ' Chart sources are cleared before the run so a cancelled report cannot leave charts
            ' built from the previous results.
            ExpiryDatePieChart.ItemsSource = Nothing
            LastLogonPieChart.ItemsSource = Nothing

            'Create progress window
            Dim ProgressWindow As New ReportProgressWindow()

            'Pass current settings to progress window
            ProgressWindow.Settings = _CurrentSettings

            'Run report, locking UI thread until complete (which is deliberate in this case)
            ProgressWindow.SaveCpu = Core.SaveCpu

            ' ShowDialog returns a nullable Boolean, so only an explicit True counts as success;
            ' closing or cancelling the progress window skips the columns, grid and charts
            ' entirely.
            If ProgressWindow.ShowDialog() = True Then

                'Add visible columns
                AddVisibleColumns()

                'Set results
                _Results = ProgressWindow.Results

                'Update grid source
                ResultsGrid.ItemsSource = _Results

                'Build charts
                Try

                    ' Each flag records whether its attribute was part of the run, decided from
                    ' the settings rather than the data, so a chart is offered even if every
                    ' result has an empty value for it.
                    Dim StatsChartsAvailable As Boolean = False
                    Dim LastLogonDcChartAvailable As Boolean = False
                    Dim ExpiryChartAvailable As Boolean = False

                    'First check whether charts will be available and enable appropriate chart expanders as necessary
                    'Check whether we have last logon dates
                    If _CurrentSettings.IncludedAttributes.Contains(AdAttribute.FromType(AdAttribute.AttributeType.LastLogonDate)) Then

                        ' This flag drives the last logon date chart only; its expander opens
                        ' straight away only when the show charts ribbon button is checked.
                        StatsChartsAvailable = True
                        LastLogonDateChartExpander.IsEnabled = True
                        LastLogonDateChartExpander.IsExpanded = ShowChartsRibbonBtn.IsChecked
                        LastLogonChartLbl.Text = "Last Logon Dates"

                    Else
                        LastLogonChartLbl.Text = "Chart not available as Last Logon Date was not included in results"
                    End If

                    'Check whether we have logon DCs
                    If _CurrentSettings.IncludedAttributes.Contains(AdAttribute.FromType(AdAttribute.AttributeType.LastLogonDomainController)) Then

                        'Check if last logon dc field would be populated based on last logon calculation method used
                        If _CurrentSettings.LastLogonCalculation = ReportSettings.LastLogonCollectionType.LastLogonTimeStamp Then
                            ' With the LastLogonTimeStamp only collection method the DC is not
                            ' recorded, so the chart is withheld even though the column was
                            ' requested.
                            DcPieChartLbl.Text = "Last logon DC chart not available when using last logon collection method of ""LastLogonTimeStamp only"""
                        Else

                            LastLogonDcChartAvailable = True
                            LastLogonDcChartExpander.IsEnabled = True
                            LastLogonDcChartExpander.IsExpanded = ShowChartsRibbonBtn.IsChecked
                            DcPieChartLbl.Text = "Top 5 DCs Used For Last Logons"

                        End If

                    Else
                        DcPieChartLbl.Text = "Chart not available as Last Logon DC column was not included in results"
                    End If

                    'Check whether we have expiry dates
                    If _CurrentSettings.IncludedAttributes.Contains(AdAttribute.FromType(AdAttribute.AttributeType.ExpiryDate)) Then

                        ExpiryChartAvailable = True
                        ExpiryDateChartExpander.IsEnabled = True
                        ExpiryDateChartExpander.IsExpanded = ShowChartsRibbonBtn.IsChecked
                        ExpiryChartLbl.Text = "Account Expiry Dates"

                    Else
                        ExpiryChartLbl.Text = "Chart not available as Expiry Date column was not included in results"
                    End If

                    'Only generate data for available charts
                    If StatsChartsAvailable OrElse LastLogonDcChartAvailable OrElse ExpiryChartAvailable Then

                        'Initialise variables
                        Dim NeverLoggedOnCount As Integer = 0
                        ' The counters are filled in one pass over the results below; each result
                        ' adds at most one to a last logon bracket and at most one to an expiry
                        ' bracket.
                        Dim LastLogonWithin90DayCount As Integer = 0
                        Dim LastLogonWithin180DayCount As Integer = 0
                        Dim LastLogonOver180DayCount As Integer = 0
                        Dim LastLogonDcList As New List(Of PieChartItem)
                        Dim TotalNoExpiryDate As Integer = 0
                        Dim TotalExpiryWithin90Days As Integer = 0
                        Dim TotalExpiryWithin180Days As Integer = 0
                        Dim TotalExpiredOver180DaysAgo As Integer = 0
                        Dim TotalExpiringNext30Days As Integer = 0

                        'Loop through results and add to chart data info
                        For Each Result In _Results

                            ' The attribute type name is used as the key into each result's
                            ' Properties, matching how the report stores values by attribute.
                            If StatsChartsAvailable Then

                                'Check last logon in time brackets
                                Dim LastLogonDateObj As Object = Result.Properties(AdAttribute.AttributeType.LastLogonDate.ToString())

                                ' A missing value counts as never logged on, so accounts with no
                                ' recorded logon fall into the Never slice.
                                If LastLogonDateObj Is Nothing Then

                                    NeverLoggedOnCount += 1

                                Else

                                    'Get last logon date
                                    Dim LastLogonDate As Date = CDate(LastLogonDateObj)

                                    ' Brackets use strict comparisons against midnight today; with
                                    ' today 1 March, a logon 100 days earlier fails the 90 day
                                    ' test and passes the 180 day test, so it counts as within 180
                                    ' days, and a logon exactly 90 days back also lands there.
                                    If LastLogonDate > Today.Subtract(TimeSpan.FromDays(90)) Then
                                        LastLogonWithin90DayCount += 1
                                    ElseIf LastLogonDate > Today.Subtract(TimeSpan.FromDays(180)) Then
                                        LastLogonWithin180DayCount += 1
                                    Else
                                        LastLogonOver180DayCount += 1
                                    End If

                                End If

                            End If

                            If ExpiryChartAvailable Then

                                'Check expiry date
                                Dim ExpiryDateObj As Object = Result.Properties(AdAttribute.AttributeType.ExpiryDate.ToString())

                                If ExpiryDateObj IsNot Nothing Then

                                    'Get expiry date
                                    Dim ExpiryDate As Date = CDate(ExpiryDateObj)

                                    ' Only the first matching branch counts; a past expiry goes to
                                    ' the 90 day, 180 day or older slice, a future one within 30
                                    ' days to the next 30 days slice, while an expiry exactly
                                    ' today, exactly 180 days back or 30 or more days ahead adds
                                    ' to no slice.
                                    If ExpiryDate < Today AndAlso ExpiryDate > Today.Subtract(TimeSpan.FromDays(90)) Then
                                        TotalExpiryWithin90Days += 1
                                    ElseIf ExpiryDate < Today AndAlso ExpiryDate > Today.Subtract(TimeSpan.FromDays(180)) Then
                                        TotalExpiryWithin180Days += 1
                                    ElseIf ExpiryDate < Today AndAlso ExpiryDate < Today.Subtract(TimeSpan.FromDays(180)) Then
                                        TotalExpiredOver180DaysAgo += 1
                                    ElseIf ExpiryDate > Today AndAlso ExpiryDate < Today.AddDays(30) Then
                                        TotalExpiringNext30Days += 1
                                    End If

                                Else
                                    ' A missing expiry value is counted as no expiry date, which
                                    ' is the first slice of the expiry chart.
                                    TotalNoExpiryDate += 1
                                End If

                            End If

                            If LastLogonDcChartAvailable Then

                                'Get last logon dc and store for later
                                Dim LastLogonDcObj As Object = Result.Properties(AdAttribute.AttributeType.LastLogonDomainController.ToString())

                                If LastLogonDcObj IsNot Nothing Then

                                    'Check whether there is an existing DC in the list
                                    Dim Exists As Boolean = False
                                    ' A linear search by display text finds the DC's existing
                                    ' entry, so the cost grows with results times distinct DCs; a
                                    ' matching entry has its value raised and the search stops.
                                    For Each Item As PieChartItem In LastLogonDcList
                                        If Item.DisplayText = CStr(LastLogonDcObj) Then
                                            'Existing item found, add one to total
                                            Dim ItemToAlter = Item
                                            ItemToAlter.Value += 1
                                            Exists = True
                                            Exit For
                                        End If
                                    Next

                                    'Add new entry if entry does not exist
                                    If Exists = False Then
                                        ' The first sighting of a DC starts its entry at one, so
                                        ' each distinct DC name appears once in the list.
                                        LastLogonDcList.Add(New PieChartItem(CStr(LastLogonDcObj), 1))
                                    End If

                                End If

                            End If

                        Next

                        'Set last logon chart data
                        If StatsChartsAvailable Then

                            ' Every bracket is shown even when its count is zero, and each label
                            ' carries its count so the numbers survive an XPS export.
                            LastLogonPieChart.ItemsSource = New List(Of PieChartItem) From {New PieChartItem("Never (" & NeverLoggedOnCount & ")", NeverLoggedOnCount),
                                                                                  New PieChartItem("Within last 90 days (" & LastLogonWithin90DayCount & ")", LastLogonWithin90DayCount),
                                                                                  New PieChartItem("Within last 180 days (" & LastLogonWithin180DayCount & ")", LastLogonWithin180DayCount),
                                                                                  New PieChartItem("More than 180 days ago (" & LastLogonOver180DayCount & ")", LastLogonOver180DayCount)}
                        End If


                        'Set last logon dc chart data
                        If LastLogonDcChartAvailable Then

                            'Sort DC list
                            LastLogonDcList.Sort()

                            'Set list of DCs
                            Dim DcCounter As Integer = 0
                            ' OrderedDcList receives the sorted entries, their display text
                            ' rewritten, until five have been added; the ordering comes from
                            ' PieChartItem's own comparison.
                            Dim OrderedDcList As New List(Of PieChartItem)

                            ' The domain of the last run is stripped from each name and the
                            ' trailing dot trimmed, then the count appended; for example
                            ' dc1.corp.local with domain corp.local and a value of 12 becomes dc1
                            ' (12).
                            For Counter As Integer = 0 To LastLogonDcList.Count - 1

                                'Strip extensive info from chart name
                                LastLogonDcList(Counter).DisplayText = LastLogonDcList(Counter).DisplayText.Replace(_LastDomain, String.Empty).TrimEnd("."c) & " (" & LastLogonDcList(Counter).Value & ")"
                                OrderedDcList.Add(LastLogonDcList(Counter))
                                DcCounter += 1
                                ' Stops after five entries, so DCs beyond the first five in sorted
                                ' order are left out of the chart; fewer than five DCs simply
                                ' gives a shorter list.
                                If DcCounter = 5 Then Exit For

                            Next

                            DomainControllerPieChart.ItemsSource = OrderedDcList

                        End If

                        'Set expiry date chart data
                        If ExpiryChartAvailable Then

                            ' The five labels mirror the brackets counted in the loop, and, as
                            ' with the logon chart, zero counts still get a slice label.
                            ExpiryDatePieChart.ItemsSource = New List(Of PieChartItem) From {New PieChartItem("No expiry date (" & TotalNoExpiryDate & ")", TotalNoExpiryDate),
                                                                                   New PieChartItem("Within last 90 days (" & TotalExpiryWithin90Days & ")", TotalExpiryWithin90Days),
                                                                                   New PieChartItem("Within last 180 days (" & TotalExpiryWithin180Days & ")", TotalExpiryWithin180Days),
                                                                                   New PieChartItem("More than 180 days ago (" & TotalExpiredOver180DaysAgo & ")", TotalExpiredOver180DaysAgo),
                                                                                   New PieChartItem("In the next 30 days (" & TotalExpiringNext30Days & ")", TotalExpiringNext30Days)}

                        End If

                    End If

                Catch ex As Exception
                    ' A chart failure, for example a value that CDate cannot convert, is reported
                    ' on its own; the grid and results set above are kept.
                    MessageBox.Show("Error building pie charts: " & ex.Message, "Chart Error", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try

            End If

        Catch ex As Exception
            ' Errors outside the chart step, such as from the progress window or grid binding,
            ' land here, and the Finally block still updates the count.
            MessageBox.Show("Error displaying report results: " & ex.Message, "Report Error", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Finally

            'Update status bar
            If _Results IsNot Nothing Then
                ' The label is set only when results exist, so after a cancelled run it stays
                ' empty from the clearing at the start.
                ResultCountLbl.Text = _Results.Count & " results found"
            End If

        End Try

    End Sub

    ''' <summary>
    ''' The charts panel is printed as it stands on screen, so only expanded charts with data
    ''' appear; the page header uses the domain, account type and filter name noted on the last run.
    ''' </summary>
    Private Sub ExportCharts()

        Try

            'Create report
            Dim ChartReport As New Report

            'Set page 1 section 1 attributes and add page header
            ChartReport.Sections.Add(New EmbeddedVisualReportSection(ChartsStackPanel) With {.PageHeader = New TextBlock() With {.Text = "AD Tidy Charts Export" & vbNewLine & vbNewLine & "Date: " & Now.ToShortDateString() & " " & Now.ToShortTimeString() & vbNewLine & "Domain: " & _LastDomain & vbNewLine & "Account Type: " & _LastAccountType.ToString() & vbNewLine & "Filter: " & _LastFilterName, .FontSize = 16, .FontWeight = FontWeights.Bold, .HorizontalAlignment = HorizontalAlignment.Center}})

            'Export report
            Dim Dialog As New SaveFileDialog

            ' Only XPS is offered, matching the OutputFormat passed to Export below.
            Dialog.Filter = "XPS Files (*.xps)|*.xps"
            Dialog.FileName = "AD Tidy Charts"

            If Dialog.ShowDialog() = True Then
                ' The export runs only when the user confirms the save dialog, and the success
                ' message is shown only if Export returns without throwing.
                ChartReport.Export(OutputFormat.XPS, Dialog.FileName)
                MessageBox.Show("Charts exported to file successfully", "Export Complete", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

        Catch ex As Exception
            MessageBox.Show("Error exporting charts: " & ex.Message, "Error Exporting Charts", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' The requested format is checked before any dialog is shown, so only CSV reaches the save
    ''' dialog and every other format returns after a message.
    ''' </summary>
    Private Sub ExportResults(ByVal Format As ResultsExporter.ExportFormat)

        'Get filepath
        Dim Dialog As New SaveFileDialog


        'Set filter
        If Format = ResultsExporter.ExportFormat.Csv Then
            Dialog.Filter = "CSV Files (*.csv)|*.csv"
        Else
            MessageBox.Show("The Free Edition of AD Tidy only supports exporting to CSV file", "Feature Not Available", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        If Dialog.ShowDialog() = True Then

            'Get list of columns
            Dim Columns As New List(Of AdAttribute)

            ' Columns are read from the grid in display order and only those carrying an
            ' AdAttribute in Tag are kept, so the Selected column is left out while the Ping and
            ' DNS columns, which are tagged, are exported.
            For Counter As Integer = 0 To ResultsGrid.Columns.Count - 1
                If ResultsGrid.Columns(Counter).Tag IsNot Nothing Then Columns.Add(CType(ResultsGrid.Columns(Counter).Tag, AdAttribute))
            Next

            'Export data
            Dim Exporter As New ExportProgressWindow

            Exporter.FilePath = Dialog.FileName
            Exporter.FilterName = _LastFilterName
            ' ToList takes a separate list of the current results, so the exporter works from the
            ' rows as they were when the export started.
            Exporter.ResultsToExport = _Results.ToList
            Exporter.Columns = Columns
            Exporter.Format = Format

            'Lock UI thread. Purposefully not using ShowDialog(Me) as if the user closes
            'the progress window it sets the .Cancel flag on the window which then stops the
            'export
            Exporter.ShowDialog()

        End If

    End Sub

    ''' <summary>
    ''' Opens the options dialog on the requested tab and returns True only when it is confirmed;
    ''' Nothing from a closed dialog becomes False.
    ''' </summary>
    Private Function ShowOptions(ByVal StartTab As OptionsWindow.TabSelection) As Boolean

        Dim SettingsWindow As New OptionsWindow
        SettingsWindow.SelectedTab = StartTab

        Dim Result As Boolean = SettingsWindow.ShowDialog()

        If Result = True Then

            ' The flag is raised only while the checkbox is set from the saved option and cleared
            ' right after, marking this one programmatic change.
            _ApplyingOptionsChange = True
            CheckForUpdatesOnLaunchChk.IsChecked = Core.CheckUpdatesOnLaunch
            _ApplyingOptionsChange = False

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Resets the previous error details, shows the updates panel in its checking state and starts
    ''' CheckForUpdates on a background thread so the window stays responsive while the check runs.
    ''' </summary>
    Private Sub CheckForUpdatesAsync()

        'Update status bar
        _LastUpdateDetails = String.Empty
        CType(FindResource("ShowUpdatesPanelSB"), Storyboard).Begin()
        UpdateStatusLbl.Text = "Checking for updates..."
        UpdatesDetailsLbl.Visibility = Visibility.Collapsed
        UpdateImg.Source = New BitmapImage(New Uri("\..\Images\sandclock_16.png", UriKind.Relative))

        'Kick off a background thread to check for updates
        Dim CheckThread As New Thread(AddressOf CheckForUpdates)
        ' A background thread does not keep the process alive, so closing the application is not
        ' held up by a slow check.
        CheckThread.IsBackground = True
        CheckThread.Name = "UPDATE_CHECK_THREAD"
        CheckThread.Start()

    End Sub

    ''' <summary>
    ''' Runs on the worker thread started by CheckForUpdatesAsync; whatever happens, the Finally
    ''' block passes the outcome to CheckForUpdatesFinished, which moves back to the UI thread
    ''' itself.
    ''' </summary>
    Private Sub CheckForUpdates()

        'Check if an update is required
        Log.WriteDebugEntry("Checking for available updates...")

        Dim UpdateRequired As Boolean = False
        Dim ErrorMessage As String = String.Empty

        Try

            'Read web location of "latest version" settings file
            Dim UpdateManager As New Prinovan.Updater.UpdateManager("AD Tidy Free Edition", My.Application.Info.Version, "https://updates.example/Software/ADTidy/LatestVersion.xml", "https://updates.example/Software/ADTidy/ADTidyInstaller.zip")

            ' When an update is found, the download dialog must be shown on the UI thread, so the
            ' call is invoked through the dispatcher when this code is not already on it.
            If UpdateManager.IsUpdateAvailable(False) Then

                'Download update
                UpdateRequired = True

                If Me.CheckAccess Then
                    UpdateManager.ShowDownloadDialog()
                Else
                    Me.Dispatcher.Invoke(New Action(AddressOf UpdateManager.ShowDownloadDialog))
                End If

            Else
                'No update required
                UpdateRequired = False
                Log.WriteDebugEntry("No updates available")
            End If

        Catch ex As Exception
            ' Only the message is kept; a non-empty message is what tells CheckForUpdatesFinished
            ' that the check failed.
            ErrorMessage = ex.Message
        Finally
            CheckForUpdatesFinished(UpdateRequired, ErrorMessage)
        End Try

    End Sub

    ''' <summary>
    ''' Invoke blocks the worker thread until this method has run on the UI thread, so the status
    ''' panel is updated in the same order as the check finished.
    ''' </summary>
    Private Sub CheckForUpdatesFinished(ByVal UpdatesFound As Boolean, ByVal ErrorMessage As String)

        'Called when update check has finished
        If Me.Dispatcher.CheckAccess Then

            ' Skips all UI updates when the window has already closed before the worker thread
            ' finished.
            If Me.IsLoaded = False Then Exit Sub

            ' Three outcomes: an update found hides the panel at once, no update hides it after a
            ' delay, and an error keeps it shown with a details link.
            If String.IsNullOrEmpty(ErrorMessage) Then

                If UpdatesFound Then

                    UpdateStatusLbl.Text = "Updates available"
                    UpdateImg.Source = New BitmapImage(New Uri("\..\Images\ok_16.png", UriKind.Relative))

                    'Exit immediately as updates found flag means download window has opened
                    CType(FindResource("InstantHideUpdatesPanelSB"), Storyboard).Begin()
                    ' Returns early because the download dialog has already been shown on the UI
                    ' thread before this method runs.
                    Exit Sub

                Else
                    UpdateStatusLbl.Text = "No updates available"
                    UpdateImg.Source = New BitmapImage(New Uri("\..\Images\ok_16.png", UriKind.Relative))
                    CType(FindResource("DelayedHideUpdatesPanelSB"), Storyboard).Begin()
                End If

            Else

                'Store error message
                _LastUpdateDetails = ErrorMessage
                ' The show storyboard is restarted so the panel is visible for the failure, and
                ' the stored message is available through the details link.
                CType(FindResource("ShowUpdatesPanelSB"), Storyboard).Begin()
                UpdatesDetailsLbl.Visibility = Visibility.Visible

                UpdateStatusLbl.Text = "Update check failed"
                UpdateImg.Source = New BitmapImage(New Uri("\..\Images\close_b_16.png", UriKind.Relative))

            End If

        Else
            Me.Dispatcher.Invoke(New Action(Of Boolean, String)(AddressOf CheckForUpdatesFinished), UpdatesFound, ErrorMessage)
        End If

    End Sub

    Private Sub SelectAllRows()

        ' Ticks every row by setting Checked on its ReportResultItem; rows with no data object are
        ' skipped.
        For Each Row In ResultsGrid.Rows
            If Row.Data IsNot Nothing Then
                CType(Row.Data, ReportResultItem).Checked = True
            End If
        Next

    End Sub

    Private Sub DeselectAllRows()

        ' Unticks every row the same way, then clears the active cell so no cell stays
        ' highlighted.
        For Each Row In ResultsGrid.Rows
            If Row.Data IsNot Nothing Then
                CType(Row.Data, ReportResultItem).Checked = False
            End If
        Next

        'Unselect all cells
        ResultsGrid.ActiveCell = Nothing

    End Sub

    Private Sub ManageColumns()

        ' The dialog gets the domain currently typed in the combo, which may differ from the
        ' domain of the last run, with the credentials from the current settings.
        Dim ColumnsWindow As New SelectColumnsDialog
        ColumnsWindow.Domain = DomainCombo.Text
        ColumnsWindow.Username = _CurrentSettings.Username
        ColumnsWindow.Password = _CurrentSettings.Password
        ColumnsWindow.ShowDialog()

    End Sub

    ''' <summary>
    ''' Gathers the names of every domain reported as available and the local domain name; any error
    ''' is only logged, and the Finally block always hands over whatever was found.
    ''' </summary>
    Private Sub GetDomains()

        'Enumerate domains and set the users current logged on domain

        'Get a list of domains the user can access
        Dim FoundDomains As New List(Of String)
        ' Stays empty if the local domain lookup fails or an earlier step throws, so the domain
        ' combo is then set to an empty string.
        Dim UsersDomain As String = String.Empty

        Try

            'Get all domains
            Dim DomainList As List(Of DomainInfo) = DomainInfo.GetAllAvailableDomains()

            'Add in any new domains found
            If DomainList IsNot Nothing Then

                For Each DomainItem In DomainList
                    FoundDomains.Add(DomainItem.Name)
                Next

            End If

            UsersDomain = DomainInfo.GetLocalDomainName()

        Catch ex As Exception
            Log.WriteDebugEntry("Error enumerating domains: " & ex.Message)
        Finally

            'Set found domains back on UI thread
            GetDomainsFinished(FoundDomains, UsersDomain)
        End Try

    End Sub

    ''' <summary>
    ''' When called off the UI thread it re-invokes itself through the dispatcher with the same
    ''' arguments; on the UI thread it hides the status panel and fills the domain lists.
    ''' </summary>
    Private Sub GetDomainsFinished(ByVal DomainList As List(Of String), ByVal UsersDomain As String)

        'Called when getting available domains has finished
        If Me.Dispatcher.CheckAccess Then

            'Exit if window has closed
            If Me.IsLoaded = False Then Exit Sub

            'Hide status panel
            StatusPanel.Visibility = Visibility.Collapsed

            'Set users current domain
            Try

                'Set users current domain as selected item in domain combo
                DomainCombo.Text = UsersDomain

                'Add available domains to remembered domains list
                For Each Item In DomainList
                    ' Each found domain is added to the shared remembered list, and the same list
                    ' object is then handed to the settings editor.
                    Core.RememberedDomains.Add(Item)
                Next

                SettingsEditor.RememberedDomains = DomainList

            Catch ex As Exception
                ' A failure here is shown to the user, though the status panel has already been
                ' hidden above.
                MessageBox.Show("Error sorting and adding available domains to domain list: " & ex.Message, "Error Loading Domains", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        Else
            ' Dispatcher.Invoke waits for the UI thread to run the update before returning to the
            ' caller.
            Me.Dispatcher.Invoke(New Action(Of List(Of String), String)(AddressOf GetDomainsFinished), DomainList, UsersDomain)
        End If

    End Sub

#End Region

End Class
