''' <summary>
''' Holds the details gathered for one directory account, and the data carried by update events
''' about those accounts. Account is a plain property bag whose fields callers set one by one, and
''' only IsDisabled, LastLogonDC, PingResult and Description start with explicit values. Accounts
''' order themselves by AccountName, so lists of them can be sorted directly.
''' AccountLastLogonEventArgs is read-only once built. Its two constructors fix a summary, details,
''' a warning flag and a time, and the second also attaches a dictionary of Account objects keyed by
''' string.
''' </summary>
Public Class Account
    Implements IComparable(Of Account)
    Private _IsDisabled As Boolean = False
    Private _LastLogonDC As String = String.Empty
    Private _HiddenFromGal As Boolean
    Private _PingResult As Boolean = False
    ''' <summary>
    ''' OperatingSystem, Container, AccountName, FirstName and Surname start as Nothing, unlike
    ''' LastLogonDC and Description, which start as empty strings, so readers of these five must
    ''' allow for Nothing.
    ''' </summary>
    Private _OperatingSystem As String
    Private _Container As String
    Private _AccountName As String
    Private _FirstName As String
    Private _Surname As String
    ''' <summary>
    ''' If never set, LastLogon and CreatedOn keep Date's default value, Date.MinValue, so a caller
    ''' cannot tell an unknown date from a genuine one equal to it.
    ''' </summary>
    Private _LastLogon As Date
    Private _CreatedOn As Date
    Private _Description As String = String.Empty

    Public Property IsDisabled() As Boolean
        Get
            Return Me._IsDisabled
        End Get
        Set(value As Boolean)
            Me._IsDisabled = value
        End Set
    End Property
    Public Property LastLogonDC() As String
        Get
            Return Me._LastLogonDC
        End Get
        Set(value As String)
            Me._LastLogonDC = value
        End Set
    End Property
    Public Property HiddenFromGal() As Boolean
        Get
            Return Me._HiddenFromGal
        End Get
        Set(value As Boolean)
            Me._HiddenFromGal = value
        End Set
    End Property
    Public Property PingResult() As Boolean
        Get
            Return Me._PingResult
        End Get
        Set(value As Boolean)
            Me._PingResult = value
        End Set
    End Property
    Public Property OperatingSystem() As String
        Get
            Return Me._OperatingSystem
        End Get
        Set(value As String)
            Me._OperatingSystem = value
        End Set
    End Property
    Public Property Container() As String
        Get
            Return Me._Container
        End Get
        Set(value As String)
            Me._Container = value
        End Set
    End Property
    Public Property AccountName() As String
        Get
            Return Me._AccountName
        End Get
        Set(value As String)
            Me._AccountName = value
        End Set
    End Property
    Public Property FirstName() As String
        Get
            Return Me._FirstName
        End Get
        Set(value As String)
            Me._FirstName = value
        End Set
    End Property
    Public Property Surname() As String
        Get
            Return Me._Surname
        End Get
        Set(value As String)
            Me._Surname = value
        End Set
    End Property
    Public Property LastLogon() As Date
        Get
            Return Me._LastLogon
        End Get
        Set(value As Date)
            Me._LastLogon = value
        End Set
    End Property
    Public Property CreatedOn() As Date
        Get
            Return Me._CreatedOn
        End Get
        Set(value As Date)
            Me._CreatedOn = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(value As String)
            Me._Description = value
        End Set
    End Property

    ''' <summary>
    ''' Compare this Account object using AccountName
    ''' </summary>

    Public Function CompareTo(other As Account) As Integer Implements System.IComparable(Of Account).CompareTo
        ' String.Compare here is case-sensitive and culture-aware. A Nothing AccountName sorts
        ' before any text, two Nothing names compare equal, and a Nothing other throws when its
        ' AccountName is read. Example: "adams" against "baker" returns a negative number, so
        ' List.Sort puts adams first.
        Return String.Compare(Me.AccountName, other.AccountName)
    End Function

End Class

Public Class AccountLastLogonEventArgs
    Inherits EventArgs

    Private _UpdateDetails As String
    Private _UpdateSummary As String
    Private _TimeLogged As Date
    ''' <summary>
    ''' Keeps the caller's dictionary reference itself, so the sender and every handler see the same
    ''' dictionary and any later changes made to it.
    ''' </summary>
    Private _SearchResultsList As Generic.Dictionary(Of String, Account)
    ''' <summary>
    ''' Like every field here, this is set only through the constructors, since all the properties
    ''' are read-only.
    ''' </summary>
    Private _IsWarning As Boolean = False

    Public ReadOnly Property UpdateDetails() As String
        Get
            Return _UpdateDetails
        End Get
    End Property

    Public ReadOnly Property UpdateSummary() As String
        Get
            Return _UpdateSummary
        End Get
    End Property

    Public ReadOnly Property TimeLogged() As Date
        Get
            Return _TimeLogged
        End Get
    End Property

    Public ReadOnly Property SearchResultsList() As Generic.Dictionary(Of String, Account)
        Get
            Return _SearchResultsList
        End Get
    End Property

    Public ReadOnly Property IsWarning As Boolean
        Get
            Return _IsWarning
        End Get
    End Property

    ''' <summary>
    ''' Used when there are no account results: SearchResultsList stays Nothing, so handlers must
    ''' check it before use.
    ''' </summary>
    Public Sub New(Summary As String, Details As String, Warning As Boolean, LogTime As Date)
        Me._UpdateSummary = Summary
        Me._UpdateDetails = Details
        Me._IsWarning = Warning
        Me._TimeLogged = LogTime
    End Sub

    ''' <summary>
    ''' Same as the first constructor, but also attaches the account results; Users is stored as
    ''' given and may itself be Nothing.
    ''' </summary>
    Public Sub New(Summary As String, Details As String, Warning As Boolean, LogTime As Date, Users As Generic.Dictionary(Of String, Account))
        Me._UpdateDetails = Details
        Me._UpdateSummary = Summary
        Me._IsWarning = Warning
        Me._TimeLogged = LogTime
        Me._SearchResultsList = Users
    End Sub

End Class
