' Deletes the home folder of each account in TargetAccounts' keys, taking the path from the
' account's homeDirectory attribute. Only UNC paths (starting with two backslashes) are deleted,
' and they are deleted recursively; accounts with no path or a local path are reported and
' skipped. When ParameterBoolean is True, each successful deletion is followed by clearing
' homeDirectory and homeDrive on the account. Completed reports how many folders were deleted.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.IO

Public Class AccountDeleteHomeDriveAction
Inherits AccountAction

Public Overrides Sub PerformAction()
    AccountsModified = 0

    Try
        Using DomainEntry As DirectoryEntry = Domain.GetDomain(DomainContext).GetDirectoryEntry
            Using Searcher As New DirectorySearcher(DomainEntry)
                Searcher.PageSize = 1000
                ' homeDirectory has to be loaded here, because the checks below read it from the
                ' search result rather than from the account's directory entry.
                Searcher.PropertiesToLoad.AddRange(New String() {"sAMAccountName", "homeDirectory"})

                For Each Username As String In TargetAccounts.Keys
                    If Cancelled = True Then
                        OnCompleted(Me, True, AccountsModified)
                        Exit Sub
                    End If

                    If Not String.IsNullOrEmpty(Username) Then
                        Try
                            Searcher.Filter = "sAMAccountName=" + EscapeLdapFilterValue(Username)
                            Dim SearchResult As SearchResult = Searcher.FindOne()

                            If SearchResult IsNot Nothing Then
                                ' Check that their AD account has a home drive path set
                                If SearchResult.Properties.Contains("homeDirectory") = False Then
                                    OnProgressUpdated(Me, New AccountActionEventArgs("No home drive found for " + Username, String.Empty, String.Empty))
                                    Continue For
                                ElseIf CStr(SearchResult.Properties("homeDirectory")(0)).StartsWith("\\") = False Then
                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The home drive specified for " + Username + " is not a UNC path and cannot be deleted by AD Tidy", String.Empty))
                                    Continue For
                                End If

                                Try
                                    ' The True argument removes the folder with all its files and
                                    ' subfolders.
                                    Directory.Delete(CStr(SearchResult.Properties("homeDirectory")(0)), True)
                                    ' Counted as soon as the folder is gone, before the optional
                                    ' attribute clearing. If that clearing throws, the catch below
                                    ' reports it with the home drive deletion message, and the
                                    ' count stays raised.
                                    AccountsModified += 1
                                    OnProgressUpdated(Me, New AccountActionEventArgs("Successfully deleted home drive for " + Username + " (home drive was " + CStr(SearchResult.Properties("homeDirectory")(0)) + ")", String.Empty, String.Empty))

                                    ' Remove or null the AD home drive path / mapped drive letter attributes if requested
                                    If ParameterBoolean = True Then
                                        Using UserEntry As DirectoryEntry = SearchResult.GetDirectoryEntry
                                            ' Setting the value to Nothing clears the attribute
                                            ' when CommitChanges runs. The attributes are cleared
                                            ' only after the folder was deleted, so a failed
                                            ' deletion leaves the account still pointing at its
                                            ' folder.
                                            UserEntry.Properties("homeDirectory").Value = Nothing
                                            UserEntry.Properties("homeDrive").Value = Nothing
                                            UserEntry.CommitChanges()
                                            UserEntry.Close()
                                            OnProgressUpdated(Me, New AccountActionEventArgs("Successfully removed home drive path from AD account for " + Username, String.Empty, String.Empty))
                                        End Using
                                    End If
                                Catch ex As Exception
                                    ' This inner Try keeps file-system failures apart from lookup
                                    ' failures, which the outer catch below reports.
                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error deleting home drive for " + Username + " : " + ex.Message + " - if this folder is shared directly, the files within will have been deleted but you will need to remove the share manually", String.Empty))
                                End Try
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

Public Overrides ReadOnly Property Type() As AccountAction.AccountActionType
    Get
        Return AccountActionType.DeleteHomeDrive
    End Get
End Property
End Class
