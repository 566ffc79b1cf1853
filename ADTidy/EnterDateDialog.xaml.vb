' Edits a filter condition whose value is entered as text. Loading fills the operator combo and
' ValueBox from the dialog's Condition. Choosing an operator hides the value input for operators
' that take no value. OK writes the chosen operator and the box's text back into Condition and
' closes with True, while Cancel closes with False without writing.
Imports System.Windows.Controls
Imports Prinovan.ActiveDirectory
Imports System.Windows
Imports Prinovan.ADTidy.Shared

Public Class EnterDateDialog

    Private Sub OperatorCombo_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles OperatorCombo.SelectionChanged

        If OperatorCombo.SelectedItem IsNot Nothing Then
            Dim selectedOp As AdAttributeOperator = CType(OperatorCombo.SelectedItem, AdAttributeOperator)
            ' The "doesn't expire" and "no reply" operators need no entered value, so the label
            ' and box are collapsed; any other operator shows them again. A null selection changes
            ' nothing.
            If selectedOp.Type = AdAttributeOperator.PropertyOperatorType.AccountExpires_DoesntExpire OrElse selectedOp.Type = AdAttributeOperator.PropertyOperatorType.Replied_No Then
                DaysLbl.Visibility = Windows.Visibility.Collapsed
                ValueBox.Visibility = Windows.Visibility.Collapsed
            Else
                DaysLbl.Visibility = Windows.Visibility.Visible
                ValueBox.Visibility = Windows.Visibility.Visible
            End If
        End If

    End Sub

    Private Sub EntryDialogBase_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            If Not Condition Is Nothing Then
                PromptLbl.Text = Condition.TargetProperty.DisplayText
                ' ItemsSource must be set before SelectedIndex, because the index refers to
                ' positions in AllowedOperators. Setting the index raises SelectionChanged, which
                ' applies the visibility rule for the restored operator.
                Me.OperatorCombo.ItemsSource = Condition.TargetProperty.AllowedOperators
                If Not Condition.Value Is Nothing Then
                    ' Shows the stored value's display text, and on OK whatever text is in the box
                    ' becomes the new raw value.
                    ValueBox.Text = Condition.Value.DisplayText
                End If
                'Set the combo selected index
                If Condition.PropertyOperator Is Nothing Then
                    OperatorCombo.SelectedIndex = 0
                Else
                    For idx As Integer = 0 To Condition.TargetProperty.AllowedOperators.Count - 1
                        If Condition.TargetProperty.AllowedOperators(idx).Type = Condition.PropertyOperator.Type Then
                            OperatorCombo.SelectedIndex = idx
                            Exit For
                        End If
                    Next
                End If
            Else
                MessageBox.Show("Internal error: No filter condition specified", "Internal Error", MessageBoxButton.OK, MessageBoxImage.Error)
                Me.DialogResult = False
            End If
        Catch ex As Exception
            MessageBox.Show("Error loading filter condition editor window: " & ex.Message, "Error Loading Condition Editor", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try


    End Sub

    Private Sub OKBtn_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles OKBtn.Click
        Condition.PropertyOperator = New AdAttributeOperator(CType(OperatorCombo.SelectedItem, AdAttributeOperator).Type)
        ' The text is stored unparsed, even while the box is collapsed, so a hidden box still
        ' contributes its current contents.
        Condition.Value = New FilterValue() With {.RawValue = ValueBox.Text}
        Me.DialogResult = True
    End Sub

    Private Sub CancelBtn_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles CancelBtn.Click
        Me.DialogResult = False
    End Sub

End Class
