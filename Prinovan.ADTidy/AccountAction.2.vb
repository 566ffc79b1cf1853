Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Reflection


''' <summary>
''' Sub-class of AccountAction which performs a "HideFromAddressBook" operation.
''' </summary>
''' <remarks>Performs an action on or more Active Directory user accounts.</remarks>
Public Class AccountHideFromGALAction
    Inherits AccountAction


#Region " Public Methods "

    ''' <summary>
    ''' Performs the action.
    ''' </summary>
    Public Overrides Sub PerformAction()

        'Reset counter
        Me.AccountsModified = 0

        Try
            Using currentDomainEntry As DirectoryEntry = Domain.GetDomain(Me.DomainContext).GetDirectoryEntry()
                Using directorySearcher As DirectorySearcher = New DirectorySearcher(currentDomainEntry)
                    directorySearcher.PageSize = 1000
                    directorySearcher.PropertiesToLoad.AddRange(New String() {"sAMAccountName", "msExchHideFromAddressLists"})

                    For Each userAccount As String In Me.TargetAccounts.Keys
                        If Me.Cancelled = True Then
                            ' Returning inside the Try skips the OnCompleted call at the end,
                            ' so OnCompleted is raised exactly once, with cancelled set to
                            ' True. The Using blocks still dispose the searcher and the domain
                            ' entry.
                            OnCompleted(Me, True, Me.AccountsModified)
                            Return
                        Else

                            ' Empty names are skipped without any progress message and are not
                            ' counted.
                            If String.IsNullOrEmpty(userAccount) = False Then
                                Try
                                    ' The backslash must be escaped first. Otherwise the
                                    ' backslashes added for *, ( and ) would be escaped a
                                    ' second time. For example, a*b becomes a\2ab, and a\b
                                    ' becomes a\5cb.
                                    directorySearcher.Filter = "sAMAccountName=" & userAccount.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                                    Dim directorySearchResult As SearchResult = directorySearcher.FindOne

                                    If (Not (directorySearchResult) Is Nothing) Then
                                        Using userAccountTarget As DirectoryEntry = directorySearchResult.GetDirectoryEntry
                                            ' CBool(Nothing) is False, so an account with no
                                            ' msExchHideFromAddressLists value is treated as
                                            ' visible and gets hidden.
                                            Dim isHidden As Boolean = CBool(userAccountTarget.Properties("msExchHideFromAddressLists").Value)

                                            If isHidden = False Then
                                                userAccountTarget.Properties("msExchHideFromAddressLists").Value = True
                                                ' Assigning Nothing clears showInAddressBook. The
                                                ' next CommitChanges writes both changes in one
                                                ' call.
                                                userAccountTarget.Properties("showInAddressBook").Value = Nothing
                                                userAccountTarget.CommitChanges()
                                                ' The count only rises after CommitChanges succeeds.
                                                ' A failed commit jumps to the catch and leaves the
                                                ' count unchanged.
                                                Me.AccountsModified += 1
                                                userAccountTarget.Close()
                                                OnProgressUpdated(Me, New AccountActionEventArgs(userAccount & " is now hidden from Exchange address lists", String.Empty, String.Empty))
                                            Else
                                                ' Accounts that are already hidden are reported but
                                                ' not counted, so a second run over the same list
                                                ' reports zero modified.
                                                OnProgressUpdated(Me, New AccountActionEventArgs(userAccount & " is already hidden from Exchange address lists", String.Empty, String.Empty))
                                            End If
                                        End Using
                                    Else
                                        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " & userAccount & " could not be found in the domain", String.Empty))
                                    End If

                                Catch ex As Exception
                                    ' The per-account catch lets one failing account be
                                    ' reported without stopping the rest of the list.
                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to hide the account " & userAccount & " from exchange address lists - " & ex.Message.Trim, String.Empty))
                                End Try
                            End If

                        End If

                    Next
                End Using
            End Using
        Catch ex As Exception
            ' Failure to reach the domain or create the searcher lands here. It is reported in
            ' the third argument, while per-account failures use the second. The run still
            ' ends with OnCompleted below.
            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The following error was encountered whilst attempting to bind to the domain: " & ex.Message))
        End Try

        ' This is reached after a normal finish or a bind failure, never after a cancel, so
        ' OnCompleted is raised once with cancelled set to False.
        OnCompleted(Me, False, Me.AccountsModified)

    End Sub

#End Region

#Region " MyBase "

    ''' <summary>
    ''' Gets the type of action represented by the instance.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As AccountAction.AccountActionType
        Get
            Return AccountAction.AccountActionType.HideFromAddressBook
        End Get
    End Property

#End Region

End Class


''' <summary>
''' Sub-class of AccountAction which performs a "Move" operation.
''' </summary>
''' <remarks>Performs an action on or more Active Directory user accounts.</remarks>
Public Class AccountMoveAction
    Inherits AccountAction


#Region " Public Methods "

    ''' <summary>
    ''' Performs the action.
    ''' </summary>
    Public Overrides Sub PerformAction()

        'Reset counter
        Me.AccountsModified = 0

        Try
            Using currentDomainEntry As DirectoryEntry = Domain.GetDomain(Me.DomainContext).GetDirectoryEntry()
                Using directorySearcher As DirectorySearcher = New DirectorySearcher(currentDomainEntry)
                    directorySearcher.PageSize = 1000
                    directorySearcher.PropertiesToLoad.Add("sAMAccountName")

                    For Each userAccount As String In Me.TargetAccounts.Keys
                        If Me.Cancelled = True Then
                            ' The Return still passes through the Finally block, so the
                            ' destination entry is closed on cancel as well.
                            OnCompleted(Me, True, Me.AccountsModified)
                            Return
                        Else

                            If String.IsNullOrEmpty(userAccount) = False Then
                                Try
                                    directorySearcher.Filter = "sAMAccountName=" & userAccount.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                                    Dim directorySearchResult As SearchResult = directorySearcher.FindOne

                                    If (Not (directorySearchResult) Is Nothing) Then

                                        Using userAccountTarget As DirectoryEntry = directorySearchResult.GetDirectoryEntry
                                            userAccountTarget.MoveTo(Me.ParameterDirectoryEntry)
                                            userAccountTarget.CommitChanges()
                                            Me.AccountsModified += 1
                                            userAccountTarget.Close()
                                            OnProgressUpdated(Me, New AccountActionEventArgs(userAccount & " has been successfully moved", String.Empty, String.Empty))
                                        End Using

                                    Else
                                        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " & userAccount & " could not be found in the domain", String.Empty))
                                    End If
                                Catch ex As Exception
                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to move the account " & userAccount & " - " & ex.Message.Trim, String.Empty))
                                End Try
                            End If

                        End If

                    Next
                End Using
            End Using
        Catch ex As Exception
            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The following error was encountered whilst attempting to bind to the domain: " & ex.Message))
        Finally
            ' The destination entry is closed on every exit path: normal end, cancel, and
            ' failure to bind to the domain.
            Me.ParameterDirectoryEntry.Close()
        End Try

        OnCompleted(Me, False, Me.AccountsModified)

    End Sub

