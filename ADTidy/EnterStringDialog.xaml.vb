' Edits a free-text filter condition held in the inherited Condition property. On load it labels
' the prompt, fills the operator list and restores the text and operator. Selecting the operator
' in that step also fires the selection handler, which sizes the window and shows or hides the
' value panel. For OU target properties, a browse button lets the user pick a container using the
' inherited domain and credentials. OK writes a new operator and a plain FilterValue back into
' Condition and closes with a true result.
Imports System.Windows
Imports System.Windows.Controls
Imports Prinovan.ADTidy.Shared
Imports Prinovan.ActiveDirectory.Dialogs
Public Class EnterStringDialog
    Inherits EntryDialogBase


    'Note: Condition, Domain, Password, Username all now inherited from EntryDialogBase

    Private Sub OKBtn_Click(sender As Object, e As RoutedEventArgs) Handles OKBtn.Click
        'check values then pass back the data to the main window
        Condition.PropertyOperator = New Prinovan.ActiveDirectory.AdAttributeOperator(CType(Me.OperatorCombo.SelectedItem, Prinovan.ActiveDirectory.AdAttributeOperator).Type)
        ' Only the raw text is stored; no helper value or options are set, so any earlier ones on
        ' the condition are replaced.
        Condition.Value = New FilterValue With {.RawValue = ValueBox.Text}
        Me.DialogResult = True
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            If Not Condition Is Nothing Then
                ' Only OU target properties keep the browse button and get the icon. Every other
                ' type hides browsing, so only typed text is possible.
                If Condition.TargetProperty.Type = FilterTargetProperty.TargetPropertyType.Ou Then

                    Try
                        Me.OrgImage.Source = Prinovan.ActiveDirectory.Icons.OrgImage
                    Catch ex As Exception
                        Log.WriteDebugEntry("Error getting OU icon: " + ex.Message)
                    End Try

                Else

                    Me.BrowseBtn.Visibility = Windows.Visibility.Collapsed

                End If

                Me.PromptLbl.Text = Condition.TargetProperty.DisplayText
                OperatorCombo.ItemsSource = Condition.TargetProperty.AllowedOperators
                If Not Condition.Value Is Nothing Then
                    ' The display text, not the raw value, is put back in the box, and OK later
                    ' saves the box contents as the raw value.
                    Me.ValueBox.Text = Condition.Value.DisplayText
                End If
                If Condition.PropertyOperator Is Nothing Then
                    OperatorCombo.SelectedIndex = 0
                Else
                    ' Matching by Type is needed because OK stores a new operator object, so the
                    ' saved instance is not in the list. No match leaves the index unchanged.
                    For i = 0 To Condition.TargetProperty.AllowedOperators.Count - 1
                        If Condition.TargetProperty.AllowedOperators(i).Type = Condition.PropertyOperator.Type Then
                            OperatorCombo.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If
            Else
                MessageBox.Show("Internal error: No filter condition specified", "Internal Error", MessageBoxButton.OK, MessageBoxImage.Error)
                ' Setting a false result closes the dialog, since there is no condition to edit.
                Me.DialogResult = False
            End If
        Catch ex As Exception
            MessageBox.Show("Error loading filter condition editor window: " + ex.Message, "Error Loading Condition Editor", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub CancelBtn_Click(sender As Object, e As RoutedEventArgs) Handles CancelBtn.Click
        Me.DialogResult = False
    End Sub

    Private Sub OperatorCombo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles OperatorCombo.SelectionChanged
        ' This is Nothing while the list has no selection, for example when the items source is
        ' first assigned.
        If Not OperatorCombo.SelectedItem Is Nothing Then
            Dim selection As Prinovan.ActiveDirectory.AdAttributeOperator = CType(OperatorCombo.SelectedItem, Prinovan.ActiveDirectory.AdAttributeOperator)

            ' Null tests need no value, so the panel is hidden and the window narrowed to 350.
            ' Presence tests show the value along with the chars label at 360. Every other
            ' operator gets the full 500-wide layout.
            If selection.Type = Prinovan.ActiveDirectory.AdAttributeOperator.PropertyOperatorType.IsNull OrElse selection.Type = Prinovan.ActiveDirectory.AdAttributeOperator.PropertyOperatorType.IsNotNull Then
                ValuePanel.Visibility = Windows.Visibility.Collapsed
                CharsLbl.Visibility = Windows.Visibility.Collapsed
                Me.Width = 350
            ElseIf selection.Type = Prinovan.ActiveDirectory.AdAttributeOperator.PropertyOperatorType.IsPresentInLdap OrElse selection.Type = Prinovan.ActiveDirectory.AdAttributeOperator.PropertyOperatorType.IsNotPresentInLdap Then
                CharsLbl.Visibility = Windows.Visibility.Visible
                ValuePanel.Visibility = Windows.Visibility.Visible
                Me.Width = 360
            Else
                ValuePanel.Visibility = Windows.Visibility.Visible
                CharsLbl.Visibility = Windows.Visibility.Collapsed
                Me.Width = 500
            End If
        End If
    End Sub




    Private Sub BrowseBtn_Click(sender As Object, e As RoutedEventArgs) Handles BrowseBtn.Click
        Dim sco As New SelectContainerDialog()

        sco.Title = "Select a container or OU"

        sco.DomainName = Me.Domain
        sco.Username = Me.Username
        sco.Password = Me.Password

        If sco.ShowDialog Then
            ' The chosen container path is prefixed with an empty CN component before the
            ' parent-container helper is applied, and that result replaces the box text.
            ' Cancelling leaves the text as it was.
            Me.ValueBox.Text = Prinovan.ActiveDirectory.Paths.GetParentContainerFromPath("CN=," + sco.SelectedContainer)
        End If
    End Sub
End Class
