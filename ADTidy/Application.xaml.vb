' Handles exceptions that reach the WPF dispatcher for the whole application, and adds an Info
' property that exposes the running assembly's metadata.
Imports System.Windows
Imports Prinovan.ADTidy.Shared

Class Application
    Inherits System.Windows.Application

    Private Sub Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        ' The message box comes first, so the log entry is written only after the user dismisses
        ' it. Because e.Handled is left false, WPF then shuts the application down.
        MessageBox.Show("AD Tidy is going to have to close as the following fatal error was encountered: " & e.Exception.ToString(), "That Was Not Meant To Happen", MessageBoxButton.OK, MessageBoxImage.Error)
        Log.WriteDebugEntry("Unhandled exception encountered: " & e.Exception.ToString())

    End Sub

    <DebuggerHidden()> _
    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class
