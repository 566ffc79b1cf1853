Imports Prinovan.ActiveDirectory

''' <summary>
''' Describes one account property that a filter can target. Identity for equality is the Type
''' alone.
''' </summary>
<Serializable()> _
Public Class FilterTargetProperty
    Implements IComparable(Of FilterTargetProperty)
    Implements IEqualityComparer(Of FilterTargetProperty)

#Region "Enumerators"

    ''' <summary>
    ''' Members after Description take implicit values in order: Container 10, LdapAttribute 11,
    ''' Username 12, CreationDate 13. Inserting or reordering members shifts these numbers.
    ''' </summary>
    Public Enum TargetPropertyType
        ''' <summary>
        ''' Numbering starts at 1, so 0 is not a named member. A new instance's Type holds 0 until
        ''' it is assigned. For 0, AllowedOperators throws, DisplayText and Description fall to
        ''' their fallback text, and the typed constructor assigns no attribute.
        ''' </summary>
        LastLogonDate = 1
        ExpirationDate = 2
        Disabled = 3
        MemberOf = 4
        PingResponse = 5
        DnsRecordExists = 6
        DnsTimeStamp = 7
        Name = 8
        Description = 9
        Container
        LdapAttribute
        Username
        CreationDate
    End Enum

#End Region

#Region "Public Fields"

    ''' <summary>
    ''' Computed from Type on every read and excluded from XML, so it is never stored. Each read
    ''' builds a new list, so callers may change it without affecting other callers.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property AllowedOperators As List(Of AdAttributeOperator)
        Get
            ' Exactly one branch below assigns this variable, and Case Else throws first. So
            ' filterOps always holds a list by the time Sort and Return run.
            Dim filterOps As List(Of AdAttributeOperator)
            ' Text properties (Name, Description, Username) get equality, pattern, emptiness and
            ' duplicate checks. Container gets the same set without the duplicate checks.
            Select Case Type
                ' Each branch builds its own list rather than sharing one. The text properties
                ' repeat a twelve-entry list, and this branch repeats ten of those entries. A
                ' change meant for all text-like targets must be made in each of those branches.
                Case TargetPropertyType.Container
                    filterOps = New List(Of AdAttributeOperator)
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEqualTo))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEqualTo))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsLike))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotLike))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.StartsWith))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.EndsWith))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEmpty))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEmpty))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.StartsWithButDoesNotEndWith))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.DoesNotStartWithButEndsWith))

                ' Same twelve operators, in the same order, as the Name and Username branches.
                Case TargetPropertyType.Description
                    filterOps = New List(Of AdAttributeOperator)
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEqualTo))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEqualTo))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsLike))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotLike))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.StartsWith))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.EndsWith))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEmpty))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEmpty))
                    ' IsDuplicated and IsNotDuplicated appear only in the Description, Name and
                    ' Username branches. No other target offers them.
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsDuplicated))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotDuplicated))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.StartsWithButDoesNotEndWith))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.DoesNotStartWithButEndsWith))

                ' Yes/no properties (DNS record, Disabled, Ping) allow only equal / not equal.
                Case TargetPropertyType.DnsRecordExists
                    ' Two entries, matching the Disabled and PingResponse branches exactly.
                    filterOps = New List(Of AdAttributeOperator)
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEqualTo))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEqualTo))

                ' Date properties allow before/after and empty checks.
                Case TargetPropertyType.DnsTimeStamp
                    ' Four entries, identical to the LastLogonDate and CreationDate branches.
                    filterOps = New List(Of AdAttributeOperator)
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsBefore))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsAfter))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEmpty))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEmpty))

                Case TargetPropertyType.Disabled
                    filterOps = New List(Of AdAttributeOperator)
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEqualTo))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEqualTo))

                ' Only ExpirationDate adds IsNever and IsNotNever.
                Case TargetPropertyType.ExpirationDate
                    ' Six entries: the before, after and empty checks shared by the other date
                    ' targets, plus the two never checks.
                    filterOps = New List(Of AdAttributeOperator)
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsBefore))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsAfter))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNever))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotNever))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEmpty))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEmpty))

                Case TargetPropertyType.LastLogonDate
                    filterOps = New List(Of AdAttributeOperator)
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsBefore))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsAfter))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEmpty))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEmpty))

                ' Returns an empty list, so no operator is offered for this type here.
                Case TargetPropertyType.LdapAttribute
                    ' The list is created but left with Count 0. The Sort below then does nothing,
                    ' and callers receive an empty list instead of an exception.
                    filterOps = New List(Of AdAttributeOperator)

                ' The membership operators are offered here and nowhere else. MemberOf gets no
                ' equality, pattern or empty checks.
                Case TargetPropertyType.MemberOf
                    filterOps = New List(Of AdAttributeOperator)
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsMemberOf))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotMemberOf))

                Case TargetPropertyType.Name
                    filterOps = New List(Of AdAttributeOperator)
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEqualTo))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEqualTo))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsLike))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotLike))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.StartsWith))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.EndsWith))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEmpty))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEmpty))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsDuplicated))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotDuplicated))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.StartsWithButDoesNotEndWith))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.DoesNotStartWithButEndsWith))

                Case TargetPropertyType.PingResponse
                    filterOps = New List(Of AdAttributeOperator)
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEqualTo))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEqualTo))

                Case TargetPropertyType.Username
                    filterOps = New List(Of AdAttributeOperator)
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEqualTo))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEqualTo))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsLike))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotLike))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.StartsWith))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.EndsWith))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEmpty))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEmpty))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsDuplicated))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotDuplicated))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.StartsWithButDoesNotEndWith))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.DoesNotStartWithButEndsWith))
                    
                ' VB keywords are case-insensitive, so this lower-case Case behaves like the
                ' others. CreationDate is the fourth and last date-style target, with the same
                ' four operators as LastLogonDate.
                case TargetPropertyType.CreationDate
                    filterOps = New List(Of AdAttributeOperator)
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsBefore))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsAfter))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsEmpty))
                    filterOps.Add(New AdAttributeOperator(AdAttributeOperator.PropertyOperatorType.IsNotEmpty))

                ' Also reached when Type is still 0 after the parameterless constructor, since 0
                ' is not a member.
                Case Else
                    ' The exception is thrown before any list exists, so Sort is never reached for
                    ' an unknown value. That includes a number such as 20 cast into the enum, not
                    ' just the unset 0. The exception propagates to whoever reads the property.
                    Throw New ApplicationException("Unrecognised property type")
            End Select

            ' Ordered by AdAttributeOperator's own comparison, not by the order added above.
            filterOps.Sort()
            Return filterOps
        End Get
    End Property

    ' Provides text to display to the user in drop down lists
    Public ReadOnly Property DisplayText As String
        Get
            ' These strings also drive CompareTo. Editing one can move that target in the list
            ' GetAvailableTargetProperties returns, and giving two types the same text would make
            ' them compare as 0.
            Select Case Type
                Case TargetPropertyType.Container
                    ' In the sorted list of all thirteen display texts, this one lands between
                    ' "Name" and "Ping response".
                    Return "Parent container/OU"
                Case TargetPropertyType.Description
                    Return "Description"
                Case TargetPropertyType.DnsRecordExists
                    Return "DNS record exists"
                Case TargetPropertyType.DnsTimeStamp
                    Return "DNS record timestamp"
                Case TargetPropertyType.Disabled
                    Return "Disabled"
                Case TargetPropertyType.ExpirationDate
                    Return "Expiration date"

                Case TargetPropertyType.LastLogonDate
                    Return "Last logon date"

                Case TargetPropertyType.LdapAttribute
                    Return "LDAP attribute"

                Case TargetPropertyType.MemberOf
                    Return "Group membership"

                Case TargetPropertyType.Name
                    Return "Name"

                Case TargetPropertyType.PingResponse
                    Return "Ping response"

                Case TargetPropertyType.Username
                    Return "Username"

                ' Lower-case case and return compile the same as their capitalised forms. "Created
                ' date" sorts first of all the display texts.
                case TargetPropertyType.CreationDate
                    return "Created date"
                ' Unset or unknown types get this text instead of an error, unlike
                ' AllowedOperators.
                Case Else
                    Return "Unrecognised target property type"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Longer explanation of each type, matched one-to-one with DisplayText.
    ''' </summary>
    Public ReadOnly Property Description As String
        Get
            ' Covers the same thirteen members as DisplayText. A new enum member needs a branch
            ' here, in DisplayText, and in AllowedOperators (which otherwise throws). It would
            ' usually also need one in the typed constructor and in GetAvailableTargetProperties.
            Select Case Type
                Case TargetPropertyType.Container
                    Return "The container or OU that each account is stored in"
                Case TargetPropertyType.Description
                    Return "The description of each account"
                Case TargetPropertyType.DnsRecordExists
                    Return "Whether or not a record exists in DNS for each computer account"
                Case TargetPropertyType.DnsTimeStamp
                    Return "The date that the DNS record for each computer account was last updated"
                Case TargetPropertyType.Disabled
                    Return "Whether or not each account is disabled"
                Case TargetPropertyType.ExpirationDate
                    Return "The date that each account is set to expire"

                Case TargetPropertyType.LastLogonDate
                    Return "The last logon date for each account"

                Case TargetPropertyType.LdapAttribute
                    Return "The value of a specified LDAP attribute"

                Case TargetPropertyType.MemberOf
                    Return "The list of groups that each account is a direct member of"

                Case TargetPropertyType.Name
                    Return "The name of each account"

                Case TargetPropertyType.PingResponse
                    Return "Whether or not each computer account responds to a ping request"

                Case TargetPropertyType.Username
                    Return "The username of each account"

                case TargetPropertyType.CreationDate
                    return "The date each account was created"
                
                Case Else
                    ' An instance made with New() and not yet given a Type shows this text. So do
                    ' instances whose Type is a number outside the enum.
                    Return "Unrecognised target property type"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The setter is public, and changing Type later does not touch LdapAttribute, which keeps
    ''' whatever the typed constructor or a caller put there. AllowedOperators, DisplayText and
    ''' Description read Type on every access, so they follow a change immediately.
    ''' </summary>
    Public Property Type As TargetPropertyType

    ''' <summary>
    ''' Set by the typed constructor for every type except LdapAttribute, where it stays Nothing
    ''' until a caller assigns it.
    ''' </summary>
    Public Property LdapAttribute As AdAttribute

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Parameterless form for XML serialization. Type is left at 0 and LdapAttribute at Nothing
    ''' until both are set.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Type is stored before the Select, and the Select reads the property rather than the
    ''' parameter. A value outside the enum is stored without complaint and gets no attribute; it
    ''' fails only later, when AllowedOperators is read.
    ''' </summary>
    Public Sub New(ByVal PropertyType As TargetPropertyType)
        Type = PropertyType
        ' LdapAttribute has no case here, so that target carries no attribute from construction.
        Select Case Type
            Case TargetPropertyType.Container
                ' Each branch pairs a target type with the attribute type of the same name,
                ' through AdAttribute.FromType. The CreationDate branch is the one exception.
                LdapAttribute = AdAttribute.FromType(AdAttribute.AttributeType.Container)
            Case TargetPropertyType.CreationDate
                ' CreationDate maps to the attribute type named CreateDate, not to a member
                ' spelled like the target.
                LdapAttribute = AdAttribute.FromType(AdAttribute.AttributeType.CreateDate)
            Case TargetPropertyType.Description
                LdapAttribute = AdAttribute.FromType(AdAttribute.AttributeType.Description)
            Case TargetPropertyType.Disabled
                LdapAttribute = AdAttribute.FromType(AdAttribute.AttributeType.Disabled)
            Case TargetPropertyType.DnsRecordExists
                LdapAttribute = AdAttribute.FromType(AdAttribute.AttributeType.DnsRecordExists)
            Case TargetPropertyType.DnsTimeStamp
                LdapAttribute = AdAttribute.FromType(AdAttribute.AttributeType.DnsTimeStamp)
            Case TargetPropertyType.ExpirationDate
                LdapAttribute = AdAttribute.FromType(AdAttribute.AttributeType.ExpirationDate)
            Case TargetPropertyType.LastLogonDate
                LdapAttribute = AdAttribute.FromType(AdAttribute.AttributeType.LastLogonDate)
            Case TargetPropertyType.MemberOf
                LdapAttribute = AdAttribute.FromType(AdAttribute.AttributeType.MemberOf)
            Case TargetPropertyType.Name
                LdapAttribute = AdAttribute.FromType(AdAttribute.AttributeType.Name)
            Case TargetPropertyType.PingResponse
                LdapAttribute = AdAttribute.FromType(AdAttribute.AttributeType.PingResponse)
            Case TargetPropertyType.Username
                LdapAttribute = AdAttribute.FromType(AdAttribute.AttributeType.Username)
        End Select
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Returns one instance of every TargetPropertyType, sorted by DisplayText. The list starts
    ''' "Created date", "Description", "Disabled", "DNS record exists".
    ''' </summary>
    Public Shared Function GetAvailableTargetProperties() As List(Of FilterTargetProperty)
        ' A fresh list is built on each call, so callers may reorder or edit it freely. It holds
        ' one instance per enum member, thirteen in all, each made by the typed constructor.
        Dim targetProperties As New List(Of FilterTargetProperty)
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.Container))
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.CreationDate))
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.Description))
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.DnsRecordExists))
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.DnsTimeStamp))
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.Disabled))
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.ExpirationDate))
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.LastLogonDate))
        ' Because the typed constructor has no branch for this type, this entry's LdapAttribute is
        ' Nothing. Its AllowedOperators is the empty list.
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.LdapAttribute))
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.MemberOf))
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.Name))
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.PingResponse))
        targetProperties.Add(New FilterTargetProperty(TargetPropertyType.Username))
        ' Sort with no comparer uses CompareTo, which orders by DisplayText. The sort is not
        ' stable, but all thirteen display texts differ, so the resulting order is fixed.
        targetProperties.Sort()
        Return targetProperties
    End Function

