Imports System.Collections.ObjectModel
Imports System.Windows

Imports Prinovan.ActiveDirectory
Imports Prinovan.ADTidy.[Shared]

''' <summary>
''' Displays a dialog that allows the user to select one or more domain controllers from
''' a list of those in the domain
''' </summary>
Public Class SelectDomainControllersDialog

    'The name of the domain to connect to
    Private _Domain As String

    'The username to authenticate with
    Private _Username As String

    'The password to authenticate with
    Private _Password As String

    'The list of domain controllers that have been selected by the user
    Private _SelectedDomainControllers As List(Of String)

    'The collection of domain controllers to show in the listbox
    Private _DomainControllerList As New ObservableCollection(Of SelectableDomainController)


    ''' <summary>
    ''' Gets or sets the domain to be connected to
    ''' </summary>
    Public Property Domain As String
        Get
            Return Me._Domain
        End Get
        Set(value As String)
            Me._Domain = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the username to be used to establish network connections
    ''' </summary>
    Public Property Username As String
        Get
            Return Me._Username
        End Get
        Set(value As String)
            Me._Username = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the password to be used to establish network connections
    ''' </summary>
    Public Property Password As String
        Get
            Return Me._Password
        End Get
        Set(value As String)
            Me._Password = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selected domain controller(s), or Nothing if all domain controllers
    ''' in the domain are to be used
    ''' </summary>
    Public Property SelectedDomainControllers As List(Of String)
        Get
            Return Me._SelectedDomainControllers
        End Get
        Set(value As List(Of String))
            Me._SelectedDomainControllers = value
        End Set
    End Property


    ''' <summary>
    ''' Binds the list of domain controllers and starts loading them in the background
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Bind the listbox now before data is available from the thread as the templates 
        'read the data within the objects in the collection 
        Me.DcsListbox.ItemsSource = Me._DomainControllerList

        ' Enumeration runs off the UI thread so the window stays responsive. The controls stay
        ' disabled, as set in the XAML, until the thread reports back.
        Dim t_EnumDomainControllers As New System.Threading.Thread(AddressOf LoadDomainControllers)
        ' A background thread does not keep the process alive, so exiting while a slow query is
        ' pending is not held up by it.
        t_EnumDomainControllers.IsBackground = True
        t_EnumDomainControllers.Name = "ENUM_DCS_THREAD"
        t_EnumDomainControllers.Start()
    End Sub

    ''' <summary>
    ''' Enumerates the domain controllers in the domain specified and then passes them
    ''' on to be shown in the UI
    ''' </summary>
    ''' <remarks>This is separated into another thread as the query may be slow in some circumstances</remarks>
    Private Sub LoadDomainControllers()
        ' These are the defaults if the call fails. An empty message is what the UI treats as
        ' success, even when no list came back.
        Dim r_Results As List(Of String) = Nothing
        Dim s_ErrorToReport As String = String.Empty

        Try
            r_Results = DomainInfo.GetAllDomainControllers(Me.Domain, Username, Password)
        Catch ex As Exception
            ' Only the message is kept and the exception is not rethrown. The Finally block still
            ' reports the outcome to the UI.
            s_ErrorToReport = ex.Message
        Finally
            'Pass to the function called to run in the right thread
            LoadDomainControllersFinished(s_ErrorToReport, r_Results)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the UI with the results of the enumeration
    ''' </summary>
    ''' <param name="ErrorMessage">The error message to report if the enumeration caused an error</param>
    ''' <param name="Results">The result of the enumeration if it was successful.  This can be nothing 
    ''' if an error was encountered or if no DCs were found</param>
    Private Sub LoadDomainControllersFinished(ByVal ErrorMessage As String, ByVal Results As List(Of String))
        ' The first call comes from the worker thread, where CheckAccess is False, so the call is
        ' re-posted to the UI thread below.
        If Me.Dispatcher.CheckAccess Then

            ' If the dialog was closed before the query finished, IsLoaded is False and the
            ' results are dropped without touching the controls.
            If Me.IsLoaded Then
                'Enable the main controls in the UI now
                Me.MainPanel.IsEnabled = True
                ' This is enabled even after a failure, so the user can still continue with the
                ' all domain controllers option. Choosing specific ones from an empty list is
                ' refused in OKBtn_Click.
                Me.OKBtn.IsEnabled = True

                'Hide the progress notification panel
                Me.ProgressPanel.Visibility = System.Windows.Visibility.Hidden

                If String.IsNullOrEmpty(ErrorMessage) = True Then
                    Try
                        'If the current SelectedDomainControllers list is populated then
                        'switch from using every domain controller to the specific selection
                        If Me.SelectedDomainControllers IsNot Nothing Then
                            ' Nothing means all domain controllers. Any non-null list, even an
                            ' empty one, switches to the specific option.
                            Me.SpecificRadio.IsChecked = True
                        End If

                        'Add the DC names to the listbox
                        If Results IsNot Nothing Then
                            'Sort alphabetically
                            Results.Sort()

                            'Iterate through each dc and add it to the list
                            For Each s_strDc As String In Results
                                Dim sdcDc As New SelectableDomainController()
                                sdcDc.Name = s_strDc

                                'Check if any of the entries should be pre-selected (as they are
                                'in the current selection)
                                If Me.SelectedDomainControllers IsNot Nothing Then
                                    For Each strAlreadySelectedDc As String In SelectedDomainControllers
                                        ' The match ignores case, so DC01 and dc01 are treated as
                                        ' the same name. Previously selected names that the
                                        ' enumeration no longer returns get no entry and are
                                        ' dropped when OK builds the new list.
                                        If String.Compare(s_strDc, strAlreadySelectedDc, True) = 0 Then
                                            sdcDc.IsChecked = True
                                            Exit For
                                        End If
                                    Next
                                End If

                                'Add to the list once finished
                                Me._DomainControllerList.Add(sdcDc)
                            Next
                        End If
                    Catch ex As Exception
                        ' A failure part-way through leaves the entries added so far in the list.
                        MessageBox.Show("Error adding domain controllers to list: " & ex.Message, "Error Adding Domain Controllers", MessageBoxButton.OK, MessageBoxImage.Warning)
                    End Try
                Else
                    MessageBox.Show("The following error was encountered whilst attempting to enumerate domain controllers in this domain: " & ErrorMessage, "Error Loading Domain Controllers", MessageBoxButton.OK, MessageBoxImage.Warning)
                End If
            End If
        Else
            ' Invoke is synchronous, so the worker thread waits here until the UI update has
            ' finished, including any message box.
            Me.Dispatcher.Invoke(New Action(Of String, List(Of String))(AddressOf LoadDomainControllersFinished), ErrorMessage, Results)
        End If
    End Sub

    ''' <summary>
    ''' Closes the dialog without continuing
    ''' </summary>
    Private Sub CancelBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CancelBtn.Click
        Me.DialogResult = False
    End Sub


    ''' <summary>
    ''' Returns the selected domain controllers if the control was in SpecificRadio mode
    ''' </summary>
    Private Sub OKBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles OKBtn.Click
        ' IsChecked is nullable, and only an explicit True takes this branch.
        If Me.AllDcsRadio.IsChecked Then
            ' Nothing tells the caller to use every domain controller rather than an explicit
            ' list.
            Me.SelectedDomainControllers = Nothing
        Else
            'Check that at least one dc is selected and if so set the variable 
            'with the results
            Dim blnOneisSelected As Boolean = False
            Dim strSelectedList As New List(Of String)

            'Cycle through the collection that makes up the 
            'listbox items list
            For Each l_dcSingleItem As SelectableDomainController In Me._DomainControllerList
                If l_dcSingleItem.IsChecked = True Then
                    blnOneisSelected = True
                    strSelectedList.Add(l_dcSingleItem.Name)
                End If
            Next

            'Warn if all entries were deselected
            If blnOneisSelected = False Then
                MessageBox.Show("Please select at least one domain controller from the list or select the option to use all domain controllers in the domain", "No Domain Controllers Selected", MessageBoxButton.OK, MessageBoxImage.Warning)
                ' This leaves the dialog open and SelectedDomainControllers unchanged, so the user
                ' can correct the choice.
                Exit Sub
            End If

            ' Names come out in the sorted listbox order. A new list replaces the previous one
            ' rather than editing it.
            Me.SelectedDomainControllers = strSelectedList
        End If

        Me.DialogResult = True
    End Sub


    ''' <summary>
    ''' Selects every item in the domain controllers list
    ''' </summary>
    Private Sub SelectAllBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles SelectAllBtn.Click
        'Check the bound control collection exists
        If Me._DomainControllerList IsNot Nothing Then
            'Cycle through the collection and change the check state
            'for each item
            For Each l_dcSingleItem As SelectableDomainController In Me._DomainControllerList
                l_dcSingleItem.IsChecked = True
            Next
        End If
    End Sub


    ''' <summary>
    ''' Deselects every item in the domain controllers list
    ''' </summary>
    Private Sub DeselectAllBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles DeselectAllBtn.Click
        'Check the bound control collection exists
        If Me._DomainControllerList IsNot Nothing Then
            'Cycle through the collection and change the check state
            'for each item
            For Each l_dcSingleItem As SelectableDomainController In Me._DomainControllerList
                l_dcSingleItem.IsChecked = False
            Next
        End If
    End Sub
End Class
