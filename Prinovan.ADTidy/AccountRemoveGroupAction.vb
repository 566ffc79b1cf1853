' Removes each named Active Directory account from one group, which ParameterString names by
' common name. The group is found once, up front, with a domain-wide searcher and kept open in
' groupAccount. The same searcher is then refiltered by sAMAccountName for each account. For each
' account found, ActiveDirectoryHelper first rules out the group being the account's primary group
' and then confirms membership; only after both checks is the group's ADSI Remove method invoked.
' OnCompleted is raised once per call, including the early exits when the group cannot be found or
' read.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Reflection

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

        ' groupAccount is declared outside the Try so the Finally can close it on every exit. It
        ' stays Nothing when the group lookup fails.
        Dim groupAccount As DirectoryEntry = Nothing

        'Reset counter
        Me.AccountsModified = 0

        Try
            Using currentDomainEntry As DirectoryEntry = Domain.GetDomain(Me.DomainContext).GetDirectoryEntry()
                Using directorySearcher As DirectorySearcher = New DirectorySearcher(currentDomainEntry)
                    directorySearcher.PageSize = 1000

                    ' A null ParameterString is treated as empty before escaping. Backslash goes
                    ' first so the escapes added for *, ( and ) are not escaped again.
                    Dim escapedGroupName As String = If(Me.ParameterString, String.Empty).Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                    ' The group is matched by CN anywhere in the domain. If several groups share
                    ' that CN, FindOne returns only the first.
                    directorySearcher.Filter = "(&(ObjectClass=Group)(CN=" & escapedGroupName & "))"
                    directorySearcher.PropertiesToLoad.Add("sAMAccountName")

                    Dim directorySearchResult As SearchResult
                    Try
                        directorySearchResult = directorySearcher.FindOne

                        If directorySearchResult Is Nothing Then
                            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The group " & Me.ParameterString & " could not be found"))
                            ' With no group there is nothing to do for any account, so the call
                            ' ends with a count of 0. The Finally still runs.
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
                                    ' primaryGroupID is needed for both helper checks below. An
                                    ' account without it makes Item(0) throw, and the generic
                                    ' catch reports that for the account.
                                    directorySearcher.PropertiesToLoad.Add("primaryGroupID")

                                    directorySearchResult = directorySearcher.FindOne
                                    If directorySearchResult IsNot Nothing Then

                                        ' A primary group match is reported and the account is
                                        ' skipped before any membership test or Remove call.
                                        If ActiveDirectoryHelper.IsPrimaryGroup(groupAccount, CInt(directorySearchResult.Properties("primaryGroupID").Item(0))) = True Then
                                            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, Me.ParameterString & " is the primary group for account " & userAccount & " so the account cannot be removed", String.Empty))
                                            Continue For
                                        End If

                                        ' An account that is not a member gets a plain progress
                                        ' message in the first argument and is not counted.
                                        If ActiveDirectoryHelper.IsGroupMember(groupAccount, directorySearchResult.Path, CInt(directorySearchResult.Properties("primaryGroupID").Item(0))) = False Then
                                            OnProgressUpdated(Me, New AccountActionEventArgs(userAccount & " is not a member of the group " & Me.ParameterString, String.Empty, String.Empty))
                                            Continue For
                                        End If

                                        ' This is invoked through reflection on the group's ADSI
                                        ' object, so directory errors arrive as a
                                        ' TargetInvocationException with the directory's message
                                        ' in InnerException.
                                        groupAccount.Invoke("Remove", New Object() {directorySearchResult.Path})
                                        Me.AccountsModified += 1
                                        OnProgressUpdated(Me, New AccountActionEventArgs("Successfully removed " & userAccount & " from group " & Me.ParameterString, String.Empty, String.Empty))

                                    Else
                                        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " & userAccount & " could not be found in the domain", String.Empty))

                                    End If

                                Catch ex As TargetInvocationException

                                    If ex.InnerException IsNot Nothing Then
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
            ' This runs on every exit, including the cancelled Return and the early returns after
            ' a failed group lookup, so the group entry is closed whenever it was opened.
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
