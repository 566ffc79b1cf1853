' Enables every account named in TargetAccounts' keys by clearing the &H2 bit of its
' userAccountControl attribute, which is the reverse of the disable action. Accounts are found by
' sAMAccountName through a single domain-wide searcher, each in its own Try. Results are reported
' through ProgressUpdated, and the number of accounts changed is passed to Completed.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

''' <summary>
''' Action to enable disabled accounts
''' </summary>
Public Class AccountEnableAction
Inherits AccountAction

Public Overrides ReadOnly Property Type() As AccountActionType
    Get
        Return AccountActionType.Enable
    End Get
End Property

Public Overrides Sub PerformAction()
    AccountsModified = 0

    Try
        Using DomainEntry As DirectoryEntry = Domain.GetDomain(DomainContext).GetDirectoryEntry
            Using Searcher As New DirectorySearcher(DomainEntry)
                Searcher.PageSize = 1000
                Searcher.PropertiesToLoad.Add("description")

                For Each Username As String In TargetAccounts.Keys
                    ' Checked before each account, so a run stops between accounts and Completed
                    ' reports the accounts enabled so far.
                    If Cancelled = True Then
                        OnCompleted(Me, True, AccountsModified)
                        Exit Sub
                    End If

                    Try
                        ' Find & connect to the requested user account
                        Searcher.Filter = "sAMAccountName=" + EscapeLdapFilterValue(Username)
                        Dim SearchResult As SearchResult = Searcher.FindOne()

                        If SearchResult IsNot Nothing Then
                            Using UserEntry As DirectoryEntry = SearchResult.GetDirectoryEntry
                                ' Read from the directory entry, because the searcher is only
                                ' asked to load description.
                                Dim flags As Integer = CInt(UserEntry.Properties("userAccountControl").Value)

                                ' Check that the user is not already enabled
                                If (flags And &H2I) <> 0 Then
                                    ' And Not clears just the disable bit and keeps every other
                                    ' flag: for example, 514 becomes 512, while 512 never reaches
                                    ' this line.
                                    UserEntry.Properties("userAccountControl").Value = flags And Not &H2I
                                    UserEntry.CommitChanges()
                                    ' Only accounts that really changed are counted; accounts that
                                    ' are already enabled take the Else branch.
                                    AccountsModified += 1
                                    UserEntry.Close()
                                    OnProgressUpdated(Me, New AccountActionEventArgs("Successfully enabled " + Username, String.Empty, String.Empty))
                                Else
                                    OnProgressUpdated(Me, New AccountActionEventArgs(Username + " is already enabled", String.Empty, String.Empty))
                                End If
                            End Using
                        Else
                            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " + Username + " could not be found in the domain", String.Empty))
                        End If
                    Catch ex As Exception
                        ' Lookup, conversion and commit failures are reported as warnings for this
                        ' account only, and the loop carries on.
                        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to enable the account " + Username + " - " + ex.Message.Trim, String.Empty))
                    End Try
                Next
            End Using
        End Using
    Catch ex As Exception
        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The following error was encountered whilst attempting to bind to the domain: " + ex.Message))
    End Try

    OnCompleted(Me, False, AccountsModified)
End Sub
End Class
