' Represents one operation to run against a directory account, such as disabling it, moving it,
' changing its groups or running a script, together with an optional parameter and an Index used
' for ordering. Callers get one action per offered type from GetAvailableActions, set
' ActionParameter when RequiresParameter is true, and sort actions by Index through CompareTo.
' PerformAction applies the action to the account's DirectoryEntry, binding extra LDAP entries on
' the given domain controller for group and move operations. For types where CanBeReversed is
' true, GetOriginalValue reads the state the action will overwrite, so it has to run before
' PerformAction. Only Type, Index, PromptForValue and ActionParameter are written by XML
' serialization; the other properties are computed from Type or ignored.
Imports System.Xml.Serialization
Imports System.DirectoryServices
Imports Prinovan.ActiveDirectory.AdAttribute
Imports Prinovan.ActiveDirectory
Imports System.Text
Imports System.ComponentModel


''' <summary>
''' Represents an action to be performed on an account 
''' </summary>
<XmlInclude(GetType(List(Of String)))> _
Public Class AccountAction
    Implements IComparable(Of AccountAction)
    Implements INotifyPropertyChanged

#Region "Private Variables"
    ''' <summary>
    ''' The initialiser gives every new, copied or XML-deserialized action a fresh Guid, because the
    ''' Guid property is excluded from serialization and is never restored from XML.
    ''' </summary>
    Private _Guid As Guid = Guid.NewGuid
    Private _Type As ActionType
    ''' <summary>
    ''' New actions start with this set to True, and Copy carries it across.
    ''' </summary>
    Private _PromptForValue As Boolean = True
    ''' <summary>
    ''' CompareTo orders actions by this value. Every new action starts at 0, so unsorted new
    ''' actions all compare as equal until their Index values are assigned.
    ''' </summary>
    Private _Index As Integer = 0
    ''' <summary>
    ''' Holds a String for most parameterised types, a List(Of String) of path and arguments for
    ''' ExternalScript, and a Long tick count for SetExpiryDate. The XmlInclude on the class lets
    ''' XmlSerializer write the List(Of String) case through this Object-typed member.
    ''' </summary>
    Private _ActionParameter As Object
#End Region

    ''' <summary>
    ''' Type is serialized by member name. GetActionDisplayName, RequiresParameter, CanBeReversed,
    ''' PerformAction and GetOriginalValue each switch on this enum, so a new member falls into
    ''' their Case Else branches unless it is added to each of them.
    ''' </summary>
    Public Enum ActionType
        Unknown
        Disable
        Move
        Delete
        SetRandomPassword
        SetDescription
        SetExpiryDate
        ExternalScript
        ExportToFile
        AddToGroup
        RemoveFromGroup
        RemoveFromAllGroups
        DeleteHomeDrive
        ClearLdapAttribute
        SetPasswordNeverExpire
        Enable
        HideFromGal
    End Enum

