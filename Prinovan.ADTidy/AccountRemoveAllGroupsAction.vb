' Strips each named Active Directory account out of every group listed in its memberOf attribute.
' One searcher bound to the current domain finds each account by sAMAccountName and, inside the
' inner loop, finds each group by distinguished name. The group's ADSI Remove method is then
' invoked with the account's path. AccountsModified counts accounts that lost at least one group,
' not individual removals. OnCompleted is raised once per call: with True if Cancelled is seen
' between accounts or between groups, and with False otherwise.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Reflection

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
                    ' memberOf does not list the primary group, so that membership is never
                    ' touched here. The message at the end of an account says so when no other
                    ' groups are listed.
                    directorySearcher.PropertiesToLoad.Add("memberOf")

                    For Each userAccount As String In Me.TargetAccounts.Keys
                        If Me.Cancelled = True Then
                            OnCompleted(Me, True, Me.AccountsModified)
                            Return

                        Else

                            Try

                                ' Backslash is escaped first so the escapes added for *, ( and )
                                ' are not escaped again.
                                directorySearcher.Filter = "sAMAccountName=" & userAccount.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                                Dim directorySearchResult As SearchResult = directorySearcher.FindOne

                                If directorySearchResult IsNot Nothing Then

                                    Dim directorySearchResultProperties As ResultPropertyValueCollection = directorySearchResult.Properties("memberOf")

                                    ' accountModifierFlag turns True on the first successful
                                    ' removal. accountSkippedFlag stays True only when memberOf
                                    ' has no values, and that is the only case that produces the
                                    ' not-a-member message.
                                    Dim accountModifierFlag As Boolean = False
                                    Dim accountSkippedFlag As Boolean = True

                                    For Each Item As String In directorySearchResultProperties

                                        accountSkippedFlag = False

                                        ' Cancellation is also checked before each group, so a
                                        ' long memberOf list can be stopped part way. An account
                                        ' that has already lost a group is counted before
                                        ' OnCompleted reports True.
                                        If Me.Cancelled = True Then

                                            If accountModifierFlag = True Then
                                                Me.AccountsModified += 1
                                            End If

                                            OnCompleted(Me, True, Me.AccountsModified)
                                            Return

                                        Else

                                            Try

                                                ' This takes the text before the first comma and
                                                ' drops the leading CN=; for example,
                                                ' CN=Sales,OU=Groups,DC=example,DC=com gives Sales.
                                                ' The result is used only in messages. A value with
                                                ' no comma makes IndexOf return -1 and Substring
                                                ' throw, and the generic catch below reports it.
                                                Dim currentGroupCommonName As String = Item.Substring(0, Item.IndexOf(",")).Remove(0, 3)
                                                ' The account searcher is reused for the group
                                                ' lookup, which overwrites its filter. The group is
                                                ' found by its full distinguished name, as memberOf
                                                ' gives it, so a group of the same name elsewhere is
                                                ' not taken. The account filter is rebuilt before the
                                                ' next account. directorySearchResult is a separate
                                                ' object, so its Path stays valid for the Remove below.
                                                directorySearcher.Filter = "(&(ObjectClass=Group)(distinguishedName=" & Item.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29") & "))"
                                                Dim groupSearchResult As SearchResult = directorySearcher.FindOne

                                                If groupSearchResult Is Nothing Then

                                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The group " & currentGroupCommonName & " could not be found"))
                                                    ' Continue For moves on to the next group of the
                                                    ' same account and leaves accountModifierFlag as it
                                                    ' was.
                                                    Continue For

                                                Else

                                                    Using groupAccountTarget As DirectoryEntry = groupSearchResult.GetDirectoryEntry

                                                        ' The Remove call goes through reflection to the
                                                        ' group's ADSI object, so any error it raises
                                                        ' arrives wrapped in a TargetInvocationException.
                                                        groupAccountTarget.Invoke("Remove", New Object() {directorySearchResult.Path})
                                                        accountModifierFlag = True
                                                        OnProgressUpdated(Me, New AccountActionEventArgs("Successfully removed " & userAccount & " from group " & currentGroupCommonName, String.Empty, String.Empty))

                                                    End Using

                                                End If

                                            Catch ex As TargetInvocationException

                                                ' The inner exception holds the directory's own
                                                ' message, so it is preferred when present. These
                                                ' errors go in the second message argument, while
                                                ' the other exceptions below go in the third.
                                                If ex.InnerException IsNot Nothing Then
                                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to remove " & userAccount & " from group " & Item & " - " & ex.InnerException.Message.Trim, String.Empty))
                                                Else
                                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to remove " & userAccount & " from group " & Item & " - " & ex.Message.Trim, String.Empty))
                                                End If

                                            Catch ex As Exception
                                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "Error encountered whilst trying to remove " & userAccount & " from group " & Item & ": " & ex.Message))

                                            End Try

                                        End If

                                    Next

                                    ' For example, an account removed from three groups adds 1
                                    ' here, and an account whose every removal failed adds
                                    ' nothing.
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
                                ' Errors in looking up the account itself, outside any group, are
                                ' reported here, and the loop moves on to the next account.
                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to get group membership for the account " & userAccount & " - " & ex.Message.Trim, String.Empty))
                            End Try

                        End If

                    Next
                End Using
            End Using
        Catch ex As Exception
            ' Binding failures are reported in the third message argument, and OnCompleted with
            ' False still follows.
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
