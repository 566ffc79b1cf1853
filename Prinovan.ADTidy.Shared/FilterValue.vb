' Holds a filter value as a raw object plus an option flag, and DisplayText uses that flag to turn
' the value into readable text; ToString returns the same text. For the directory-object and
' membership options, HelperValue may hold a PrincipalInfo whose name is shown in place of the raw
' value. The class is marked serializable, so its three settable properties travel with it.
Imports Prinovan.ActiveDirectory

<Serializable()> _
Public Class FilterValue

#Region "Enumerators"

    Public Enum ValueOption
        None
        IsPingCondition
        IsMemberOfCondition
        ClassExpiredAsDisabled
        LdapDateValue
        LdapTextValue
        LdapAdObjectValue
        LdapDialInValue
        IsMemberOfConditionGC

    End Enum

#End Region

#Region "Properties"

    Public ReadOnly Property DisplayText As String
        Get
            ' A null RawValue gives an empty string before any option is checked, so the
            ' conversions of RawValue below never see Nothing.
            If RawValue Is Nothing Then Return String.Empty
            If Options = ValueOption.IsPingCondition Then
                If CBool(RawValue) Then
                    Return "reply received"
                Else
                    Return "no reply received"
                End If
            ElseIf Options = ValueOption.LdapDateValue Then
                Return CDate(RawValue).ToShortDateString()
            ElseIf Options = ValueOption.LdapAdObjectValue OrElse _
            Options = ValueOption.IsMemberOfCondition OrElse _
            Options = ValueOption.IsMemberOfConditionGC Then
                ' CType passes Nothing through, so a missing HelperValue falls back to the raw
                ' text; any non-PrincipalInfo object makes the cast throw.
                Dim adObj As PrincipalInfo = CType(HelperValue, PrincipalInfo)
                If adObj IsNot Nothing Then
                    If Not String.IsNullOrEmpty(adObj.DomainAndDisplayName) Then
                        Return adObj.DomainAndDisplayName
                    Else
                        ' Without a display name, the common name taken from the distinguished
                        ' name is used, and an empty result falls through to the raw value.
                        Dim cn As String = Paths.GetCnFromDistinguishedName(adObj.DistinguishedName)
                        If Not String.IsNullOrEmpty(cn) Then
                            Return cn
                        End If
                    End If
                End If
                Return CStr(RawValue)
            ElseIf Options = ValueOption.LdapDialInValue Then
                ' Any value other than the three named members is shown as Unknown.
                Select Case DirectCast(RawValue, AdAttribute.DialInValue)
                    Case AdAttribute.DialInValue.Allow
                        Return "Allow Access"
                    Case AdAttribute.DialInValue.Controlled
                        Return "Control Through RAS/NPS"
                    Case AdAttribute.DialInValue.Deny
                        Return "Deny Access"
                    Case Else
                        Return "Unknown"
                End Select
            ElseIf Options = ValueOption.LdapTextValue Then
                Return CStr(RawValue)
            Else
                ' None, ClassExpiredAsDisabled and any unlisted option fall back to the value's
                ' own ToString.
                Return RawValue.ToString
            End If
        End Get
    End Property

    Public Property RawValue As Object

    Public Property Options As ValueOption

    Public Property HelperValue As Object

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

#End Region

#Region "Public Methods"

    Public Overrides Function ToString() As String
        Return DisplayText
    End Function

#End Region

End Class