#Region "Constructors"
    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor. It leaves Type at Unknown, the enum's
    ''' first (zero) member.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal NewActionType As ActionType)
        Me.Type = NewActionType
    End Sub
#End Region

#Region "Properties"

    <XmlIgnore()> _
    Public Property [Guid]() As [Guid]
        Get
            Return _Guid
        End Get
        Set(ByVal value As [Guid])
            _Guid = value
        End Set
    End Property

    ''' <summary>
    ''' Maps a type to the text shown to users; DisplayText and the error raised by GetOriginalValue
    ''' both use it. Unknown, and any value without a case, yields "Unknown".
    ''' </summary>
    Public Shared Function GetActionDisplayName(ByVal ActionTypeToConvert As ActionType) As String
        Select Case ActionTypeToConvert
            Case ActionType.AddToGroup : Return "Add To Group"
            Case ActionType.ClearLdapAttribute : Return "Clear LDAP Attribute"
            Case ActionType.Delete : Return "Delete"
            Case ActionType.DeleteHomeDrive : Return "Delete Home Drive"
            Case ActionType.Disable : Return "Disable"
            Case ActionType.ExternalScript : Return "Run External Script"
            Case ActionType.Move : Return "Move"
            Case ActionType.RemoveFromAllGroups : Return "Remove From All Groups"
            Case ActionType.RemoveFromGroup : Return "Remove From Group"
            Case ActionType.SetDescription : Return "Set Description"
            Case ActionType.SetExpiryDate : Return "Set Expiry Date"
            Case ActionType.SetPasswordNeverExpire : Return "Set Password To Never Expire"
            Case ActionType.SetRandomPassword : Return "Set Random Password"
            Case ActionType.Enable : Return "Enable"
            Case ActionType.HideFromGal : Return "Hide From Exchange Address List"
            Case ActionType.ExportToFile : Return "Export To File"
            Case Else : Return "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' The new action gets the same Type, Index, PromptForValue and parameter but its own Guid from
    ''' the field initialiser. ActionParameter is assigned by reference, so a List(Of String)
    ''' parameter is shared between the original and the copy.
    ''' </summary>
    Public Function Copy() As AccountAction
        Dim Output As New AccountAction
        Output.Type = Me.Type
        Output.Index = Me.Index
        Output.PromptForValue = Me.PromptForValue
        Output.ActionParameter = Me.ActionParameter
        Return Output
    End Function

    ''' <summary>
    ''' RequiresParameter, UserOnly, CanBeReversed and DisplayText are computed from this value on
    ''' every read, so changing Type changes all of them at once.
    ''' </summary>
    Public Property Type() As ActionType
        Get
            Return _Type
        End Get
        Set(ByVal value As ActionType)
            _Type = value
        End Set
    End Property

    ''' <summary>
    ''' True for eight types. Of these, PerformAction reads the parameter as a non-blank String for
    ''' AddToGroup, ClearLdapAttribute, Move, RemoveFromGroup and SetDescription, as a List(Of
    ''' String) for ExternalScript, and as a Long for SetExpiryDate.
    ''' </summary>
    <XmlIgnore()> _
    Public ReadOnly Property RequiresParameter() As Boolean
        Get
            Select Case Me.Type
                Case ActionType.AddToGroup : Return True
                Case ActionType.ClearLdapAttribute : Return True
                Case ActionType.ExternalScript : Return True
                Case ActionType.Move : Return True
                Case ActionType.RemoveFromGroup : Return True
                Case ActionType.SetDescription : Return True
                Case ActionType.SetExpiryDate : Return True
                Case ActionType.ExportToFile : Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Flag indicating whether this action can only be performed on user accounts
    ''' </summary>
    <XmlIgnore()> _
    Public ReadOnly Property UserOnly() As Boolean
        Get
            ' Five types count as user-only: home-drive deletion, address-list hiding, expiry
            ' date, password never expiring and random password. Every other type returns False.
            If Me.Type = ActionType.DeleteHomeDrive Then Return True
            If Me.Type = ActionType.HideFromGal Then Return True
            If Me.Type = ActionType.SetExpiryDate Then Return True
            If Me.Type = ActionType.SetPasswordNeverExpire Then Return True
            If Me.Type = ActionType.SetRandomPassword Then Return True
            Return False
        End Get
    End Property

    Public Property PromptForValue() As Boolean
        Get
            Return _PromptForValue
        End Get
        Set(ByVal value As Boolean)
            _PromptForValue = value
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML and recomputed on each read, so the text always follows the current Type.
    ''' </summary>
    <XmlIgnore()> _
    Public ReadOnly Property DisplayText() As String
        Get
            Return GetActionDisplayName(Me.Type)
        End Get
    End Property

    ''' <summary>
    ''' Index is the only property that raises PropertyChanged. Listeners therefore hear about
    ''' reordering but not about changes to Type or ActionParameter, and the event fires even when
    ''' the new value equals the old one.
    ''' </summary>
    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal Value As Integer)
            _Index = Value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Index"))
        End Set
    End Property


    Public Property ActionParameter() As Object
        Get
            Return _ActionParameter
        End Get
        Set(ByVal value As Object)
            _ActionParameter = value
        End Set
    End Property

    ''' <summary>
    ''' True for exactly the ten types that GetOriginalValue handles. For any other type
    ''' GetOriginalValue throws NotImplementedException, so check this property first.
    ''' </summary>
    <XmlIgnore()> _
    Public ReadOnly Property CanBeReversed() As Boolean
        Get
            Select Case Me.Type
                Case ActionType.AddToGroup : Return True
                Case ActionType.Disable : Return True
                Case ActionType.Move : Return True
                Case ActionType.RemoveFromAllGroups : Return True
                Case ActionType.RemoveFromGroup : Return True
                Case ActionType.SetDescription : Return True
                Case ActionType.SetExpiryDate : Return True
                Case ActionType.SetPasswordNeverExpire : Return True
                Case ActionType.Enable : Return True
                Case ActionType.HideFromGal : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Orders by Index alone. For example, Index 2 against 5 returns -1 and 5 against 2 returns 1,
    ''' while Guid and Type are ignored. Two actions with the same Index compare equal, and other
    ''' must not be Nothing because its Index is read directly.
    ''' </summary>
    Public Function CompareTo(ByVal other As AccountAction) As Integer Implements System.IComparable(Of AccountAction).CompareTo
        If Me.Index = other.Index Then Return 0
        If Me.Index > other.Index Then Return 1
        Return -1
    End Function


    ''' <summary>
    ''' Executes the action on the specified Report Result
    ''' </summary>
    ''' <param name="AccountDirectoryEntry">The directory entry of the account to be actioned</param>
    ''' <param name="ResultItem">The result item to be actioned</param>
    ''' <param name="DomainController">The currently logged on domain controller</param>
    ''' <param name="Username">The username to bind with</param>
    ''' <param name="Password">The password to bind with</param>
    Public Sub PerformAction(ByVal AccountDirectoryEntry As DirectoryEntry, ByVal ResultItem As ReportResultItem, ByVal DomainController As String, ByVal Username As String, ByVal Password As String)
        ' The DN is checked up front because the group, script and description branches below
        ' build strings from ResultItem.DistinguishedName. AccountDirectoryEntry must already be
        ' non-null here, since its Path is used in the error message.
        If String.IsNullOrEmpty(ResultItem.DistinguishedName) Then
            Throw New ArgumentException("No distinguished name found on account " + AccountDirectoryEntry.Path)
        End If
        Log.WriteDebugEntry("Performing action " & Me.Type.ToString & " on account " & ResultItem.DistinguishedName)
        Select Case Me.Type
            Case ActionType.AddToGroup
                Dim GroupName As String = GetStringParameter()
                ' The group is bound on the given domain controller at port 389. Each "/" in its
                ' DN is escaped as "\/" because ADsPath treats an unescaped slash as a separator,
                ' so "CN=A/B,OU=G" becomes "CN=A\/B,OU=G".
                Using GroupDirectoryEntry As New DirectoryEntry("LDAP://" & DomainController & ":389/" & GroupName.Replace("/", "\/"))
                    ' Explicit credentials are applied only when a username is supplied; otherwise
                    ' the entry binds as the running process identity. Secure authentication is
                    ' requested either way.
                    If Not String.IsNullOrEmpty(Username) Then
                        GroupDirectoryEntry.Username = Username
                        GroupDirectoryEntry.Password = Password
                    End If
                    GroupDirectoryEntry.AuthenticationType = AuthenticationTypes.Secure
                    Try
                        GroupDirectoryEntry.Invoke("Add", New Object() {"LDAP://" & ResultItem.DistinguishedName})
                    Catch ex As Exception
                        ' Invoke wraps directory failures in an outer exception. Rethrowing the
                        ' inner one gives callers the underlying directory error and its message.
                        If ex.InnerException IsNot Nothing Then Throw ex.InnerException
                        Throw
                    End Try
                End Using

            Case ActionType.ClearLdapAttribute
                Dim AttribName As String = GetStringParameter()
                ' An attribute that is absent on the entry is only logged, so clearing an unset
                ' attribute ends without a write or an error.
                If AccountDirectoryEntry.Properties.Contains(AttribName) Then
                    ' Assigning Nothing drops every value of the attribute; CommitChanges then
                    ' sends the removal to the directory.
                    AccountDirectoryEntry.Properties(AttribName).Value = Nothing
                    AccountDirectoryEntry.CommitChanges()
                Else
                    Log.WriteDebugEntry("No value for LDAP attribute " & AttribName & " could be found on object " & ResultItem.DistinguishedName)
                End If

            Case ActionType.Delete
                ' First the account is removed through its parent's Children collection, and the
                ' parent entry is disposed afterwards.
                Try
                    'Attempt to delete the account by calling the parent directory entry's Children.Remove method
                    Using DirectoryParent As DirectoryEntry = AccountDirectoryEntry.Parent
                        DirectoryParent.Children.Remove(AccountDirectoryEntry)
                    End Using
                Catch ex As Exception
                    'Some error occurred, attempt to use the DeleteTree method to delete the object
                    Log.WriteDebugEntry("Failed to remove account from its parent directory entry. Attempting DeleteTree operation. Original error was: " + ex.Message)
                    ' Any failure from the first attempt falls through to DeleteTree, which
                    ' removes the object together with any child objects. An exception from
                    ' DeleteTree propagates to the caller.
                    AccountDirectoryEntry.DeleteTree()
                End Try

            Case ActionType.DeleteHomeDrive
                ' The path already gathered in the report result is preferred. The homeDirectory
                ' attribute on the entry is read only when the report lacks it.
                Dim HomeDrivePath As Object = Nothing
                'Get homedrive path
                If ResultItem.Properties.ContainsKey(AdAttribute.AttributeType.HomeDir_Path.ToString) Then
                    HomeDrivePath = ResultItem.Properties(AdAttribute.AttributeType.HomeDir_Path.ToString)
                ElseIf AccountDirectoryEntry.Properties.Contains("homeDirectory") Then
                    HomeDrivePath = AccountDirectoryEntry.Properties("homeDirectory").Value
                End If

                ' A missing attribute and an empty value both count as having no home drive; the
                ' action then ends after logging, without an error.
                If HomeDrivePath Is Nothing OrElse String.IsNullOrEmpty(HomeDrivePath) Then
                    'No home drive defined, therefore no action to perform
                    Log.WriteDebugEntry("No home directory specified on account " & ResultItem.DistinguishedName)
                Else
                    Dim HomeDrive As String = CType(HomeDrivePath, String)
                    ' Only paths beginning with "\\", such as "\\server\share\folder", are
                    ' deleted. A drive-letter or local path raises an error naming the account's
                    ' CN.
                    If Not HomeDrive.StartsWith("\\") Then
                        'Only delete connected home drives (i.e. ones defined as a UNC path)
                        Throw New ApplicationException("The home drive specified on account " & Paths.GetCnFromDistinguishedName(ResultItem.DistinguishedName) & " is not a UNC path so cannot be deleted by AD Tidy")
                    Else
                        'Delete the network folder
                        Dim HomeDriveDirectory As New System.IO.DirectoryInfo(HomeDrive)
                        'First reset the attributes on the directory and deeper
                        Try
                            ' Attributes on the folder and on every file and subfolder below it
                            ' are reset to Normal, so read-only items do not block the recursive
                            ' delete. Failures in this step are only logged.
                            HomeDriveDirectory.Attributes = IO.FileAttributes.Normal
                            For Each file In HomeDriveDirectory.GetFileSystemInfos("*", System.IO.SearchOption.AllDirectories)
                                file.Attributes = IO.FileAttributes.Normal
                            Next
                        Catch ex As Exception
                            'Couldn't reset file attributes. Perhaps the folder does not exist or we don't have permission to manipulate
                            'file attributes... we'll let the Delete method deal with it.
                            Log.WriteDebugEntry("Error clearing file/folder attributes: " & ex.Message)
                        End Try

                        ' Deletes the folder and all its contents. A missing folder or a lack of
                        ' access surfaces here as an exception.
                        HomeDriveDirectory.Delete(True)
                    End If
                End If

            Case ActionType.Disable
                ' A userAccountControl value of 0 is treated as an attribute that could not be
                ' read, and it raises an error instead of being changed.
                Dim UserControl As Integer = AccountDirectoryEntry.Properties("userAccountControl").Value
                If Not UserControl = 0 Then
                    ' Bit &H2 is the disable flag, and OR-ing keeps every other flag: 512 (&H200)
                    ' becomes 514 (&H202). An account that already has the bit is left unchanged
                    ' and only logged.
                    If (UserControl And &H2) = 0 Then
                        AccountDirectoryEntry.Properties("userAccountControl").Value = UserControl Or &H2 'Set Account Disable bit, other values stored in this bit field will be retained
                        AccountDirectoryEntry.CommitChanges()
                        Log.WriteDebugEntry("Account disabled successfully")
                    Else
                        Log.WriteDebugEntry("Account " & AccountDirectoryEntry.Path & " is already disabled")
                    End If
                Else
                    Throw New ApplicationException("Could not read value of userAccountControl attribute")
                End If

            Case ActionType.ExternalScript
                'Run an external script, replacing any variables with appropriate values
                If Me.ActionParameter Is Nothing Then Throw New ApplicationException("No script path specified") 'This should never happen
                ' Item 0 of the list is the program or script path. Item 1 is read as the argument
                ' string only when the list has exactly two entries; any other count leaves the
                ' arguments empty.
                Dim ExternalScript As List(Of String) = CType(Me.ActionParameter, List(Of String))
                If ExternalScript.Count = 0 Then Throw New ApplicationException("Invalid script path and arguments specified") 'This should never happen either
                Dim ExternalScriptPath As String = ExternalScript.Item(0)
                Dim ExternalScriptArguments As String = ""
                If ExternalScript.Count = 2 Then ExternalScriptArguments = ExternalScript.Item(1)

                ' Placeholders are matched case-sensitively and are replaced only in the
                ' arguments, never in the path. For example, "-u %USERNAME%" becomes "-u user1".
                If ExternalScriptArguments.Contains("%USERNAME%") Then
                    'Resolve %USERNAME%
                    Dim AccountName As Object = Nothing
                    ' The account name comes from the report result first and from sAMAccountName
                    ' on the entry second. A missing or empty name stops the action before the
                    ' script starts.
                    If ResultItem.Properties.ContainsKey(AdAttribute.AttributeType.UserName.ToString) Then
                        AccountName = ResultItem.Properties(AdAttribute.AttributeType.UserName.ToString)
                    Else
                        ' Errors while reading sAMAccountName are rewrapped with the account DN.
                        ' An absent attribute leaves the name as Nothing, which the check below
                        ' rejects.
                        Try
                            If AccountDirectoryEntry.Properties.Contains("sAMAccountName") Then AccountName = AccountDirectoryEntry.Properties("sAMAccountName").Value
                        Catch ex As Exception
                            Throw New ApplicationException("Error resolving %USERNAME% variable for account " & ResultItem.DistinguishedName & " : " & ex.Message)
                        End Try
                    End If

                    If AccountName IsNot Nothing AndAlso Not String.IsNullOrEmpty(AccountName) Then
                        ExternalScriptArguments = ExternalScriptArguments.Replace("%USERNAME%", AccountName)
                        Log.WriteDebugEntry("Resolved %USERNAME% variable to " & AccountName)
                    Else
                        Throw New ApplicationException("Failed to resolve %USERNAME% variable for account " & ResultItem.DistinguishedName)
                    End If
                End If

                If ExternalScriptArguments.Contains("%PATH%") Then
                    'Resolve %PATH% - the distinguished name of the account
                    If ResultItem.DistinguishedName IsNot Nothing AndAlso Not String.IsNullOrEmpty(ResultItem.DistinguishedName) Then
                        ' %PATH% expands to the account's full DN, for example
                        ' "CN=User1,OU=Staff,DC=example,DC=com".
                        ExternalScriptArguments = ExternalScriptArguments.Replace("%PATH%", ResultItem.DistinguishedName)
                        Log.WriteDebugEntry("Resolved %PATH% variable to " & ResultItem.DistinguishedName)
                    Else
                        Throw New ApplicationException("Failed to resolve %PATH% variable for account as no distinguished name could be found")
                    End If
                End If

                Dim ScriptProcess As System.Diagnostics.Process = Nothing
                If String.IsNullOrEmpty(ExternalScriptArguments) Then
                    Log.WriteDebugEntry("Launching process with no arguments: " & ExternalScriptPath)
                    ScriptProcess = System.Diagnostics.Process.Start(ExternalScriptPath)
                Else
                    Log.WriteDebugEntry("Launching process: " & ExternalScriptPath & " with arguments: " & ExternalScriptArguments)
                    ScriptProcess = System.Diagnostics.Process.Start(ExternalScriptPath, ExternalScriptArguments)
                End If
                ' Waits at most 15000 ms (15 seconds). A script still running after that does not
                ' fail the action; it is only logged, and PerformAction returns.
                ScriptProcess.WaitForExit(15000)
                If ScriptProcess.HasExited = False Then
                    Log.WriteDebugEntry("Script has taken longer than 15 seconds to complete. The script has not been terminated and may continue running in the background until it completes")
                End If
                ' Disposing releases only this handle; a script still running goes on.
                ScriptProcess.Dispose()

            Case ActionType.Move
                ' The destination container is bound with the same slash escaping, credential
                ' handling and Secure authentication as the group actions.
                Dim NewParentFolderPath As String = GetStringParameter()
                'Create the directory entry for the new parent folder
                Using NewParent As New DirectoryEntry("LDAP://" & DomainController & ":389/" & NewParentFolderPath.Replace("/", "\/"))
                    If Not String.IsNullOrEmpty(Username) Then
                        NewParent.Username = Username
                        NewParent.Password = Password
                    End If
                    NewParent.AuthenticationType = AuthenticationTypes.Secure
                    ' MoveTo keeps the object's name and changes only its parent container.
                    AccountDirectoryEntry.MoveTo(NewParent)
                End Using

            Case ActionType.RemoveFromAllGroups
                Dim ErrorGroups As String = String.Empty
                Dim ErrorDescription As String = String.Empty
                ' Direct memberships are read from the account entry, and each group is processed
                ' in turn. A failure on one group does not stop the loop.
                For Each GroupName As String In Prinovan.ActiveDirectory.DomainSearcher.GetLocalDomainDirectGroupMembership(AccountDirectoryEntry)
                    'Remove the group
                    Try
                        ' Each group gets its own bound entry, which is disposed at the end of its
                        ' iteration even when Remove fails.
                        Using GroupDirectoryEntry As New DirectoryEntry("LDAP://" & DomainController & ":389/" & GroupName.Replace("/", "\/"))
                            If Not String.IsNullOrEmpty(Username) Then
                                GroupDirectoryEntry.Username = Username
                                GroupDirectoryEntry.Password = Password
                            End If
                            GroupDirectoryEntry.AuthenticationType = AuthenticationTypes.Secure
                            Try
                                GroupDirectoryEntry.Invoke("Remove", New Object() {"LDAP://" & ResultItem.DistinguishedName})
                            Catch ex As Exception
                                If ex.InnerException IsNot Nothing Then Throw ex.InnerException
                                Throw
                            End Try
                        End Using
                    Catch ex As Exception
                        ' The CNs of failed groups build up as a comma-separated list, such as
                        ' "Sales, Finance", while only the most recent error message is kept.
                        If ErrorGroups <> String.Empty Then ErrorGroups += ", "
                        ErrorGroups += Paths.GetCnFromDistinguishedName(GroupName)
                        If ex.InnerException Is Nothing Then
                            ErrorDescription = ex.Message
                        Else
                            ErrorDescription = ex.InnerException.Message
                        End If
                    End Try
                Next
                ' A single exception after the loop reports every failed group. Groups removed
                ' successfully before or after a failure stay removed.
                If Not String.IsNullOrEmpty(ErrorGroups) Then Throw New ApplicationException("Errors were encountered whilst attempting to remove user from the following groups: " & ErrorGroups & " - the last error reported was: " & ErrorDescription)

            Case ActionType.RemoveFromGroup
                ' Uses the same binding and "Remove" call as RemoveFromAllGroups, but for the one
                ' group named by the parameter. The outer Catch unwraps an inner exception again
                ' before passing the error on.
                Dim GroupName As String = GetStringParameter()
                'Remove the group
                Try
                    Using GroupDirectoryEntry As New DirectoryEntry("LDAP://" & DomainController & ":389/" & GroupName.Replace("/", "\/"))
                        If Not String.IsNullOrEmpty(Username) Then
                            GroupDirectoryEntry.Username = Username
                            GroupDirectoryEntry.Password = Password
                        End If
                        GroupDirectoryEntry.AuthenticationType = AuthenticationTypes.Secure
                        Try
                            GroupDirectoryEntry.Invoke("Remove", New Object() {"LDAP://" & ResultItem.DistinguishedName})
                        Catch ex As Exception
                            If ex.InnerException IsNot Nothing Then Throw ex.InnerException
                            Throw
                        End Try
                    End Using
                Catch ex As Exception
                    If ex.InnerException IsNot Nothing Then Throw ex.InnerException
                    Throw
                End Try

            Case ActionType.SetDescription
                ' Placeholders are expanded in a fixed order: %USERNAME%, %ADMIN%, %DESCRIPTION%,
                ' %LASTLOGON%, then %TODAY%. Text inserted by an earlier step is scanned by the
                ' later ones, and all matching is case-sensitive.
                Dim NewDescriptionText As String = GetStringParameter()
                Log.WriteDebugEntry("Expanding variables in description text: " & NewDescriptionText)

                'Expand any variables in the description text
                If NewDescriptionText.Contains("%USERNAME%") Then
                    'Resolve %USERNAME%
                    Dim AccountName As Object = Nothing
                    ' Resolves the account name the same way as the ExternalScript branch: the
                    ' report result first, then sAMAccountName, with an error if neither gives a
                    ' name.
                    If ResultItem.Properties.ContainsKey(AdAttribute.AttributeType.UserName.ToString) Then
                        AccountName = ResultItem.Properties(AdAttribute.AttributeType.UserName.ToString)
                    Else
                        Try
                            If AccountDirectoryEntry.Properties.Contains("sAMAccountName") Then AccountName = AccountDirectoryEntry.Properties("sAMAccountName").Value
                        Catch ex As Exception
                            Throw New ApplicationException("Error resolving %USERNAME% variable for account " & ResultItem.DistinguishedName & " : " & ex.Message)
                        End Try
                    End If

                    If AccountName IsNot Nothing AndAlso Not String.IsNullOrEmpty(AccountName) Then
                        NewDescriptionText = NewDescriptionText.Replace("%USERNAME%", AccountName)
                        Log.WriteDebugEntry("Resolved %USERNAME% variable to " & AccountName)
                    Else
                        Throw New ApplicationException("Failed to resolve %USERNAME% variable for account " & ResultItem.DistinguishedName)
                    End If
                End If
                If NewDescriptionText.Contains("%ADMIN%") Then
                    'Resolve %ADMIN%
                    Dim AdminAccount As String = String.Empty
                    If Not String.IsNullOrEmpty(Environment.UserDomainName) Then
                        AdminAccount = Environment.UserDomainName & "\" & Environment.UserName
                    Else
                        AdminAccount = Environment.UserName
                    End If
                    NewDescriptionText = NewDescriptionText.Replace("%ADMIN%", AdminAccount)
                    Log.WriteDebugEntry("Resolved %ADMIN% variable to " & AdminAccount)
                End If
                ' This lets the new text keep the old description, as in "Disabled %TODAY% -
                ' %DESCRIPTION%". When the account has no existing description, the placeholder is
                ' simply removed.
                If NewDescriptionText.Contains("%DESCRIPTION%") Then
                    'Get existing Description
                    Dim Description As Object = Nothing
                    If ResultItem.Properties.ContainsKey(AdAttribute.AttributeType.Description.ToString) Then
                        Description = ResultItem.Properties(AdAttribute.AttributeType.Description.ToString)
                    Else
                        Try
                            If AccountDirectoryEntry.Properties.Contains("description") Then Description = AccountDirectoryEntry.Properties("description").Value
                        Catch ex As Exception
                            Throw New ApplicationException("Error resolving %DESCRIPTION% variable for account " & ResultItem.DistinguishedName & " : " & ex.Message)
                        End Try
                    End If

                    If Description IsNot Nothing AndAlso Not String.IsNullOrEmpty(Description) Then
                        NewDescriptionText = NewDescriptionText.Replace("%DESCRIPTION%", Description)
                        Log.WriteDebugEntry("Resolved %DESCRIPTION% variable to " & Description)
                    Else
                        NewDescriptionText = NewDescriptionText.Replace("%DESCRIPTION%", String.Empty)
                        Log.WriteDebugEntry("No existing description found for account " & ResultItem.DistinguishedName)
                    End If
                End If
                ' Any failure while resolving the logon date, including converting the stored
                ' value to Date, is rethrown as one ApplicationException naming the account.
                Try
                    If NewDescriptionText.Contains("%LASTLOGON%") Then
                        'Get last logon date
                        Dim LastLogon As Object = Nothing
                        ' The last logon comes from the report result if present. Otherwise it is
                        ' read from lastLogonTimeStamp, falling back to lastLogon when that
                        ' attribute is absent.
                        If ResultItem.Properties.ContainsKey(AdAttribute.AttributeType.LastLogon.ToString) Then
                            LastLogon = ResultItem.Properties(AdAttribute.AttributeType.LastLogon.ToString)
                        Else
                            If AccountDirectoryEntry.Properties.Contains("lastLogonTimeStamp") Then
                                LastLogon = Prinovan.ActiveDirectory.DomainSearcher.GetDateFromADInterval(AccountDirectoryEntry, "lastLogonTimeStamp")
                            Else
                                LastLogon = Prinovan.ActiveDirectory.DomainSearcher.GetDateFromADInterval(AccountDirectoryEntry, "lastLogon")
                            End If
                        End If

                        ' Nothing and Date.MinValue both mean no recorded logon and produce the
                        ' word "never". Any other date is written in the current culture's default
                        ' date-time format.
                        If LastLogon IsNot Nothing AndAlso Not CType(LastLogon, Date) = Date.MinValue Then
                            NewDescriptionText = NewDescriptionText.Replace("%LASTLOGON%", CType(LastLogon, Date).ToString)
                            Log.WriteDebugEntry("Resolved %LASTLOGON% variable to " & CStr(LastLogon))
                        Else
                            NewDescriptionText = NewDescriptionText.Replace("%LASTLOGON%", "never")
                        End If
                    End If
                Catch ex As Exception
                    Throw New ApplicationException("Error resolving %LASTLOGON% variable for account " & ResultItem.DistinguishedName & " : " & ex.Message)
                End Try

                If NewDescriptionText.Contains("%TODAY%") Then
                    ' %TODAY% is the local date in the current culture's short date format.
                    NewDescriptionText = NewDescriptionText.Replace("%TODAY%", Today.ToShortDateString)
                End If

                'Set the description
                AccountDirectoryEntry.Properties("description").Value = NewDescriptionText
                ' The fully expanded text replaces the whole description, and this single commit
                ' writes it.
                AccountDirectoryEntry.CommitChanges()

            Case ActionType.SetExpiryDate
                ' The parameter must be a Long tick value for accountExpires; an absent value
                ' raises an error before the entry is touched.
                If Me.ActionParameter Is Nothing Then Throw New ApplicationException("No expiry date specified")
                'The action parameter will contain the new value for the account's expiry date
                Dim ExpDate As Native.IADsLargeInteger = New Native.ADsLargeInteger()
                ' BitConverter splits the 64-bit value into two 32-bit halves, so
                ' &H0000000100000002 gives LowPart 2 and HighPart 1. GetBytes and ToInt32 use the
                ' same byte order, so the halves recombine to the original value.
                Dim value As Byte() = BitConverter.GetBytes(CType(Me.ActionParameter, Long))
                ExpDate.LowPart = BitConverter.ToInt32(value, 0)
                ExpDate.HighPart = BitConverter.ToInt32(value, 4)
                AccountDirectoryEntry.Properties("accountExpires").Value = ExpDate
                AccountDirectoryEntry.CommitChanges()

            Case ActionType.SetPasswordNeverExpire
                ' As with Disable, a userAccountControl value of 0 is treated as unreadable and
                ' raises an error. An already-set flag is only logged.
                Dim UserControl As Integer = AccountDirectoryEntry.Properties("userAccountControl").Value
                If Not UserControl = 0 Then
                    ' Bit &H10000 is the don't-expire-password flag, and OR-ing keeps the rest:
                    ' 512 becomes 66048 (&H10200).
                    If (UserControl And &H10000) = 0 Then
                        AccountDirectoryEntry.Properties("userAccountControl").Value = UserControl Or &H10000 'Set Dont Expire Password bit
                        AccountDirectoryEntry.CommitChanges()
                        Log.WriteDebugEntry("Account password successfully set to never expire")
                    Else
                        Log.WriteDebugEntry("Account " & AccountDirectoryEntry.Path & " already has its password set to never expire")
                    End If
                Else
                    Throw New ApplicationException("Could not read value of userAccountControl attribute")
                End If

            Case ActionType.SetRandomPassword
                ' The password is the fixed four-character prefix followed by 21 random characters
                ' (loop 0 to 20), 25 characters in all.
                Dim NewPassword As New StringBuilder
                NewPassword.Append("#[@9") 'This is just some random stuff so the one-off password chosen by the user is less likely to be accidentally applied to reported accounts. 
                'We can't store a secure string as its just that little mucky bit harder to script with
                Using RandomGenerator As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
                    Dim RandomByte(0) As Byte
                    For i As Integer = 0 To 20
                        Do
                            ' Bytes of 188 or above are drawn again because 188 is twice 94.
                            ' Keeping only 0 to 187 gives each of the 94 remainders exactly two
                            ' source bytes, so every character is equally likely.
                            RandomGenerator.GetBytes(RandomByte)
                        Loop While RandomByte(0) >= 188
                        ' Maps remainders 0 to 93 onto code points 32 to 125. For example, byte
                        ' 101 gives 101 Mod 94 = 7, which is code point 39, an apostrophe.
                        NewPassword.Append(ChrW(32 + (RandomByte(0) Mod 94)))
                    Next
                End Using
                ' SetPassword is invoked through ADSI and writes the password without a
                ' CommitChanges call. The generated password is neither returned nor stored.
                AccountDirectoryEntry.Invoke("SetPassword", New Object() {NewPassword.ToString})


            Case ActionType.Enable
                ' Unlike Disable, there is no zero check here. A value of 0 has no disable bit, so
                ' such an account is logged as already enabled.
                Dim UserControl As Integer = AccountDirectoryEntry.Properties("userAccountControl").Value
                ' Only the &H2 bit is cleared, so 514 (&H202) becomes 512 (&H200) and all other
                ' flags stay as they were.
                If Not (UserControl And &H2) = 0 Then
                    'Account is disabled, enable it
                    AccountDirectoryEntry.Properties("userAccountControl").Value = UserControl And Not (UserControl And &H2) 'Delete Account Disable bit, leaving other values stored in this bit field
                    AccountDirectoryEntry.CommitChanges()
                    Log.WriteDebugEntry("Account enabled successfully")
                Else
                    Log.WriteDebugEntry("Account " & AccountDirectoryEntry.Path & " is already enabled")
                End If

            Case ActionType.HideFromGal
                ' Sets the hide flag and clears every showInAddressBook value in one commit.
                ' GetOriginalValue records both values, so both can be restored.
                AccountDirectoryEntry.Properties("msExchHideFromAddressLists").Value = True
                AccountDirectoryEntry.Properties("showInAddressBook").Value = Nothing
                AccountDirectoryEntry.CommitChanges()

            Case Else
                ' Unknown, and any type without a branch above, ends here with an error.
                Throw New ApplicationException("Unrecognised action: " + Me.Type.ToString + " . Please ensure you are running the latest version of AD Tidy")

        End Select
    End Sub

    ''' <summary>
    ''' Gets the original value of the attribute to be modified or property to be set with this action
    ''' </summary>
    ''' <param name="AccountDirectoryEntry">The account's DirectoryEntry object</param>
    ''' <param name="Parameter">The parameter performed alongside this action</param>
    ''' <returns>The original value that has been and may be altered by this action</returns>
    Public Function GetOriginalValue(ByVal AccountDirectoryEntry As DirectoryEntry, ByVal Parameter As Object) As Object
        ' Reads the account's current state, so it must be called before PerformAction changes
        ' that state. Parameter is used only by the AddToGroup and RemoveFromGroup cases.
        Log.WriteDebugEntry("Getting original value for reversal of action " & Me.Type.ToString & " on account " & AccountDirectoryEntry.Path)
        Select Case Me.Type
            Case ActionType.AddToGroup
                'Store the name of the group to be added to
                Return Parameter

            Case ActionType.Disable
                'Store whether or not the account was already disabled
                Dim UserControl As Integer = AccountDirectoryEntry.Properties("userAccountControl").Value
                ' A value of 0 raises an error, as in PerformAction. Otherwise the result is True
                ' when the account was already disabled before the action.
                If UserControl = 0 Then
                    Throw New ApplicationException("Could not read userAccountControl attribute value")
                Else
                    Return (UserControl And &H2) <> 0
                End If

            Case ActionType.Move
                'Store the original parent folder, taken from the account's DN; Parameter is the destination
                Return Paths.GetParentContainerFromPathAsDistinguishedName(CStr(AccountDirectoryEntry.Properties("distinguishedName").Value))

            Case ActionType.RemoveFromAllGroups
                'This requires storage of all groups the user was a member of - store the distinguished names
                Return Prinovan.ActiveDirectory.DomainSearcher.GetLocalDomainDirectGroupMembership(AccountDirectoryEntry)

            Case ActionType.RemoveFromGroup
                'Store the name of the group to be removed
                Return Parameter

            Case ActionType.SetDescription
                'Store the original description
                Dim Description As Object = AccountDirectoryEntry.Properties("description").Value
                ' A missing description is returned as String.Empty rather than Nothing.
                If Description Is Nothing Then
                    Return String.Empty
                Else
                    Return CType(Description, String)
                End If

            ' Returns 0 when accountExpires is absent or has no value. Otherwise the stored large
            ' integer is converted to ticks by DomainSearcher.GetTicksFromIADSLargeInteger.
            Case ActionType.SetExpiryDate
                'Store the original expiry date
                If AccountDirectoryEntry.Properties.Contains("accountExpires") AndAlso AccountDirectoryEntry.Properties("accountExpires").Value IsNot Nothing Then
                    Return Prinovan.ActiveDirectory.DomainSearcher.GetTicksFromIADSLargeInteger(AccountDirectoryEntry.Properties("accountExpires").Value)
                Else
                    Return 0
                End If

            Case ActionType.SetPasswordNeverExpire
                'Store whether or not the password was previously set to never expire
                Dim UserControl As Integer = AccountDirectoryEntry.Properties("userAccountControl").Value
                If UserControl = 0 Then
                    Throw New ApplicationException("Could not read userAccountControl attribute value")
                Else
                    ' Returns True only when the flag was already set, so 66048 gives True and 512
                    ' gives False.
                    Return (UserControl And &H10000) = &H10000 'AND bitwise userAccountControl with the DONT_EXPIRE_PASSWORD value (&H10000)
                End If

            Case ActionType.HideFromGal
                ' An absent msExchHideFromAddressLists is recorded as "False", and an absent
                ' showInAddressBook adds no entries, so the returned list always has at least one
                ' item.
                Dim OutputList As New List(Of String)

                'Store whether or not the account was already hidden from the gal
                Dim Msexch As Boolean = False
                If AccountDirectoryEntry.Properties.Contains("msExchHideFromAddressLists") Then
                    Msexch = CType(AccountDirectoryEntry.Properties("msExchHideFromAddressLists").Value, Boolean)
                End If
                OutputList.Add(Msexch.ToString)
                'Store the showInAddressBook attribute
                If AccountDirectoryEntry.Properties.Contains("showInAddressBook") Then
                    For Each Item As String In AccountDirectoryEntry.Properties("showInAddressBook")
                        OutputList.Add(Item)
                    Next
                End If
                'Output list is:
                'OutputList(0) = msExch value
                'OutputList(1) - OutputList(n) = showInAddressBook value(s)
                Return OutputList

            Case ActionType.Enable
                'Store whether or not the account was already enabled
                Dim UserControl As Integer = AccountDirectoryEntry.Properties("userAccountControl").Value
                ' There is no zero check here. A value of 0 has no disable bit and therefore
                ' reports the account as already enabled (True).
                Return (UserControl And &H2) = 0

            Case Else
                'This action cannot be reversed, throw an exception as this should have been dealt with before this point.
                Throw New NotImplementedException("This action (" & Me.DisplayText & ") cannot be reversed")
        End Select
    End Function

    Private Function GetDistinguishedName(ByVal AccountDirectoryEntry As DirectoryEntry) As String
        If Not AccountDirectoryEntry.Properties.Contains("distinguishedName") Then Throw New ApplicationException("No distinguished name could be found on the specified account")
        Dim DN As String = AccountDirectoryEntry.Properties("distinguishedName").Value
        If String.IsNullOrEmpty(DN) Then Throw New ApplicationException("No distinguished name could be found on the specified account")
        Return DN
    End Function

    Private Function GetStringParameter() As String
        ' Rejects Nothing, empty and whitespace-only values, so "  " raises the error. A valid
        ' value is returned as is, without trimming.
        If Me.ActionParameter Is Nothing OrElse String.IsNullOrWhiteSpace(CType(Me.ActionParameter, String)) Then
            'Invalid parameter
            Throw New ApplicationException("Invalid action parameter. The parameter specified is not a valid string value")
        Else
            Return CType(Me.ActionParameter, String)
        End If
    End Function

    ''' <summary>
    ''' Returns a fresh action for each offered type, fifteen in all, each with Index 0, no
    ''' parameter and its own Guid. Unknown and ExportToFile are not included.
    ''' </summary>
    Public Shared Function GetAvailableActions() As List(Of AccountAction)
        Dim Output As New List(Of AccountAction)
        Output.Add(New AccountAction(ActionType.AddToGroup))
        Output.Add(New AccountAction(ActionType.ClearLdapAttribute))
        Output.Add(New AccountAction(ActionType.Delete))
        Output.Add(New AccountAction(ActionType.DeleteHomeDrive))
        Output.Add(New AccountAction(ActionType.Disable))
        Output.Add(New AccountAction(ActionType.Enable))
        Output.Add(New AccountAction(ActionType.ExternalScript))
        Output.Add(New AccountAction(ActionType.HideFromGal))
        Output.Add(New AccountAction(ActionType.Move))
        Output.Add(New AccountAction(ActionType.RemoveFromAllGroups))
        Output.Add(New AccountAction(ActionType.RemoveFromGroup))
        Output.Add(New AccountAction(ActionType.SetDescription))
        Output.Add(New AccountAction(ActionType.SetExpiryDate))
        Output.Add(New AccountAction(ActionType.SetPasswordNeverExpire))
        Output.Add(New AccountAction(ActionType.SetRandomPassword))
        Return Output
    End Function

    ''' <summary>
    ''' Only the Index setter raises this event.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class
