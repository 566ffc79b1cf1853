Imports System.Windows.Controls
Imports System.Windows.Documents

Imports Prinovan.ActiveDirectory.IntegratedDnsZone

''' <summary>
''' Displays a dialog that allows the user to specify whether the DNS zone that is applicable
''' to a domain has been set to replicate to all DNS servers in the domain or all DNS servers
''' in the forest
''' </summary>
Public Class SelectDnsTypeDialog

    'The DNS zone name that this form is being used for
    Private _DomainName As String

    'The previously known DNS replication type for the zone
    Private _DnsReplicationType As DnsZoneReplicationType

    'Whether the user has chosen to remember their selection for this zone
    Private _RememberSelection As Boolean

    ''' <summary>
    ''' Gets or sets the Dns zone name
    ''' </summary>
    Public Property DomainName As String
        Get
            Return Me._DomainName
        End Get
        Set(value As String)
            Me._DomainName = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Dns replication type
    ''' </summary>
    Public Property DnsReplicationType As DnsZoneReplicationType
        Get
            Return Me._DnsReplicationType
        End Get
        Set(value As DnsZoneReplicationType)
            Me._DnsReplicationType = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the selection should be remembered for this zone
    ''' </summary>
    Public Property RememberSelection As Boolean
        Get
            Return Me._RememberSelection
        End Get
        Set(value As Boolean)
            Me._RememberSelection = value
        End Set
    End Property

    ''' <summary>
    ''' Explains how AD Tidy can determine the type of DNS zone applied to the zone
    ''' for the domain in question
    ''' </summary>
    Private Sub HelpLink_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim HelpWindow As New HelpExplainWindow
        HelpWindow.HelpTitle = "DNS Replication Selection"

        Dim HelpText As String
        HelpText = "To be able to locate DNS records for your computer objects AD Tidy needs to know which DNS zone replication setting you have used, as this dictates which container in Active Directory your DNS records will be stored in." & vbNewLine & vbNewLine & _
                   "By default the DNS zone for your domain will be set to replicate to all DNS servers in the domain, but if you want to check then follow these steps: " & vbNewLine & _
                   "1. Open the DNS management console (Start -> Run -> dnsmgmt.msc) either from one of your DNS servers or from a workstation that has the admin tools installed on it" & vbNewLine & _
                   "2. Expand ""Forward Lookup Zones"" and then right click on your domain name within and go to Properties" & vbNewLine & _
                   "3. On the General tab, there will be a label that says Replication (below Status and Type) and this will tell you if the zone is replicated to all DNS servers in the domain or all DNS servers in the forest." & vbNewLine & vbNewLine & _
                   "Note that your DNS zone must be Active Directory integrated for AD Tidy to be able to query it"
        HelpWindow.HelpText = HelpText

        ' Opened modelessly, so the help can stay open beside this dialog while the user checks
        ' their settings. It does not set or wait on this dialog's result.
        HelpWindow.Show()
    End Sub


    ''' <summary>
    ''' Cancels the dialog
    ''' </summary>
    Private Sub CancelBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CancelBtn.Click
        ' Closes the dialog with ShowDialog returning False, and DnsReplicationType keeps the
        ' value it had when the dialog opened.
        Me.DialogResult = False
    End Sub


    ''' <summary>
    ''' Accepts the chosen DNS replication type based on whether the Forest radio
    ''' button is checked or not
    ''' </summary>
    Private Sub OKBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles OKBtn.Click
        ' IsChecked is a nullable Boolean, and an unset value counts as False here. Anything other
        ' than a checked Forest option therefore yields the domain type.
        If ForestChk.IsChecked Then
            Me.DnsReplicationType = DnsZoneReplicationType.AllDnsServersInForest
        Else
            Me.DnsReplicationType = DnsZoneReplicationType.AllDnsServersInDomain
        End If

        ' Setting DialogResult closes the window and makes ShowDialog return True, so
        ' DnsReplicationType must be assigned before this line.
        Me.DialogResult = True
    End Sub


    ''' <summary>
    ''' Indicates the zone name that the dialog is being used to specify the replication
    ''' type for
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A null or blank name keeps the generic wording from the XAML.
        If Not String.IsNullOrWhiteSpace(Me.DomainName) Then
            Me.DescriptionLbl.Text = "The DNS zone for " & Me.DomainName & " is:"
        End If

        'Check the correct option if specified
        If Me.DnsReplicationType = DnsZoneReplicationType.AllDnsServersInForest Then
            ' Domain is already checked in the XAML. Both radio buttons share the same parent
            ' grid, so checking Forest unchecks Domain, and any other value leaves Domain
            ' selected.
            Me.ForestChk.IsChecked = True
        End If
    End Sub
End Class