#End Region

#Region "IComparable(Of FilterTargetProperty) Methods"

    ''' <summary>
    ''' Orders by DisplayText using a culture-sensitive string comparison. Two empty texts compare
    ''' equal.
    ''' </summary>
    Public Function CompareTo(ByVal other As FilterTargetProperty) As Integer Implements IComparable(Of FilterTargetProperty).CompareTo
        ' When both texts are Nothing or empty, including one Nothing and one empty, the pair
        ' counts as equal. String.Compare alone would place Nothing before an empty string.
        If String.IsNullOrEmpty(DisplayText) AndAlso String.IsNullOrEmpty(other.DisplayText) Then
            Return 0
        End If
        ' The comparison uses the current culture rather than ordinal character codes. For
        ' example, ordinal order would put "DNS record exists" before "Disabled", since uppercase
        ' N has a lower code than lowercase i. The culture comparison places "Disabled" first, as
        ' the sorted list above shows. "LDAP attribute" likewise follows "Last logon date".
        Return String.Compare(DisplayText, other.DisplayText)
    End Function

#End Region

#Region "IEqualityComparer(Of FilterTargetProperty) Methods"

    ''' <summary>
    ''' Two Nothing values are equal. Otherwise only Type is compared, so instances with different
    ''' LdapAttribute values count as equal.
    ''' </summary>
    Public Overloads Function Equals(ByVal x As FilterTargetProperty, _
                                     ByVal y As FilterTargetProperty) As Boolean Implements IEqualityComparer(Of FilterTargetProperty).Equals

        If x Is Nothing AndAlso y Is Nothing Then
            Return True
        Else
            ' For example, an LdapAttribute target that a caller has given an attribute equals the
            ' entry from GetAvailableTargetProperties with a Nothing attribute, because both have
            ' Type 11.
            Return x.Type = y.Type
        End If
    End Function

    Public Overloads Function GetHashCode(ByVal obj As FilterTargetProperty) As Integer _
        Implements IEqualityComparer(Of FilterTargetProperty).GetHashCode
        ' The result comes from Object.GetHashCode on the instance this method is called on. It
        ' does not read obj or obj.Type.
        Return MyBase.GetHashCode()
    End Function

#End Region

End Class
