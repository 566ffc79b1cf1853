' Holds one automated rule, which the client and server pass over WCF through its DataContract
' members and store as an XML file through XmlSerializer. SaveToFile and LoadFromFile handle the
' file round trip, and loading records the source path in FilePath. CompareTo orders rules by
' their Order value. CmdErrorCodes lists the numeric exit codes used when rules are run.
Imports System.Xml.Serialization
Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.Serialization

<DataContract(), KnownType(GetType(List(Of String)))>
Public Class AutomatedRule
    Implements IComparable(Of AutomatedRule)

    <DataMember>
    Public Property Name As String
    <DataMember>
    Public Property QuerySettings As ReportSettings
    <DataMember>
    Public Property EncryptedPassword As String
    <DataMember>
    Public Property RuleFilter As Filter
    <DataMember>
    Public Property TestMode As Boolean
    <DataMember>
    Public Property ResultRecipient As String
    <DataMember>
    Public Property LastModified As DateTime
    <DataMember>
    Public Property ID As Guid
    <DataMember>
    Public Property Actions As ActionSequence
    <DataMember>
    Public Property ReversalFileLocation As String
    <DataMember>
    Public Property ReversalEnabled As Boolean
    <DataMember>
    Public Property Order As Integer
    <DataMember>
    Public Property EmailResults As Boolean
    <DataMember>
    Public Property Enabled As Boolean
    ''' <summary>
    ''' Excluded from both the XML file and the WCF contract; it is filled in only by LoadFromFile.
    ''' </summary>
    <XmlIgnore, IgnoreDataMember>
    Public Property FilePath As String
    <DataMember>
    Public Property OnlyEmailOnModify As Boolean
    ''' <summary>
    ''' Derived from Enabled for display only, so neither serializer stores it.
    ''' </summary>
    <IgnoreDataMember, XmlIgnore>
    Public ReadOnly Property EnabledDisplayText As String
        Get
            If Enabled Then
                Return "Enabled"
            Else
                Return "Disabled"
            End If
        End Get
    End Property
    Sub SaveToFile(ByVal FilePath As String)
        ' Creates the target folder only when the path has a directory part, so a bare file name
        ' is written to the current directory. FileMode.Create overwrites an existing file.
        If Path.GetDirectoryName(FilePath) <> String.Empty AndAlso Not Directory.Exists(Path.GetDirectoryName(FilePath)) Then Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
        Using s As New FileStream(FilePath, FileMode.Create)
            Dim x As New XmlSerializer(GetType(AutomatedRule))
            x.Serialize(s, Me)
        End Using
    End Sub
    Shared Function LoadFromFile(ByVal FilePath As String) As AutomatedRule
        Using s As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
            Dim x As New XmlSerializer(GetType(AutomatedRule))
            Dim RuleLoaded As AutomatedRule
            ' Records where the rule came from, so it can later be saved back to the same file.
            RuleLoaded = x.Deserialize(s)
            If RuleLoaded IsNot Nothing Then
                RuleLoaded.FilePath = FilePath
            End If
            Return RuleLoaded
        End Using
    End Function
    ''' <summary>
    ''' Sorts by Order in ascending order; for example, a rule with Order 2 compared with one of
    ''' Order 5 gives -1. A Nothing argument gives 1, so this rule sorts after it.
    ''' </summary>
    Public Function CompareTo(other As AutomatedRule) As Integer Implements IComparable(Of AutomatedRule).CompareTo
        If other IsNot Nothing Then
            If Order = other.Order Then
                Return 0
            ElseIf Order > other.Order Then
                Return 1
            ElseIf Order < other.Order Then
                Return -1
            End If
        End If
        Return 1
    End Function
    Public Enum CmdErrorCodes
        Success = 0
        ''' <summary>
        ''' Members without an explicit value count up from here: SMTP_File_Does_Not_Exist is 102,
        ''' and so on up to Error_Saving_Reversal_File at 112.
        ''' </summary>
        Invalid_Arguments = 101
        SMTP_File_Does_Not_Exist
        Settings_File_Does_Not_Exist
        No_Product_Key_Found
        Error_Loading_Rule_Settings_File
        No_SMTP_File_Specified
        Invalid_SMTP_Settings
        Error_Loading_SMTP_Settings_File
        Invalid_Reversal_Settings
        Error_Running_Report
        Error_Performing_Actions
        Error_Saving_Reversal_File
        ''' <summary>
        ''' Set apart from the 101–112 range by its explicit value.
        ''' </summary>
        Fatal_Error = 999
    End Enum
End Class
