' Disables every account named in TargetAccounts' keys by setting the &H2 bit of its
' userAccountControl attribute. Each account is found by sAMAccountName through a single searcher
' rooted at the domain, and handled in its own Try so that one failure does not stop the rest.
' Results are reported through ProgressUpdated, and Completed gives the number of accounts
' changed.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

Public Class AccountDisableAction
Inherits AccountAction

Public Overrides ReadOnly Property Type() As AccountActionType
    Get
        Return AccountActionType.Disable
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
                    ' Cancellation is honoured only between accounts, and the count so far is
                    ' passed on with Completed.
                    If Cancelled = True Then
                        OnCompleted(Me, True, AccountsModified)
                        Exit Sub
                    End If

                    If Not String.IsNullOrEmpty(Username) Then
                        Try
                            Searcher.Filter = "sAMAccountName=" + EscapeLdapFilterValue(Username)
                            Dim SearchResult As SearchResult = Searcher.FindOne()

                            If SearchResult IsNot Nothing Then
                                ' Connect to and retrieve the user account
                                Using UserEntry As DirectoryEntry = SearchResult.GetDirectoryEntry
                                    ' Read from the directory entry rather than the search result,
                                    ' because the searcher loads only sAMAccountName.
                                    Dim flags As Integer = CInt(UserEntry.Properties("userAccountControl").Value)

                                    ' Check it is not already disabled
                                    If (flags And &H2I) = 0 Then
                                        ' Or sets only the disable bit and keeps all the others:
                                        ' for example, 512 becomes 514, while 514 is already left
                                        ' alone by the check above.
                                        UserEntry.Properties("userAccountControl").Value = flags Or &H2I
                                        UserEntry.CommitChanges()
                                        ' Accounts that are already disabled fall to the Else
                                        ' branch and are not counted.
                                        AccountsModified += 1
                                        UserEntry.Close()
                                        OnProgressUpdated(Me, New AccountActionEventArgs("Successfully disabled " + Username, String.Empty, String.Empty))
                                    Else
                                        OnProgressUpdated(Me, New AccountActionEventArgs(Username + " is already disabled", String.Empty, String.Empty))
                                    End If
                                End Using
                            Else
                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " + Username + " could not be found in the domain", String.Empty))
                            End If
                        Catch ex As Exception
                            ' Covers failures in the lookup, the conversion or the commit; the
                            ' account is reported as a warning and the loop continues.
                            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to disable the account " + Username + " - " + ex.Message.Trim, String.Empty))
                        End Try
                    End If
                Next
            End Using
        End Using
    Catch ex As Exception
        ' Only failures outside the per-account Try, such as binding to the domain, end up here;
        ' Completed is still raised below.
        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The following error was encountered whilst attempting to bind to the domain: " + ex.Message))
    End Try

    OnCompleted(Me, False, AccountsModified)
End Sub
End Class
