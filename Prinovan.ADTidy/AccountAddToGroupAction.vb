' Adds every account named in TargetAccounts' keys to one group, which is found by matching its CN
' against ParameterString. The group is looked up once and held in GroupEntry. Each account is
' then found by sAMAccountName with the same searcher, checked for existing membership through
' ActiveDirectoryHelper, and added with the group's ADSI Add method. Every outcome for an account
' is reported through ProgressUpdated, and Completed reports how many accounts were actually
' added.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

Public Class AccountAddToGroupAction
Inherits AccountAction

Public Overrides Sub PerformAction()
    ' Declared outside the Try so the Finally block can close it on every path, including the
    ' early Exit Sub returns.
    Dim GroupEntry As DirectoryEntry = Nothing

    AccountsModified = 0

    Try
        ' Connect to the domain & fetch the group from AD
        Using DomainEntry As DirectoryEntry = Domain.GetDomain(DomainContext).GetDirectoryEntry
            Using Searcher As New DirectorySearcher(DomainEntry)
                Searcher.PageSize = 1000
                ' Escaping keeps a name such as "Sales (UK)" from breaking the filter, because it
                ' becomes "Sales \28UK\29".
                Searcher.Filter = "(&(ObjectClass=Group)(CN=" + EscapeLdapFilterValue(ParameterString) + "))"
                Searcher.PropertiesToLoad.Add("sAMAccountName")

                Try
                    Dim SearchResult As SearchResult = Searcher.FindOne()

                    If SearchResult Is Nothing Then
                        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The group " + ParameterString + " could not be found"))
                        OnCompleted(Me, False, AccountsModified)
                        ' Exit Sub still runs the outer Finally but skips the closing OnCompleted
                        ' call, so Completed is not raised a second time on this path.
                        Exit Sub
                    End If

                    GroupEntry = SearchResult.GetDirectoryEntry
                Catch ex As Exception
                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "Error encountered whilst trying to access group " + ParameterString + " : " + ex.Message))
                    OnCompleted(Me, False, AccountsModified)
                    Exit Sub
                End Try

                ' Iterate through the accounts passed to this action & add them to the group
                For Each Username As String In TargetAccounts.Keys
                    ' Cancellation is checked only between accounts, so an add already under way
                    ' finishes first, and the count passed on covers the accounts added so far.
                    If Cancelled = True Then
                        OnCompleted(Me, True, AccountsModified)
                        Exit Sub
                    End If

                    ' Null or empty keys are skipped without any progress event.
                    If Not String.IsNullOrEmpty(Username) Then
                        Try
                            ' Replacing the group filter makes the searcher look for user objects
                            ' from here on. primaryGroupID must be loaded because both membership
                            ' checks below read it from the search result.
                            Searcher.Filter = "sAMAccountName=" + EscapeLdapFilterValue(Username)
                            Searcher.PropertiesToLoad.Add("primaryGroupID")
                            Dim SearchResult As SearchResult = Searcher.FindOne

                            If SearchResult IsNot Nothing Then
                                ' Check whether this user is already a direct or inherited member of the specified group
                                If ActiveDirectoryHelper.IsPrimaryGroup(GroupEntry, CInt(SearchResult.Properties("primaryGroupID")(0))) = True _
                                    OrElse ActiveDirectoryHelper.IsGroupMember(GroupEntry, SearchResult.Path, CInt(SearchResult.Properties("primaryGroupID")(0))) = True Then
                                    OnProgressUpdated(Me, New AccountActionEventArgs(Username + " is already a member of the group " + ParameterString, String.Empty, String.Empty))
                                Else
                                    ' Not a member, so add and increment the counter of modified accounts
                                    GroupEntry.Invoke("Add", New Object() {SearchResult.Path})
                                    ' Only a real add raises the count; accounts already in the
                                    ' group are reported as information and are not counted.
                                    AccountsModified += 1
                                    OnProgressUpdated(Me, New AccountActionEventArgs("Successfully added " + Username + " to group " + ParameterString, String.Empty, String.Empty))
                                End If
                            Else
                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " + Username + " could not be found in the domain", String.Empty))
                            End If
                        Catch TIex As System.Reflection.TargetInvocationException
                            ' Invoke calls the ADSI method by reflection, so a directory failure
                            ' arrives wrapped, and the inner exception carries the useful message
                            ' when there is one.
                            If TIex.InnerException IsNot Nothing Then
                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to add the account " + Username + " to group " + ParameterString + " - " + TIex.InnerException.Message.Trim, String.Empty))
                            Else
                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to add the account " + Username + " to group " + ParameterString + " - " + TIex.Message.Trim, String.Empty))
                            End If
                        Catch ex As Exception
                            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to add the account " + Username + " to group " + ParameterString + " - " + ex.Message.Trim, String.Empty))
                        End Try
                    End If
                Next
            End Using
        End Using
    Catch ex As Exception
        ' Reached when the domain or its directory entry cannot be obtained, or when something
        ' outside the per-account handlers throws; the run still ends with the Completed call
        ' below.
        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The following error was encountered whilst attempting to bind to the domain: " + ex.Message))
    Finally
        If GroupEntry IsNot Nothing Then GroupEntry.Close()
        GroupEntry = Nothing
    End Try

    OnCompleted(Me, False, AccountsModified)
End Sub

Public Overrides ReadOnly Property Type() As AccountAction.AccountActionType
    Get
        Return AccountActionType.AddToGroup
    End Get
End Property
End Class
