Imports System.IO
Imports System.Xml.Serialization
Imports System.Runtime.Serialization
Imports System.DirectoryServices
Imports Prinovan.ActiveDirectory.DomainInfo
Imports Prinovan.ActiveDirectory

''' <summary>
''' Contains all the items in the list of reversible actions. This includes the date
''' on which all the actions were performed, the domain that the actions were
''' performed against and details of the credentials that should be used to
''' perform the reversal process
''' </summary>
''' <remarks></remarks>
<XmlInclude(GetType(List(Of String)))>
Public Class ActionReversalSet

    Public Property ActionsPerformedOn As Date
    Public Property Summary As String
    Public Property Domain As String
    Public Property Username As String
    ''' <summary>
    ''' Password is never written to the saved file. After LoadFromFile the caller has to set it
    ''' again before ReverseActions, or every bind falls back to the current process identity.
    ''' </summary>
    <XmlIgnore>
    Public Property Password As String
    Public Property ReversalItems As New List(Of ActionReversalItem)
    ''' <summary>
    ''' This is not serialised, and LoadFromFile does not set it.
    ''' </summary>
    <XmlIgnore>
    Public Property FilePath As String
    Public Property AccountType As DomainInfo.AdObjectType

    ''' <summary>
    ''' Returns the number of reversal actions present in this set
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore>
    Public ReadOnly Property ActionCount As Integer
        Get
            If ReversalItems Is Nothing Then
                Return 0
            Else
                Return ReversalItems.Count
            End If
        End Get
    End Property

    ''' <summary>
    ''' A value that indicates whether the reversal process has been
    ''' cancelled
    ''' </summary>
    Private _Cancelled As Boolean
    ''' <summary>
    ''' ReverseActions checks this once per checked item and clears it on entry, so a value set
    ''' before the call has no effect.
    ''' </summary>
    <XmlIgnore>
    Public Property Cancelled As Boolean
        Get
            Return _Cancelled
        End Get
        Set(value As Boolean)
            _Cancelled = value
        End Set
    End Property

    Public Sub SaveToFile(FilePath As String)
        ' Missing folders are created first so that the FileStream can be opened. A plain file
        ' name has no folder part and goes to the current folder.
        If Path.GetDirectoryName(FilePath) <> String.Empty AndAlso Not Directory.Exists(Path.GetDirectoryName(FilePath)) Then Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
        ' FileMode.Create truncates an existing file of the same name.
        Using MemStream As New FileStream(FilePath, FileMode.Create)
            Dim serialiser As New XmlSerializer(GetType(ActionReversalSet))
            serialiser.Serialize(MemStream, Me)
        End Using
    End Sub

    Public Shared Function LoadFromFile(FilePath As String) As ActionReversalSet
        ' FileMode.Open throws if the file does not exist.
        Using MemStream As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
            Dim serialiser As New XmlSerializer(GetType(ActionReversalSet))
            Return serialiser.Deserialize(MemStream)
        End Using
    End Function

    ''' <summary>
    ''' Reverses all valid actions in the list and returns the number of successful
    ''' reversals performed
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReverseActions() As Integer

        'Clear cancelled flag
        Cancelled = False

        Dim SuccessCount As Integer = 0
        Dim DomainController As String = String.Empty

        Try
            DomainController = DomainInfo.GetSingleDomainController(Domain, Username, Password)
        Catch ex As Exception
            ' The domain controller is located once for the whole run. If that fails, every
            ' checked item is marked as failed and nothing is attempted.
            For Each ReversalItem In ReversalItems
                If ReversalItem.IsChecked Then
                    ReversalItem.CurrentStatus = ActionReversalItem.ReversalStatus.ErrorEncountered
                    ReversalItem.StatusDetails = "Domain controller could not be located"
                End If
            Next
            Throw New ApplicationException("Error locating domain controller: " & ex.Message)
        End Try

        For Each ReversalItem In ReversalItems

            ' Unchecked items keep whatever status they already had.
            If ReversalItem.IsChecked Then

                'Check for cancellation
                If Cancelled Then
                    ' After cancellation the loop keeps running so that every remaining
                    ' checked item gets a final Cancelled status.
                    ReversalItem.CurrentStatus = ActionReversalItem.ReversalStatus.Cancelled
                    ReversalItem.StatusDetails = String.Empty

                Else

                    ReversalItem.CurrentStatus = ActionReversalItem.ReversalStatus.LocatingAccount
                    ReversalItem.StatusDetails = "Searching for account..."

                    ' SidSearchNeeded starts True, which means a SID search is still needed. It
                    ' is cleared only when the stored path is accepted.
                    Dim SidSearchNeeded As Boolean = True
                    Dim DistinguishedName As String = String.Empty

                    Try

                        ' With no path but a SID, nothing is bound here. SidSearchNeeded stays
                        ' True and the account is looked up by SID only.
                        If String.IsNullOrEmpty(ReversalItem.AccountPath) Then

                            If String.IsNullOrEmpty(ReversalItem.AccountSid) Then
                                Throw New ApplicationException("Account could not be found as no distinguished name or SID were present in the reversal data")
                            Else
                                Log.WriteDebugEntry("Performing reversal of action " & ReversalItem.ActionPerformed.ToString() & " on " & ReversalItem.AccountSid)
                            End If

                        Else

                            'Attempt to bind using path included in reversal list file
                            Log.WriteDebugEntry("Performing reversal of action " & ReversalItem.ActionPerformed.ToString() & " on " & ReversalItem.AccountPath)

                            ' A DN that contains "/" is escaped as "\/" because the ADsPath
                            ' uses "/" to split the server from the DN. For example
                            ' "CN=Sales/EU,OU=Groups" is sent as "CN=Sales\/EU,OU=Groups". The
                            ' port is fixed at 389.
                            Using AccountEntry As New DirectoryEntry("LDAP://" & DomainController & ":389/" & ReversalItem.AccountPath.Replace("/", "\/"))
                                If Not String.IsNullOrEmpty(Username) Then
                                    AccountEntry.Username = Username
                                    AccountEntry.Password = Password
                                End If
                                AccountEntry.AuthenticationType = AuthenticationTypes.Secure
                                Try
                                    ' With no stored SID there is nothing to compare against.
                                    ' The stored path is accepted as is, and whether the
                                    ' account still exists is only found out when the reversal
                                    ' binds to it.
                                    If String.IsNullOrEmpty(ReversalItem.AccountSid) Then
                                        DistinguishedName = ReversalItem.AccountPath
                                        'Stop retry mechanism
                                        SidSearchNeeded = False
                                        Exit Try
                                    End If

                                    'Check the SID at the DN specified matches the SID stored in the reversal file
                                    'This is to avoid failures where objects have been moved or deleted and new objects
                                    'created with the same name. If an object has a different SID and the SID has been
                                    'recorded in the reversal item object, we'll stop and look for the account using
                                    'it's SID to make sure we reverse the actions against the original account, not a
                                    'newly created one with the same name
                                    If AccountEntry.Properties.Contains("objectSid") Then
                                        Dim AccountSid As New System.Security.Principal.SecurityIdentifier(DirectCast(AccountEntry.Properties("objectSid").Value, Byte()), 0)
                                        ' Both sides are SecurityIdentifier.Value strings; the
                                        ' stored one is written the same way when the reversal
                                        ' item is generated. A missing objectSid or a
                                        ' different SID leaves SidSearchNeeded True.
                                        If AccountSid.Value = ReversalItem.AccountSid Then
                                            DistinguishedName = ReversalItem.AccountPath
                                            SidSearchNeeded = False
                                        End If
                                    End If

                                    If SidSearchNeeded Then
                                        Log.WriteDebugEntry("An account was found at the path specified in the reversal data but the SID does not match the SID stored in the reversal data")
                                    End If

                                Catch ex As Exception 'Just carry on and look for the object by SID
                                    Log.WriteDebugEntry("Error locating account by distinguished name. Attempting to locate account by SID. Error details: " & ex.Message)
                                End Try
                            End Using

                        End If

                        If SidSearchNeeded Then

                            If String.IsNullOrEmpty(ReversalItem.AccountSid) Then
                                Throw New ApplicationException("Account could not be found by distinguished name and no SID is present in the reversal data")
                            End If

                            'Ok, looks like the account couldn't be found in it's original location
                            'Lets see if we can find it elsewhere using the SID...
                            Try
                                ' The search root is built from the DNS domain name.
                                ' "corp.example.com." becomes "DC=corp,DC=example,DC=com". The
                                ' trailing dot is trimmed first so no empty DC component is
                                ' produced.
                                Using DomainRoot As New DirectoryEntry("LDAP://" & DomainController & ":389/DC=" & Domain.TrimEnd("."c).Replace(".", ",DC="))
                                    If Not String.IsNullOrEmpty(Username) Then
                                        DomainRoot.Username = Username
                                        DomainRoot.Password = Password
                                    End If
                                    DomainRoot.AuthenticationType = AuthenticationTypes.Secure

                                    'Locate the user based on it's SID
                                    Using Searcher As New DirectorySearcher(DomainRoot)
                                        Searcher.CacheResults = False
                                        Searcher.PropertiesToLoad.Add("distinguishedName")

                                        'Filter for the account's SID
                                        Dim AccountSid As New System.Security.Principal.SecurityIdentifier(ReversalItem.AccountSid)
                                        Dim SidFilter As New System.Text.StringBuilder
                                        Dim SidBytes(AccountSid.BinaryLength - 1) As Byte
                                        AccountSid.GetBinaryForm(SidBytes, 0)
                                        For i As Integer = 0 To SidBytes.Length - 1
                                            ' LDAP matches binary attributes against "\XX"
                                            ' escaped bytes. Hex gives no leading zero, so
                                            ' PadLeft turns byte 5 into "\05" rather than "\5".
                                            ' The filter is therefore three characters per SID
                                            ' byte.
                                            SidFilter.Append("\" & Hex(SidBytes(i)).PadLeft(2, "0"c))
                                        Next
                                        Searcher.Filter = "(objectSid=" & SidFilter.ToString() & ")"

                                        'Execute query
                                        Using results As SearchResultCollection = Searcher.FindAll
                                            ' Zero matches and more than one match are both
                                            ' refused, so an ambiguous SID never picks an
                                            ' account. A single match without distinguishedName
                                            ' leaves DistinguishedName empty and fails further
                                            ' down.
                                            If results Is Nothing OrElse results.Count = 0 Then
                                                Throw New ApplicationException("No account with SID " & ReversalItem.AccountSid & " found in domain")
                                            ElseIf results.Count > 1 Then
                                                Throw New ApplicationException("More than one account with the SID " & ReversalItem.AccountSid & " was found in the domain")
                                            Else
                                                If results(0).Properties.Contains("distinguishedName") Then DistinguishedName = CStr(results(0).Properties("distinguishedName")(0))
                                            End If
                                        End Using
                                    End Using
                                End Using
                            Catch ex As Exception
                                ' This also wraps the zero-match and multiple-match messages
                                ' above, prefixed with this text.
                                Throw New ApplicationException("Account could not be found by distinguished name and the following error was encounterd during SID lookup: " & ex.Message)
                            End Try
                        End If

                        If String.IsNullOrEmpty(DistinguishedName) Then
                            Throw New ApplicationException("Account could not be found by distinguished name or SID lookup. This account may have been deleted since the action was performed, or the domain may not be contactable using the specified credentials")
                        Else
                            'The account's been found. Now let's reverse the action...
                            Try
                                ReversalItem.CurrentStatus = ActionReversalItem.ReversalStatus.ReversingAction
                                ReversalItem.StatusDetails = "Account located. Attempting to reverse action..."
                                ' This binds at the located DN, which differs from AccountPath
                                ' when the account was found by SID after being moved.
                                Using AccountRoot As New DirectoryEntry("LDAP://" & DomainController & ":389/" & DistinguishedName.Replace("/", "\/"))
                                    If Not String.IsNullOrEmpty(Username) Then
                                        AccountRoot.Username = Username
                                        AccountRoot.Password = Password
                                    End If
                                    AccountRoot.AuthenticationType = AuthenticationTypes.Secure
                                    ReversalItem.ReverseAction(AccountRoot, DistinguishedName, DomainController, Username, Password)
                                    SuccessCount += 1
                                    ' Successful items are unchecked so that calling
                                    ' ReverseActions again on the same set skips them instead
                                    ' of reversing them twice.
                                    ReversalItem.CurrentStatus = ActionReversalItem.ReversalStatus.CompletedSuccessfully
                                    ReversalItem.StatusDetails = "Reversal operation completed without errors"

                                    'Uncheck successful reversal items
                                    ReversalItem.IsChecked = False
                                End Using
                            Catch ex As Exception
                                Throw New ApplicationException("Account was located but error encountered whilst attempting to reverse action: " & ex.Message)
                            End Try
                        End If


                    Catch ex As Exception

                        ' Every per-item failure ends here. It only sets that item's status,
                        ' and the loop goes on to the next item.
                        ReversalItem.CurrentStatus = ActionReversalItem.ReversalStatus.ErrorEncountered
                        ReversalItem.StatusDetails = ex.Message.Trim()

                    End Try

                End If

            End If

        Next

        'Boom!
        Return SuccessCount

    End Function

End Class

''' <summary>
''' Contains a list of actions to perform on a list of accounts
''' </summary>
''' <remarks></remarks>
<KnownType(GetType(List(Of String)))>
<XmlInclude(GetType(List(Of String)))>
<DataContract()>
Public Class ActionSequence
    Implements IComparable(Of ActionSequence)

    ''' <summary>
    ''' The Id identifies the target item. Guid.Empty is sent for targets that have no DN.
    ''' </summary>
    Public Event ProgressChanged(Type As ActionResultItem.ActionStatus, Details As String, Id As Guid)
    Public Event ReversalActionGenerated(ReversalItem As ActionReversalItem)
    Public Event DetailedProgressChanged(Type As ActionResultItem.ActionStatus, Details As String)

    <DataMember()>
    Public Property Name As String = String.Empty
    <DataMember()>
    Public Property Actions As New List(Of AccountAction)
    <XmlIgnore>
    Public Property Cancelled As Boolean
    ''' <summary>
    ''' A flag indicating whether the action sequence should
    ''' continue processing if an error occurs
    ''' </summary>
    Public Property ContinueOnError As Boolean = False

    <XmlIgnore>
    Public Property FilePath As String

    Public Sub SaveToFile(FilePath As String)
        If Path.GetDirectoryName(FilePath) <> String.Empty AndAlso Not Directory.Exists(Path.GetDirectoryName(FilePath)) Then Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
        Using MemStream As New FileStream(FilePath, FileMode.Create)
            Dim serialiser As New XmlSerializer(GetType(ActionSequence))
            serialiser.Serialize(MemStream, Me)
        End Using
    End Sub

    Public Shared Function LoadFromFile(FilePath As String) As ActionSequence
        Using MemStream As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
            Dim serialiser As New XmlSerializer(GetType(ActionSequence))
            Return serialiser.Deserialize(MemStream)
        End Using
    End Function

    ''' <summary>
    ''' Creates a clone of the action sequence
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Copy() As ActionSequence
        ' Actions are copied one by one. Cancelled and event handlers are not carried over to
        ' the copy.
        Dim Result As New ActionSequence
        Result.Name = Name
        Result.ContinueOnError = ContinueOnError
        Result.FilePath = FilePath
        For Each AAction In Actions
            Result.Actions.Add(AAction.Copy)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Attempts to perform the actions in the current action list on the specified
    ''' target accounts
    ''' </summary>
    ''' <param name="TargetAccounts">A list of the accounts on which the actions should be performed</param>
    ''' <param name="GenerateReversalList">If set to true, a reversal item is raised through the
    ''' ReversalActionGenerated event for each reversible action performed</param>
    ''' <remarks></remarks>
    Public Function PerformActions(TargetAccounts As List(Of ReportResultItem), Domain As String, Username As String, Password As String, GenerateReversalList As Boolean) As Integer

        'Reset cancellation flag
        Cancelled = False

        'Clear success count
        Dim SuccessCount As Integer = 0

        'Escape out if no actions in sequence
        If Actions.Count = 0 Then Exit Function

        ' An empty sequence has already returned 0 above, without raising any event.
        Dim ProcessingStopwatch As New Stopwatch
        ProcessingStopwatch.Start()

        ' Actions are sorted in place inside this Try. The sequence keeps the sorted order
        ' after the call, and a later SaveToFile writes it that way.
        Try

            'Sort actions in sequence before starting
            Actions.Sort()

            'Locate domain controller
            RaiseEvent DetailedProgressChanged(ActionResultItem.ActionStatus.Informational, "Locating domain controller")
            ' One domain controller is used for every bind and write in this run.
            Dim DomainController As String = DomainInfo.GetSingleDomainController(Domain, Username, Password)
            RaiseEvent DetailedProgressChanged(ActionResultItem.ActionStatus.Informational, "Using domain controller: " & DomainController)

            'Carry on and perform actions...
            For Each Target In TargetAccounts

                ' Targets without a DN are reported with Guid.Empty instead of their own Id
                ' and are not counted.
                If Not String.IsNullOrEmpty(Target.DistinguishedName) Then
                    'We have a valid distinguished name, so we can carry on...

                    Log.WriteDebugEntry("Performing actions on " & Target.DistinguishedName)
                    RaiseEvent ProgressChanged(ActionResultItem.ActionStatus.Running, "Processing...", Target.Id)

                    RaiseEvent DetailedProgressChanged(ActionResultItem.ActionStatus.Informational, "Processing account " & Target.DistinguishedName)

                    'Get reference to current account
                    Dim Account As DirectoryEntry = Nothing
                    Try
                        Account = New DirectoryEntry("LDAP://" & DomainController & ":389/" & Target.DistinguishedName.Replace("/", "\/"))
                        If Not String.IsNullOrEmpty(Username) Then
                            Account.Username = Username
                            Account.Password = Password
                        End If
                        Account.AuthenticationType = AuthenticationTypes.Secure

                        'Perform actions
                        Dim ErrorInformation As String = String.Empty

                        Try

                            ' Cancellation is checked only between actions, so an action in
                            ' progress finishes. The target loop does not check the flag, so
                            ' each remaining target is opened and then reported as cancelled.
                            For i As Integer = 0 To Actions.Count - 1
                                If Cancelled Then Exit For
                                Try

                                    'Get original value for reversal generation
                                    Dim OriginalValue As Object = Nothing
                                    ' The original value has to be read before PerformAction
                                    ' changes it. Otherwise the reversal item would record the
                                    ' new value.
                                    If GenerateReversalList AndAlso Actions(i).CanBeReversed Then
                                        RaiseEvent DetailedProgressChanged(ActionResultItem.ActionStatus.Informational, "Getting original value for reversal file generation of action " & Actions(i).DisplayText & " on account " & Target.DistinguishedName)
                                        Try
                                            OriginalValue = Actions(i).GetOriginalValue(Account, Actions(i).ActionParameter)
                                        Catch ex As Exception
                                            RaiseEvent DetailedProgressChanged(ActionResultItem.ActionStatus.ErrorsEncountered, "Could not get original value for reversal of action " & Actions(i).DisplayText & " on account " & Target.DistinguishedName & " : " & ex.Message)
                                            ' Whether the loop exits or continues, PerformAction
                                            ' is skipped for this action. An action is never
                                            ' applied unless its original value could be
                                            ' captured.
                                            If Not String.IsNullOrEmpty(ErrorInformation) Then ErrorInformation &= " | "
                                            ErrorInformation &= "Could not get original value for reversal of action " & Actions(i).DisplayText & " : " & ex.Message
                                            If Not ContinueOnError Then
                                                Exit For
                                            Else
                                                Continue For
                                            End If
                                        End Try
                                    End If

                                    'Perform action
                                    RaiseEvent ProgressChanged(ActionResultItem.ActionStatus.Informational, "Performing action " & Actions(i).DisplayText, Target.Id)
                                    RaiseEvent DetailedProgressChanged(ActionResultItem.ActionStatus.Informational, "Performing action " & Actions(i).DisplayText)
                                    Actions(i).PerformAction(Account, Target, DomainController, Username, Password)

                                    'Generate reversal item
                                    Try
                                        If GenerateReversalList AndAlso Actions(i).CanBeReversed Then
                                            Dim ReversalItem As New ActionReversalItem
                                            ' For a move, AccountPath is composed from the CN
                                            ' part of the current DN plus the destination
                                            ' container in ActionParameter. That is where the
                                            ' account lives after the move. OriginalValue holds
                                            ' the container taken from the pre-move DN, so the
                                            ' reversal can move it back.
                                            If Actions(i).Type = AccountAction.ActionType.Move Then
                                                ReversalItem.OriginalValue = Paths.GetParentContainerFromPathAsDistinguishedName(Target.DistinguishedName)
                                                ReversalItem.AccountPath = Paths.GetCnFromDistinguishedNameAsDistinguishedName(Target.DistinguishedName) & "," & CStr(Actions(i).ActionParameter)
                                            Else
                                                ReversalItem.AccountPath = Target.DistinguishedName
                                                ReversalItem.OriginalValue = OriginalValue
                                            End If
                                            ReversalItem.ActionPerformed = Actions(i).Type

                                            'Attempt to get the account SID. If it can't be found, don't sweat it. We'll have to stick with
                                            'just the path
                                            Try
                                                ' If the SID can't be read, the reversal item
                                                ' carries only the path and can only be found again
                                                ' at that exact location.
                                                If Account.Properties.Contains("objectSid") Then
                                                    Dim AccountSid As New System.Security.Principal.SecurityIdentifier(DirectCast(Account.Properties("objectSid").Value, Byte()), 0)
                                                    ReversalItem.AccountSid = AccountSid.Value
                                                End If
                                            Catch ex As Exception
                                                'Just log the error and carry on
                                                Log.WriteDebugEntry("Error getting SID of account " & Target.DistinguishedName & " : " & ex.Message)
                                            End Try

                                            ' This is raised only after PerformAction returned
                                            ' without error. A failed action produces no
                                            ' reversal item.
                                            RaiseEvent ReversalActionGenerated(ReversalItem)
                                        End If
                                    Catch ex As Exception
                                        'Flag the error with a message, but allow the action
                                        'to go through with a success result
                                        If Not String.IsNullOrEmpty(ErrorInformation) Then ErrorInformation &= " | "
                                        ErrorInformation &= "Action was performed successfully but reversal profile could not be generated: " & ex.Message
                                        ' Recording this in ErrorInformation means the target
                                        ' is reported with errors and not counted as a
                                        ' success, even though the change was made.
                                        RaiseEvent DetailedProgressChanged(ActionResultItem.ActionStatus.ErrorsEncountered, "Action was performed successfully but reversal profile could not be generated: " & ex.Message.Trim())
                                    End Try

                                    'In the highly unlikely event that the action was a move, reconfigure the
                                    'distinguishedName property so the next action acts on the right directory entry
                                    If Actions(i).Type = AccountAction.ActionType.Move Then
                                        Try
                                            ' This changes the caller's ReportResultItem. After
                                            ' the loop the target holds the post-move DN, and
                                            ' every later action, and the reversal path of later
                                            ' actions, uses the new location.
                                            Target.DistinguishedName = Paths.GetCnFromDistinguishedNameAsDistinguishedName(Target.DistinguishedName) & "," & CStr(Actions(i).ActionParameter)
                                            Log.WriteDebugEntry("Updating current result item's distinguished name after move to: " & Target.DistinguishedName)
                                            ' The old entry is disposed before it is replaced.
                                            ' The outer Finally disposes whichever entry is
                                            ' current, so the rebound entry is also released.
                                            Account.Dispose()
                                            Account = New DirectoryEntry("LDAP://" & DomainController & ":389/" & Target.DistinguishedName.Replace("/", "\/"))
                                            If Not String.IsNullOrEmpty(Username) Then
                                                Account.Username = Username
                                                Account.Password = Password
                                            End If
                                            Account.AuthenticationType = AuthenticationTypes.Secure
                                        Catch ex As Exception
                                            Throw New ApplicationException("Error binding to account in new location after move: " & ex.Message)
                                        End Try
                                    End If

                                Catch ex As Exception
                                    RaiseEvent DetailedProgressChanged(ActionResultItem.ActionStatus.ErrorsEncountered, "Error performing action " & Actions(i).DisplayText & " : " & ex.Message.Trim)
                                    If Not String.IsNullOrEmpty(ErrorInformation) Then ErrorInformation &= " | "
                                    ErrorInformation &= "Error performing action " & Actions(i).DisplayText & " : " & ex.Message.Trim
                                    ' With ContinueOnError set, the remaining actions still
                                    ' run against the same account after a failure.
                                    If Not ContinueOnError Then
                                        Exit For
                                    End If
                                End Try

                                'Check for completion with errors
                                If Not Cancelled AndAlso String.IsNullOrEmpty(ErrorInformation) Then
                                    ' Once an error has been recorded for this target, later
                                    ' successful actions no longer report this message.
                                    RaiseEvent DetailedProgressChanged(ActionResultItem.ActionStatus.Informational, "Finished performing action")
                                End If
                            Next

                        Finally

                            ' A cancelled target is counted neither as a success nor as an
                            ' error. SuccessCount counts targets, not actions.
                            If Cancelled Then
                                RaiseEvent ProgressChanged(ActionResultItem.ActionStatus.Cancelled, "User cancelled action", Target.Id)
                            Else
                                'Final completion update
                                If String.IsNullOrEmpty(ErrorInformation) Then
                                    SuccessCount += 1
                                    RaiseEvent ProgressChanged(ActionResultItem.ActionStatus.CompletedSuccessfully, "No errors reported", Target.Id)
                                    RaiseEvent DetailedProgressChanged(ActionResultItem.ActionStatus.Informational, "Finished processing account with no errors")
                                Else
                                    RaiseEvent ProgressChanged(ActionResultItem.ActionStatus.ErrorsEncountered, ErrorInformation.Trim(), Target.Id)
                                End If

                            End If

                        End Try

                    Finally

                        If Account IsNot Nothing Then Account.Dispose()

                    End Try

                Else

                    If Target.Properties.ContainsKey("Cn") AndAlso Target.Properties("Cn") IsNot Nothing Then
                        RaiseEvent ProgressChanged(ActionResultItem.ActionStatus.ErrorsEncountered, "Could not perform action on an account as no distinguished name was found on it. Account name: " & CStr(Target.Properties("Cn")), Guid.Empty)
                    Else
                        RaiseEvent ProgressChanged(ActionResultItem.ActionStatus.ErrorsEncountered, "Could not perform action on an account as no distinguished name was found on it. Account name: Unknown", Guid.Empty)
                    End If

                End If

            Next

        Catch ex As Exception
            ' Failures outside the per-target handling stop all remaining targets. Throw
            ' rethrows the original exception, and the Finally still reports elapsed time.
            RaiseEvent DetailedProgressChanged(ActionResultItem.ActionStatus.ErrorsEncountered, "Fatal error encountered: " & ex.Message.Trim())
            Throw
        Finally
            ProcessingStopwatch.Stop()
            RaiseEvent DetailedProgressChanged(ActionResultItem.ActionStatus.Informational, "Finished processing all accounts. Elapsed time: " & ProcessingStopwatch.Elapsed.TotalSeconds & " seconds")
        End Try

        'Boom!
        Return SuccessCount

    End Function

    Public Function CompareTo(other As ActionSequence) As Integer Implements IComparable(Of ActionSequence).CompareTo
        ' This orders sequences by Name with a case-sensitive, culture-sensitive comparison. A
        ' Nothing name sorts first.
        Return String.Compare(Name, other.Name)
    End Function

End Class
