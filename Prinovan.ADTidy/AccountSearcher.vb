Imports System.DirectoryServices
Imports System.Text
Imports System.Net.NetworkInformation
''' <summary>
''' Searches one domain for user or computer accounts by asking every chosen domain controller. For
''' each account it keeps the latest logon any of them reports. Events are raised on the search
''' thread or on thread-pool threads, never on the thread that started the search, so handlers that
''' touch UI controls must marshal back to it.
''' </summary>
Public Class AccountSearcher

    ''' <summary>
    ''' Shared by every instance. It guards both the ping countdown and the writes of ping results
    ''' into the shared results dictionary.
    ''' </summary>
    Private Shared _PingLock As New Object

    Public Enum LastLogonQueryMode As Integer

        EntireDomain = 2
        SpecificDomainControllers = 3

    End Enum

    Public Enum SearchResultStatus As Integer

        Success = 1
        Warnings = 2
        Errors = 3

    End Enum

    ''' <summary>
    ''' Each queued ping gets its own boxed copy of this structure. Accounts still refers to the one
    ''' results dictionary, so every worker writes into the same collection.
    ''' </summary>
    Private Structure PingArgs

        Public ComputerFQDN As String
        Public Accounts As Dictionary(Of String, Account)

    End Structure

    ''' <summary>
    ''' Converted to decimal text when placed in the LDAP filter. &amp;H30000001 becomes 805306369
    ''' (machine accounts) and &amp;H30000000 becomes 805306368 (normal user accounts).
    ''' </summary>
    Private Const COMPUTER_SAM_TYPE As Integer = &H30000001
    Private Const USER_SAM_TYPE As Integer = &H30000000

    Private _PingCount As Integer = 0
    Private _PingResetEvt As New Threading.AutoResetEvent(False)

    Private _Cancelled As Boolean = False

    Public Event ProgressUpdated(ByVal Sender As Object, ByVal e As AccountLastLogonEventArgs)
    Public Event SearchComplete(ByVal Sender As Object, ByVal Status As SearchResultStatus, ByVal e As AccountLastLogonEventArgs)

    Private _IsSearching As Boolean = False

    Private _DomainName As String = String.Empty
    Private _ContainerPath As String = String.Empty
    Private _OnlyDisabled As Boolean = False
    Private _ExcludedAccounts As New List(Of String)

    Private _IncludeSubContainers As Boolean = True
    Private _UsersOrComputers As Boolean = True
    Private _ConnectAsUsername As String = String.Empty
    Private _ConnectAsPassword As String = String.Empty
    Private _DomainControllers As New List(Of String)
    Private _LastLogonCollectionMethod As LastLogonQueryMode = AccountSearcher.LastLogonQueryMode.EntireDomain
    Private _UseCurrentCredentials As Boolean = True
    Private _NotLoggedOnFor As Integer = 0
    Private _IncudeDisabled As Boolean = True
    Private _IncludeNeverLoggedOn As Boolean = True
    Private _DoPingTest As Boolean = False

