' Lets the user choose how last-logon times are collected and, for the LastLogon method, which
' domain controllers to query. The caller sets Domain, the credentials and any earlier choices
' before showing the dialog. After a True result it reads the method and the controller list back.
Imports System.Collections.Generic
Imports Prinovan.ADTidy.Shared.ReportSettings
Imports System.Windows

Public Class SelectLastLogonSettingsDialog

    Public Property Domain As String
    Public Property SelectedLastLogonCalculationMethod As LastLogonCollectionType
    Public Property Username As String
    Public Property Password As String
    Public Property SelectedDomainControllers As List(Of String)

    Private Sub OKBtn_Click(sender As Object, e As RoutedEventArgs) Handles OKBtn.Click
        If LastLogonTimeStampRadio.IsChecked Then
            ' Controller choices are dropped for the timestamp method, so the caller sees Nothing;
            ' for LastLogon the list kept by SelectDCsBtn_Click is returned.
            SelectedDomainControllers = Nothing
            SelectedLastLogonCalculationMethod = LastLogonCollectionType.LastLogonTimeStamp
        Else
            SelectedLastLogonCalculationMethod = LastLogonCollectionType.LastLogon
        End If
        Me.DialogResult = True
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Only the timestamp radio is set here; for the other method the radios keep their default
        ' state.
        If SelectedLastLogonCalculationMethod = LastLogonCollectionType.LastLogonTimeStamp Then
            LastLogonTimeStampRadio.IsChecked = True
        End If
    End Sub

    Private Sub SelectDCsBtn_Click(sender As Object, e As RoutedEventArgs) Handles SelectDCsBtn.Click
        Dim diag As New SelectDomainControllersDialog()
        ' Passes the current list and connection details to the controller picker. The list is
        ' replaced only when that dialog returns True.
        diag.SelectedDomainControllers = SelectedDomainControllers
        diag.Domain = Domain
        diag.Username = Username
        diag.Password = Password
        If diag.ShowDialog Then
            SelectedDomainControllers = diag.SelectedDomainControllers
        End If
    End Sub
End Class
