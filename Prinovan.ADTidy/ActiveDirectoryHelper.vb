Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.DirectoryServices.ActiveDirectory

Public Class ActiveDirectoryHelper

#Region "COM Interfaces"

    ''' <summary>
    ''' Interface definition for Active DirectoryLargeInteger
    ''' </summary>
    <ComImportAttribute()> _
    <InterfaceTypeAttribute(ComInterfaceType.InterfaceIsDual)> _
    <Guid("9068270b-0939-11D1-8be1-00c04fd8d503")> _
    Public Interface IADsLargeInteger

        ''' <summary>
        ''' The full 64-bit value is HighPart * 2^32 + LowPart, with LowPart read as unsigned.
        ''' This is how large-integer attributes come back from a DirectoryEntry rather than a
        ''' SearchResult.
        ''' </summary>
        Property HighPart() As Integer

        Property LowPart() As Integer

    End Interface

    ''' <summary>
    ''' The ADSI LargeInteger class that implements IADsLargeInteger.
    ''' </summary>
    <ComImportAttribute()> _
    <Guid("927971f5-0939-11d1-8be1-00c04fd8d503")> _
    Public Class ADsLargeInteger
    End Class

#End Region

#Region "Domain Functions"

    ''' <summary>
    ''' Get the names of the domain controllers for specified domain
    ''' </summary>
    ''' <param name="DomainName">Domain name to search for domain controllers within.</param>
    ''' <returns>A sorted list of the domain controller names.</returns>
    Public Shared Function GetDomainControllers(ByVal DomainName As String) As List(Of String)

        Return GetDomainControllers(DomainName, String.Empty, String.Empty)

    End Function

    ''' <summary>
    ''' Get the names of the domain controllers for specified domain.
    ''' </summary>
    ''' <param name="DomainName">Domain name to search for domain controllers within.</param>
    ''' <returns>A sorted list of the domain controller names.</returns>
    Public Shared Function GetDomainControllers(ByVal DomainName As String, _
                                                ByVal ConnectionUsername As String, _
                                                ByVal ConnectionPassword As String) As List(Of String)

        Dim ControllerList As New List(Of String)

        Dim DomainContext As DirectoryContext = GetDomainContext(DomainName, ConnectionUsername, ConnectionPassword)

        ' Each controller is disposed once its name has been copied, so the list holds only
        ' strings. The domain is disposed once they have all been read.
        Using CurrentDomain As Domain = DirectoryServices.ActiveDirectory.Domain.GetDomain(DomainContext)
            For Each DomainController As DomainController In CurrentDomain.DomainControllers
                ControllerList.Add(DomainController.Name)
                DomainController.Dispose()
            Next
        End Using

        ' Sorted with the default string comparer, so callers get a stable display order.
        ControllerList.Sort()
        Return ControllerList

    End Function

    ''' <summary>
    ''' Gets the name of a single domain controller that is connected for the specified domain.
    ''' </summary>
    ''' <param name="DomainName">Domain name of which to return connected domain controller for.</param>
    ''' <returns>Name of the domain controller.</returns>
    Public Shared Function GetSingleDomainController(ByVal DomainName As String) As String

        Return GetSingleDomainController(DomainName, String.Empty, String.Empty)

    End Function

    ''' <summary>
    ''' Gets the name of a single connected domain controller for the specified domain.
    ''' </summary>
    ''' <param name="DomainName">Domain name of which to return connected domain controller for.</param>
    ''' <returns>Name of the domain controller.</returns>
    Public Shared Function GetSingleDomainController(ByVal DomainName As String, _
                                                     ByVal ConnectionUsername As String, _
                                                     ByVal ConnectionPassword As String) As String

        Dim DomainContext As DirectoryContext = GetDomainContext(DomainName, ConnectionUsername, ConnectionPassword)
        ' The domain controller locator picks the controller, so repeated calls may name
        ' different ones.
        Using CurrentDomain As Domain = Domain.GetDomain(DomainContext), Controller As DomainController = CurrentDomain.FindDomainController()
            Return Controller.Name
        End Using

    End Function

    ''' <summary>
    ''' Gets the directory context for the specified domain, that will utilise the optional connection credentials provided.
    ''' </summary>
    ''' <param name="DomainName">The name of the domain to build the directory context for.</param>
    ''' <param name="ConnectionUsername">Directory service Username.</param>
    ''' <param name="ConnectionPassword">Directory service Password.</param>
    ''' <returns>DirectoryContext</returns>
    Public Shared Function GetDomainContext(ByVal DomainName As String, _
                                            ByVal ConnectionUsername As String, _
                                            ByVal ConnectionPassword As String) As DirectoryContext

        ' A Nothing username also counts as empty here, because VB string equality treats
        ' Nothing as "". Only the username decides; a username with an empty password still
        ' goes as explicit credentials.
        If ConnectionUsername = String.Empty Then
            'Uses currently logged on computers credentials
            Return New DirectoryContext(DirectoryContextType.Domain, DomainName)
        Else
            'Uses the provided username and password combination
            Return New DirectoryContext(DirectoryContextType.Domain, DomainName, ConnectionUsername, ConnectionPassword)
        End If

    End Function

    ''' <summary>
    ''' Gets a list of active domains.
    ''' </summary>
    ''' <returns>String List of domain names.</returns>
    Public Shared Function GetDomains() As List(Of String)

        Dim DomainList As New List(Of String)

        ' Uses the forest of the current process identity; no connection credentials apply
        ' here.
        For Each ForestDomain As System.DirectoryServices.ActiveDirectory.Domain In System.DirectoryServices.ActiveDirectory.Forest.GetCurrentForest.Domains
            DomainList.Add(ForestDomain.Name)
        Next

        DomainList.Sort()
        Return DomainList

    End Function

    ''' <summary>
    ''' Gets the domain name that the machine is currently in.
    ''' </summary>
    ''' <returns>String of the domain name.</returns>
    Public Shared Function GetLocalDomainName() As String

        Return System.DirectoryServices.ActiveDirectory.Domain.GetCurrentDomain.Name

    End Function

