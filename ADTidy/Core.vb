' Holds the client's process-wide state and shared helpers: settings read from SettingsEditor,
' remembered domains, containers and usernames, the catalogues of Active Directory attributes
' offered as columns and filter targets, and the action sequences. LoadSettings fills the shared
' properties once at startup. It reads each setting on its own and throws one combined error at
' the end, while SaveContainers and SaveVisibleColumns write two of those properties back in the
' format LoadSettings parses. The three attribute lists serve as canonical instances: both the
' visible-column restore and VerifyLdapAttributesInFilter replace stored attribute references with
' the catalogue entry of the same UniqueId. The remaining helpers check the server's required
' client version, map action types to icons, prompt for an action's parameter and clean file
' names.
Imports Prinovan.ADTidy.Shared
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
''' <summary>
''' Every member is Shared, so all state here is a single copy for the whole process, and any window
''' that changes a collection changes it for every other reader.
''' </summary>
Friend Class Core
    ''' <summary>
    ''' Scalar settings below are filled by LoadSettings. Until it runs, or if reading one fails,
    ''' they keep their declared defaults: False, 0, empty string, or True for
    ''' ShortenDistinguishedNames.
    ''' </summary>
    Public Shared Property AutoCloseProgressWindow As Boolean
    Public Shared Property CheckUpdatesOnLaunch As Boolean
    ''' <summary>
    ''' After LoadSettings, a blank, whitespace-only or unreadable stored value is replaced by
    ''' EditionSpecific.DEFAULT_FILTERS_LOCATION.
    ''' </summary>
    Public Shared Property FilterFilesLocation As String = String.Empty
    Public Shared Property UserLdapDefinitionFilePath As String = String.Empty
    Public Shared Property ValidMaintenancePlan As Boolean
    ''' <summary>
    ''' LoadSettings adds the stored domains to this collection without clearing it first, so each
    ''' call appends the stored entries again.
    ''' </summary>
    Public Shared Property RememberedDomains As New Prinovan.WpfCommon.SortableObservableCollection(Of String)
    ''' <summary>
    ''' Keys are domain names lowercased by AddContainerToRememberedList. Each value lists that
    ''' domain's containers with no case-insensitive duplicates. SaveContainers flattens the
    ''' dictionary to "domain;container" strings for storage.
    ''' </summary>
    Public Shared Property RememberedContainersByDomain As New Generic.Dictionary(Of String, Generic.List(Of String))
    ''' <summary>
    ''' Filled by LoadSettings in stored order and then sorted with the default string comparer.
    ''' </summary>
    Public Shared Property RememberedUsernames As New Generic.List(Of String)
    Public Shared Property SaveCpu As Boolean
    Public Shared Property SafeSearch As Boolean
    Public Shared Property ServerName As String = String.Empty
    Public Shared Property ServerPortNumber As Integer
    ''' <summary>
    ''' Defaults to True, so shortening stays on when the stored value cannot be read.
    ''' </summary>
    Public Shared Property ShortenDistinguishedNames As Boolean = True
    ''' <summary>
    ''' Falls back to EditionSpecific.DEFAULT_SEQUENCE_LOCATION when the stored value is blank or
    ''' cannot be read.
    ''' </summary>
    Public Shared Property ActionSequenceFileFolder As String = String.Empty
    ''' <summary>
    ''' Kept in stored order, not sorted, so the order written by the settings store is the order
    ''' shown.
    ''' </summary>
    Public Shared Property RecentlyAccessedReportSettings As New Generic.List(Of String)

    Public Shared Property ActionSequences As New Prinovan.WpfCommon.SortableObservableCollection(Of ActionSequence)

    ''' <summary>
    ''' Holds references to objects taken from StandardColumns or BuiltInLdapAttributes, not copies
    ''' built from settings. LoadSettings restores it from stored UniqueIds, and SaveVisibleColumns
    ''' writes the ids back in list order, so the column order survives a restart.
    ''' </summary>
    Public Shared Property VisibleColumns As New Generic.List(Of Prinovan.ActiveDirectory.AdAttribute)
    ''' <summary>
    ''' Nine attributes. The visible-column restore in LoadSettings searches this list first, while
    ''' VerifyLdapAttributesInFilter searches it last.
    ''' </summary>
    Public Shared Property StandardColumns As New Generic.List(Of Prinovan.ActiveDirectory.AdAttribute) _
    From {Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.SAMACCOUNTNAME), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.UPN), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.DisplayName), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.LastLogon), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.LogonCount), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.AccountExpirationDate), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.UserCannotChangePassword), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.PasswordLastSet), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.LockedOut)}
    ''' <summary>
    ''' Searched second by VerifyLdapAttributesInFilter. LoadSettings does not consult it when
    ''' restoring visible columns, so a stored column id found only here is dropped.
    ''' </summary>
    Public Shared Property AdditionalAttributes As New Generic.List(Of Prinovan.ActiveDirectory.AdAttribute) _
    From {Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.ACCOUNTNOTDELEGATED), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.BadPasswordCount), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.LastBadPasswordAttempt)}

    ''' <summary>
    ''' PasswordLastSet appears here and in StandardColumns. If both produce the same UniqueId, a
    ''' filter condition resolves to this list's instance because it is searched first, while a
    ''' restored visible column resolves to the StandardColumns instance.
    ''' </summary>
    Public Shared Property BuiltInLdapAttributes As New Generic.List(Of Prinovan.ActiveDirectory.AdAttribute) _
    From {Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.TITLE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EMAILADDRESS), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.DESCRIPTION), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.CODE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.ADDRESS), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.CITY), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.CO), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.COMPANY), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.C), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.DEPARTMENT), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.DepartmentNumber), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.DIVISION), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EMPLOYEEID), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EMPLOYEENUMBER), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EMPLOYEETYPE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE1), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE10), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE11), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE12), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE13), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE14), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE15), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE2), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE3), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE4), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE5), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE6), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE7), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE8), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EXTENSIONATTRIBUTE9), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.JOINDATE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.LASTCHANGEDAT), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.LEAVEDATE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.LEAVEREASON), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.INFOURL), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.MANAGER), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.MANAGERUID), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.MESSENGER), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.NETWORKPASSWORDEXPIRYDATE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.NETWORKPASSWORDEXPIRED), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.PasswordLastSet), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.NOTIFICATIONS), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.OBJECTCLASS), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.ORGANISATIONALUNIT), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.PASSWORDCHANGEREQUIRED), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.POSTALCODE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.PROFILEPATH), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.REMOTEDATATYPE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.REMOTEMAILADDRESS), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.EMAILROUTINGADDRESS), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.SAMACCOUNTTYPE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.SID), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.SIDHISTORY), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.SOURCE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.STATE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.STATUS), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.STREET), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.STREETADDRESS), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.SURNAME), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.TelephoneNumber), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.USERACCOUNTDISABLED), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.USERDATATYPE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.ACCOUNTTYPE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.HOMEDIRECTORY), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.HOMEDRIVE), _
          Prinovan.ActiveDirectory.AdAttribute.FromType(Prinovan.ActiveDirectory.AdAttribute.AttributeType.SCRIPTPATH)}

    ''' <summary>
    ''' Asks the server for the minimum client version and throws ApplicationException when that
    ''' version cannot be read or is newer than the running assembly. An equal version passes,
    ''' because only a strictly greater one throws. Exceptions raised inside
    ''' GetRequiredClientVersion are not caught here and reach the caller unchanged.
    ''' </summary>
    Public Shared Sub ValidateClientServerCompatibility(Client As ADTidyServerClient)

        'Get required client version from server
        Dim VersionFromServer As Version = Client.GetRequiredClientVersion()

        ' OrElse short-circuits, so the second comparison runs only once a Version object is known
        ' to exist.
        If VersionFromServer Is Nothing OrElse VersionFromServer = Nothing Then
            Throw New ApplicationException("Failed to get required client version details from server")

        ElseIf VersionFromServer > My.Application.Info.Version Then
            Throw New ApplicationException("The version of AD Tidy you are running is not compatibile with the version of the AD Tidy server service you are connecting to. Please upgrade your installation of AD Tidy to version " & VersionFromServer.ToString & " or above")

        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for any action type not listed here. Every call creates a new BitmapImage.
    ''' RemoveFromAllGroups and RemoveFromGroup share one icon.
    ''' </summary>
    Public Shared Function GetSmallIconForAction(Type As AccountAction.ActionType) As ImageSource
        ' A new ActionType value shows no icon until it has a case here, because Case Else returns
        ' Nothing and callers get no image to display.
        Select Case Type
            Case AccountAction.ActionType.AddToGroup
                Return New BitmapImage(New Uri("\..\Images\group_add_16.png", UriKind.Relative))
            Case AccountAction.ActionType.ClearLdapAttribute
                Return New BitmapImage(New Uri("\..\Images\book_close_16.png", UriKind.Relative))
            Case AccountAction.ActionType.Delete
                Return New BitmapImage(New Uri("\..\Images\trash_16.png", UriKind.Relative))
            Case AccountAction.ActionType.DeleteHomeDrive
                Return New BitmapImage(New Uri("\..\Images\folder_close_16.png", UriKind.Relative))
            Case AccountAction.ActionType.Disable
                Return New BitmapImage(New Uri("\..\Images\close_16.png", UriKind.Relative))
            Case AccountAction.ActionType.Enable
                Return New BitmapImage(New Uri("\..\Images\user_ok_16.png", UriKind.Relative))
            Case AccountAction.ActionType.ExportToFile
                Return New BitmapImage(New Uri("\..\Images\attach_next_16.png", UriKind.Relative))
            Case AccountAction.ActionType.ExternalScript
                Return New BitmapImage(New Uri("\..\Images\window_next_16.png", UriKind.Relative))
            Case AccountAction.ActionType.HideFromGal
                Return New BitmapImage(New Uri("\..\Images\contacts_delete_16.png", UriKind.Relative))
            Case AccountAction.ActionType.Move
                Return New BitmapImage(New Uri("\..\Images\folder_next_16.png", UriKind.Relative))
            Case AccountAction.ActionType.RemoveFromAllGroups
                Return New BitmapImage(New Uri("\..\Images\group_close_16.png", UriKind.Relative))
            Case AccountAction.ActionType.RemoveFromGroup
                Return New BitmapImage(New Uri("\..\Images\group_close_16.png", UriKind.Relative))
            Case AccountAction.ActionType.SetDescription
                Return New BitmapImage(New Uri("\..\Images\write_16.png", UriKind.Relative))
            Case AccountAction.ActionType.SetExpiryDate
                Return New BitmapImage(New Uri("\..\Images\calendar_write_16.png", UriKind.Relative))
            Case AccountAction.ActionType.SetPasswordNeverExpire
                Return New BitmapImage(New Uri("\..\Images\password_regenerator_delete_16.png", UriKind.Relative))
            Case AccountAction.ActionType.SetRandomPassword
                Return New BitmapImage(New Uri("\..\Images\password_regenerator_refresh_16.png", UriKind.Relative))
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Shows a modal dialog for action types that take a parameter. On OK it writes the result into
    ''' CurrentAction.ActionParameter and returns True. Cancel, a closed dialog, or a type with no
    ''' case here (for example Delete or Disable) returns False and leaves the action untouched. The
    ''' stored shape depends on the type: a String for text types, a List(Of String) for
    ''' ExternalScript, and a numeric file time for SetExpiryDate, where 0 means never expire.
    ''' </summary>
    Public Shared Function ShowActionParameterEntryDialog(CurrentAction As AccountAction, Domain As String, Username As String, Password As String) As Boolean
        Select Case CurrentAction.Type
            Case AccountAction.ActionType.AddToGroup
                ' AddToGroup, ClearLdapAttribute, Move and
                ' RemoveFromGroup pass the domain and credentials to the dialog.
                ' ExternalScript, SetDescription and ExportToFile do not.
                Dim ParameterDialog As New EnterTextParameterDialog
                ParameterDialog.Domain = Domain
                ParameterDialog.Username = Username
                ParameterDialog.Password = Password
                ParameterDialog.EditingType = AccountAction.ActionType.AddToGroup
                ' The dialog is pre-filled only when the action does not prompt at run time and
                ' already holds a value. With PromptForValue True, the dialog opens empty even if
                ' a value is stored. The same rule applies in every case below.
                If CurrentAction.PromptForValue = False AndAlso CurrentAction.ActionParameter IsNot Nothing Then
                    ParameterDialog.SpecifiedText = CurrentAction.ActionParameter
                End If
                ' ShowDialog returns a Nullable(Of Boolean), and GetValueOrDefault turns Nothing
                ' into False. Only an explicit True result counts as OK and overwrites the
                ' parameter.
                If ParameterDialog.ShowDialog.GetValueOrDefault = True Then
                    CurrentAction.ActionParameter = ParameterDialog.SpecifiedText
                    Return True
                End If
            Case AccountAction.ActionType.ClearLdapAttribute
                Dim ParameterDialog As New EnterTextParameterDialog
                ParameterDialog.Domain = Domain
                ParameterDialog.Username = Username
                ParameterDialog.Password = Password
                If CurrentAction.PromptForValue = False AndAlso CurrentAction.ActionParameter IsNot Nothing Then
                    ParameterDialog.SpecifiedText = CurrentAction.ActionParameter
                End If
                ParameterDialog.EditingType = AccountAction.ActionType.ClearLdapAttribute
                If ParameterDialog.ShowDialog.GetValueOrDefault = True Then
                    CurrentAction.ActionParameter = ParameterDialog.SpecifiedText
                    Return True
                End If
            Case AccountAction.ActionType.ExternalScript
                Dim ParameterDialog As New EnterTextParameterDialog
                ParameterDialog.EditingType = AccountAction.ActionType.ExternalScript
                If CurrentAction.PromptForValue = False AndAlso CurrentAction.ActionParameter IsNot Nothing Then
                    ' An ExternalScript parameter must be a List(Of String). Item 0 is the script and
                    ' an optional item 1 holds the extra arguments. Any other stored type makes
                    ' DirectCast throw an InvalidCastException, and this method does not catch it.
                    Dim ActionParams = DirectCast(CurrentAction.ActionParameter, Generic.List(Of String))
                    ' An empty list leaves the dialog blank. A single item fills only the script
                    ' text. Exactly two items also fill the arguments, so {"cleanup.ps1",
                    ' "-WhatIf"} shows cleanup.ps1 with arguments -WhatIf, and a list of three or
                    ' more loads no arguments.
                    If ActionParams.Count > 0 Then
                        ParameterDialog.SpecifiedText = ActionParams(0)
                        If ActionParams.Count = 2 Then ParameterDialog.Arguments = ActionParams(1)
                    End If
                End If
                If ParameterDialog.ShowDialog.GetValueOrDefault = True Then
                    ' A new list replaces the old parameter. Blank arguments are not added, so the
                    ' saved list has one item, which the reload above reads back as script only.
                    Dim Params As New Generic.List(Of String)
                    Params.Add(ParameterDialog.SpecifiedText)
                    If String.IsNullOrEmpty(ParameterDialog.Arguments) = False Then
                        Params.Add(ParameterDialog.Arguments)
                    End If
                    CurrentAction.ActionParameter = Params
                    Return True
                End If
            Case AccountAction.ActionType.Move
                Dim ParameterDialog As New EnterTextParameterDialog
                ParameterDialog.Domain = Domain
                ParameterDialog.Username = Username
                ParameterDialog.Password = Password
                ParameterDialog.EditingType = AccountAction.ActionType.Move
                If CurrentAction.PromptForValue = False AndAlso CurrentAction.ActionParameter IsNot Nothing Then
                    ParameterDialog.SpecifiedText = CurrentAction.ActionParameter
                End If
                If ParameterDialog.ShowDialog.GetValueOrDefault = True Then
                    CurrentAction.ActionParameter = ParameterDialog.SpecifiedText
                    Return True
                End If
            Case AccountAction.ActionType.RemoveFromGroup
                Dim ParameterDialog As New EnterTextParameterDialog
                ParameterDialog.Domain = Domain
                ParameterDialog.Username = Username
                ParameterDialog.Password = Password
                ParameterDialog.EditingType = AccountAction.ActionType.RemoveFromGroup
                If CurrentAction.PromptForValue = False AndAlso CurrentAction.ActionParameter IsNot Nothing Then
                    ParameterDialog.SpecifiedText = CurrentAction.ActionParameter
                End If
                If ParameterDialog.ShowDialog.GetValueOrDefault = True Then
                    CurrentAction.ActionParameter = ParameterDialog.SpecifiedText
                    Return True
                End If
            Case AccountAction.ActionType.SetDescription
                Dim ParameterDialog As New EnterTextParameterDialog
                ParameterDialog.EditingType = AccountAction.ActionType.SetDescription
                If CurrentAction.PromptForValue = False AndAlso CurrentAction.ActionParameter IsNot Nothing Then
                    ParameterDialog.SpecifiedText = CurrentAction.ActionParameter
                End If
                If ParameterDialog.ShowDialog.GetValueOrDefault = True Then
                    CurrentAction.ActionParameter = ParameterDialog.SpecifiedText
                    Return True
                End If
            Case AccountAction.ActionType.SetExpiryDate
                Dim ParameterDialog As New EnterExpiryDateDialog
                If CurrentAction.PromptForValue = False AndAlso CurrentAction.ActionParameter IsNot Nothing Then
                    ' A stored 0 sets NeverExpire instead of being converted to a date. Any other
                    ' value is read as a UTC Windows file time. CLng accepts the boxed Integer
                    ' saved for the never case as well as the Long saved for a date.
                    If CLng(CurrentAction.ActionParameter) = 0 Then
                        ParameterDialog.NeverExpire = True
                    Else
                        ' The date round-trips as UTC: FromFileTimeUtc here and ToFileTimeUtc on
                        ' save. This method applies no local-time conversion in either direction.
                        ParameterDialog.SpecifiedDate = DateTime.FromFileTimeUtc(CLng(CurrentAction.ActionParameter))
                    End If
                End If
                If ParameterDialog.ShowDialog.GetValueOrDefault = True Then
                    If ParameterDialog.NeverExpire = True Then
                        ' 0 is the sentinel the reload above checks before converting, so
                        ' NeverExpire survives a save and reopen.
                        CurrentAction.ActionParameter = 0
                    Else
                        CurrentAction.ActionParameter = ParameterDialog.SpecifiedDate.ToFileTimeUtc
                    End If
                    Return True
                End If
            Case AccountAction.ActionType.ExportToFile
                Dim ParameterDialog As New EnterTextParameterDialog
                ParameterDialog.EditingType = AccountAction.ActionType.ExportToFile
                If CurrentAction.PromptForValue = False AndAlso CurrentAction.ActionParameter IsNot Nothing Then
                    ParameterDialog.SpecifiedText = CurrentAction.ActionParameter
                End If
                If ParameterDialog.ShowDialog.GetValueOrDefault = True Then
                    CurrentAction.ActionParameter = ParameterDialog.SpecifiedText
                    Return True
                End If
        End Select
        ' Reached after a cancelled dialog or for any type without a case, so the caller can tell
        ' that no new parameter was set.
        Return False
    End Function

    ''' <summary>
    ''' Walks a filter condition tree depth first, parent before children. For each condition that
    ''' targets an LDAP attribute, it replaces the deserialized attribute object with the catalogue
    ''' object of the same UniqueId, searching BuiltInLdapAttributes, then AdditionalAttributes,
    ''' then StandardColumns. The first match wins. An unmatched attribute is kept as loaded and
    ''' produces a warning. Nothing is rethrown: each recursive call has its own Try, so an error in
    ''' one child shows a message and its siblings are still checked.
    ''' </summary>
    Public Shared Sub VerifyLdapAttributesInFilter(ConditionToCheck As FilterCondition)
        Try
            If ConditionToCheck IsNot Nothing Then
                'For filter conditions that filter by LDAP attribute
                If ConditionToCheck.TargetProperty IsNot Nothing AndAlso _
                ConditionToCheck.TargetProperty.LdapAttribute IsNot Nothing Then
                    'Make sure attribute matches defaults as copy from file will cause issues
                    Dim Matched As Boolean = False

                    If Matched = False Then
                        ' After the swap, the condition shares the catalogue's object, so anything
                        ' comparing it against the catalogue lists by reference finds it.
                        For Each DefaultAttribute In BuiltInLdapAttributes
                            If DefaultAttribute.UniqueId = ConditionToCheck.TargetProperty.LdapAttribute.UniqueId Then
                                'Same ldap attribute definition
                                ConditionToCheck.TargetProperty.LdapAttribute = DefaultAttribute
                                Matched = True
                                Exit For
                            End If
                        Next
                    End If

                    If Matched = False Then
                        For Each CustomAttribute In AdditionalAttributes
                            If CustomAttribute.UniqueId = ConditionToCheck.TargetProperty.LdapAttribute.UniqueId Then
                                'Same ldap attribute definition
                                ConditionToCheck.TargetProperty.LdapAttribute = CustomAttribute
                                Matched = True
                                Exit For
                            End If
                        Next
                    End If
                    If Matched = False Then
                        For Each StandardAttribute In StandardColumns
                            If StandardAttribute.UniqueId = ConditionToCheck.TargetProperty.LdapAttribute.UniqueId Then
                                'Same ldap attribute definition
                                ConditionToCheck.TargetProperty.LdapAttribute = StandardAttribute
                                Matched = True
                                Exit For
                            End If
                        Next
                    End If

                    ' Shown once per unmatched condition, so a filter with three unknown
                    ' attributes raises three message boxes. The condition stays in the filter
                    ' with its own attribute object.
                    If Matched = False Then
                        'Inform user that filter includes a property that we cannot find an LDAP definition for
                        MessageBox.Show("A filter condition was found that specifies an LDAP attribute that you do not have a definition for (attribute display name: " & _
                                        ConditionToCheck.TargetProperty.LdapAttribute.DisplayName & "). " & vbCrLf & vbCrLf & _
                                        "Additional LDAP definitions can only be added and used in the Standard Edition of AD Tidy", _
                                        "LDAP Attribute Not Found", MessageBoxButton.OK, MessageBoxImage.Warning)
                    End If
                End If
                ' Children are visited whether or not the parent targets an LDAP attribute, so
                ' conditions that only group others are still walked into.
                If ConditionToCheck.Children IsNot Nothing Then
                    For Each ChildCondition As FilterCondition In ConditionToCheck.Children
                        VerifyLdapAttributesInFilter(ChildCondition)
                    Next
                End If

            End If

        Catch ex As Exception
            ' The caller is not told that checking failed. Conditions already visited keep their
            ' swapped attributes, and the rest of this branch is left as loaded.
            MessageBox.Show("Error validating LDAP attributes used in filters: " & ex.Message, "Error Validating Filter", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


    End Sub

    ''' <summary>
    ''' Forwards to Log.WriteDebugEntry. Whether anything is written depends on Log, whose
    ''' DebugEnabled flag LoadSettings may switch on.
    ''' </summary>
    Public Shared Sub WriteAdDebugMessage(Message As String)
        Log.WriteDebugEntry(Message)
    End Sub

    Public Shared Sub ShowNoUpdatesAvailableMessage()
        MessageBox.Show("No updates are currently available, you are using the latest version of this application", "No Updates Available", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    ''' <summary>
    ''' Reads each setting inside its own Try, so one unreadable value does not stop the others from
    ''' loading. The error texts are concatenated and thrown as one ApplicationException only after
    ''' every setting has been attempted. Values that loaded stay assigned even when it throws. The
    ''' two folder paths fall back to defaults on failure, and every other property keeps its
    ''' previous value. Collections are appended to, not cleared.
    ''' </summary>
    Public Shared Sub LoadSettings()
        Dim ErrorMessage As String = String.Empty

        'Updater settings
        Try
            CheckUpdatesOnLaunch = SettingsEditor.CheckForUpdates
        Catch ex As Exception
            ErrorMessage &= "Error getting CheckForUpdates value: " & ex.Message.Trim() & vbCrLf
        End Try

        'Get information about last connected domain, container and username
        Try
            Dim LastSuppliedDomains = SettingsEditor.RememberedDomains
            If LastSuppliedDomains IsNot Nothing Then
                For Each Domain In LastSuppliedDomains
                    RememberedDomains.Add(Domain)
                Next
                RememberedDomains.Sort()
            End If
        Catch ex As Exception
            ErrorMessage &= "Error getting RememberedDomains value: " & ex.Message.Trim() & vbCrLf
        End Try

        Try
            Dim LastSuppliedContainers = SettingsEditor.RememberedContainers
            If LastSuppliedContainers IsNot Nothing Then
                For Each Container In LastSuppliedContainers
                    'Split using semi colon
                    Dim SemiColonIndex As Integer = Container.IndexOf(";")
                    ' An index of -1 (no semicolon) or 0 (empty domain) skips the entry.
                    If SemiColonIndex > 0 Then
                        'Must have something before semi colons, must have something after semicolons
                        If Container.Length > SemiColonIndex + 1 Then
                            ' Removing from the semicolon to the end keeps the characters before
                            ' it, "sales" for "sales;OU=Staff". The Remove(0, index + 1) below
                            ' keeps everything after it, "OU=Staff".
                            Dim DomainPart As String = Container.Remove(SemiColonIndex, Container.Length - SemiColonIndex)
                            ' Routed through the shared helper so loaded entries get the same
                            ' lowercased key and case-insensitive de-duplication as containers
                            ' added at run time.
                            AddContainerToRememberedList(DomainPart, Container.Remove(0, SemiColonIndex + 1))
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorMessage &= "Error getting RememberedContainers value: " & ex.Message.Trim() & vbCrLf
        End Try

        Try
            Dim LastSuppliedUsernames = SettingsEditor.RememberedUsernames
            If LastSuppliedUsernames IsNot Nothing Then
                For Each Username In LastSuppliedUsernames
                    RememberedUsernames.Add(Username)
                Next
                ' List(Of String).Sort uses the default string comparer, which orders by the
                ' current culture.
                RememberedUsernames.Sort()
            End If
        Catch ex As Exception
            ErrorMessage &= "Error getting RememberedUsernames value: " & ex.Message.Trim() & vbCrLf
        End Try

        #Region "Standard Edition"
        Try
            Dim FilterLocation As String = SettingsEditor.FilterFilesLocation
            ' A missing, empty or whitespace-only setting uses the edition's default folder rather
            ' than an empty path.
            If String.IsNullOrWhiteSpace(FilterLocation) Then FilterLocation = EditionSpecific.DEFAULT_FILTERS_LOCATION
            FilterFilesLocation = FilterLocation
        Catch ex As Exception
            ' Assigned in the Catch as well, so a failed read still leaves a usable folder before
            ' the error is reported.
            FilterFilesLocation = EditionSpecific.DEFAULT_FILTERS_LOCATION
            ErrorMessage &= "Error getting FilterFilesLocation value: " & ex.Message.Trim() & vbCrLf & "Using default path: " & EditionSpecific.DEFAULT_FILTERS_LOCATION
        End Try

        'Load recently used report settings so they can be easily opened again
        Try
            Dim ReportSettings = SettingsEditor.RecentReportSettings
            If ReportSettings IsNot Nothing Then
                For Each ReportSetting In ReportSettings
                    RecentlyAccessedReportSettings.Add(ReportSetting)
                Next
            End If
        Catch ex As Exception
            ErrorMessage &= "Error getting RecentReportSettings value: " & ex.Message.Trim()
        End Try

        #End Region

        Try
            AutoCloseProgressWindow = SettingsEditor.AutoCloseProgressWindow
        Catch ex As Exception
            ErrorMessage &= "Error getting AutoCloseProgressWindow value: " & ex.Message.Trim()
        End Try

        Try
            ShortenDistinguishedNames = SettingsEditor.ShortenDistinguishedNames
        Catch ex As Exception
            ErrorMessage &= "Error getting ShortenDistinguishedNames value: " & ex.Message.Trim()
        End Try

        Try
            SaveCpu = SettingsEditor.SaveCpu
        Catch ex As Exception
            ErrorMessage &= "Error getting SaveCpu value: " & ex.Message.Trim()
        End Try

        Try
            SafeSearch = SettingsEditor.SafeSearch
        Catch ex As Exception
            ErrorMessage &= "Error getting SafeSearch value: " & ex.Message.Trim()
        End Try

        Try
            If Log.DebugEnabled = False Then
                'Allow debug to be enabled by this setting. If debug log is already enabled then don't turn it off if the setting is to turn it off
                Log.DebugEnabled = SettingsEditor.DebugEnabled
            End If
        Catch ex As Exception
            ErrorMessage &= "Error getting DebugEnabled value: " & ex.Message.Trim()
        End Try

        'Server
        Try
            ServerName = SettingsEditor.ServerName
        Catch ex As Exception
            ErrorMessage &= "Error getting ServerName value: " & ex.Message.Trim()
        End Try

        Try
            ' If this read fails, the port keeps its previous value, 0 on first load.
            ServerPortNumber = SettingsEditor.ServerPort
        Catch ex As Exception
            ErrorMessage &= "Error getting ServerPort value: " & ex.Message.Trim()
        End Try

        Try
            Dim FilterLocation As String = SettingsEditor.ActionSequenceLocation
            ' Same fallback rule as the filter folder, using the sequence default.
            If String.IsNullOrWhiteSpace(FilterLocation) Then FilterLocation = EditionSpecific.DEFAULT_SEQUENCE_LOCATION
            ActionSequenceFileFolder = FilterLocation
        Catch ex As Exception
            ActionSequenceFileFolder = EditionSpecific.DEFAULT_SEQUENCE_LOCATION
            ErrorMessage &= "Error getting ActionSequenceLocation value: " & ex.Message.Trim() & vbCrLf & "Using default path: " & EditionSpecific.DEFAULT_SEQUENCE_LOCATION
        End Try

        'Used to restore the columns the user left visible in the previous session
        Try
            ' Each stored id is matched first against StandardColumns and then against
            ' BuiltInLdapAttributes, and the matching catalogue object is added. Ids found in
            ' neither list are dropped without an error message. Stored order is kept, so ids {A,
            ' B} give columns A then B. A duplicated id adds the same object twice.
            Dim VisibleColumnSettings As Generic.List(Of String) = SettingsEditor.VisibleColumns
            If VisibleColumnSettings IsNot Nothing Then
                For Each VisibleColumnId In VisibleColumnSettings
                    Dim ColumnAdded As Boolean = False
                    'Iterate standard columns to see if one has a matching unique id
                    For Each DefaultAttribute In StandardColumns
                        If DefaultAttribute.UniqueId = VisibleColumnId Then
                            VisibleColumns.Add(DefaultAttribute)
                            ColumnAdded = True
                            Exit For
                        End If
                    Next
                    If ColumnAdded = False Then
                        'Iterate built in LDAP attributes to see if one has a matching unique id
                        For Each LdapAttribute In BuiltInLdapAttributes
                            If LdapAttribute.UniqueId = VisibleColumnId Then
                                VisibleColumns.Add(LdapAttribute)
                                ColumnAdded = True
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorMessage &= "Error getting VisibleColumns value: " & ex.Message.Trim() & vbCrLf
        End Try

        ' Thrown only after all settings have been attempted, so the caller can report every
        ' problem at once while the successfully read values are already in place.
        If String.IsNullOrWhiteSpace(ErrorMessage) = False Then
            Throw New ApplicationException(ErrorMessage)
        End If
    End Sub

    ''' <summary>
    ''' Lowercases Domain with ToLower on every lookup, so "Sales" and "SALES" share one key. It
    ''' creates the list when the key is missing or maps to Nothing. The container is added only if
    ''' no case-insensitive match exists: adding "OU=Staff" and then "ou=staff" keeps only the first
    ''' spelling. A Nothing Domain fails at ToLower.
    ''' </summary>
    Public Shared Sub AddContainerToRememberedList(Domain As String, Container As String)

        If RememberedContainersByDomain.ContainsKey(Domain.ToLower) = False Then
            RememberedContainersByDomain.Add(Domain.ToLower, Nothing)
        End If
        If RememberedContainersByDomain(Domain.ToLower) Is Nothing Then
            RememberedContainersByDomain(Domain.ToLower) = New Generic.List(Of String)
        End If
        Dim DomainContainerList As Generic.List(Of String) = Core.RememberedContainersByDomain(Domain.ToLower)
        If DomainContainerList.Contains(Container, StringComparer.CurrentCultureIgnoreCase) = False Then
            RememberedContainersByDomain(Domain.ToLower).Add(Container)
        End If
    End Sub

    ''' <summary>
    ''' Writes every domain's containers as "domain;container", the exact format LoadSettings
    ''' splits. Because the keys are lowercased, domains come back lowercased. Domains whose list is
    ''' Nothing are skipped. The stored setting is replaced as a whole, not merged.
    ''' </summary>
    Public Shared Sub SaveContainers()
        Dim AllContainers As New Generic.List(Of String)
        For Each Domain As String In RememberedContainersByDomain.Keys
            Dim ContainersForDomain As Generic.List(Of String) = RememberedContainersByDomain(Domain)
            If ContainersForDomain IsNot Nothing Then
                For Each Container As String In ContainersForDomain
                    AllContainers.Add(Domain & ";" & Container)
                Next
            End If
        Next
        SettingsEditor.RememberedContainers = AllContainers
    End Sub

    ''' <summary>
    ''' Stores only UniqueIds, in current column order. LoadSettings maps them back to catalogue
    ''' objects, and an id found in neither StandardColumns nor BuiltInLdapAttributes is lost on the
    ''' next start.
    ''' </summary>
    Public Shared Sub SaveVisibleColumns()
        Dim AllVisibleColumns As New Generic.List(Of String)
        For i As Integer = 0 To VisibleColumns.Count - 1
            AllVisibleColumns.Add(VisibleColumns(i).UniqueId)
        Next
        SettingsEditor.VisibleColumns = AllVisibleColumns
    End Sub


    ''' <summary>
    ''' Replaces every character from Path.GetInvalidFileNameChars with an underscore. On Windows,
    ''' "Report: Q1/Q2" becomes "Report_ Q1_Q2". Path separators are in that set, so the result
    ''' cannot name a subfolder. Valid characters, including leading and trailing spaces, are left
    ''' as they are.
    ''' </summary>
    Public Shared Function GetSafeFileName(FileName As String) As String
        For Each C In Path.GetInvalidFileNameChars
            FileName = FileName.Replace(C, "_"c)
        Next
        Return FileName
    End Function

End Class