#End Region

#Region " MyBase "

    ''' <summary>
    ''' Gets the type of action represented by the instance.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As AccountAction.AccountActionType
        Get
            Return AccountAction.AccountActionType.Move
        End Get
    End Property

#End Region

End Class


''' <summary>
''' Sub-class of AccountAction which performs a "RemoveFromAllGroups" operation.
''' </summary>
''' <remarks>Performs an action on or more Active Directory user accounts.</remarks>
Public Class AccountRemoveAllGroupsAction
    Inherits AccountAction


#Region " Public Methods "

    ''' <summary>
    ''' Performs the action.
    ''' </summary>
    Public Overrides Sub PerformAction()

        'Reset counter
        Me.AccountsModified = 0

        Try

            Using currentDomainEntry As DirectoryEntry = Domain.GetDomain(Me.DomainContext).GetDirectoryEntry()
                Using directorySearcher As DirectorySearcher = New DirectorySearcher(currentDomainEntry)

                    directorySearcher.PropertiesToLoad.Add("sAMAccountName")
                    directorySearcher.PropertiesToLoad.Add("memberOf")

                    For Each userAccount As String In Me.TargetAccounts.Keys
                        If Me.Cancelled = True Then
                            OnCompleted(Me, True, Me.AccountsModified)
                            Return

                        Else

                            Try

                                directorySearcher.Filter = "sAMAccountName=" & userAccount.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                                Dim directorySearchResult As SearchResult = directorySearcher.FindOne

                                If (Not (directorySearchResult) Is Nothing) Then

                                    ' memberOf does not list the account's primary group, so
                                    ' that membership is never touched here. If the attribute
                                    ' is absent, the collection is empty and the loop body
                                    ' never runs.
                                    Dim directorySearchResultProperties As ResultPropertyValueCollection = directorySearchResult.Properties("memberOf")

                                    ' The account is counted once however many groups it
                                    ' leaves. An account removed from three groups adds 1 to
                                    ' AccountsModified.
                                    Dim accountModifierFlag As Boolean = False
                                    ' The flag stays True only when memberOf has no values,
                                    ' because the first value clears it.
                                    Dim accountSkippedFlag As Boolean = True

                                    For Each Item As String In directorySearchResultProperties

                                        accountSkippedFlag = False

                                        ' Cancellation is also checked between groups, because
                                        ' a single account can belong to many groups.
                                        If Me.Cancelled = True Then

                                            ' If the run is cancelled part way through an
                                            ' account's groups, the account still counts when at
                                            ' least one removal has already happened.
                                            If accountModifierFlag = True Then
                                                Me.AccountsModified += 1
                                            End If

                                            OnCompleted(Me, True, Me.AccountsModified)
                                            Return

                                        Else

                                            Try

                                                ' This takes the first RDN of the group's
                                                ' distinguished name and drops its three-character
                                                ' "CN=" prefix. For example, CN=Sales,OU=Groups,DC=x
                                                ' becomes Sales.
                                                Dim currentGroupCanonicalName As String = Item.Substring(0, Item.IndexOf(",")).Remove(0, 3)
                                                ' The account searcher is reused for the group
                                                ' lookup, which overwrites its filter. The group is
                                                ' found by its full distinguished name, as memberOf
                                                ' gives it, so a group of the same name elsewhere is
                                                ' not taken. The account filter is rebuilt before the
                                                ' next account. directorySearchResult is a separate
                                                ' object, so its Path stays valid for the Remove below.
                                                directorySearcher.Filter = ("(&(ObjectClass=Group)(distinguishedName=" & (Item.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29") & "))"))
                                                Dim groupSearchResult As SearchResult = directorySearcher.FindOne

                                                If (groupSearchResult Is Nothing) Then

                                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The group " & (currentGroupCanonicalName & " could not be found")))
                                                    ' Continue For applies to the innermost loop, so
                                                    ' only this group is skipped and the account's other
                                                    ' groups are still processed.
                                                    Continue For

                                                Else

                                                    Using groupAccountTarget As DirectoryEntry = groupSearchResult.GetDirectoryEntry

                                                        ' Invoke calls the group's Remove method with the
                                                        ' account's ADsPath. Errors raised by that call
                                                        ' arrive wrapped in a TargetInvocationException,
                                                        ' which is why the inner message is unwrapped below.
                                                        groupAccountTarget.Invoke("Remove", New Object() {directorySearchResult.Path})
                                                        accountModifierFlag = True
                                                        OnProgressUpdated(Me, New AccountActionEventArgs("Successfully removed " & (userAccount & (" from group " & currentGroupCanonicalName)), String.Empty, String.Empty))

                                                    End Using

                                                End If

                                            Catch ex As TargetInvocationException

                                                ' Reporting the inner exception gives the
                                                ' directory's own error text instead of the generic
                                                ' reflection wrapper message.
                                                If (Not (ex.InnerException) Is Nothing) Then
                                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, (("Error encountered whilst trying to remove " & (userAccount & (" from group " & (Item & " - "))) & ex.InnerException.Message.Trim)), String.Empty))
                                                Else
                                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, (("Error encountered whilst trying to remove " & (userAccount & (" from group " & (Item & " - "))) & ex.Message.Trim)), String.Empty))
                                                End If

                                            Catch ex As Exception
                                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "Error encountered whilst trying to remove " & (userAccount & (" from group " & (Item & ": "))) & ex.Message))

                                            End Try

                                        End If

                                    Next

                                    If accountModifierFlag = True Then
                                        Me.AccountsModified += 1
                                    End If

                                    If accountSkippedFlag = True Then
                                        OnProgressUpdated(Me, New AccountActionEventArgs(userAccount & " is not a member of any groups (other than their primary group)", String.Empty, String.Empty))
                                    End If

                                Else
                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " & userAccount & " could not be found in the domain", String.Empty))
                                End If

                            Catch ex As Exception
                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to get group membership for the account " & userAccount & " - " & ex.Message.Trim, String.Empty))
                            End Try

                        End If

                    Next
                End Using
            End Using
        Catch ex As Exception
            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The following error was encountered whilst attempting to bind to the domain: " & ex.Message))
        End Try

        OnCompleted(Me, False, Me.AccountsModified)

    End Sub

#End Region

#Region " MyBase "

    ''' <summary>
    ''' Gets the type of action represented by the instance.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As AccountAction.AccountActionType
        Get
            Return AccountAction.AccountActionType.RemoveFromAllGroups
        End Get
    End Property

#End Region

End Class


''' <summary>
''' Sub-class of AccountAction which performs a "RemoveFromGroup" operation.
''' </summary>
''' <remarks>Performs an action on or more Active Directory user accounts.</remarks>
Public Class AccountRemoveGroupAction
    Inherits AccountAction


#Region " Public Methods "

    ''' <summary>
    ''' Performs the action.
    ''' </summary>
    Public Overrides Sub PerformAction()

        ' This is declared outside the Try so the Finally block can close it, including after
        ' the early Returns.
        Dim groupAccount As DirectoryEntry = Nothing

        'Reset counter
        Me.AccountsModified = 0

        Try
            Using currentDomainEntry As DirectoryEntry = Domain.GetDomain(Me.DomainContext).GetDirectoryEntry()
                Using directorySearcher As DirectorySearcher = New DirectorySearcher(currentDomainEntry)
                    directorySearcher.PageSize = 1000

                    ' A Nothing ParameterString is treated as an empty group name instead of
                    ' throwing on Replace.
                    Dim escapedGroupName As String = If(Me.ParameterString, String.Empty).Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                    directorySearcher.Filter = "(&(ObjectClass=Group)(CN=" & escapedGroupName & "))"
                    directorySearcher.PropertiesToLoad.Add("sAMAccountName")

                    Dim directorySearchResult As SearchResult
                    Try
                        ' The group is looked up once before the account loop, and the same
                        ' entry is used for every account.
                        directorySearchResult = directorySearcher.FindOne

                        If directorySearchResult Is Nothing Then
                            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The group " & Me.ParameterString & " could not be found"))
                            ' No account is touched when the group cannot be resolved. The
                            ' Return still runs the Finally block but skips the final
                            ' OnCompleted, so OnCompleted is raised once.
                            OnCompleted(Me, False, Me.AccountsModified)
                            Return
                        Else
                            groupAccount = directorySearchResult.GetDirectoryEntry
                        End If
                    Catch ex As Exception
                        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "Error encountered whilst trying to access group " & Me.ParameterString & " : " & ex.Message))
                        OnCompleted(Me, False, Me.AccountsModified)
                        Return
                    End Try


                    For Each userAccount As String In Me.TargetAccounts.Keys
                        If Me.Cancelled = True Then
                            OnCompleted(Me, True, Me.AccountsModified)
                            Return
                        Else

                            If String.IsNullOrEmpty(userAccount) = False Then
                                Try

                                    directorySearcher.Filter = "sAMAccountName=" & userAccount.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                                    directorySearcher.PropertiesToLoad.Add("primaryGroupID")

                                    directorySearchResult = directorySearcher.FindOne
                                    If (Not (directorySearchResult) Is Nothing) Then

                                        ' The primary-group test runs before the membership
                                        ' test, so an account whose primary group is this one
                                        ' gets the cannot-be-removed message instead of a
                                        ' Remove attempt. If the result has no primaryGroupID
                                        ' value, Item(0) throws and the account is reported by
                                        ' the general catch.
                                        If ActiveDirectoryHelper.IsPrimaryGroup(groupAccount, CInt(directorySearchResult.Properties("primaryGroupID").Item(0))) = True Then
                                            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, Me.ParameterString & " is the primary group for account " & userAccount & " so the account cannot be removed", String.Empty))
                                            Continue For
                                        End If

                                        ' Accounts that are not members are reported but not
                                        ' counted, so AccountsModified counts only actual
                                        ' removals.
                                        If ActiveDirectoryHelper.IsGroupMember(groupAccount, directorySearchResult.Path, CInt(directorySearchResult.Properties("primaryGroupID").Item(0))) = False Then
                                            OnProgressUpdated(Me, New AccountActionEventArgs(userAccount & " is not a member of the group " & Me.ParameterString, String.Empty, String.Empty))
                                            Continue For
                                        End If

                                        ' No CommitChanges is called after Remove. The change
                                        ' is made by the Invoke call itself.
                                        groupAccount.Invoke("Remove", New Object() {directorySearchResult.Path})
                                        Me.AccountsModified += 1
                                        OnProgressUpdated(Me, New AccountActionEventArgs("Successfully removed " & (userAccount & (" from group " & Me.ParameterString)), String.Empty, String.Empty))

                                    Else
                                        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " & userAccount & " could not be found in the domain", String.Empty))

                                    End If

                                Catch ex As TargetInvocationException

                                    If (Not (ex.InnerException) Is Nothing) Then
                                        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to remove the account " & userAccount & " from group " & Me.ParameterString & " - " & ex.InnerException.Message.Trim, String.Empty))
                                    Else
                                        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to remove the account " & userAccount & " from group " & Me.ParameterString & " - " & ex.Message.Trim, String.Empty))
                                    End If

                                Catch ex As Exception
                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to remove the account " & userAccount & " from group " & Me.ParameterString & " - " & ex.Message.Trim, String.Empty))

                                End Try

                            End If

                        End If

                    Next
                End Using
            End Using
        Catch ex As Exception
            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The following error was encountered whilst attempting to bind to the domain: " & ex.Message))

        Finally
            If groupAccount IsNot Nothing Then groupAccount.Close()
            groupAccount = Nothing

        End Try

        OnCompleted(Me, False, Me.AccountsModified)

    End Sub

