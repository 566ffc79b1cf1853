Imports System.ComponentModel
Imports System.Xml.Serialization
''' <summary>
''' A record of the result of an action being carried out - this will be placed into a collection and reported back to the user.
''' </summary>
Public Class ActionResultItem
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' The type of object on which the action was performed
    ''' </summary>
    Public Property AccountType() As ActiveDirectory.DomainInfo.AdObjectType


    ''' <summary>
    ''' The CN of the account on which the action was performed
    ''' </summary>
    Public Property Account() As String

    ''' <summary>
    ''' The distinguished name (i.e. path) of the account on which the action was performed
    ''' </summary>
    Public Property DistinguishedName() As String

    ''' <summary>
    ''' The unique ID of the item
    ''' </summary>
    <XmlIgnore()> _
    Public Property Id() As Guid

    ''' <summary>
    ''' The status of the action outcome
    ''' </summary>
    Public Property Status() As ActionStatus
        Get
            Return _Status
        End Get
        Set(ByVal Value As ActionStatus)
            _Status = Value
            ' The event is raised on every set, even when the value is unchanged, so bound views
            ' always refresh.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Status"))
        End Set
    End Property
    ''' <summary>
    ''' A new result starts as Pending until the action runs.
    ''' </summary>
    Private _Status As ActionStatus = ActionStatus.Pending

    ''' <summary>
    ''' Extra information about the action outcome - i.e. if there was an error this will contain the error message
    ''' </summary>
    Public Property Details() As String
        Get
            Return _Details
        End Get
        Set(ByVal Value As String)
            _Details = Value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Details"))
        End Set
    End Property
    ''' <summary>
    ''' Starts empty rather than Nothing, so a result with no details still shows as blank text.
    ''' </summary>
    Private _Details As String = String.Empty


    ''' <summary>
    ''' Informational marks a result that reports something rather than recording an action's
    ''' success or failure.
    ''' </summary>
    Public Enum ActionStatus
        Pending
        Running
        ErrorsEncountered
        CompletedSuccessfully
        Cancelled
        Informational
    End Enum

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class
