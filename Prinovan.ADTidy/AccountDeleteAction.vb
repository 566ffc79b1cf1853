' Deletes every account named in TargetAccounts' keys from the domain, finding each one by
' sAMAccountName through a single searcher rooted at the domain entry. Each account is handled in
' its own Try, so a failure is reported as a warning through ProgressUpdated and the loop moves
' on. Completed carries the number of accounts actually deleted.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

Public Class AccountDeleteAction
Inherits AccountAction

Public Overrides ReadOnly Property Type() As AccountActionType
    Get
        Return AccountActionType.Delete
    End Get
End Property

Public Overrides Sub PerformAction()
    AccountsModified = 0

    Try
        Using DomainEntry As DirectoryEntry = Domain.GetDomain(DomainContext).GetDirectoryEntry
            Using Searcher As New DirectorySearcher(DomainEntry)
                Searcher.PageSize = 1000
                Searcher.PropertiesToLoad.Add("sAMAccountName")

                For Each Username As String In TargetAccounts.Keys
                    ' Checked before each account, so a cancelled run stops between deletions and
                    ' reports how many accounts were removed up to then.
                    If Cancelled = True Then
                        OnCompleted(Me, True, AccountsModified)
                        Exit Sub
                    End If

                    If Not String.IsNullOrEmpty(Username) Then
                        Try
                            ' Escaped so that a name like "j*" is searched literally as "j\2a",
                            ' rather than matching every name that starts with j.
                            Searcher.Filter = "sAMAccountName=" + EscapeLdapFilterValue(Username)
                            Dim SearchResult As SearchResult = Searcher.FindOne()

                            If SearchResult IsNot Nothing Then
                                Using UserEntry As DirectoryEntry = SearchResult.GetDirectoryEntry
                                    ' DeleteTree removes the account together with any child
                                    ' objects beneath it.
                                    UserEntry.DeleteTree()
                                    UserEntry.CommitChanges()
                                    ' The count is raised only after CommitChanges returns, so a
                                    ' failed commit goes to the catch below without being counted.
                                    AccountsModified += 1
                                    UserEntry.Close()
                                    OnProgressUpdated(Me, New AccountActionEventArgs("Successfully deleted " + Username, String.Empty, String.Empty))
                                End Using
                            Else
                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " + Username + " could not be found in the domain", String.Empty))
                            End If
                        Catch ex As Exception
                            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to delete the account " + Username + " - " + ex.Message.Trim, String.Empty))
                        End Try
                    End If
                Next
            End Using
        End Using
    Catch ex As Exception
        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The following error was encountered whilst attempting to bind to the domain: " + ex.Message))
    End Try

    OnCompleted(Me, False, AccountsModified)
End Sub
End Class
