' Holds the options for one report run: domain credentials, search scope, filter, logon-time
' source, chosen domain controllers and attributes. The options are saved to and loaded from XML
' files. DataContract serialization is opt-in, so only members marked DataMember travel that way,
' while XML carries every public property except those marked XmlIgnore. Password, Filter and
' IncludedAttributes never reach the XML file. A loaded object therefore has an empty password, a
' new default Filter and no attributes, and only FilterId records which filter was used.
Imports Prinovan.ActiveDirectory
Imports System.Xml.Serialization
Imports System.Runtime.Serialization
Imports System.IO

<DataContract()>
Public Class ReportSettings
    Public Sub New()

    End Sub

    <DataMember()>
    Public Property DomainName As String = String.Empty

    <DataMember()>
    Public Property Username As String = String.Empty

    <IgnoreDataMember()>
    <XmlIgnore()>
    Public Property Password As String = String.Empty

    ''' <summary>
    ''' There is no DataMember on this property or on FilterId, DnsZoneType, DoPing, CheckDns and
    ''' ShortenDistinguishedNames, so they are saved to XML but left out of data-contract messages.
    ''' </summary>
    Public Property SafeSearch As Boolean = True

    <IgnoreDataMember()>
    <XmlIgnore()>
    Public Property Filter As Filter = New Filter(True)

    Public Property FilterId As Guid

    Public Property DnsZoneType As IntegratedDnsZone.DnsZoneReplicationType

    Public Property DoPing As Boolean

    Public Property CheckDns As Boolean

    <DataMember()>
    Public Property LastLogonCalculation As LastLogonCollectionType = LastLogonCollectionType.LastLogon

    <DataMember()>
    Public Property AccountType As DomainInfo.AdObjectType

    <DataMember()>
    Public Property RootOuPath As String = String.Empty

    <DataMember()>
    Public Property IncludeSubContainers As Boolean = False

    <DataMember()>
    Public Property SelectedDomainControllers As List(Of String)

    <XmlIgnore()>
    <IgnoreDataMember()>
    Public Property IncludedAttributes As New List(Of AdAttribute)

    Public Property ShortenDistinguishedNames As Boolean

    Public Sub SaveToFile(ByVal FilePath As String)
        ' A filter that is missing or unsaved is recorded as Guid.Empty, so the file only ever
        ' points at a saved filter.
        If Me.Filter Is Nothing OrElse Me.Filter.Unsaved = True Then
            Me.FilterId = Nothing
        Else
            Me.FilterId = Me.Filter.ID
        End If

        ' The parent folder is created only when the path has a directory part. A bare file name
        ' gives an empty directory and is written to the current directory.
        If Path.GetDirectoryName(FilePath) <> String.Empty AndAlso Directory.Exists(Path.GetDirectoryName(FilePath)) = False Then Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
        ' FileMode.Create replaces any existing file, so an old longer file leaves no trailing
        ' content.
        Using strmWtr As New FileStream(FilePath, FileMode.Create)
            Dim serialiser As New XmlSerializer(GetType(ReportSettings))
            serialiser.Serialize(strmWtr, Me)
        End Using
    End Sub

    ''' <summary>
    ''' Returns a new object built from the XML file. Members excluded from XML keep their
    ''' constructor defaults, for example a Password of String.Empty.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal FilePath As String) As ReportSettings
        Using strmRdr As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
            Dim serialiser As New XmlSerializer(GetType(ReportSettings))
            Dim objReportSettings As ReportSettings = DirectCast(serialiser.Deserialize(strmRdr), ReportSettings)
            Return objReportSettings
        End Using
    End Function

    ''' <summary>
    ''' The values start at 1. LastLogon is the default for LastLogonCalculation.
    ''' </summary>
    Public Enum LastLogonCollectionType
        LastLogon = 1
        LastLogonTimeStamp = 2
    End Enum
End Class
