' Sets the description attribute of each account named in TargetAccounts to ParameterString, after
' filling in its placeholders with the running user, today's date, the time, the account name and
' that account's TargetAccounts value. One domain bind and one paged searcher serve every account,
' and each account is looked up by sAMAccountName. A failure for one account is reported through
' OnProgressUpdated and the loop moves on. Cancellation is checked before each account:
' OnCompleted then reports cancelled with the count so far. Otherwise OnCompleted runs once at the
' end, also after a bind failure.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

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

                            ' Each account starts again from the unexpanded template, so one
                            ' account's values never carry into the next.
                            replacedString = Me.ParameterString

                            Try
                                ' If expansion throws, only this account is skipped, and nothing
                                ' is written to the directory for it.
                                replacedString = replacedString.Replace("%ADMIN%", Environment.UserName).Replace("%CURRENTDATE%", Today.ToShortDateString).Replace("%CURRENTTIME%", Now.ToShortTimeString).Replace("%ACCOUNTNAME%", userAccount).Replace("%LASTLOGON%", Me.TargetAccounts.Item(userAccount))
                            Catch ex As Exception
                                OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error expanding variables in description string for account " & userAccount & " : " & ex.Message, String.Empty))
                                Continue For
                            End Try

                            Try

                                ' Filter special characters are escaped to their hex forms so that
                                ' a name matches literally. For example, x(1) becomes
                                ' sAMAccountName=x\281\29. The backslash is replaced first, so the
                                ' escapes added afterwards are not escaped a second time.
                                directorySearcher.Filter = "sAMAccountName=" & userAccount.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                                Dim directorySearchResult As SearchResult = directorySearcher.FindOne

                                If directorySearchResult IsNot Nothing Then

                                    Using userAccountTarget As DirectoryEntry = directorySearchResult.GetDirectoryEntry
                                        userAccountTarget.Properties("description").Value = replacedString
                                        userAccountTarget.CommitChanges()
                                        ' The counter rises only after CommitChanges returns, so a
                                        ' write that throws is reported but not counted.
                                        Me.AccountsModified += 1
                                        userAccountTarget.Close()
                                        OnProgressUpdated(Me, New AccountActionEventArgs("Successfully updated description for " & userAccount, String.Empty, String.Empty))

                                    End Using

                                Else
                                    ' No matching entry is reported as a per-account error, and
                                    ' the loop continues.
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
            ' A bind or searcher failure goes in the third event field, apart from per-account
            ' errors, and no account is processed.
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
