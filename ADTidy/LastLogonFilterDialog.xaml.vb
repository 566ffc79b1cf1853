' Turns a choice among three radio buttons, plus a day count, into a single-condition filter, and
' turns such a filter back into that choice. A caller may set ConfiguredFilter before showing the
' dialog so that the Loaded handler can pre-select the matching radio button and day count. After
' the dialog returns True, the caller reads ConfiguredFilter. The OK handler always builds a new
' filter and adds its one condition to Conditions(0).Children, which is the same shape the Loaded
' handler expects.
Imports System.Windows
Imports Prinovan
Imports Prinovan.ADTidy

Public Class LastLogonFilterDialog

#Region "PROPERTIES"

    ''' <summary>
    ''' Stays Nothing until a caller assigns it or OK is clicked.
    ''' </summary>
    Private _ConfiguredFilter As [Shared].Filter
    ''' <summary>
    ''' Gets the configured filter from the dialog
    ''' </summary>
    Public Property ConfiguredFilter As [Shared].Filter

        Get
            Return Me._ConfiguredFilter
        End Get
        Set(value As [Shared].Filter)
            Me._ConfiguredFilter = value
        End Set
    End Property

#End Region

#Region "CONTROL EVENT HANDLERS"

    ''' <summary>
    ''' Handles the click event of the cancel button
    ''' </summary>
    Private Sub CancelBtn_Click(sender As Object, e As RoutedEventArgs) Handles CancelBtn.Click

        'Cancel the dialog without returning a saved filter
        Me.DialogResult = False

    End Sub

    ''' <summary>
    ''' Handles the click event of the OK button
    ''' </summary>
    Private Sub OKBtn_Click(sender As Object, e As RoutedEventArgs) Handles OKBtn.Click

        'Build and save the filter

        Try

            'Build a new filter
            Me.ConfiguredFilter = New [Shared].Filter

            ' The radio buttons are tested in this order and the first checked one wins. IsChecked
            ' is nullable, and Nothing counts as False here.
            If Me.NotWithinTheLastRadio.IsChecked Then
                'User only wants to include accounts where the last logon was not within the specified number of days

                'Validate day count entry
                If String.IsNullOrWhiteSpace(Me.NotWithinTheLastBox.Text) OrElse Not IsNumeric(Me.NotWithinTheLastBox.Text) Then
                    ' IsNumeric also accepts text such as "2.5" or "-3". CInt then rounds "2.5" to
                    ' 2, and text too large for an Integer throws an exception that the outer
                    ' Catch reports.
                    MessageBox.Show("Please enter a valid number of days", "Invalid Day Count Entered", MessageBoxButton.OK, MessageBoxImage.Warning)
                    ' The dialog stays open, but ConfiguredFilter has already been replaced by the
                    ' new, empty filter.
                    Exit Sub
                End If

                'Add filter condition
                Me.ConfiguredFilter.Conditions(0).Children.Add(New [Shared].FilterCondition With {.TargetProperty = New [Shared].FilterTargetProperty([Shared].FilterTargetProperty.TargetPropertyType.Attribute), .PropertyOperator = New ActiveDirectory.AdAttributeOperator(ActiveDirectory.AdAttributeOperator.PropertyOperatorType.LessThanDays), .Value = New [Shared].FilterValue With {.RawValue = CInt(Me.NotWithinTheLastBox.Text)}})


            ElseIf Me.WithinTheLastRadio.IsChecked Then
                'User wants to include only accounts where the last logon was within the specified number of days

                'Validate day count entry
                If String.IsNullOrWhiteSpace(Me.WithinTheLastBox.Text) OrElse Not IsNumeric(Me.WithinTheLastBox.Text) Then
                    MessageBox.Show("Please enter a valid number of days", "Invalid Day Count Entered", MessageBoxButton.OK, MessageBoxImage.Warning)
                    ' This mirrors the check above, so an invalid entry keeps the dialog open.
                    Exit Sub
                End If

                'Add filter condition
                Me.ConfiguredFilter.Conditions(0).Children.Add(New [Shared].FilterCondition With {.TargetProperty = New [Shared].FilterTargetProperty([Shared].FilterTargetProperty.TargetPropertyType.Attribute), .PropertyOperator = New ActiveDirectory.AdAttributeOperator(ActiveDirectory.AdAttributeOperator.PropertyOperatorType.GreaterThanDays), .Value = New [Shared].FilterValue With {.RawValue = CInt(Me.WithinTheLastBox.Text)}})


            ElseIf Me.NeverLoggedOnRadio.IsChecked Then
                ' No day count applies here, so the value is an empty FilterValue. The Loaded
                ' handler matches this case on the operator alone.
                Me.ConfiguredFilter.Conditions(0).Children.Add(New [Shared].FilterCondition With {.TargetProperty = New [Shared].FilterTargetProperty([Shared].FilterTargetProperty.TargetPropertyType.Attribute), .PropertyOperator = New ActiveDirectory.AdAttributeOperator(ActiveDirectory.AdAttributeOperator.PropertyOperatorType.NotPresent), .Value = New [Shared].FilterValue})

            Else
                'Nothing checked...
                Exit Sub

            End If

            'Close the window with success
            Me.DialogResult = True

        Catch ex As Exception
            ' Any failure in building the filter lands here, including a CInt overflow.
            ' DialogResult is left unset, so the window stays open.
            MessageBox.Show("Error constructing filter: " & ex.Message, "Error Building Filter", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

#End Region

#Region "DIALOG EVENT HANDLERS"

    ''' <summary>
    ''' Runs after any ConfiguredFilter the caller set before showing the dialog, and maps it back
    ''' onto the controls.
    ''' </summary>
    Private Sub EntryDialogBase_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Filters without exactly one top-level condition are ignored, so the controls keep their
        ' XAML defaults.
        If Me.ConfiguredFilter IsNot Nothing AndAlso Me.ConfiguredFilter.Conditions.Count = 1 Then

            'Load existing filter
            Try
                ' A filter with more than one child, or whose child targets something other than
                ' an attribute, is silently left unshown.
                If Me.ConfiguredFilter.Conditions(0).Children.Count = 1 AndAlso Me.ConfiguredFilter.Conditions(0).Children(0).TargetProperty.Type = [Shared].FilterTargetProperty.TargetPropertyType.Attribute Then
                    If Me.ConfiguredFilter.Conditions(0).Children(0).PropertyOperator.Type = ActiveDirectory.AdAttributeOperator.PropertyOperatorType.NotPresent Then
                        Me.NeverLoggedOnRadio.IsChecked = True
                    ElseIf Me.ConfiguredFilter.Conditions(0).Children(0).PropertyOperator.Type = ActiveDirectory.AdAttributeOperator.PropertyOperatorType.GreaterThanDays Then
                        ' GreaterThanDays corresponds to the "within the last" radio button, the
                        ' reverse of the OK handler. If the value is missing, no radio button is
                        ' selected.
                        If Me.ConfiguredFilter.Conditions(0).Children(0).Value IsNot Nothing AndAlso Me.ConfiguredFilter.Conditions(0).Children(0).Value.RawValue IsNot Nothing Then
                            Me.WithinTheLastRadio.IsChecked = True
                            ' The raw value is converted to text, so a stored day count of 30
                            ' appears as "30".
                            Me.WithinTheLastBox.Text = Me.ConfiguredFilter.Conditions(0).Children(0).Value.RawValue
                        End If
                    ElseIf Me.ConfiguredFilter.Conditions(0).Children(0).PropertyOperator.Type = ActiveDirectory.AdAttributeOperator.PropertyOperatorType.LessThanDays AndAlso
                        Me.ConfiguredFilter.Conditions(0).Children(0).Value IsNot Nothing AndAlso Me.ConfiguredFilter.Conditions(0).Children(0).Value.RawValue IsNot Nothing Then
                        ' LessThanDays corresponds to the "not within the last" radio button.
                        Me.NotWithinTheLastRadio.IsChecked = True
                        Me.NotWithinTheLastBox.Text = Me.ConfiguredFilter.Conditions(0).Children(0).Value.RawValue
                    End If
                End If
            Catch ex As Exception
                ' This is only a warning. The dialog still opens, with whatever controls were set
                ' before the failure.
                MessageBox.Show("Error loading current filter: " & ex.Message, "Error Loading Filter", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End If
    End Sub

#End Region

End Class
