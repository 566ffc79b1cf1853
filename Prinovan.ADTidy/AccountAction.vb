Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

''' <summary>
''' Base class for the various types of action (disabling, deleting etc) that can be performed against accounts
''' </summary>
Public MustInherit Class AccountAction
''' <summary>
''' Values start at 1, so an unset AccountActionType (0) matches no member and GetFriendlyName
''' returns "Unrecognised action type".
''' </summary>
Enum AccountActionType
    Enable = 1
    Disable = 2
    Move = 3
    Delete = 4
    AddToGroup = 5
    RemoveFromGroup = 6
    RemoveFromAllGroups = 7
    SetDescription = 8
    ExportCsv = 9
    Expire = 10
    HideFromAddressBook = 11
    DeleteHomeDrive = 12
End Enum

''' <summary>
''' Maps each action type to the text shown to the user. Any value outside the enum falls through to
''' the fallback text rather than throwing.
''' </summary>
Public Shared Function GetFriendlyName(ByVal ActionType As AccountActionType) As String
    If ActionType = AccountActionType.AddToGroup Then Return "Add to group"
    If ActionType = AccountActionType.Delete Then Return "Delete"
    If ActionType = AccountActionType.Disable Then Return "Disable"
    If ActionType = AccountActionType.Enable Then Return "Enable"
    If ActionType = AccountActionType.Move Then Return "Move to another container"
    If ActionType = AccountActionType.RemoveFromAllGroups Then Return "Remove from all groups"
    If ActionType = AccountActionType.RemoveFromGroup Then Return "Remove from group"
    If ActionType = AccountActionType.SetDescription Then Return "Set description"
    If ActionType = AccountActionType.ExportCsv Then Return "Export to CSV file"
    If ActionType = AccountActionType.Expire Then Return "Set expiry date"
    If ActionType = AccountActionType.HideFromAddressBook Then Return "Hide from Exchange address lists"
    If ActionType = AccountActionType.DeleteHomeDrive Then Return "Delete home drive"

    Return "Unrecognised action type"
End Function

''' <summary>
''' Raised when an account is successfully modified (or when an error is encountered whilst attempting to modify an account)
''' </summary>
Public Event ProgressUpdated(ByVal Sender As Object, ByVal e As AccountActionEventArgs)
''' <summary>
''' Raised once per account processed, and once for any failure that ends the whole run.
''' </summary>
Protected Sub OnProgressUpdated(ByVal Sender As Object, ByVal e As AccountActionEventArgs)
    RaiseEvent ProgressUpdated(Sender, e)
End Sub

''' <summary>
''' Raised when the action has been completed, also informs client code if the action was cancelled before completion
''' </summary>
Public Event Completed(ByVal Sender As Object, ByVal Cancelled As Boolean, ByVal NumberOfAccountsModified As Integer)
''' <summary>
''' Subclasses raise this exactly once per PerformAction. Cancelled is True only when the run
''' stopped at a cancellation check.
''' </summary>
Protected Sub OnCompleted(ByVal Sender As Object, ByVal Cancelled As Boolean, ByVal NumberOfAccountsModified As Integer)
    RaiseEvent Completed(Sender, Cancelled, NumberOfAccountsModified)
End Sub

''' <summary>
''' Used by the client to tell this object it should stop performing its task as soon as possible (at the next available opportunity)
''' </summary>
Public Sub Cancel()
    ' Only sets a flag. Subclasses test it before each account, so the account being processed
    ' when this is called still completes.
    _Cancelled = True
End Sub
Private _Cancelled As Boolean = False
''' <summary>
''' Inheriting classes should check the value of this before modifying any account details and terminate the process if necessary
''' </summary>
Public ReadOnly Property Cancelled() As Boolean
    Get
        Return _Cancelled
    End Get
End Property

''' <summary>
''' The type of action this class represents
''' </summary>
Public MustOverride ReadOnly Property Type() As AccountActionType

''' <summary>
''' The accounts which are the targets of this action
''' </summary>
Private _TargetAccounts As New Dictionary(Of String, String)
''' <summary>
''' Actions iterate only the keys, as sAMAccountNames. Dictionary keys are unique, so no account is
''' processed twice in one run.
''' </summary>
Public Property TargetAccounts() As Dictionary(Of String, String)
    Get
        Return _TargetAccounts
    End Get
    Set(ByVal value As Dictionary(Of String, String))
        _TargetAccounts = value
    End Set
End Property

''' <summary>
''' When an action needs a DirectoryEntry objects as part of its input (ie move accounts to a specific OU or add users to a specific group)
''' </summary>
Private _ParameterDirectoryEntry As DirectoryEntry
Public Property ParameterDirectoryEntry() As DirectoryEntry
    Get
        Return _ParameterDirectoryEntry
    End Get
    Set(ByVal value As DirectoryEntry)
        _ParameterDirectoryEntry = value
    End Set
End Property

''' <summary>
''' When an action requires a date as part of its input (ie set expiry date)
''' </summary>
Private _ParameterDate As Date
Public Property ParameterDate() As Date
    Get
        Return _ParameterDate
    End Get
    Set(ByVal value As Date)
        _ParameterDate = value
    End Set
End Property

''' <summary>
''' When an action requires a string as part of its input
''' </summary>
Private _ParameterString As String = String.Empty
Public Property ParameterString() As String
    Get
        Return _ParameterString
    End Get
    Set(ByVal value As String)
        _ParameterString = value
    End Set
End Property

''' <summary>
''' When an action requires a boolean as part of its input
''' </summary>
Private _ParameterBoolean As Boolean = False
Public Property ParameterBoolean() As Boolean
    Get
        Return _ParameterBoolean
    End Get
    Set(ByVal value As Boolean)
        _ParameterBoolean = value
    End Set
End Property

''' <summary>
''' Represents the AD domain over which this object will act
''' </summary>
Private _DomainContext As DirectoryContext
Public Property DomainContext() As DirectoryContext
    Get
        Return _DomainContext
    End Get
    Set(ByVal value As DirectoryContext)
        _DomainContext = value
    End Set
End Property

''' <summary>
''' The number of accounts that were successfully modified by this action
''' </summary>
Private _AccountsModified As Integer = 0
''' <summary>
''' Reset to 0 at the start of each PerformAction, so the count passed to Completed covers that run
''' only.
''' </summary>
Protected Property AccountsModified() As Integer
    Get
        Return _AccountsModified
    End Get
    Set(ByVal value As Integer)
        _AccountsModified = value
    End Set
End Property

''' <summary>
''' Perform the actual modification task
''' </summary>
Public MustOverride Sub PerformAction()

''' <summary>
''' Escapes the characters that have a special meaning in an LDAP search filter
''' </summary>
Protected Shared Function EscapeLdapFilterValue(ByVal Value As String) As String
    If String.IsNullOrEmpty(Value) Then Return Value
    ' Backslash must be replaced first, otherwise the backslashes added by the later replacements
    ' would be escaped again. Example: "a*(b" becomes "a\2a\28b". Null and empty values are
    ' returned unchanged.
    Return Value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
End Function

Private _Description As String = String.Empty
Public Property Description() As String
    Get
        Return _Description
    End Get
    Set(ByVal value As String)
        _Description = value
    End Set
End Property

''' <summary>
''' A non-empty Description takes precedence. With none set, a Delete action shows "Delete".
''' </summary>
Public Overrides Function ToString() As String
    If String.IsNullOrEmpty(Description) = True Then
        Return GetFriendlyName(Type)
    Else
        Return Description
    End If
End Function
End Class
