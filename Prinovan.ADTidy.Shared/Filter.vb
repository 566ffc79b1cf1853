' Holds a named filter whose condition tree hangs from a single root FilterCondition in
' Conditions. Like rules, filters go over WCF through the DataContract and to disk through
' XmlSerializer. GetFullFilterDescription walks the tree recursively and builds a readable text
' form. Copy duplicates the filter by deep-copying the root node through FilterCondition.Copy.
Imports System.Xml.Serialization
Imports System.Runtime.Serialization
Imports System.IO
Imports Prinovan.ActiveDirectory

<Serializable>
<DataContract(), KnownType(GetType(List(Of String))), KnownType(GetType(PrincipalInfo))> <XmlInclude(GetType(List(Of String))), XmlInclude(GetType(PrincipalInfo))>
Public Class Filter
    Implements IComparable(Of Filter)

    <DataMember>
    Public Property Name As String = String.Empty
    ''' <summary>
    ''' Not written to the XML file and not a DataMember, so it exists only in memory.
    ''' </summary>
    <XmlIgnore()>
    Public Property FileLocation As String = String.Empty
    <DataMember>
    Public Property ID As Guid
    <DataMember>
    Public Property Conditions As New ObjectModel.ObservableCollection(Of FilterCondition)
    <XmlIgnore()>
    Public Property Unsaved As Boolean = False
    ''' <summary>
    ''' Builds the description depth-first, adding each group's contents between GROUP markers. For
    ''' example, children A, then B with AND, then a group G with OR that holds C give "A AND B
    ''' &lt;GROUP&gt; OR G C &lt;/GROUP&gt; ". The "No filter specified" text is used only at the
    ''' top level; an empty nested group adds nothing between its markers.
    ''' </summary>
    Public Shared Function GetFullFilterDescription(RootFilterItem As FilterCondition, FirstCall As Boolean) As String
        If FirstCall Then
            If RootFilterItem.Children Is Nothing OrElse RootFilterItem.Children.Count = 0 Then Return "No filter specified"
        End If
        Dim Retval As String = String.Empty
        For n = 0 To RootFilterItem.Children.Count - 1
            If RootFilterItem.Children(n).IsGroup Then
                Retval &= "<GROUP> " & RootFilterItem.Children(n).DisplayTextWithOperator & " "
                Retval &= GetFullFilterDescription(RootFilterItem.Children(n), False)
                Retval &= "</GROUP> "
            Else
                Retval &= RootFilterItem.Children(n).DisplayTextWithOperator & " "
            End If
        Next
        Return Retval
    End Function
    Public Function Copy() As Filter
        Dim NewFilter As New Filter
        NewFilter.Name = Name
        NewFilter.FileLocation = FileLocation
        NewFilter.ID = ID
        NewFilter.Unsaved = Unsaved
        If Conditions IsNot Nothing Then
            ' Only the root is copied, because FilterCondition.Copy copies its whole subtree.
            NewFilter.Conditions = New ObjectModel.ObservableCollection(Of FilterCondition) From {Conditions(0).Copy()}
        End If
        Return NewFilter
    End Function

    Public Function CompareTo(other As Filter) As Integer Implements IComparable(Of Filter).CompareTo
        ' Compares by Name only, so ordering follows the culture-sensitive, case-sensitive
        ' comparison that String.Compare uses.
        Return String.Compare(Name, other.Name)
    End Function
    Public Sub New()
        'Do nothing, required for serialization
    End Sub
    ''' <summary>
    ''' With True, creates a new unsaved filter whose root is an expanded, selected group labelled
    ''' "Current Filter".
    ''' </summary>
    Public Sub New(ByVal Initialise As Boolean)
        If Initialise Then
            Unsaved = True
            Conditions.Add(New FilterCondition() With {.OverrideDisplayText = "Current Filter", .IsExpanded = True, .IsSelected = True, .IsGroup = True, .IsRoot = True})
        End If
    End Sub
    Sub SaveToFile(ByVal FilePath As String)
        ' Follows the same folder and overwrite rules as AutomatedRule.SaveToFile.
        If Path.GetDirectoryName(FilePath) <> String.Empty AndAlso Not Directory.Exists(Path.GetDirectoryName(FilePath)) Then Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
        Using s As New FileStream(FilePath, FileMode.Create)
            Dim x As New XmlSerializer(GetType(Filter))
            x.Serialize(s, Me)
        End Using
    End Sub
    ''' <summary>
    ''' FileLocation is not set here, because it is ignored by XML and the loaded object leaves it
    ''' empty.
    ''' </summary>
    Shared Function LoadFromFile(ByVal FilePath As String) As Filter
        Using s As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
            Dim x As New XmlSerializer(GetType(Filter))
            Dim FilterLoaded As Filter
            FilterLoaded = x.Deserialize(s)
            Return FilterLoaded
        End Using
    End Function
End Class
