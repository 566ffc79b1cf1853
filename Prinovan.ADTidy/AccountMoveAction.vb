' Moves each named Active Directory account into the container held in ParameterDirectoryEntry. A
' single searcher bound to the current domain finds each key of TargetAccounts by sAMAccountName.
' The account's entry is then moved and committed, and AccountsModified counts the moves that got
' through. Each account yields one progress message, and OnCompleted is raised once per call: with
' True on cancellation, otherwise with False. ParameterDirectoryEntry must be set before the call,
' because it is the MoveTo target and is closed when the method leaves.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

''' <summary>
''' Sub-class of AccountAction which performs a "Move" operation.
''' </summary>
''' <remarks>Performs an action on or more Active Directory user accounts.</remarks>
Public Class AccountMoveAction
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
                    directorySearcher.PropertiesToLoad.Add("sAMAccountName")

                    For Each userAccount As String In Me.TargetAccounts.Keys
                        ' Cancellation is checked before each account. The Finally below still
                        ' closes ParameterDirectoryEntry on this Return.
                        If Me.Cancelled = True Then
                            OnCompleted(Me, True, Me.AccountsModified)
                            Return
                        Else

                            If String.IsNullOrEmpty(userAccount) = False Then
                                Try
                                    ' Backslash is escaped first so the escapes added for *, ( and
                                    ' ) are not escaped twice.
                                    directorySearcher.Filter = "sAMAccountName=" & userAccount.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
                                    Dim directorySearchResult As SearchResult = directorySearcher.FindOne

                                    If directorySearchResult IsNot Nothing Then

                                        Using userAccountTarget As DirectoryEntry = directorySearchResult.GetDirectoryEntry
                                            userAccountTarget.MoveTo(Me.ParameterDirectoryEntry)
                                            userAccountTarget.CommitChanges()
                                            ' An account is counted only after both MoveTo and
                                            ' CommitChanges return without throwing. A throw from
                                            ' either is reported by the per-account catch, and the
                                            ' loop goes on.
                                            Me.AccountsModified += 1
                                            userAccountTarget.Close()
                                            OnProgressUpdated(Me, New AccountActionEventArgs(userAccount & " has been successfully moved", String.Empty, String.Empty))
                                        End Using

                                    Else
                                        OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "The account " & userAccount & " could not be found in the domain", String.Empty))
                                    End If
                                Catch ex As Exception
                                    OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, "Error encountered whilst trying to move the account " & userAccount & " - " & ex.Message.Trim, String.Empty))
                                End Try
                            End If

                        End If

                    Next
                End Using
            End Using
        Catch ex As Exception
            ' Binding failures go in the third message argument, and OnCompleted with False still
            ' follows.
            OnProgressUpdated(Me, New AccountActionEventArgs(String.Empty, String.Empty, "The following error was encountered whilst attempting to bind to the domain: " & ex.Message))
        Finally
            ' This runs on every exit, including a cancelled Return and a binding failure, so the
            ' caller's destination entry is released whether or not any account was moved.
            Me.ParameterDirectoryEntry.Close()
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
            Return AccountAction.AccountActionType.Move
        End Get
    End Property

#End Region

End Class
