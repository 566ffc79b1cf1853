' Writes ParameterDate into the accountExpires attribute of each account in TargetAccounts. It
' uses the same flow as the description action: one bind and one searcher, a lookup by
' sAMAccountName per account, a cancellation check before each account, and per-account errors
' reported and skipped. The date becomes a Windows file time, which is split into the low and high
' 32-bit halves of an ADsLargeInteger object before it is committed. Cancelling reports
' completed-as-cancelled with the count so far.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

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
                    ' Only sAMAccountName is loaded, because the result is used just to reach the
                    ' entry that gets written.
                    directorySearcher.PropertiesToLoad.Add("sAMAccountName")

                    For Each userAccount As String In Me.TargetAccounts.Keys
                        If Me.Cancelled = True Then
                            OnCompleted(Me, True, Me.AccountsModified)
                            Return
                        Else

                            Try

                                directorySearcher.Filter = "sAMAccountName=" & userAccount.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                                Dim directorySearchResult As SearchResult = directorySearcher.FindOne

                                If directorySearchResult IsNot Nothing Then
                                    Using userAccountTarget As DirectoryEntry = directorySearchResult.GetDirectoryEntry

                                        Dim largeInteger As ActiveDirectoryHelper.IADsLargeInteger = New ActiveDirectoryHelper.ADsLargeInteger()
                                        ' ToFileTime converts local time to UTC and counts
                                        ' 100-nanosecond intervals since 1601. A date it cannot
                                        ' represent throws, and the per-account catch handles it.
                                        Dim dateTicks As Long = Me.ParameterDate.ToFileTime
                                        ' GetBytes follows the machine's byte order. On
                                        ' little-endian hardware bytes 0 to 3 are the low word, so
                                        ' 0x0000000100000002 gives LowPart 2 and HighPart 1.
                                        Dim bytes() As Byte = BitConverter.GetBytes(dateTicks)
                                        largeInteger.LowPart = BitConverter.ToInt32(bytes, 0)
                                        largeInteger.HighPart = BitConverter.ToInt32(bytes, 4)
                                        userAccountTarget.Properties("accountExpires").Value = largeInteger

                                        userAccountTarget.CommitChanges()
                                        ' The count is incremented only after the commit succeeds.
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
            ' This action reports Expire as its type, not a SetExpiryDate member.
            Return AccountAction.AccountActionType.Expire
        End Get
    End Property

#End Region

End Class
