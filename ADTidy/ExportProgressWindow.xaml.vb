' Runs a results export on a background thread while this window shows a progress bar, then
' reports the outcome and closes itself. The caller sets the five properties before the window
' loads, because Window_Loaded starts the thread that reads them. The Cancel button and every
' close attempt go through ConfirmCancel, which only sets the exporter's Cancelled flag. The
' window stays open until the worker calls ExportFinished, which switches to the UI thread, allows
' closing and shows the result.
Imports System.Threading
Imports System.Windows
Imports Prinovan
Imports Prinovan.ADTidy.Shared

Class ExportProgressWindow

#Region "Private Variables"
    Private _ResultsToExport As List(Of ReportResultItem)
    Private _Columns As List(Of ActiveDirectory.AdAttribute)
    Private _FilePath As String
    Private _Format As ResultsExporter.ExportFormat
    Private _FilterName As String
    ''' <summary>
    ''' One instance is shared by both threads: the UI thread sets Cancelled and the export thread
    ''' runs Export, so the flag reaches the running export.
    ''' </summary>
    Private _Exporter As New ResultsExporter
    ''' <summary>
    ''' Stays False until ExportFinished runs, so each close attempt before then becomes a cancel
    ''' request instead.
    ''' </summary>
    Private _AllowClose As Boolean = False
#End Region



#Region "Public Properties"
    Public Property ResultsToExport As List(Of ReportResultItem)
        Get
            Return _ResultsToExport
        End Get
        Set(value As List(Of ReportResultItem))
            _ResultsToExport = value
        End Set
    End Property

    Public Property Columns As List(Of ActiveDirectory.AdAttribute)
        Get
            Return _Columns
        End Get
        Set(value As List(Of ActiveDirectory.AdAttribute))
            _Columns = value
        End Set
    End Property

    Public Property FilePath As String
        Get
            Return _FilePath
        End Get
        Set(value As String)
            _FilePath = value
        End Set
    End Property

    Public Property Format As ResultsExporter.ExportFormat
        Get
            Return _Format
        End Get
        Set(value As ResultsExporter.ExportFormat)
            _Format = value
        End Set
    End Property

    Public Property FilterName As String
        Get
            Return _FilterName
        End Get
        Set(value As String)
            _FilterName = value
        End Set
    End Property
#End Region


    Private Sub CancelBtn_Click(sender As Object, e As RoutedEventArgs) Handles CancelBtn.Click
        ConfirmCancel()
    End Sub


    ''' <summary>
    ''' Once _AllowClose is True, the Close calls in ExportFinished and CloseBtn_Click pass through
    ''' here untouched.
    ''' </summary>
    Private Sub ExportProgressWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If _AllowClose = False Then
            e.Cancel = True
            ConfirmCancel()
        End If
    End Sub


    ''' <summary>
    ''' A second request after Cancelled is set only shows a wait message. The window closes later,
    ''' when the export thread finishes.
    ''' </summary>
    Private Sub ConfirmCancel()
        'Give the user the chance to stop the export
        If _Exporter.Cancelled Then
            MessageBox.Show("Please wait for the export to be cancelled", "Cancellation In Progress", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Else
            If MessageBox.Show("Are you sure you want to cancel the current export?", "Confirm Cancel", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                CancelBtn.IsEnabled = False
                _Exporter.Cancelled = True
            End If
        End If
    End Sub


    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        'Start the export process here
        Dim ExportThread As New Thread(AddressOf StartExport)
        ExportThread.Name = "EXPORT_RESULTS_THREAD"
        ExportThread.IsBackground = True

        ExportThread.Start()
    End Sub

    ''' <summary>
    ''' Runs on the export thread. Any exception is reduced to its message, and Finally makes
    ''' ExportFinished run after success, failure or cancellation alike.
    ''' </summary>
    Private Sub StartExport()
        Dim ErrorMessage As String = String.Empty

        Try
            _Exporter.Export(ResultsToExport, FilterName, Columns, Format, FilePath)

        Catch ex As Exception
            ErrorMessage = ex.Message
        Finally
            ExportFinished(ErrorMessage)
        End Try
    End Sub

    Private Sub ExportFinished(ByVal ErrorMessage As String)
        ' From the export thread, the Else branch re-invokes this method on the UI thread with the
        ' same message and blocks the worker until it returns.
        If Dispatcher.CheckAccess = True Then
            ' If the window is no longer loaded, nothing is updated and Close is not called.
            If IsLoaded = True Then

                'Allow the window to be closed
                _AllowClose = True

                'Stop the progress bar
                ProgBar.IsIndeterminate = False

                ' A cancelled export closes silently, even if an error message was captured.
                If _Exporter.Cancelled = False Then
                    If String.IsNullOrWhiteSpace(ErrorMessage) Then
                        TitleLbl.Text = "Export Finished"
                        StatusLbl.Text = "Export Finished"

                        MessageBox.Show("Results exported to file successfully", "Export Complete", MessageBoxButton.OK, MessageBoxImage.Information)
                    Else
                        TitleLbl.Text = "Errors Encountered"
                        StatusLbl.Text = "Errors Encountered"

                        MessageBox.Show("Error exporting results: " & ErrorMessage, "Error Encountered During Export", MessageBoxButton.OK, MessageBoxImage.Error)
                    End If
                End If

                Close()
            End If
        Else
            Dispatcher.Invoke(New Action(Of String)(AddressOf ExportFinished), ErrorMessage)
        End If
    End Sub


    Private Sub CloseBtn_Click(sender As Object, e As RoutedEventArgs) Handles CloseBtn.Click
        Close()
    End Sub
End Class
