' ActionReversalItem holds one earlier action on a directory object together with the value that
' object had before the action, and it can both describe and perform the undo. When serialized to
' XML, only the account identity, the action and the original value are kept; the checkbox and
' status members are runtime state that raise PropertyChanged for a bound view. ReversalText and
' ReverseAction both branch on ActionPerformed and read OriginalValue as the same per-action type.
' ReverseAction changes attributes through the account's DirectoryEntry supplied by the caller,
' and binds to groups or containers through the given domain controller and credentials. On
' failure it throws, and it leaves CurrentStatus for the caller to set.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Prinovan.ActiveDirectory
Imports System.Text

''' <summary>
''' An item that will be displayed in a list of actions that can be undone from a previously completed ADTidy run.
''' </summary>
<XmlInclude(GetType(Generic.List(Of String)))> _
Public Class ActionReversalItem
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Status of the undo of this item. Because CurrentStatus is not serialized, a deserialized
    ''' item starts at NotSelected, the first and default member.
    ''' </summary>
    Enum ReversalStatus
        NotSelected
        Pending
        LocatingAccount
        Cancelled
        ReversingAction
        CompletedSuccessfully
        ErrorEncountered
    End Enum

    ''' <summary>
    ''' Prefers the path's CN, then the SID, then the literal "Unknown". The path test only rejects
    ''' null or empty, so a whitespace-only path is still passed to
    ''' Paths.GetCnFromDistinguishedName, while a whitespace-only SID is skipped.
    ''' </summary>
    Public ReadOnly Property AccountDisplayText() As String
        Get
            If String.IsNullOrEmpty(AccountPath) = False Then
                Return Paths.GetCnFromDistinguishedName(AccountPath)
            ElseIf String.IsNullOrWhiteSpace(AccountSid) = False Then
                Return AccountSid
            Else
                Return "Unknown"
            End If
        End Get
    End Property

    ''' <summary>
    ''' The distinguished name of the account/object for which the original action was performed
    ''' </summary>
    Public Property AccountPath As String = String.Empty


    ''' <summary>
    ''' The SID of the account/object on which the original action was performed - only populated if there is no distinguished name.
    ''' </summary>
    Public Property AccountSid As String = String.Empty

    ''' <summary>
    ''' The action that was previously performed on the account.
    ''' </summary>
    Public Property ActionPerformed As AccountAction.ActionType


    ''' <summary>
    ''' The original value prior to the action being performed - depending on the action performed this could just be a string, or
    ''' for example a list of groups from which the object was removed.
    ''' </summary>
    Public Property OriginalValue() As Object
        Get
            Return _OriginalValue
        End Get
        Set(ByVal Value As Object)
            _OriginalValue = value
        End Set
    End Property
    ''' <summary>
    ''' The runtime type depends on ActionPerformed. AddToGroup, RemoveFromGroup, Move and
    ''' SetDescription read it as a string. Disable, Enable and SetPasswordNeverExpire read it
    ''' through CBool. SetExpiryDate reads it through CLng. HideFromGal and RemoveFromAllGroups cast
    ''' it to List(Of String), which is why the class carries XmlInclude for that list type.
    ''' </summary>
    Private _OriginalValue As Object

    ''' <summary>
    ''' Whether the item has been checked as one on which to perform the reversal - as it can be used for multiple accounts, the item will always need to be copied prior to 
    ''' performing the reversal.
    ''' </summary>
    <XmlIgnore()> _
    Public Property IsChecked() As Boolean
        Get
            Return _IsChecked
        End Get
        Set(ByVal value As Boolean)
            _IsChecked = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsChecked"))
        End Set
    End Property
    Private _IsChecked As Boolean

    ''' <summary>
    ''' The current status of the action undo item
    ''' </summary>
    <XmlIgnore()> _
    Public Property CurrentStatus() As ReversalStatus
        Get
            Return _CurrentStatus
        End Get
        Set(ByVal value As ReversalStatus)
            _CurrentStatus = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("CurrentStatus"))
        End Set
    End Property
    Private _CurrentStatus As ReversalStatus

    ''' <summary>
    ''' Extra information from the results of the action undo
    ''' </summary>
    <XmlIgnore()> _
    Public Property StatusDetails() As String
        Get
            Return _StatusDetails
        End Get
        Set(ByVal value As String)
            _StatusDetails = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("StatusDetails"))
        End Set
    End Property
    Private _StatusDetails As String

    ''' <summary>
    ''' The text description of the action to be carried out to reverse the original action
    ''' </summary>
    <XmlIgnore()> _
    Public ReadOnly Property ReversalText() As String
        Get
            ' Any cast or conversion failure, such as a list stored where a string is expected, is
            ' caught below and turned into display text, so this getter does not throw to a bound
            ' view.
            Try

                If Me.OriginalValue Is Nothing Then
                    Return "No original value found"
                End If

                Select Case Me.ActionPerformed
                    Case AccountAction.ActionType.AddToGroup
                        ' Undoing an add to a group is a removal, so the stored value is the
                        ' group's distinguished name.
                        Return "Remove account from group " & Paths.GetCnFromDistinguishedName(CType(Me.OriginalValue, String))
                    Case AccountAction.ActionType.Disable
                        Return "Set disabled to " & CStr(Me.OriginalValue)
                    Case AccountAction.ActionType.Enable
                        Return "Set enabled to " & CStr(Me.OriginalValue)
                    Case AccountAction.ActionType.HideFromGal
                        ' For this action the list holds the previous msExchHideFromAddressLists
                        ' value at index 0, followed by showInAddressBook entries. For example,
                        ' {"False", "A", "B"} yields "Set hidden from GAL to False and set
                        ' showInAddressBook attribute to: A ;  B".
                        Dim OriginalValues As List(Of String) = CType(Me.OriginalValue, List(Of String))
                        If OriginalValues.Count = 0 Then
                            Return "No original value found"
                        ElseIf OriginalValues.Count = 1 Then
                            Return "Set hidden from GAL to " & OriginalValues.Item(0)
                        Else
                            Dim DescriptionText As String = "Set hidden from GAL to " & OriginalValues.Item(0)
                            ' The extra-text prefix is appended only on the first pass (i = 1),
                            ' and the separator is added after every entry except the last.
                            For i As Integer = 1 To OriginalValues.Count - 1
                                If i = 1 Then
                                    DescriptionText &= " and set showInAddressBook attribute to: "
                                End If
                                DescriptionText &= OriginalValues(i)
                                If i <> OriginalValues.Count - 1 Then
                                    DescriptionText &= " ;  "
                                End If
                            Next
                            Return DescriptionText
                        End If
                    Case AccountAction.ActionType.Move
                        Return "Move account to container " & CStr(Me.OriginalValue)
                    Case AccountAction.ActionType.RemoveFromAllGroups
                        Dim OriginalValues As List(Of String) = CType(Me.OriginalValue, List(Of String))
                        If OriginalValues.Count = 0 Then
                            Return "No original value found"
                        Else
                            ' Each group path is shortened by Paths.GetCnFromDistinguishedName,
                            ' and the results are joined with ", " and no trailing separator.
                            Dim DescriptionText As String = "Add account to the groups: "
                            For i As Integer = 0 To OriginalValues.Count - 1
                                DescriptionText &= Paths.GetCnFromDistinguishedName(OriginalValues(i))
                                If i <> OriginalValues.Count - 1 Then
                                    DescriptionText &= ", "
                                End If
                            Next
                            Return DescriptionText
                        End If
                    Case AccountAction.ActionType.RemoveFromGroup
                        Return "Add account to group " & Paths.GetCnFromDistinguishedName(CType(Me.OriginalValue, String))
                    Case AccountAction.ActionType.SetDescription
                        Return "Set description to " & CStr(Me.OriginalValue)
                    Case AccountAction.ActionType.SetExpiryDate
                        ' The stored value is the raw accountExpires number. Zero is treated as
                        ' never expiring, and any other value is read as a Windows file time in
                        ' UTC.
                        If CLng(Me.OriginalValue) = 0 Then
                            Return "Set account to never expire"
                        Else
                            Return "Set account to expire on " & DateTime.FromFileTimeUtc(CLng(Me.OriginalValue))
                        End If
                    Case AccountAction.ActionType.SetPasswordNeverExpire
                        Return "Set password never expires to " & CStr(Me.OriginalValue)
                    Case Else
                        Return "This action (" & Me.ActionPerformed.ToString & ") cannot be reversed"
                End Select
            Catch ex As Exception
                Return "Error getting description of action reversal for action " & Me.ActionPerformed.ToString & " : " & ex.Message.Trim
            End Try
        End Get
    End Property    

    ''' <summary>
    ''' Used by the single-value actions. Because null and whitespace-only values throw here, those
    ''' actions fail before any directory binding is attempted.
    ''' </summary>
    Private Function GetStringParameter() As String
        If Me.OriginalValue Is Nothing OrElse String.IsNullOrWhiteSpace(CStr(Me.OriginalValue)) Then
            Throw New ApplicationException("No original value found")
        Else
            Return CStr(Me.OriginalValue)
        End If
    End Function

    ''' <summary>
    ''' Reverses the action on the account
    ''' </summary>
    ''' <param name="AccountDirectoryEntry">
    ''' The DirectoryEntry object of the account on which to reverse the action.
    ''' </param>
    ''' <param name="AccountPath">
    ''' The distinguished name/path of the account on which to reverse the action.
    ''' </param>
    ''' <param name="DomainController">
    ''' The domain controller to use when performing the reversal.
    ''' </param>
    ''' <param name="Username">
    ''' The username to use when connecting to AD to perform the reversal 
    ''' </param>
    ''' <param name="Password">
    ''' The password to use with the DirectoryEntry object when performing the reversal.
    ''' </param>
    Public Sub ReverseAction(ByVal AccountDirectoryEntry As System.DirectoryServices.DirectoryEntry, ByVal AccountPath As String, ByVal DomainController As String, ByVal Username As String, ByVal Password As String)

        ' This guard covers every action. Inside this method, AccountPath refers to the parameter,
        ' not to the property of the same name.
        If Me.OriginalValue Is Nothing Then
            Throw New ApplicationException("No original value found")
        End If

        Select Case Me.ActionPerformed
            Case AccountAction.ActionType.AddToGroup
                Dim GroupDN As String = GetStringParameter()

                Try
                    ' Binds to the group on port 389 of the given domain controller. A "/" inside
                    ' a distinguished name would be read as a path separator in the LDAP URL, so
                    ' it is escaped; for example, "CN=A/B,OU=X" becomes "CN=A\/B,OU=X".
                    Using GroupDirectoryEntry As New System.DirectoryServices.DirectoryEntry("LDAP://" & DomainController & ":389/" & GroupDN.Replace("/", "\/"))
                        ' With no username, the entry keeps its default credentials, those of the
                        ' running process.
                        If String.IsNullOrEmpty(Username) = False Then
                            GroupDirectoryEntry.Username = Username
                            GroupDirectoryEntry.Password = Password
                        End If
                        GroupDirectoryEntry.AuthenticationType = System.DirectoryServices.AuthenticationTypes.Secure

                        Try
                            ' DirectoryEntry.Invoke calls the ADSI method through reflection, so
                            ' errors arrive wrapped in a TargetInvocationException. Rethrowing the
                            ' inner exception exposes the directory's own error to the caller.
                            GroupDirectoryEntry.Invoke("Remove", New Object() {"LDAP://" & AccountPath})
                        Catch ex As Exception
                            If ex.InnerException Is Nothing = False Then
                                Throw ex.InnerException
                            Else
                                Throw
                            End If
                        End Try
                    End Using
                Catch ex As Exception
                    ' The outer handler unwraps once more, so binding errors and errors already
                    ' unwrapped above both reach the caller without the wrapper.
                    If ex.InnerException Is Nothing = False Then
                        Throw ex.InnerException
                    Else
                        Throw
                    End If
                End Try


            Case AccountAction.ActionType.Disable
                ' Here OriginalValue means "was disabled". Bit 2 of userAccountControl is the
                ' disable flag, and a reading of 0 is treated as an unreadable attribute, so it
                ' throws instead of writing.
                Dim UserAccountControl As Integer = CInt(AccountDirectoryEntry.Properties("userAccountControl").Value)
                If UserAccountControl <> 0 Then
                    If CBool(Me.OriginalValue) Then
                        ' Example: with a value of 512, 512 And 2 is 0, so the account is enabled
                        ' and the new value is 512 Or 2, which is 514. Already-matching states are
                        ' only logged, not committed.
                        If (UserAccountControl And 2) = 0 Then
                            AccountDirectoryEntry.Properties("userAccountControl").Value = UserAccountControl Or 2
                            AccountDirectoryEntry.CommitChanges()
                            Log.WriteDebugEntry("Account disabled successfully")
                        Else
                            Log.WriteDebugEntry("Account " & AccountDirectoryEntry.Path & " is already disabled")
                        End If
                    Else
                        If (UserAccountControl And 2) <> 0 Then
                            ' Clears only bit 2, so 514 And Not 2 gives 512, and the other flags
                            ' are unchanged.
                            AccountDirectoryEntry.Properties("userAccountControl").Value = UserAccountControl And Not 2
                            AccountDirectoryEntry.CommitChanges()
                            Log.WriteDebugEntry("Account enabled successfully")
                        Else
                            Log.WriteDebugEntry("Account " & AccountDirectoryEntry.Path & " is already enabled")
                        End If
                    End If
                Else
                    Throw New ApplicationException("Could not read value of userAccountControl attribute")
                End If

            Case AccountAction.ActionType.Enable
                ' Here OriginalValue means "was enabled", so True clears the disable bit and False
                ' sets it. Unlike the Disable branch, there is no check for a zero value.
                Dim UserAccountControl As Integer = CInt(AccountDirectoryEntry.Properties("userAccountControl").Value)
                If CBool(Me.OriginalValue) Then
                    If (UserAccountControl And 2) <> 0 Then
                        AccountDirectoryEntry.Properties("userAccountControl").Value = UserAccountControl And Not 2
                        AccountDirectoryEntry.CommitChanges()
                        Log.WriteDebugEntry("Account enabled successfully")
                    Else
                        Log.WriteDebugEntry("Account " & AccountDirectoryEntry.Path & " is already enabled")
                    End If
                Else
                    If (UserAccountControl And 2) = 0 Then
                        AccountDirectoryEntry.Properties("userAccountControl").Value = UserAccountControl Or 2
                        AccountDirectoryEntry.CommitChanges()
                        Log.WriteDebugEntry("Account disabled successfully")
                    Else
                        Log.WriteDebugEntry("Account " & AccountDirectoryEntry.Path & " is already disabled")
                    End If
                End If

            Case AccountAction.ActionType.HideFromGal
                ' Restores the hide flag from index 0. Entries from index 1 onward are added to
                ' showInAddressBook when they are not already present, matched without regard to
                ' case. Existing entries are never removed.
                Dim OriginalValues As List(Of String) = CType(Me.OriginalValue, List(Of String))
                If OriginalValues.Count > 0 Then
                    AccountDirectoryEntry.Properties("msExchHideFromAddressLists").Value = CBool(OriginalValues(0))
                    If OriginalValues.Count > 1 Then
                        For i As Integer = 1 To OriginalValues.Count - 1
                            Dim AddressBookFound As Boolean = False
                            ' This scans the attribute's current values again for every stored
                            ' entry, so entries added by earlier iterations are also seen and
                            ' duplicates in the list are not added twice.
                            For Each AddressBookInAccount As String In AccountDirectoryEntry.Properties("showInAddressBook")
                                If String.Compare(AddressBookInAccount, OriginalValues(i), True) = 0 Then
                                    AddressBookFound = True
                                End If
                            Next
                            If AddressBookFound = False Then
                                AccountDirectoryEntry.Properties("showInAddressBook").Add(OriginalValues(i))
                            End If
                        Next
                    End If
                    ' A single commit writes both the flag and all added address books.
                    AccountDirectoryEntry.CommitChanges()
                Else
                    Throw New ApplicationException("No original value found")
                End If

            Case AccountAction.ActionType.Move
                Dim OriginalAdPath As String = GetStringParameter()
                ' The stored value is the former parent container. It is bound with the same
                ' escaping and credentials as the groups, and the account is moved back under it.
                Using NewParentEntry As New System.DirectoryServices.DirectoryEntry("LDAP://" & DomainController & ":389/" & OriginalAdPath.Replace("/", "\/"))
                    If String.IsNullOrEmpty(Username) = False Then
                        NewParentEntry.Username = Username
                        NewParentEntry.Password = Password
                    End If
                    NewParentEntry.AuthenticationType = System.DirectoryServices.AuthenticationTypes.Secure
                    AccountDirectoryEntry.MoveTo(NewParentEntry)
                End Using

            Case AccountAction.ActionType.RemoveFromAllGroups
                Dim OriginalValues As List(Of String) = CType(Me.OriginalValue, List(Of String))
                ' Each group is attempted in turn, and a failure does not stop the remaining
                ' groups. Messages are appended one after another, and a single
                ' ApplicationException carrying all of them is thrown only after the loop.
                Dim ErrorString As String = String.Empty
                For Each GroupPath As String In OriginalValues
                    Try
                        Using GroupEntry As New System.DirectoryServices.DirectoryEntry("LDAP://" & DomainController & ":389/" & GroupPath.Replace("/", "\/"))
                            If String.IsNullOrEmpty(Username) = False Then
                                GroupEntry.Username = Username
                                GroupEntry.Password = Password
                            End If
                            GroupEntry.AuthenticationType = System.DirectoryServices.AuthenticationTypes.Secure

                            Try
                                GroupEntry.Invoke("Add", "LDAP://" & AccountPath)
                            Catch ex As Exception
                                If ex.InnerException Is Nothing = False Then
                                    Throw ex.InnerException
                                Else
                                    Throw
                                End If
                            End Try

                        End Using
                    Catch ex As Exception
                        If ex.InnerException Is Nothing = False Then
                            ErrorString &= "Error adding to group " & GroupPath & " : " & ex.InnerException.Message.Trim
                        Else
                            ErrorString &= "Error adding to group " & GroupPath & " : " & ex.Message.Trim
                        End If
                    End Try
                Next
                ' Reached only when at least one group failed, so partial success still surfaces
                ' as an exception.
                If String.IsNullOrEmpty(ErrorString) = False Then
                    Throw New ApplicationException(ErrorString)
                End If


            Case AccountAction.ActionType.RemoveFromGroup
                ' Undoing a removal from a group adds the account back. Unlike AddToGroup, there
                ' is no outer handler, so binding errors propagate as raised.
                Dim GroupDN As String = GetStringParameter()
                Using GroupDirectoryEntry As New System.DirectoryServices.DirectoryEntry("LDAP://" & DomainController & ":389/" & GroupDN.Replace("/", "\/"))

                    If String.IsNullOrEmpty(Username) = False Then
                        GroupDirectoryEntry.Username = Username
                        GroupDirectoryEntry.Password = Password
                    End If
                    GroupDirectoryEntry.AuthenticationType = System.DirectoryServices.AuthenticationTypes.Secure

                    Try
                        GroupDirectoryEntry.Invoke("Add", "LDAP://" & AccountPath)
                    Catch ex As Exception
                        If ex.InnerException Is Nothing = False Then
                            Throw ex.InnerException
                        Else
                            Throw
                        End If
                    End Try
                End Using


            Case AccountAction.ActionType.SetDescription
                ' An empty stored description clears the attribute instead of writing an empty
                ' string.
                If OriginalValue Is Nothing OrElse String.IsNullOrEmpty(CStr(OriginalValue)) Then
                    AccountDirectoryEntry.Properties("description").Value = Nothing
                Else
                    AccountDirectoryEntry.Properties("description").Value = CStr(OriginalValue)
                End If
                AccountDirectoryEntry.CommitChanges()

            Case AccountAction.ActionType.SetExpiryDate
                If OriginalValue Is Nothing Then
                    Throw New ApplicationException("No expiry date specified")
                Else
                    ' accountExpires is written as an ADSI large integer split into two 32-bit
                    ' halves. For example, 4294967298 gives bytes that read as LowPart 2 and
                    ' HighPart 1 on a little-endian machine.
                    Dim ExistingAccountExpiresValue As ActiveDirectory.Native.IADsLargeInteger = CType(New ActiveDirectory.Native.ADsLargeInteger, ActiveDirectory.Native.IADsLargeInteger)
                    Dim ExpiryBytes() As Byte = BitConverter.GetBytes(CLng(OriginalValue))
                    ExistingAccountExpiresValue.LowPart = BitConverter.ToInt32(ExpiryBytes, 0)
                    ExistingAccountExpiresValue.HighPart = BitConverter.ToInt32(ExpiryBytes, 4)
                    AccountDirectoryEntry.Properties("accountExpires").Value = ExistingAccountExpiresValue
                    AccountDirectoryEntry.CommitChanges()
                End If

            Case AccountAction.ActionType.SetPasswordNeverExpire
                ' Bit 65536 of userAccountControl is the password-never-expires flag, and
                ' OriginalValue is its previous state. As in the Disable branch, a zero reading
                ' throws, and a matching state is only logged.
                Dim UserAccountControl As Integer = CInt(AccountDirectoryEntry.Properties("userAccountControl").Value)
                If UserAccountControl <> 0 Then
                    If CBool(Me.OriginalValue) Then
                        If (UserAccountControl And 65536) = 0 Then
                            AccountDirectoryEntry.Properties("userAccountControl").Value = UserAccountControl Or 65536
                            AccountDirectoryEntry.CommitChanges()
                            Log.WriteDebugEntry("Account password successfully set to never expire")
                        Else
                            Log.WriteDebugEntry("Account " & AccountDirectoryEntry.Path & " already has its password set to never expire")
                        End If
                    Else
                        If (UserAccountControl And 65536) <> 0 Then
                            AccountDirectoryEntry.Properties("userAccountControl").Value = UserAccountControl And Not 65536
                            AccountDirectoryEntry.CommitChanges()
                            Log.WriteDebugEntry("Account password never expires successfully set to false")
                        Else
                            Log.WriteDebugEntry("Account " & AccountDirectoryEntry.Path & " already has password never expire set to false")
                        End If
                    End If
                Else
                    Throw New ApplicationException("Could not read value of userAccountControl attribute")
                End If

            Case Else
                ' Any other action type cannot be reversed here and fails with this message,
                ' matching the text shown by ReversalText.
                Throw New ApplicationException("This action (" & Me.ActionPerformed.ToString & ") cannot be reversed")

        End Select

    End Sub

    ''' <summary>
    ''' Raised only by the IsChecked, CurrentStatus and StatusDetails setters. Changes to the other
    ''' properties are not announced.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class