#Region "Properties"

    Public ReadOnly Property IsSearching() As Boolean
        Get
            Return _IsSearching
        End Get
    End Property

    Public Property DomainName() As String
        Get
            Return _DomainName
        End Get
        Set(ByVal value As String)
            _DomainName = value
        End Set
    End Property

    Public Property ContainerPath() As String
        Get
            Return _ContainerPath
        End Get
        Set(ByVal value As String)
            _ContainerPath = value
        End Set
    End Property

    Public Property OnlyDisabled() As Boolean
        Get
            Return _OnlyDisabled
        End Get
        Set(ByVal value As Boolean)
            _OnlyDisabled = value
        End Set
    End Property

    Public Property ExcludedAccounts() As List(Of String)
        Get
            Return _ExcludedAccounts
        End Get
        Set(ByVal value As List(Of String))
            _ExcludedAccounts = value
        End Set
    End Property

    Public Property IncludeSubContainers() As Boolean
        Get
            Return _IncludeSubContainers
        End Get
        Set(ByVal value As Boolean)
            _IncludeSubContainers = value
        End Set
    End Property

    Public Property UsersOrComputers() As Boolean
        Get
            Return _UsersOrComputers
        End Get
        Set(ByVal value As Boolean)
            _UsersOrComputers = value
        End Set
    End Property

    Public Property ConnectAsUsername() As String
        Get
            Return _ConnectAsUsername
        End Get
        Set(ByVal value As String)
            _ConnectAsUsername = value
        End Set
    End Property

    Public Property ConnectAsPassword() As String
        Get
            Return _ConnectAsPassword
        End Get
        Set(ByVal value As String)
            _ConnectAsPassword = value
        End Set
    End Property


    Public Property DomainControllers() As List(Of String)
        Get
            Return _DomainControllers
        End Get
        Set(ByVal value As List(Of String))
            _DomainControllers = value
        End Set
    End Property

    Public Property LastLogonCollectionMethod() As LastLogonQueryMode
        Get
            Return _LastLogonCollectionMethod
        End Get
        Set(ByVal value As LastLogonQueryMode)
            _LastLogonCollectionMethod = value
        End Set
    End Property

    Public Property UseCurrentCredentials() As Boolean
        Get
            Return _UseCurrentCredentials
        End Get
        Set(ByVal value As Boolean)
            _UseCurrentCredentials = value
        End Set
    End Property

    Public Property NotLoggedOnFor() As Integer
        Get
            Return _NotLoggedOnFor
        End Get
        Set(ByVal value As Integer)
            _NotLoggedOnFor = value
        End Set
    End Property

    Public Property IncludeDisabled() As Boolean
        Get
            Return _IncudeDisabled
        End Get
        Set(ByVal value As Boolean)
            _IncudeDisabled = value
        End Set
    End Property

    Public Property IncludeNeverLoggedOn() As Boolean
        Get
            Return _IncludeNeverLoggedOn
        End Get
        Set(ByVal value As Boolean)
            _IncludeNeverLoggedOn = value
        End Set
    End Property

    Public Property DoPingTest() As Boolean
        Get
            Return _DoPingTest
        End Get
        Set(ByVal value As Boolean)
            _DoPingTest = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Starts the search on a new thread and returns at once. Results arrive only through
    ''' SearchComplete. The thread is a foreground thread, so the process stays alive until the
    ''' search ends.
    ''' </summary>
    Public Sub GetSearchResultsAsync()

        ' IsSearching is set, and an earlier cancel cleared, before the new thread starts, so a
        ' second call made at once is refused and a cancel made at once is not lost. IsSearching
        ' is cleared in DoSearch's Finally block.
        If Me.IsSearching Then

            Throw New ApplicationException("Already performing a search, please wait until this search is complete")

        Else

            Me._IsSearching = True
            _Cancelled = False
            Dim searchThread As New Threading.Thread(AddressOf Me.DoSearch)
            searchThread.Start()

        End If

    End Sub

    Public Sub CancelSearch()

        ' This only sets a flag. DoSearch checks it between steps and for each search result, and
        ' each ping worker checks it too.
        _Cancelled = True

    End Sub

    ''' <summary>
    ''' When this returns True it has already raised SearchComplete with Errors, so callers must
    ''' exit straight away to avoid reporting completion a second time.
    ''' </summary>
    Private Function CheckCancellation() As Boolean

        If _Cancelled Then

            RaiseEvent SearchComplete(Me, SearchResultStatus.Errors, New AccountLastLogonEventArgs("User cancelled search", "User requested search cancellation", False, Now))
            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Runs on the search thread. Every exit path, including Exit Sub inside the Try, passes
    ''' through the Finally block that clears IsSearching.
    ''' </summary>
    Private Sub DoSearch()

        Dim warnings As New StringBuilder
        ' Read by the outer Catch so the error message names the DC being queried. It keeps this
        ' placeholder if the failure happens before any DC is reached.
        Dim dcCurrent As String = "[No DC]"
        Dim searchClass As String

        Try

            'Tell the user we are building a list of domain controllers...
            RaiseEvent ProgressUpdated(Me, New AccountLastLogonEventArgs("Building list of domain controllers...", "Building list of domain controllers to query for last logons...", False, Now))

            'Get the list of DCs to query
            Dim dcList As List(Of String) = Nothing
            ' A failure here is reported on its own and ends the search. The Finally block still
            ' runs.
            Try
                dcList = GetDcList()
            Catch ex As Exception

                RaiseEvent SearchComplete(Me, SearchResultStatus.Errors, New AccountLastLogonEventArgs("Error building list of domain controllers - " & ex.Message, "Error encountered whilst building list of domain controllers to query for last logons: " & ex.Message, True, Now))
                Exit Sub

            End Try

            'Check results for cancellation
            If Me.CheckCancellation() Then Exit Sub

            'Make sure we have found some DCs
            If dcList Is Nothing OrElse dcList.Count < 1 Then

                'No DCs found, have to terminate now
                RaiseEvent SearchComplete(Me, SearchResultStatus.Errors, New AccountLastLogonEventArgs("No domain controllers found", "No domain controllers could be found, see previous log entries for possible causes.", False, Now))
                Exit Sub

            End If

            'Found more than 0 DCs, report to user
            RaiseEvent ProgressUpdated(Me, New AccountLastLogonEventArgs("Found " & dcList.Count.ToString & " domain controller(s)", "Found " & dcList.Count.ToString & " domain controller(s)", False, Now))

            'Create a variable to collect results in, the dictionary has a key of the
            'username and a value of an Account object
            Dim searchResults As New Dictionary(Of String, Account)

            'Create a counter to watch progress in
            Dim dcCount As Integer = 0

            'Get the current date and time
            Dim dtmNow As Date = Now()

            'Construct a datetime to cutoff on if needed
            Dim dtmCutOff As Date = dtmNow.Subtract(TimeSpan.FromDays(Me.NotLoggedOnFor))

            'Create a string to use for the code below to build the search path or URI, this
            'will be correctly populated depending on whether the user has specified a start
            'container path or not.
            Dim ContainerPathStub As String = ContainerPath

            'If the user hasn't specified a start container then create one using the domain name
            'by replacing the DNS style name with comma delimited DC components, also insert a
            'leading "/" in case we want to search subcontainers only
            If ContainerPathStub = String.Empty Then

                ContainerPathStub = DomainName.Replace(".", ", DC=").Insert(0, "DC=").Insert(0, "/")

            Else

                'User has specified a start container, make sure we insert the leading /
                'character only
                ContainerPathStub = ContainerPathStub.Insert(0, "/")

            End If

            ' Rough shape of the finished filter:
            ' (&(&(&(samAccountType=805306368)(whenCreated<=cutoff))(!(userAccountControl:...=2)))(!(sAMAccountName=x))).
            ' Each optional clause wraps the previous filter in another (& ... ).
            Dim strFilter As String
            Dim oldDateString As New StringBuilder

            'Check to see if we are using a cutoff time, if we are calculate the cutoff date
            If Me.NotLoggedOnFor >= 1 Then

                ' LDAP generalized-time text for midnight at the start of the cutoff day, yyyyMMdd
                ' followed by 000000.0Z. The cutoff's time of day is dropped.
                oldDateString.Append(dtmCutOff.Year.ToString)
                oldDateString.Append(dtmCutOff.Month.ToString.PadLeft(2, "0"c))
                oldDateString.Append(dtmCutOff.Day.ToString.PadLeft(2, "0"c))
                oldDateString.Append("000000.0Z")

            End If

            'Determine if we are getting user or computer information
            searchClass = USER_SAM_TYPE
            ' searchClass is a String, so the Integer constant is stored as its decimal text.
            If Not Me.UsersOrComputers Then searchClass = COMPUTER_SAM_TYPE

            'Base the LDAP filter on whether the user wants to see disabled accounts only,
            'users who have not logged on for X days or both.
            strFilter = String.Empty
            ' Only creation date is filtered on the server. An account created within the last
            ' NotLoggedOnFor days cannot be stale, so it is never returned. Last logon is checked
            ' only after every DC's answer has been merged, further down.
            If Me.NotLoggedOnFor > 0 Then

                'User wants to filter out recently logged on users, adjust LDAP expression accordingly
                strFilter = "(&(sAMAccountType=" & searchClass & ")(whenCreated<=" & oldDateString.ToString & "))"

            Else

                'User does not want to filter out recently logged on users, base filter expression
                'on sAMAccountType instead
                strFilter = "(samAccountType=" & searchClass & ")"

            End If

            'Determine whether the user is interested in disabled accounts and modify the LDAP                
            'expression accordingly
            If Me.OnlyDisabled Then

                'Filter expression for users interested in disabled accounts only
                strFilter = strFilter.Insert(0, "(&") & "(userAccountControl:1.2.840.113556.1.4.803:=2))"

            ElseIf Not Me.IncludeDisabled Then

                'Filter expression for user who doesn't want to see disabled accounts from the
                'search results
                strFilter = strFilter.Insert(0, "(&") & "(!(userAccountControl:1.2.840.113556.1.4.803:=2)))"

            End If

            'Filter out excluded user accounts 
            For Each ExAcct As String In Me.ExcludedAccounts

                'Add the current user filter to the LDAP string
                strFilter = strFilter.Insert(0, "(&") & "(!(sAMAccountName=" & ExAcct & ")))"

            Next

            RaiseEvent ProgressUpdated(Me, New AccountLastLogonEventArgs("LDAP query string constructed", "LDAP query string = " & strFilter, False, Now))

            'Search for accounts on each of the domain controllers
            For Each dcName As String In dcList

                'Check to see if the user has requested that we stop the search
                If CheckCancellation() Then Exit Sub

                'Bump the DC counter
                dcCount = dcCount + 1

                'Push the domain controller name into dcCurrent so that the error handler
                'can report which DC was being queried if there is an error during search
                dcCurrent = dcName

                'Report the progress
                RaiseEvent ProgressUpdated(Me, New AccountLastLogonEventArgs("Querying " & dcName & " (" & dcCount & " of " & dcList.Count & ") ...", "Querying LDAP://" & dcName & ContainerPathStub, False, Now))

                Dim directoryObject As DirectoryEntry = Nothing

                Try

                    ' The same credential choice is used for building the DC list in GetDcList.
                    If Me.UseCurrentCredentials Then

                        'Build the LDAP query string for this domain and context
                        directoryObject = New DirectoryEntry("LDAP://" & dcName & ContainerPathStub)

                    Else

                        'Build the LDAP query string for this domain and context
                        directoryObject = New DirectoryEntry( _
                            "LDAP://" & dcName & ContainerPathStub, _
                            Me.ConnectAsUsername, _
                            Me.ConnectAsPassword, _
                            AuthenticationTypes.Secure)

                    End If

                    Using dsSearcher As New DirectorySearcher(directoryObject)

                        ' A non-zero page size makes FindAll fetch results page by page. This
                        ' returns more than the server's per-query size limit instead of stopping
                        ' at it.
                        dsSearcher.PageSize = 1000

                        'Does the user want to restrict search to only specfied container or
                        'does he want us to search sub containers?
                        If Not Me.IncludeSubContainers Then

                            'Set the default search scope
                            dsSearcher.SearchScope = SearchScope.OneLevel

                        End If

                        'Use the pre-constructed filter expression to build our LDAP search
                        'filter
                        dsSearcher.Filter = strFilter

                        'Load properties we need for population of Account objects
                        If Me.UsersOrComputers Then

                            ' These lists must name every attribute read by the Populate and
                            ' Get...LastLogonTime methods. An attribute missing from a result is
                            ' skipped by their Contains checks or handled by the helper.
                            dsSearcher.PropertiesToLoad.AddRange(New String() {"sAMAccountName", "lastLogon", "lastLogonTimeStamp", "msExchHideFromAddressLists", "givenName", "sn", _
                                                "userAccountControl", "whenCreated", "distinguishedName"})

                        Else

                            dsSearcher.PropertiesToLoad.AddRange(New String() {"sAMAccountName", "lastLogon", "pwdLastSet", "description", "userAccountControl", "operatingSystem", "whenCreated", "lastLogonTimeStamp", "distinguishedName"})

                        End If

                        'And retrieve all search results
                        Using results As SearchResultCollection = dsSearcher.FindAll

                            'Iterate through the results
                            For Each result As SearchResult In results

                                'Check for user cancellation at this point (when we are actively
                                'reading search results from the LDAP provider. Doing this one 
                                'at a time is also the recommendation from Microsoft if we are using
                                'PageSize to prevent "ADO is busy fetching records from the server" 
                                'exceptions.
                                If CheckCancellation() Then Exit Sub

                                ' The same account comes back once from every DC. It is keyed by
                                ' sAMAccountName, which is unique within a domain.
                                Dim ResultAccount As Account

                                Try

                                    'Instantiate the account object
                                    ResultAccount = New Account

                                    'Always populate the account name first, as this is the key for 
                                    'the results dictionary so we want errors here to abort the add to
                                    'table command
                                    ResultAccount.AccountName = result.Properties("sAMAccountName")(0)

                                    ' The first DC to return an account supplies all of its
                                    ' properties. Later DCs only contribute a later last logon.
                                    If Not searchResults.ContainsKey(ResultAccount.AccountName) Then

                                        'First encounter of this account, so start off it's life as normal

                                        If Me.UsersOrComputers Then

                                            PopulateUserProperties(ResultAccount, result)

                                        Else

                                            PopulateComputerProperties(ResultAccount, result)

                                        End If

                                        'Record the DC the last logon came from if the account has ever logged on,
                                        'otherwise last logon DC will be blank
                                        If ResultAccount.LastLogon <> Nothing Then

                                            ResultAccount.LastLogonDC = dcCurrent

                                        End If

                                        'At this point we have made sure that only one account with each
                                        'samAccountName is collected so add to collection
                                        searchResults.Add(ResultAccount.AccountName, ResultAccount)

                                    Else

                                        'We're in a repeat searchResult item, ensure we still collect last logon
                                        'information
                                        Dim dtmUserLastLogon As Date = Nothing

                                        If Me.UsersOrComputers Then

                                            dtmUserLastLogon = Me.GetUserLastLogonTime(result)

                                        Else

                                            dtmUserLastLogon = Me.GetComputerLastLogonTime(result)

                                        End If

                                        If dtmUserLastLogon <> Nothing Then

                                            ' Only a logon at least one second later replaces the
                                            ' stored one, along with the DC that reported it.
                                            If DateDiff(DateInterval.Second, searchResults(ResultAccount.AccountName).LastLogon, dtmUserLastLogon) > 0 Then

                                                searchResults(ResultAccount.AccountName).LastLogon = dtmUserLastLogon
                                                searchResults(ResultAccount.AccountName).LastLogonDC = dcName

                                            End If

                                            'Release
                                            dtmUserLastLogon = Nothing

                                        End If

                                    End If

                                    'Release
                                    result = Nothing
                                    ResultAccount = Nothing

                                Catch ex As Exception

                                    ' One bad result only adds a warning. The search carries on
                                    ' with the remaining results and DCs, and the final status
                                    ' becomes Warnings.
                                    warnings.AppendLine("Error encountered whilst reading search result from " & dcName & " - " & ex.Message)

                                    RaiseEvent ProgressUpdated( _
                                        Me, _
                                        New AccountLastLogonEventArgs( _
                                            "Warning encountered whilst querying " & dcName & " (" & dcCount & " of " & dcList.Count & ")", _
                                            "Error encountered whilst reading search result from " & dcName & " - " & ex.Message, _
                                            True, _
                                            Now() _
                                    )
                                )

                                End Try

                            Next

                        End Using

                    End Using

                Finally

                    If directoryObject IsNot Nothing Then

                        ' Closed for every DC, whether or not its search succeeded.
                        directoryObject.Close()

                    End If

                    'Release
                    dcName = Nothing

                End Try

            Next

            'Do some post search cleanup to meet advanced criteria requested by the user
            'and not possible to query from Active Directory
            If Me.NotLoggedOnFor > 0 Or Not Me.IncludeNeverLoggedOn Then

                'Minus 1 as we will be deleting things from the end of the collection
                'backwards to ensure no array elements are skipped
                For i As Integer = searchResults.Count - 1 To 0 Step -1

                    ' Never-logged-on accounts carry Date.MinValue. When they are kept, their day
                    ' difference to now is huge, so the NotLoggedOnFor test below never removes
                    ' them.
                    If Not Me.IncludeNeverLoggedOn AndAlso searchResults.Values(i).LastLogon = Nothing Then

                        searchResults.Remove(searchResults.Values(i).AccountName)

                    ElseIf _
                                    Me.NotLoggedOnFor > 0 AndAlso _
                                    DateDiff(DateInterval.Day, searchResults.Values(i).LastLogon, Now()) <= Me.NotLoggedOnFor Then

                        searchResults.Remove(searchResults.Values(i).AccountName)

                    End If

                Next

            End If

            'Perform pings of all computer accounts in parallel to increase 
            'performance
            If Not Me.UsersOrComputers AndAlso Me.DoPingTest AndAlso searchResults.Count > 0 Then

                'Set the ping queue handling class wide counter
                _PingCount = searchResults.Count

                'Inform the user that we are starting to ping all computer accounts
                RaiseEvent ProgressUpdated(Me, New AccountLastLogonEventArgs("Pinging " & _PingCount & " computers...", _
                                                                             "Starting ping tests for all computers found (" & _PingCount & " computers)", _
                                                                             False, Now()))

                ' The AutoResetEvent may still be signalled from an earlier cancelled search.
                ' Clearing it stops WaitOne from returning before these pings finish.
                _PingResetEvt.Reset()

                'Queue all the ping tests
                For i As Integer = searchResults.Count - 1 To 0 Step -1

                    ' Work items already queued still run. They see _Cancelled and signal the
                    ' event without counting down.
                    If CheckCancellation() Then Exit Sub

                    Dim pingCallback As New Threading.WaitCallback(AddressOf PingComputer)
                    Dim args As New PingArgs

                    With args

                        ' Computer sAMAccountNames end in "$". For example, "PC01$" in domain
                        ' "corp.example.com" is pinged as "PC01.corp.example.com".
                        .ComputerFQDN = searchResults.Values(i).AccountName.Replace("$", String.Empty) & "." & DomainName
                        .Accounts = searchResults

                    End With

                    System.Threading.ThreadPool.QueueUserWorkItem(pingCallback, args)

                Next

                'Pause here waiting for all pings to complete, other wise we completely hose the CLR
                'when trying to ping organisations with large numbers of computer accounts...

                'Only wait if we are not cancelling, otherwise we will create a deadlock as PingComputer
                'will never reach the countdown point
                If Not _Cancelled Then

                    ' Released either by the last ping to count down or by any worker that
                    ' finishes after cancellation.
                    _PingResetEvt.WaitOne()

                End If

            End If

            'Check to see if the user has cancelled. This extra check is required as if there are
            'no computer accounts to ping then the user hasn't been checked since looping through
            'search results
            If CheckCancellation() Then Exit Sub

            'Completed search operation, tell the user
            If warnings.Length > 0 Then

                RaiseEvent SearchComplete( _
                    Me, _
                    SearchResultStatus.Warnings, _
                    New AccountLastLogonEventArgs( _
                        warnings.ToString, _
                        "Search completed with warnings and found " & searchResults.Count & " users", _
                        True, _
                        Now(), _
                        searchResults _
                    ) _
                )

            Else

                RaiseEvent SearchComplete( _
                    Me, _
                    SearchResultStatus.Success, _
                    New AccountLastLogonEventArgs( _
                        "Search completed successfully", _
                        "Search completed successfully and found " & searchResults.Count & " users", _
                        False, _
                        Now(), _
                        searchResults _
                    ) _
                )

            End If

            'Release all objects
            dcList = Nothing
            searchResults = Nothing
            oldDateString = Nothing
            searchClass = Nothing
            ContainerPathStub = Nothing
            strFilter = Nothing
            warnings = Nothing

        Catch ex As Exception

            RaiseEvent SearchComplete( _
                Me, _
                SearchResultStatus.Errors, _
                New AccountLastLogonEventArgs( _
                    "Error encountered whilst querying " & dcCurrent & " - " & ex.Message.Trim & vbCrLf & vbCrLf & "If this domain controller is no longer available then you can deselect it from the list of domain controllers that should be used in the search by clicking the Edit Search Settings button and then clicking the Select DCs button.", _
                    "The following error was encountered whilst querying DC " & dcCurrent & ": " & ex.Message, _
                    False, _
                    Now() _
                ) _
            )

        Finally

            Me._IsSearching = False

        End Try

        'Release
        dcCurrent = Nothing

    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. Every call, even one that fails or is cancelled, reaches the
    ''' Finally block. This is needed so DoSearch's WaitOne is released.
    ''' </summary>
    Private Sub PingComputer(ByVal PingComputerArgs As Object)

        Try

            'Escape here if user has requested a cancellation
            If _Cancelled Then Exit Try

            ' Unboxes a copy of the structure. Only the Accounts reference is shared with other
            ' workers.
            Dim Args As PingArgs = CType(PingComputerArgs, PingArgs)

            Dim OnLine As Boolean = False
            Dim host As String = String.Empty

            Try

                'Can't use a using statement in a try catch as we will not be able to catch
                'the ping initial exception as it is raised as soon as the using statement
                'is evaluated and therefore outside the try catch scope!
                Using pingTester As New System.Net.NetworkInformation.Ping

                    ' One echo with a 4000 ms timeout. Any status other than Success counts as
                    ' offline.
                    OnLine = pingTester.Send(Args.ComputerFQDN, 4000).Status = IPStatus.Success

                End Using

            Catch ex As Exception

                'Most likely the computer name can't be resolved, so assume it's        
                'offline
                OnLine = False

            End Try

            'Update the result
            Try

                'Find the key for this search item which is the computer name followed
                'by a $ character
                host = Args.ComputerFQDN.Remove(Args.ComputerFQDN.IndexOf("."c)) & "$"

                'Don't want to encounter a locking error
                SyncLock _PingLock

                    'Results will be updated in the original dictionary
                    'as it is a reference type
                    Args.Accounts.Item(host).PingResult = OnLine

                End SyncLock

            Catch ex As Exception

                'Something has gone wrong with updating the ping result -
                'alert user
                RaiseEvent ProgressUpdated(Me, New AccountLastLogonEventArgs( _
                                           "Error updating ping result for computer " & Args.ComputerFQDN, _
                                           "The following error was encountered whilst trying to update the ping result for " & Args.ComputerFQDN & " (Key = " & host & ")", _
                                           True, _
                                           Now()))


            End Try

        Finally

            'Check user cancellation first just in case the sender thread is already listening on a WaitOne
            If _Cancelled Then

                'The user cancelled the search so don't bother the _PingCount, just set the _PingResetEvt 
                _PingResetEvt.Set()

            Else

                'Decrement and check the static countdown counter using lock procedure
                SyncLock _PingLock

                    ' The decrement and the zero test must happen under the same lock. Without
                    ' that, two workers could both see a non-zero count and the event would never
                    ' be set.
                    _PingCount = _PingCount - 1

                    'If it has reached 0 then all pings have completed!
                    If _PingCount < 1 Then

                        'Set the reset event
                        _PingResetEvt.Set()

                    End If

                End SyncLock

                ' This reads _PingCount outside the lock, so the number shown may already be out
                ' of date.
                RaiseEvent ProgressUpdated(Me, New AccountLastLogonEventArgs("Waiting for " & _PingCount & " pings...", _PingCount & " ping tests remaining", False, Now))

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Fills the object passed in and returns that same object. Attributes missing from the result
    ''' leave the matching property unchanged.
    ''' </summary>
    Private Function PopulateUserProperties(ByVal UserAccount As Account, ByVal UserSearchResult As SearchResult) As Account

        'Get the firstname, lastname, gal and enabled data
        If UserSearchResult.Properties.Contains("givenName") Then

            UserAccount.FirstName = UserSearchResult.Properties("givenName")(0)

        End If

        If UserSearchResult.Properties.Contains("sn") Then

            UserAccount.Surname = UserSearchResult.Properties("sn")(0)

        End If

        If UserSearchResult.Properties.Contains("msExchHideFromAddressLists") Then

            UserAccount.HiddenFromGal = UserSearchResult.Properties("msExchHideFromAddressLists")(0)

        End If

        If UserSearchResult.Properties.Contains("userAccountControl") Then

            ' And with &H2 keeps only the disabled flag, and any non-zero result converts to True.
            UserAccount.IsDisabled = (CInt(UserSearchResult.Properties("userAccountControl")(0)) And &H2)

        End If

        If UserSearchResult.Properties.Contains("whenCreated") Then

            UserAccount.CreatedOn = GetWhenCreated(UserSearchResult)

        End If

        If UserSearchResult.Properties.Contains("distinguishedName") Then

            UserAccount.Container = ActiveDirectoryHelper.GetParentContainerFromPath(CStr(UserSearchResult.Properties("distinguishedName")(0)))

        End If

        UserAccount.LastLogon = GetUserLastLogonTime(UserSearchResult)

        Return UserAccount

    End Function

    Private Function PopulateComputerProperties(ByVal ComputerAccount As Account, ByVal ComputerSearchResult As SearchResult) As Account

        If ComputerSearchResult.Properties.Contains("description") Then

            ComputerAccount.Description = ComputerSearchResult.Properties("description")(0)

        End If

        If ComputerSearchResult.Properties.Contains("operatingSystem") Then

            ComputerAccount.OperatingSystem = ComputerSearchResult.Properties("operatingSystem")(0)

        End If

        If ComputerSearchResult.Properties.Contains("userAccountControl") Then

            ComputerAccount.IsDisabled = (CInt(ComputerSearchResult.Properties("userAccountControl")(0)) And &H2)

        End If

        If ComputerSearchResult.Properties.Contains("whenCreated") Then

            ComputerAccount.CreatedOn = GetWhenCreated(ComputerSearchResult)

        End If

        If ComputerSearchResult.Properties.Contains("distinguishedName") Then

            ComputerAccount.Container = ActiveDirectoryHelper.GetParentContainerFromPath(CStr(ComputerSearchResult.Properties("distinguishedName")(0)))

        End If

        ComputerAccount.LastLogon = GetComputerLastLogonTime(ComputerSearchResult)

        Return ComputerAccount

    End Function

    ''' <summary>
    ''' whenCreated comes back as a DateTime, or as LDAP generalized time text such as
    ''' 20200101000000.0Z, which names a UTC time. Either is returned in local time.
    ''' </summary>
    Private Shared Function GetWhenCreated(ByVal Result As SearchResult) As Date

        Dim WhenCreated As String = CStr(Result.Properties("whenCreated")(0)).Replace(".0Z", String.Empty)
        Dim Created As Date

        If Not Date.TryParseExact(WhenCreated, "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal Or Globalization.DateTimeStyles.AdjustToUniversal, Created) Then

            Created = Date.Parse(WhenCreated)

        End If

        Return Created.ToLocalTime

    End Function

    ''' <summary>
    ''' A mode that matches neither branch returns an empty list. DoSearch then reports that no
    ''' domain controllers were found.
    ''' </summary>
    Private Function GetDcList() As List(Of String)

        'Create the domain controller list object
        Dim dcList As New List(Of String)

        'Do we need to get a list of ALL domain controllers which is handled by the 
        'built in helpers or just using the specifed subset of domain controllers to 
        'query
        If LastLogonCollectionMethod = LastLogonQueryMode.EntireDomain Then

            'Collect all domain controller names in specified domain, use specified
            'credentials if specified
            If Me.UseCurrentCredentials Then

                dcList.AddRange(ActiveDirectoryHelper.GetDomainControllers(Me.DomainName))

            Else

                dcList.AddRange(ActiveDirectoryHelper.GetDomainControllers(Me.DomainName, Me.ConnectAsUsername, Me.ConnectAsPassword))

            End If

        ElseIf LastLogonCollectionMethod = LastLogonQueryMode.SpecificDomainControllers Then

            'Collect user supplied list of domain controllers
            dcList.AddRange(Me.DomainControllers)

        End If

        Return dcList

    End Function

    ''' <summary>
    ''' lastLogon is kept per DC and not replicated, while lastLogonTimeStamp is replicated but may
    ''' lag behind. The later of the two is used. If both are missing, both are Date.MinValue and
    ''' the result is Date.MinValue.
    ''' </summary>
    Private Function GetUserLastLogonTime(ByVal UserSearchResult As SearchResult) As Date

        'lastlogon and lastlogontimestamp don't happen at the same time (http://support.microsoft.com/kb/305144),
        'so to get an accurate result we need to query as every DC then compare...sigh

        'Return the latest of these two values
        Dim lastLogon As Date = ActiveDirectoryHelper.GetDateFromADInterval(UserSearchResult, "lastLogon")
        Dim lastLogonTimestamp As Date = ActiveDirectoryHelper.GetDateFromADInterval(UserSearchResult, "lastLogonTimeStamp")

        'Compare the two dates and return the latest of them
        If DateDiff(DateInterval.Second, lastLogon, lastLogonTimestamp) > 0 Then

            Return lastLogonTimestamp

        Else

            Return lastLogon

        End If

    End Function

    ''' <summary>
    ''' Returns the latest of lastLogon, pwdLastSet and lastLogonTimeStamp. A machine password
    ''' change therefore counts as activity.
    ''' </summary>
    Private Function GetComputerLastLogonTime(ByVal ComputerSearchResult As SearchResult) As Date

        'As with user accounts, compare the last logon and last logon timestamp fields as it's impossible to tell which
        'value is most recent result otherwise.
        Dim lastLogon As Date = ActiveDirectoryHelper.GetDateFromADInterval(ComputerSearchResult, "lastLogon")

        'Sometimes on average between 5 to 15% of computer accounts have a lastLogonTimeStamp older than their 
        'pwdLastSet, Microsoft explained on 20 Jan 2005 that: "...this may be caused by password changes for 
        'the accounts made much later than the originating NetLogon at the last logon to the DCs 
        'in which case the replication has not yet been originated."

        'http://www.experts-exchange.com/Software/System_Utilities/Active_Directory_Utilities/Q_22246262.html

        'Also this post explains:

        'From the ADSIEdit pic above, the Msausrds tool reported that the LastLogonTimestamps for some of the
        'computer objects were OLDER than 14 days. How is this possible? First of all, as we know, lastLogonTimestamp
        'is replicated to all Domain Controllers with a random 0 to 5 days. But, this value will not necessarily be
        'replicated if any of the next three conditions are true:
        '1) If the password for the computer account changes within 14 days, then a replication event will be 
        '   triggered at that time (no matter the time frame for the last event), regardless of whether 14 days 
        '   have passed.
        '2) If the requested lastLogonTimestamp value that would be replicated is LESS than 9 days from the 
        '   original value (a configurable value called "vintage" on two separate replication levels; more 
        '   information to come at another time on this). See http://technet.microsoft.com/en-us/library/
        '   bb727063.aspx
        '1) If the NTAuthenticationKeys attribute is changed, then value will be replicated regardless of the 
        '   latest update date.

        'Could be explained away if the time between a normal login of a computer account is approximately the same
        'as the time needed for an account change to be replicated so in the gap between pwdLastSet and the user
        'authenticating with the DC the account could have been disabled or moved for example.

        'Get the other two dates

        Dim pwdLastSet As Date = ActiveDirectoryHelper.GetDateFromADInterval(ComputerSearchResult, "pwdLastSet")
        Dim lastLogonTimestamp As Date = ActiveDirectoryHelper.GetDateFromADInterval(ComputerSearchResult, "lastLogonTimeStamp")

        'Compare the dates
        If DateDiff(DateInterval.Second, lastLogon, pwdLastSet) > 0 Then

            lastLogon = pwdLastSet

        End If
        If DateDiff(DateInterval.Second, lastLogon, lastLogonTimestamp) > 0 Then

            lastLogon = lastLogonTimestamp

        End If

        Return lastLogon

    End Function

End Class