#End Region

#Region " MyBase "

    ''' <summary>
    ''' Gets the type of action represented by the instance.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As AccountAction.AccountActionType
        Get
            Return AccountAction.AccountActionType.RemoveFromGroup
        End Get
    End Property

#End Region

End Class


''' <summary>
''' Sub-class of AccountAction which performs a "SetDescription" operation.
''' </summary>
''' <remarks>Performs an action on or more Active Directory user accounts.</remarks>
Public Class AccountSetDescriptionAction
    Inherits AccountAction


#Region " Public Methods "

    ''' <summary>
    ''' Performs the action.
    ''' </summary>
    Public Overrides Sub PerformAction()

        'Reset counter
        Me.AccountsModified = 0

        Try

            Using currentDomainEntry As DirectoryEntry = Domain.GetDomain(Me.DomainContext).GetDirectoryEntry()
                Using directorySearcher As DirectorySearcher = New DirectorySearcher(currentDomainEntry)
                    directorySearcher.PageSize = 1000
                    directorySearcher.PropertiesToLoad.Add("description")
                    Dim replacedString As String

                    For Each userAccount As String In Me.TargetAccounts.Keys
                        If Me.Cancelled = True Then
                            OnCompleted(Me, True, Me.AccountsModified)
                            Return
                        Else

                            ' The template is reloaded from ParameterString for each account
                            ' so that the tokens expand separately per account.
                            replacedString = Me.ParameterString

                            Try
                                ' %LASTLOGON% takes the TargetAccounts value stored for this
                                ' account. The date and time follow the current culture's
                                ' short formats. A Nothing ParameterString throws here and is
                                ' reported for the account.
                                replacedString = replacedString.Replace("%ADMIN%", Environment.UserName).Replace("%CURRENTDATE%", Today.ToShortDateString).Replace("%CURRENTTIME%", Now.ToShortTimeString).Replace("%ACCOUNTNAME%", userAccount).Replace("%LASTLOGON%", Me.TargetAccounts.Item(userAccount))
                            Catch ex As Exception
                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error expanding variables in description string for account " & userAccount & " : " & ex.Message, String.Empty))
                                ' An account whose description cannot be expanded is skipped
                                ' before any directory lookup and is not counted.
                                Continue For
                            End Try

                            Try

                                directorySearcher.Filter = "sAMAccountName=" & userAccount.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                                Dim directorySearchResult As SearchResult = directorySearcher.FindOne

                                If (Not (directorySearchResult) Is Nothing) Then

                                    Using userAccountTarget As DirectoryEntry = directorySearchResult.GetDirectoryEntry
                                        ' Assigning Value replaces the whole existing
                                        ' description rather than appending to it.
                                        userAccountTarget.Properties("description").Value = replacedString
                                        userAccountTarget.CommitChanges()
                                        Me.AccountsModified += 1
                                        userAccountTarget.Close()
                                        OnProgressUpdated(Me, New AccountActionEventArgs("Successfully updated description for " & userAccount, String.Empty, String.Empty))

                                    End Using

                                Else
                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " & userAccount & " could not be found in the domain", String.Empty))
                                End If
                            Catch ex As Exception
                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to update the description of the account " & userAccount & " : " & ex.Message.Trim, String.Empty))
                            End Try

                        End If

                    Next
                End Using
            End Using
        Catch ex As Exception
            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The following error was encountered whilst attempting to bind to the domain: " & ex.Message))
        End Try

        OnCompleted(Me, False, Me.AccountsModified)

    End Sub

#End Region

#Region " MyBase "

    ''' <summary>
    ''' Gets the type of action represented by the instance.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As AccountAction.AccountActionType
        Get
            Return AccountAction.AccountActionType.SetDescription
        End Get
    End Property

#End Region

End Class


''' <summary>
''' Sub-class of AccountAction which performs a "SetExpiryDate" operation.
''' </summary>
''' <remarks>Performs an action on or more Active Directory user accounts.</remarks>
Public Class AccountSetExpiryDateAction
    Inherits AccountAction


#Region " Public Methods "

    ''' <summary>
    ''' Performs the action.
    ''' </summary>
    Public Overrides Sub PerformAction()

        'Reset counter
        Me.AccountsModified = 0

        Try

            Using currentDomainEntry As DirectoryEntry = Domain.GetDomain(Me.DomainContext).GetDirectoryEntry()
                Using directorySearcher As DirectorySearcher = New DirectorySearcher(currentDomainEntry)
                    directorySearcher.PageSize = 1000
                    directorySearcher.PropertiesToLoad.Add("sAMAccountName")

                    For Each userAccount As String In Me.TargetAccounts.Keys
                        If Me.Cancelled = True Then
                            OnCompleted(Me, True, Me.AccountsModified)
                            Return
                        Else

                            Try

                                directorySearcher.Filter = "sAMAccountName=" & userAccount.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                                Dim directorySearchResult As SearchResult = directorySearcher.FindOne

                                If (Not (directorySearchResult) Is Nothing) Then
                                    Using userAccountTarget As DirectoryEntry = directorySearchResult.GetDirectoryEntry

                                        ' accountExpires is a 64-bit large-integer attribute,
                                        ' so the value is written through an IADsLargeInteger
                                        ' object split into two 32-bit halves rather than as a
                                        ' plain Long.
                                        Dim largeInteger As ActiveDirectoryHelper.IADsLargeInteger = New ActiveDirectoryHelper.ADsLargeInteger()
                                        ' ToFileTime converts ParameterDate from local time to
                                        ' UTC using this machine's time zone, and counts in
                                        ' 100-nanosecond intervals. A date before the FILETIME
                                        ' epoch throws here, and the per-account catch reports
                                        ' that account.
                                        Dim dateTicks As Long = Me.ParameterDate.ToFileTime
                                        ' BitConverter.GetBytes follows machine byte order, so
                                        ' on a little-endian machine bytes 0-3 are the low 32
                                        ' bits and bytes 4-7 the high 32 bits. For example,
                                        ' 0x0000000100000002 gives LowPart = 2 and HighPart =
                                        ' 1, and 0x00000000FFFFFFFF gives LowPart = -1,
                                        ' because ToInt32 reads the same bits as a signed
                                        ' value.
                                        Dim bytes() As Byte = BitConverter.GetBytes(dateTicks)
                                        largeInteger.LowPart = BitConverter.ToInt32(bytes, 0)
                                        largeInteger.HighPart = BitConverter.ToInt32(bytes, 4)
                                        ' This replaces any expiry date the account already
                                        ' has.
                                        userAccountTarget.Properties("accountExpires").Value = largeInteger

                                        userAccountTarget.CommitChanges()
                                        Me.AccountsModified += 1
                                        userAccountTarget.Close()
                                        OnProgressUpdated(Me, New AccountActionEventArgs("Successfully set expiry date for " & userAccount, String.Empty, String.Empty))

                                    End Using

                                Else
                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " & userAccount & " could not be found in the domain", String.Empty))
                                End If
                            Catch ex As Exception
                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to set expiry date for the account " & userAccount & " - " & ex.Message.Trim, String.Empty))
                            End Try

                        End If

                    Next
                End Using
            End Using
        Catch ex As Exception
            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The following error was encountered whilst attempting to bind to the domain: " & ex.Message))
        End Try

        OnCompleted(Me, False, Me.AccountsModified)

    End Sub

#End Region

#Region " MyBase "

    ''' <summary>
    ''' Gets the type of action represented by the instance.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As AccountAction.AccountActionType
        Get
            Return AccountAction.AccountActionType.Expire
        End Get
    End Property

#End Region

End Class
