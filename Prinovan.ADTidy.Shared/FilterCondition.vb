' Represents one node in a filter's condition tree. A node is either a group or a single test made
' of a target property, an operator and a value, and is joined to its previous sibling by AND or
' OR. The class raises PropertyChanged for UI binding, and its display properties turn a node into
' text. FixIndexes and FixOperator keep sibling indexes, parent links and joining operators
' consistent after the tree is edited. Copy deep-copies a node and its subtree.
Imports System.ComponentModel
Imports Prinovan.ActiveDirectory
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

<Serializable()>
<DataContract()>
Public Class FilterCondition
    Implements INotifyPropertyChanged
    Public Enum FilterCombinationOperator
        None = 0
        AndOperator
        OrOperator
    End Enum
    ''' <summary>
    ''' The position among siblings, kept in step by FixIndexes.
    ''' </summary>
    <DataMember>
    Property Index As Integer
    <DataMember>
    Property IsGroup As Boolean
    <DataMember>
    Property IsRoot As Boolean
    <DataMember>
    Property OverrideDisplayText As String
    ''' <summary>
    ''' Remembers the operator that FixIndexes removed when the node moved to first place, so that
    ''' FixOperator can restore it.
    ''' </summary>
    <XmlIgnore()>
    Public Property LastOperator As FilterCombinationOperator = FilterCombinationOperator.None
    Public ReadOnly Property DisplayText As String
        Get
            ' An override text, such as the root's "Current Filter", takes priority over anything
            ' built from the parts.
            If String.IsNullOrEmpty(OverrideDisplayText) Then
                ' A condition that is still incomplete shows as empty text.
                If TargetProperty IsNot Nothing AndAlso PropertyOperator IsNot Nothing AndAlso Value IsNot Nothing Then
                    If TargetProperty.Type = FilterTargetProperty.TargetPropertyType.MemberOf Then
                        ' Group membership conditions leave out the target name and keep the
                        ' operator's own casing.
                        Return PropertyOperator.DisplayText & " " & Value.DisplayText
                    Else
                        Dim PostFix = String.Empty
                        ' Day-based date operators get a " days" suffix and length operators get "
                        ' characters", so a value such as 30 reads as "30 days".
                        If PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.GreaterThan_Date OrElse PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.LessThan_Date OrElse PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.IsExactlyXDaysAgo OrElse PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.IsNotExactlyXDaysAgo Then
                            PostFix = " days"
                        ElseIf PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.HasAMinimumLengthOf OrElse PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.HasAMaximumLengthOf Then
                            PostFix = " characters"
                        End If
                        If TargetProperty.Type = FilterTargetProperty.TargetPropertyType.LdapAttribute Then
                            If TargetProperty.LdapAttribute Is Nothing OrElse TargetProperty.LdapAttribute.DisplayName Is Nothing Then
                                ' Used when the LDAP attribute or its display name is missing, so
                                ' the text can still be shown.
                                Return "LDAP attribute [Unknown] " & PropertyOperator.DisplayText.ToLower & " " & Value.DisplayText & PostFix
                            Else
                                Return "LDAP attribute " & TargetProperty.LdapAttribute.DisplayName & " " & PropertyOperator.DisplayText.ToLower & " " & Value.DisplayText & PostFix
                            End If
                        Else
                            Return TargetProperty.DisplayText & " " & PropertyOperator.DisplayText.ToLower & " " & Value.DisplayText & PostFix
                        End If
                    End If
                Else
                    Return String.Empty
                End If
            Else
                Return OverrideDisplayText
            End If
        End Get
    End Property
    <XmlIgnore()>
    ReadOnly Property DisplayTextWithOperator As String
        Get
            ' None adds no prefix, which is the case for the first child after FixIndexes.
            If OperatorToPrevious = FilterCombinationOperator.AndOperator Then
                Return "AND " & DisplayText
            ElseIf OperatorToPrevious = FilterCombinationOperator.OrOperator Then
                Return "OR " & DisplayText
            Else
                Return DisplayText
            End If
        End Get
    End Property
    Private _OperatorToPrevious As FilterCombinationOperator
    <DataMember()>
    Public Property OperatorToPrevious As FilterCombinationOperator
        Set(ByVal value As FilterCombinationOperator)
            _OperatorToPrevious = value
            ' Notifies DisplayTextWithOperator because that text contains the operator.
            OnPropertyChanged("DisplayTextWithOperator")
        End Set
        Get
            Return _OperatorToPrevious
        End Get
    End Property
    <DataMember>
    Property Children As New ObjectModel.ObservableCollection(Of FilterCondition)
    <DataMember>
    Public Property TargetProperty As FilterTargetProperty
    <XmlIgnore()>
    Public Property Parent As FilterCondition
    <DataMember>
    Public Property PropertyOperator As AdAttributeOperator
    Private _Value As FilterValue
    <DataMember>
    Public Property Value As FilterValue
        Set(ByVal value As FilterValue)
            _Value = value
            ' The displayed text contains the value, so bound views are told to refresh it.
            OnPropertyChanged("DisplayTextWithOperator")

        End Set
        Get
            Return _Value
        End Get
    End Property
    ''' <summary>
    ''' Tree-view selection and expansion state only; it is not saved.
    ''' </summary>
    <XmlIgnore()>
    Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            OnPropertyChanged("IsSelected")
        End Set
    End Property
    <XmlIgnore()>
    Property IsExpanded As Boolean
        Get
            Return _IsExpanded
        End Get
        Set(value As Boolean)
            _IsExpanded = value
            OnPropertyChanged("IsExpanded")
        End Set
    End Property
    Private _IsSelected As Boolean
    Private _IsExpanded As Boolean
    Private Overloads Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
    Public Function Copy() As FilterCondition
        Return Copy(Me)
    End Function
    ''' <summary>
    ''' Example: children [A (OR), B (None), C (OR)] become A with Index 0, operator None and
    ''' LastOperator OR; B with Index 1 and AND; C with Index 2 and OR. A first child that is a
    ''' group keeps its operator.
    ''' </summary>
    Public Shared Sub FixIndexes(ByVal Parent As FilterCondition, ByVal Recursive As Boolean)
        'Fixes all pf the indexes of items after an add/delete etc. Call this on the RootNode which ahs no index
        If Parent.Children.Count > 0 Then
            'Remove the operator from the first item
            If Parent.Children(0).IsGroup = False Then
                Parent.Children(0).LastOperator = Parent.Children(0).OperatorToPrevious
                Parent.Children(0).OperatorToPrevious = FilterCombinationOperator.None
            End If
            For n = 0 To Parent.Children.Count - 1
                Parent.Children(n).Index = n
                ' Restores the back-links that serialization does not keep.
                Parent.Children(n).Parent = Parent
                If n <> 0 Then
                    If Parent.Children(n).OperatorToPrevious = FilterCombinationOperator.None Then Parent.Children(n).OperatorToPrevious = FilterCombinationOperator.AndOperator
                End If
                If Recursive Then
                    FixIndexes(Parent.Children(n), True)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Restores a joining operator on a non-first node that has been set to None: the remembered
    ''' LastOperator if there is one, otherwise AND.
    ''' </summary>
    Public Shared Sub FixOperator(ByVal SelectedItem As FilterCondition)
        'If we are setting a rule as blank, make sure it resets itself to the last operator
        If SelectedItem.Index <> 0 AndAlso SelectedItem.OperatorToPrevious = FilterCombinationOperator.None Then
            If SelectedItem.LastOperator = FilterCombinationOperator.None Then
                SelectedItem.OperatorToPrevious = FilterCombinationOperator.AndOperator
            Else
                SelectedItem.OperatorToPrevious = SelectedItem.LastOperator
            End If

        End If
    End Sub
    ''' <summary>
    ''' Rebuilds TargetProperty, Value and PropertyOperator from only the fields listed, and
    ''' recurses so that every child is re-parented to its new copy. LastOperator, IsSelected and
    ''' IsExpanded start at their defaults, and the copied root has no Parent.
    ''' </summary>
    Private Function Copy(ByVal CurrentItem As FilterCondition) As FilterCondition
        Dim NewItem As New FilterCondition
        NewItem.OverrideDisplayText = CurrentItem.OverrideDisplayText
        NewItem.Index = CurrentItem.Index
        NewItem.IsGroup = CurrentItem.IsGroup
        NewItem.IsRoot = CurrentItem.IsRoot
        NewItem.OperatorToPrevious = CurrentItem.OperatorToPrevious
        If CurrentItem.TargetProperty IsNot Nothing Then
            NewItem.TargetProperty = New FilterTargetProperty() With {.Type = CurrentItem.TargetProperty.Type, .LdapAttribute = CurrentItem.TargetProperty.LdapAttribute}
        End If
        If CurrentItem.Value IsNot Nothing Then
            NewItem.Value = New FilterValue() With {.Options = CurrentItem.Value.Options, .HelperValue = CurrentItem.Value.HelperValue, .RawValue = CurrentItem.Value.RawValue}
        End If
        If CurrentItem.PropertyOperator IsNot Nothing Then
            NewItem.PropertyOperator = New AdAttributeOperator With {.Type = CurrentItem.PropertyOperator.Type}
        End If
        For Each ChildItem In CurrentItem.Children
            Dim NewChild As FilterCondition = Copy(ChildItem)
            NewChild.Parent = NewItem
            NewItem.Children.Add(NewChild)
        Next
        Return NewItem
    End Function
    ''' <summary>
    ''' Parameterless constructor needed by both serializers.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Raised for the selection and expansion flags and for DisplayTextWithOperator changes.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
