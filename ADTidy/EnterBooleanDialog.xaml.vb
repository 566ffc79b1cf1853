' Edits a true/false filter condition held in the dialog's Condition. Loading fills the operator
' combo and the radio buttons from Condition. OK writes a new operator and a new FilterValue back
' into the same Condition and closes with DialogResult True. Cancel closes with False and does not
' write. For the Replied property the labels are reworded and the saved option is Enabled; for
' IsAccountEnabled an extra checkbox decides whether the saved option is IncludeExpired.
Imports Prinovan.ADTidy.Shared
Imports System.Windows.Controls
Imports System.Windows
Imports Prinovan.ActiveDirectory

Public Class EnterBooleanDialog
    Private Sub CancelBtn_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles CancelBtn.Click
        Me.DialogResult = False
    End Sub

    Private Sub EntryDialogBase_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            If Condition.TargetProperty.Type = FilterTargetProperty.TargetPropertyType.IsAccountEnabled Then
                ' The include-expired checkbox is made visible only for the account-enabled
                ' property; for any other property its visibility is left unchanged here.
                IncludeExpiredChk.Visibility = Windows.Visibility.Visible
            End If
            If Not Condition Is Nothing Then
                If Condition.TargetProperty.Type = FilterTargetProperty.TargetPropertyType.Replied Then
                    TrueLbl.Text = "Reply received"
                    FalseLbl.Text = "No reply received"
                ElseIf Condition.TargetProperty.Type = FilterTargetProperty.TargetPropertyType.IsAccountEnabled Then
                    If Not Condition.Value Is Nothing Then
                        ' Restores the checkbox from a saved condition. It is checked only when
                        ' the stored option is exactly IncludeExpired.
                        IncludeExpiredChk.IsChecked = (Condition.Value.Options = FilterValue.ValueOption.IncludeExpired)
                    End If
                End If
                PromptLbl.Text = Condition.TargetProperty.DisplayText
                Me.OperatorCombo.ItemsSource = Condition.TargetProperty.AllowedOperators
                ' False is selected only when a stored raw value exists and converts to False;
                ' with no stored value the radio pair keeps its default. A raw value that CBool
                ' cannot convert raises an exception that the Catch below reports.
                If Not Condition.Value Is Nothing AndAlso Not Condition.Value.RawValue Is Nothing AndAlso Not CBool(Condition.Value.RawValue) Then
                    FalseRadio.IsChecked = True
                End If
                'Set the combo selected index
                If Condition.PropertyOperator Is Nothing Then
                    OperatorCombo.SelectedIndex = 0
                Else
                    ' Matches by operator Type rather than by object, because the stored operator
                    ' can be a separate instance created by OKBtn_Click. If no Type matches, the
                    ' combo keeps whatever selection it already had.
                    For idx As Integer = 0 To Condition.TargetProperty.AllowedOperators.Count - 1
                        If Condition.TargetProperty.AllowedOperators(idx).Type = Condition.PropertyOperator.Type Then
                            OperatorCombo.SelectedIndex = idx
                            Exit For
                        End If
                    Next
                End If
            Else
                MessageBox.Show("Internal error: No filter condition specified", "Internal Error", MessageBoxButton.OK, MessageBoxImage.Error)
                ' A missing condition closes the dialog with the same False result as Cancel.
                Me.DialogResult = False
            End If
        Catch ex As Exception
            MessageBox.Show("Error loading filter condition editor window: " & ex.Message, "Error Loading Condition Editor", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub

    Private Sub OKBtn_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles OKBtn.Click
        ' Stores a new operator built from the selected item's Type, so Condition does not hold
        ' the same object that sits in AllowedOperators.
        Condition.PropertyOperator = New AdAttributeOperator(CType(OperatorCombo.SelectedItem, AdAttributeOperator).Type)
        Dim value As FilterValue.ValueOption = FilterValue.ValueOption.None
        If Condition.TargetProperty.Type = FilterTargetProperty.TargetPropertyType.Replied Then
            value = FilterValue.ValueOption.Enabled
        ElseIf Condition.TargetProperty.Type = FilterTargetProperty.TargetPropertyType.IsAccountEnabled Then
            If IncludeExpiredChk.IsChecked Then
                value = FilterValue.ValueOption.IncludeExpired
            Else
                value = FilterValue.ValueOption.None
            End If
        End If
        ' RawValue takes the True radio's checked state, so choosing the False radio saves False.
        ' The option is Enabled for Replied, IncludeExpired or None for account-enabled, and None
        ' for any other property.
        Condition.Value = New FilterValue() With {.RawValue = TrueRadio.IsChecked, .Options = value}
        Me.DialogResult = True
    End Sub

End Class
