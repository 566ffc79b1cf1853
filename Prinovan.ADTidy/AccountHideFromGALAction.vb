' Hides each named Active Directory account from Exchange address lists, using one searcher bound
' to the current domain. Each key of TargetAccounts is looked up by sAMAccountName. A found
' account whose msExchHideFromAddressLists is not already true has that flag set and its
' showInAddressBook cleared, and is counted in AccountsModified. Every account gets a message
' through OnProgressUpdated. OnCompleted is raised once per call: with True on cancellation, and
' otherwise with False, after the loop or after a domain binding failure.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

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

        ' If the domain cannot be reached or the searcher cannot be built, the outer catch reports
        ' it in the third message argument. Control still falls through to OnCompleted with False.
        Try
            Using currentDomainEntry As DirectoryEntry = Domain.GetDomain(Me.DomainContext).GetDirectoryEntry()
                Using directorySearcher As DirectorySearcher = New DirectorySearcher(currentDomainEntry)
                    directorySearcher.PageSize = 1000
                    directorySearcher.PropertiesToLoad.AddRange(New String() {"sAMAccountName", "msExchHideFromAddressLists"})

                    For Each userAccount As String In Me.TargetAccounts.Keys
                        ' Cancelled is checked once before each account, so an account already
                        ' being written finishes first. Return leaves the Using blocks, which
                        ' still dispose the searcher and the domain entry, and it skips the final
                        ' OnCompleted.
                        If Me.Cancelled = True Then
                            OnCompleted(Me, True, Me.AccountsModified)
                            Return
                        Else

                            ' Null or empty keys are skipped without any message.
                            If String.IsNullOrEmpty(userAccount) = False Then
                                Try
                                    ' Backslash is escaped first so the backslashes added by the
                                    ' later escapes are not escaped again. For example, a*b
                                    ' becomes a\2ab, whereas escaping backslash last would turn it
                                    ' into a\5c2ab.
                                    directorySearcher.Filter = "sAMAccountName=" & userAccount.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                                    Dim directorySearchResult As SearchResult = directorySearcher.FindOne

                                    If directorySearchResult IsNot Nothing Then
                                        Using userAccountTarget As DirectoryEntry = directorySearchResult.GetDirectoryEntry
                                            ' When the attribute is not set, Value is Nothing and
                                            ' CBool gives False, so an account that was never
                                            ' marked is treated as visible.
                                            Dim isHidden As Boolean = CBool(userAccountTarget.Properties("msExchHideFromAddressLists").Value)

                                            If isHidden = False Then
                                                userAccountTarget.Properties("msExchHideFromAddressLists").Value = True
                                                userAccountTarget.Properties("showInAddressBook").Value = Nothing
                                                userAccountTarget.CommitChanges()
                                                ' The count rises only after CommitChanges succeeds,
                                                ' so a failed write goes to the per-account catch
                                                ' uncounted. Accounts that were already hidden are
                                                ' not counted either.
                                                Me.AccountsModified += 1
                                                userAccountTarget.Close()
                                                OnProgressUpdated(Me, New AccountActionEventArgs(userAccount & " is now hidden from Exchange address lists", String.Empty, String.Empty))
                                            Else
                                                OnProgressUpdated(Me, New AccountActionEventArgs(userAccount & " is already hidden from Exchange address lists", String.Empty, String.Empty))
                                            End If
                                        End Using
                                    Else
                                        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " & userAccount & " could not be found in the domain", String.Empty))
                                    End If

                                Catch ex As Exception
                                    ' A failure for one account is reported in the second message
                                    ' argument, and the loop moves on to the next account.
                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to hide the account " & userAccount & " from exchange address lists - " & ex.Message.Trim, String.Empty))
                                End Try
                            End If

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
            Return AccountAction.AccountActionType.HideFromAddressBook
        End Get
    End Property

#End Region

End Class