#End Region

#Region "Group Functions"

    ''' <summary>
    ''' Returns a boolean True/false if object is member of specified group.
    ''' </summary>
    ''' <param name="GroupDE">DirectoryEntry object of the group to check membership of.</param>
    ''' <param name="AccountPath">LDAP path to account. Ex. LDAP://CN=[name],OU=blah,DC=blah,DC=blah</param>
    ''' <returns>Boolean value of members result.</returns>
    Public Shared Function IsGroupMember(ByVal GroupDE As DirectoryEntry, ByVal AccountPath As String, _
                                         ByVal AccountPrimaryGroupID As Integer) As Boolean

        Try
            ' ADSI IsMember checks the group's member list. Membership given by primary group
            ' is not in that list, so IsPrimaryGroup covers that case.
            IsGroupMember = GroupDE.Invoke("IsMember", New Object() {AccountPath})

        Catch ex As Exception
            ' Only the message is carried over; the original exception is not kept as the
            ' inner exception.
            Throw New ApplicationException("Error determining if account is already a member of specified group: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns a boolean True/False depending on whether the objects primary 
    ''' group ID matches the specified group object SID.
    ''' </summary>
    ''' <param name="GroupDE">Group DirectoryEntry object to check against.</param>
    ''' <param name="AccountPrimaryGroupID">User objects current primary group.</param>
    ''' <returns>Boolean value of comparison.</returns>
    Public Shared Function IsPrimaryGroup(ByVal GroupDE As DirectoryEntry, _
                                          ByVal AccountPrimaryGroupID As Integer) As Boolean

        Try
            'Get group objects SID and convert to RID
            Dim sid As Byte() = CType(GroupDE.Properties("objectSid").Value, Byte())
            ' Parses the binary SID starting at byte offset 0.
            Dim gsid As New System.Security.Principal.SecurityIdentifier(sid, 0)
            ' For example, a SID string ending in "-513" gives a RID of 513, which is then
            ' compared with primaryGroupID.
            Dim parts As String() = gsid.Value.Split("-"c)
            'RID will be the right portion of the group sid after the last "-"
            Return AccountPrimaryGroupID = CInt(parts(parts.Length - 1))

        Catch ex As Exception
            ' Any failure, such as a missing objectSid, surfaces as an ApplicationException.
            Throw New ApplicationException("Error comparing SID of group to account primary group ID: " & ex.Message)
        End Try


    End Function

#End Region

#Region "User Functions"

    ''' <summary>
    ''' Takes a SearchResult variable and gets the date object for a specified attribute name.
    ''' </summary>
    ''' <param name="Account">Account object to obtain date from.</param>
    ''' <param name="AttributeName">Name of the attribute that returns a date value.</param>
    ''' <returns>Date value located within the attribute.</returns>
    Public Shared Function GetDateFromADInterval(ByVal Account As SearchResult, _
                                                 ByVal AttributeName As String) As DateTime

        If Account.Properties.Contains(AttributeName) Then
            ' Through a SearchResult, large-integer attributes arrive as Int64, not as
            ' IADsLargeInteger.
            Dim DateNumber As Long = CType(Account.Properties(AttributeName)(0), Long)
            ' Zero means the date was never set, the largest Int64 means never (as accountExpires
            ' holds it), and so does a missing attribute; all give DateTime.MinValue.
            If DateNumber = 0 OrElse DateNumber = Long.MaxValue Then
                Return DateTime.MinValue
            Else
                ' FromFileTime reads 100-nanosecond ticks counted from 1601 UTC.
                Return TimeZone.CurrentTimeZone.ToLocalTime(DateTime.FromFileTime(DateNumber))
            End If
        Else
            Return DateTime.MinValue
        End If

    End Function

#End Region

#Region "Core"

    ''' <summary>
    ''' Gets the parent container path from a full distName. Note: Will return the full domain
    ''' path if the input distname is at the domain level container.
    ''' </summary>
    ''' <param name="FullDistinguishedName">The full distinguished name of the object to get the parent container from.</param>
    ''' <returns>Parent container string object.</returns>
    Public Shared Function GetParentContainerFromPath(ByVal FullDistinguishedName As String) As String

        Dim result As New System.Text.StringBuilder
        Dim DistinguishedName As String

        'Get the DN without the RDN
        Dim locComma As Integer = 0
        ' Starts at 1 so n - 1 is always valid. Finds the first comma not preceded by a
        ' backslash, which ends the object's own RDN. If there is none, locComma stays 0.
        For n As Integer = 1 To FullDistinguishedName.Length - 1
            If FullDistinguishedName(n) = "," AndAlso FullDistinguishedName(n - 1) <> "\" Then
                locComma = n
                Exit For
            End If
        Next
        ' Keeps the leading comma, for example ",OU=Staff,DC=corp,DC=local".
        DistinguishedName = FullDistinguishedName.Substring(locComma)

        'Get the parent container
        Dim lastPart As Integer = 0

        ' Example: "CN=Bob,DC=corp,DC=local" has its comma at 6, Remove(0, 10) leaves
        ' "corp,DC=local", and the result is "corp.local".
        If DistinguishedName.StartsWith(",DC=") Then

            'parent is the base
            result.Append(FullDistinguishedName.Remove(0, locComma + 4).Replace(",DC=", "."))

        Else

            ' Steps past the comma and a two-letter type plus "=", such as "OU=", to the first
            ' value character.
            locComma += 4
            For n As Integer = locComma To FullDistinguishedName.Length - 1
                If FullDistinguishedName(n) = "," AndAlso FullDistinguishedName(n - 1) <> "\" Then
                    If FullDistinguishedName(n + 1) = "D"c AndAlso
                       FullDistinguishedName(n + 2) = "C"c AndAlso
                       FullDistinguishedName(n + 3) = "="c Then
                        lastPart = n + 4
                        Exit For
                    Else
                        result.Append("/")
                        ' Moves n onto the "=" of the next "XX=" so that Next lands on the
                        ' value. Together with the "/" this turns each unescaped comma into a
                        ' path separator.
                        n += 3
                    End If
                Else
                    result.Append(FullDistinguishedName.Chars(n))
                End If
            Next
            ' Example: "CN=Bob,OU=Staff,OU=Sales,DC=corp,DC=local" gives
            ' "Staff/Sales/corp.local", with the nearest container first.
            result.Append("/" & FullDistinguishedName.Remove(0, lastPart).Replace(",DC=", "."))

        End If

        ' Unescaping happens only after the split, so escaped commas inside names were not
        ' taken as separators.
        Return ActiveDirectoryHelper.RemoveDnSpecialChars(result.ToString)
    End Function

    ''' <summary>
    ''' Replaces escape characters that are used in the distname.
    ''' </summary>
    ''' <remarks>
    ''' From the AD specification at http://msdn.microsoft.com/en-us/library/aa366101(VS.85).aspx
    ''' Character:      Escape or Hex Sequence:
    ''' Leading or trailing space:      use backslash; example: "\ Windows"
    ''' Leading number sign (#):      use backslash; example: "\#Folder"
    ''' One of the following:      use backslash (\) before the character
    ''' Comma (,)
    ''' Plus (+)
    ''' Double quotation mark (")
    ''' Backslash (\)
    ''' Less-than sign (<)
    ''' Greater-than sign (>)
    ''' Semicolon (;)
    ''' Equal sign (=)
    ''' Null:      use the hexadecimal representation "\00"
    ''' </remarks>
    ''' <param name="OriginalString">The string that contains the characters that need to be replaced.</param>
    Public Shared Function RemoveDnSpecialChars(ByVal OriginalString As String) As String
        ' "\\" is replaced first, before the single-character escapes.
        Return OriginalString.Replace("\\", "\"). _
               Replace("\,", ",").Replace("\+", "+").Replace("\""", """").Replace("\<", "<"). _
               Replace("\>", ">").Replace("\;", ";").Replace("\=", "=").Replace("\#", "#")
    End Function

#End Region


End Class
