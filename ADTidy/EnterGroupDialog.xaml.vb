' Edits a group-valued filter condition held in the inherited Condition property. On load it fills
' the operator list from the condition's target property and restores any earlier group and GUID
' choice. The browse button opens a single-group picker that uses the inherited domain and
' credentials, and keeps the pick in _Group. OK then writes a new operator and a FilterValue built
' from _Group back into Condition, and closes with a true result.
Imports System.Windows
Imports Prinovan.ADTidy.Shared
Imports System.Windows.Controls

Imports Prinovan.ActiveDirectory

Public Class EnterGroupDialog
    Inherits EntryDialogBase

    ''' <summary>
    ''' Holds the group chosen by browsing or restored on load. OK refuses to proceed while it is
    ''' Nothing, and text in the value box is never read back.
    ''' </summary>
    Private _Group As PrincipalInfo


    Private Sub CancelBtn_Click(sender As Object, e As RoutedEventArgs) Handles CancelBtn.Click
        Me.DialogResult = False
    End Sub

    Private Sub BrowseBtn_Click(sender As Object, e As RoutedEventArgs) Handles BrowseBtn.Click
        Dim dlg As New Prinovan.ActiveDirectory.Dialogs.SelectAdObjectDialog
        dlg.DefaultDomain = Me.Domain
        dlg.AllowedTypes = New List(Of DomainInfo.AdObjectType) From {DomainInfo.AdObjectType.Group}
        dlg.Username = Me.Username
        dlg.Password = Me.Password
        dlg.SelectSingleAccount = True
        dlg.Title = "Select Group"
        If dlg.ShowDialog Then
            Try
                ' Only the first selected account is used. If this index fails, the earlier group
                ' is kept. If only the display name fails, _Group has already been replaced while
                ' the box keeps its old text.
                Me._Group = dlg.SelectedAccounts(0)
                Me.ValueBox.Text = Me._Group.DomainAndDisplayName
            Catch ex As Exception
                MessageBox.Show("Error setting group: " + ex.Message, "Error Setting Group", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Return
            End Try

        End If
    End Sub

    Private Sub EntryDialogBase_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Without a condition there is nothing to edit, so the dialog reports an internal
            ' error and closes with a false result.
            If Not Me.Condition Is Nothing Then
                Try
                    ' An icon failure is only logged, so the editor still opens.
                    Me.OrgImage.Source = Prinovan.ActiveDirectory.Icons.OrgImage
                Catch ex As Exception
                    Log.WriteDebugEntry("Error getting OU icon: " + ex.Message)
                End Try
                Me.OperatorCombo.ItemsSource = Me.Condition.TargetProperty.AllowedOperators
                If Not Me.Condition.Value Is Nothing Then
                    Dim grpPrincipal As Prinovan.ActiveDirectory.PrincipalInfo
                    ' Text and _Group are restored only when the stored value carries its
                    ' PrincipalInfo. A value with only a raw string leaves OK blocked until a
                    ' group is browsed.
                    If Not Condition.Value.HelperValue Is Nothing Then
                        Me.ValueBox.Text = Condition.Value.DisplayText
                        grpPrincipal = CType(Condition.Value.HelperValue, PrincipalInfo)
                        Me._Group = grpPrincipal
                    End If
                    ' A GUID option from an earlier edit rechecks the box, so OK keeps the same
                    ' value kind.
                    If Condition.Value.Options = FilterValue.ValueOption.ObjectGuid Then
                        Me.GcChk.IsChecked = True
                    End If
                End If
                If Condition.PropertyOperator Is Nothing Then
                    OperatorCombo.SelectedIndex = 0
                Else
                    ' Operators are matched by Type rather than by instance, because OK stores a
                    ' new operator object. The first match wins, and no match leaves the index
                    ' unchanged.
                    For i = 0 To Condition.TargetProperty.AllowedOperators.Count - 1
                        If Condition.TargetProperty.AllowedOperators(i).Type = Condition.PropertyOperator.Type Then
                            OperatorCombo.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If
            Else
                MessageBox.Show("Internal error: No filter condition specified", "Internal Error", MessageBoxButton.OK, MessageBoxImage.Error)
                Me.DialogResult = False
            End If
        Catch ex As Exception
            MessageBox.Show("Error loading filter condition editor window: " + ex.Message, "Error Loading Condition Editor", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub OKBtn_Click(sender As Object, e As RoutedEventArgs) Handles OKBtn.Click
        'check values then pass back the data to the main window

        If Me._Group Is Nothing Then
            MessageBox.Show("Please select a group", "No Group Selected", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If

        ' Defaults to DN. A checked box switches to object GUID, while an unchecked or
        ' indeterminate box keeps DN.
        Dim valueType As FilterValue.ValueOption = FilterValue.ValueOption.Dn

        If Me.GcChk.IsChecked Then
            valueType = FilterValue.ValueOption.ObjectGuid
        End If

        ' A new operator is built from the selected item's Type instead of storing the list item
        ' itself.
        Condition.PropertyOperator = New AdAttributeOperator(CType(OperatorCombo.SelectedItem, AdAttributeOperator).Type)
        ' The DN becomes the raw value and the PrincipalInfo is kept as the helper value, which is
        ' what the loaded handler needs to restore the group next time.
        Condition.Value = New FilterValue With {
            .RawValue = Me._Group.DistinguishedName,
            .HelperValue = Me._Group,
            .Options = valueType
        }

        Me.DialogResult = True

    End Sub


End Class
