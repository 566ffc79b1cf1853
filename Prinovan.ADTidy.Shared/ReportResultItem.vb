' Holds one directory object's report values as entries in Properties, keyed by attribute name,
' together with its distinguished name, an identifier and a checked flag. Setting the
' distinguished name, including through the constructor that takes one, fills the name entry from
' it when that entry is absent, null or empty. Only Checked raises PropertyChanged, so bound views
' see selection changes but not changes to other members.
Imports System.ComponentModel
Imports Prinovan.ActiveDirectory
Imports System.Xml.Serialization

''' <summary>
''' Wraps ActiveDirectory property data so it can be serialized
''' via WCF
''' </summary>
Public Class ReportResultItem
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Property DistinguishedName As String
        Get
            Return _DistinguishedName
        End Get
        Set(value As String)
            _DistinguishedName = value
            ' An existing non-empty name entry is kept, so a name stored before the distinguished
            ' name is set is not overwritten.
            If _Properties.ContainsKey(AdAttribute.AttributeType.AdName.ToString) = False OrElse _Properties(AdAttribute.AttributeType.AdName.ToString) Is Nothing OrElse String.IsNullOrEmpty(_Properties(AdAttribute.AttributeType.AdName.ToString)) Then
                Properties(AdAttribute.AttributeType.AdName.ToString) = Prinovan.ActiveDirectory.Paths.GetCnFromDistinguishedName(value)
            End If
        End Set
    End Property

    Public Property Properties As New Dictionary(Of String, Object)

    <XmlIgnore()> Public Property Id As Guid
        Get
            ' The id is created on first read when unset. XmlIgnore keeps it out of XML, so an
            ' item read back from XML gets a fresh id.
            If _Id = Nothing OrElse _Id = Guid.Empty Then _Id = Guid.NewGuid
            Return _Id
        End Get
        Set(value As Guid)
            _Id = value
        End Set
    End Property

    Public Property Checked As Boolean
        Get
            Return _Checked
        End Get
        Set(value As Boolean)
            _Checked = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Checked"))
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Dn As String)
        DistinguishedName = Dn
    End Sub

    Private _DistinguishedName As String = String.Empty
    Private _Id As Guid
    Private _Checked As Boolean

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
