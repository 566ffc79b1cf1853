Imports Prinovan.ActiveDirectory
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Threading

''' <summary>
''' Runs one report at a time. Settings must be assigned before RunReport. The ping counter and the
''' domain controller list are instance fields reset at the start of each run, so one instance must
''' not run two reports at once.
''' </summary>
Public Class Reporter


#Region "Events"

    'Event triggered when progress is updated
    Public Event ProgressChangedDetail(ByVal Details As ProgressUpdateItem)
    Public Event ProgressChangedSummary(ByVal Stage As StageType, ByVal Info As String)

#End Region

#Region "Properties"

    'The current settings for the report
    Private _Settings As ReportSettings
    Public Property Settings() As ReportSettings
        Get
            Return _Settings
        End Get
        Set(value As ReportSettings)
            _Settings = value
        End Set
    End Property

    'If true then the report is cancelled
    Private _Cancelled As Boolean
    ''' <summary>
    ''' Can be set from another thread. It is checked before each search result and before each ping
    ''' is sent, and the partial results gathered so far are still returned.
    ''' </summary>
    Public Property Cancelled() As Boolean
        Get
            Return _Cancelled
        End Get
        Set(value As Boolean)
            _Cancelled = value
        End Set
    End Property

    'If true then sleeps will be passed when adding results in order to reduce the System cpu usage
    Private _SaveCpu As Boolean
    ''' <summary>
    ''' When True, the main loop sleeps 50 ms per returned object.
    ''' </summary>
    Public Property SaveCpu() As Boolean
        Get
            Return _SaveCpu
        End Get
        Set(value As Boolean)
            _SaveCpu = value
        End Set
    End Property

#End Region

#Region "Private vars"

    'Store the domain controllers to use when gathering non replicated info like last logons,
    'wrong password attempts etc	
    Private _DomainControllersForNonReplicated As New List(Of String)

    'Store the base LDAP filter for ping queries
    Private _BaseLdapFilter As String = String.Empty

    'Signalled when all ping responses have been received
    Private _PingSignal As New ManualResetEventSlim

    'Stores the number of remaining pings to get values for
    Private _RemainingPingCount As Integer = 0
    ''' <summary>
    ''' Guards _RemainingPingCount and the setting of _PingSignal across thread-pool callbacks.
    ''' </summary>
    Private _PingLock As New Object

    ''' <summary>
    ''' One instance is shared by every ping callback and reused across runs.
    ''' </summary>
    Private _PingAttribute As AdAttribute = AdAttribute.FromType(AdAttribute.AttributeType.Ping)

#End Region

#Region "Methods"

    'Run the report and return the results
    Public Function RunReport() As List(Of ReportResultItem)

        'Reset
        Me.Cancelled = False
        ' The same instance can run more than once. AddRange appends, so the domain controller
        ' list must be cleared or it would collect duplicates across runs.
        _DomainControllersForNonReplicated.Clear()
        _BaseLdapFilter = String.Empty
        _PingSignal.Reset()
        _RemainingPingCount = 0

        Dim timer As New Stopwatch
        timer.Start()

        'Set whether or not to use cache
        AdAttribute.UseGroupCaching = True

        'Set the DNS zone type to query for DNS information
        AdAttribute.DnsZoneReplication = Settings.DnsZoneType

        ' The description is built inside Try, so a null setting, such as an empty RootOuPath on
        ' which ToString is called, only adds a line to the log instead of stopping the report.
        If Log.DebugEnabled = True Then

            Dim settingsDescription As New System.Text.StringBuilder
            settingsDescription.AppendLine("Starting report with settings:")
            Try
                settingsDescription.AppendLine("Domain: " & Settings.DomainName)
                settingsDescription.AppendLine("Username: " & Settings.Username)
                settingsDescription.AppendLine("Account Type: " & Settings.AccountType.ToString)
                settingsDescription.AppendLine("Check DNS: " & Settings.CheckDns.ToString)
                settingsDescription.AppendLine("DNS Zone Type: " & Settings.DnsZoneType.ToString)
                settingsDescription.AppendLine("Domain: " & Settings.DomainName.ToString)
                settingsDescription.AppendLine("Ping: " & Settings.DoPing.ToString)
                settingsDescription.AppendLine("Root OU Path: " & Settings.RootOuPath.ToString)
                settingsDescription.AppendLine("Include Sub Containers: " & Settings.IncludeSubContainers.ToString)
                settingsDescription.AppendLine("Last Logon Calculation Method: " & Settings.LastLogonCalculation.ToString)
                settingsDescription.AppendLine("Number Of Included Attributes: " & Settings.IncludedAttributes.Count.ToString)
                If Settings.SelectedDomainControllers Is Nothing Then
                    settingsDescription.AppendLine("Domain Controller Selection: All domain controllers")
                Else
                    settingsDescription.AppendLine("Number Of Domain Controllers Selected: " & Settings.SelectedDomainControllers.Count.ToString)
                End If

                settingsDescription.AppendLine("Filter: " & Filter.GetFullFilterDescription(Settings.Filter.Conditions.Item(0), True))
            Catch ex As Exception
                settingsDescription.AppendLine("Error building settings description for log file: " & ex.Message)
            End Try

            Log.WriteDebugEntry(settingsDescription.ToString)
        End If

        ' The whole filter tree hangs from Conditions(0), so the list must contain at least one
        ' item.
        Dim rootFilterCondition As FilterCondition = Settings.Filter.Conditions(0)

        Log.WriteDebugEntry("Locating domain controller to use for replicated attributes")
        RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Informational, "Locating domain controller..."))
        RaiseEvent ProgressChangedSummary(StageType.GatheringDomainInfo, "Gathering domain information")
        Dim domainController As String = String.Empty
        Dim globalCatalogWithPort As String = String.Empty
        Try
            ' Failures before the main search return Nothing rather than an empty list. Callers
            ' must treat Nothing as a fatal stop and an empty list as "no matches".
            domainController = DomainInfo.GetSingleDomainController(Settings.DomainName, Settings.Username, Settings.Password)
        Catch ex As Exception
            RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.FatalError, "Error encountered whilst attempting to locate a domain controller: " & ex.Message))
            Return Nothing
        End Try

        'If the global catalog is required then save it
        If Me.IsGcRequired(rootFilterCondition, True) = True Then
            Try
                globalCatalogWithPort = DomainInfo.GetGlobalCatalogServer(Settings.DomainName, Settings.Username, Settings.Password)
                ' 3268 is the global catalog LDAP port. The string stays empty when no included
                ' attribute or filter condition needs the global catalog.
                globalCatalogWithPort += ":3268"
            Catch ex As Exception
                RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.FatalError, "Error encountered whilst attempting to locate a global catalog server: " & ex.Message))
                Return Nothing
            End Try
        End If

        'Attempt to find at least one other domain controller to use for getting non-replicated attributes
        Dim nonReplicatedRequired As Boolean = CheckNonReplicatedRequired(Settings.Filter.Conditions(0), True)
        If nonReplicatedRequired = True Then
            ' Nothing and an empty selection both mean every domain controller in the domain.
            If Settings.SelectedDomainControllers Is Nothing OrElse Settings.SelectedDomainControllers.Count = 0 Then
                Log.WriteDebugEntry("Locating all domain controllers in domain")
                Try
                    _DomainControllersForNonReplicated.AddRange(DomainInfo.GetAllDomainControllers(Settings.DomainName, Settings.Username, Settings.Password))
                Catch ex As Exception
                    RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.FatalError, "Error locating domain controllers to use for non replicated attributes: " & ex.Message))
                    Return Nothing
                End Try
            Else
                ' When non-replicated data is not needed the list stays empty, and the lastLogon
                ' sweep would loop over nothing.
                _DomainControllersForNonReplicated.AddRange(Settings.SelectedDomainControllers)
            End If

            'Make sure at least one domain controller could be found to use for gathering non-replicated attributes
            If _DomainControllersForNonReplicated.Count = 0 Then
                RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.FatalError, "No domain controllers could be found in the domain"))
                Return Nothing
            End If
        End If

        'Bind to the root of the domain
        Dim rootOfDomain As DirectoryEntry = Nothing

        Dim resultList As New List(Of ReportResultItem)
        Dim currentResults As Dictionary(Of String, ReportResultItem)

        Try

            Try
                ' rootOfDomain is passed down as the Domain argument for attribute lookups. It is
                ' disposed in the Finally block below; the domain object is disposed at once.
                Using CurrentDomain As System.DirectoryServices.ActiveDirectory.Domain = System.DirectoryServices.ActiveDirectory.Domain.GetDomain(Prinovan.ActiveDirectory.DomainInfo.GetDomainContext(Settings.DomainName, Settings.Username, Settings.Password))
                    rootOfDomain = CurrentDomain.GetDirectoryEntry
                End Using
            Catch ex As Exception
                RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.FatalError, "Could not bind to root of domain: " & ex.Message))
                Return Nothing
            End Try

            'Create a new dictionary to hold the results whilst processing the ad objects returned
            currentResults = New Dictionary(Of String, ReportResultItem)
            RaiseEvent ProgressChangedSummary(StageType.BuildingLdapQuery, "Configuring LDAP query")
            ' The search root is bound to the single domain controller found above, so the main
            ' query reads from one server.
            Using DirectoryRoot As New DirectoryEntry

                'First specify the correct root to use when querying the domain
                Dim rootPath As String = String.Empty

                ' For example, "ad.example.com." becomes "DC=ad,DC=example,DC=com"; the trailing
                ' dot is trimmed first.
                If Not String.IsNullOrEmpty(Settings.RootOuPath) Then
                    'An OU was specified so use that as the base
                    rootPath = Settings.RootOuPath
                Else
                    'Otherwise use the root of the domain
                    rootPath = "DC=" & Settings.DomainName.TrimEnd(New Char() {"."c}).Replace(".", ",DC=")
                End If

                'Specify the LDAP path of the object which will be used as the root of the search
                DirectoryRoot.Path = "LDAP://" & domainController & ":389/" & rootPath
                Log.WriteDebugEntry("Using root search path: " & DirectoryRoot.Path)

                'Specify the username and password (if required)
                If Not String.IsNullOrEmpty(Settings.Username) Then
                    ' With no username the binding uses the credentials of the running process.
                    DirectoryRoot.Username = Settings.Username
                    DirectoryRoot.Password = Settings.Password
                End If
                DirectoryRoot.AuthenticationType = AuthenticationTypes.Secure

                'Get a list of all attributes which must be included in the ldap results - start with the attributes to be reported
                Log.WriteDebugEntry("Building required LDAP attribute list")
                Dim ldapAttributes As New List(Of String)
                For Each attrib As AdAttribute In Settings.IncludedAttributes
                    ' Attributes with no LDAP name are computed rather than read, so they add
                    ' nothing to the list. Duplicates are skipped, but List.Contains compares
                    ' case-sensitively.
                    If Not String.IsNullOrEmpty(attrib.LdapName) AndAlso ldapAttributes.Contains(attrib.LdapName) = False Then ldapAttributes.Add(attrib.LdapName)

                    'Also add any additional attributes which are required to generate the attribute
                    If Not attrib.AdditionalLdapAttributesRequired Is Nothing Then
                        For Each additionalAttrib As String In attrib.AdditionalLdapAttributesRequired
                            If ldapAttributes.Contains(additionalAttrib) = False Then
                                ldapAttributes.Add(additionalAttrib)
                            End If
                        Next
                    End If
                Next

                'Add any attributes used in the filter to the list of attributes if not present
                GetAllRequiredLdapAttributes(Settings.Filter.Conditions(0), ldapAttributes)

                'Always add distinguishedName
                If ldapAttributes.Contains("distinguishedName") = False Then ldapAttributes.Add("distinguishedName")
                ' The searcher returns only PropertiesToLoad, so attributes used by filter
                ' conditions must also be in this list. distinguishedName is required because it
                ' is the key of currentResults; objects without it are skipped.
                Log.WriteDebugEntry(ldapAttributes.Count & " LDAP attributes to be loaded by searcher")

                'Build the initial ldap query
                Log.WriteDebugEntry("Building base LDAP filter")
                Dim ldapQuery As New System.Text.StringBuilder
                ' The "(&" opened here is closed once after all optional parts are appended, so
                ' everything between them is ANDed.
                ldapQuery.Append("(&" & Paths.GetLdapFilterFromObjectType(Settings.AccountType))

                'If safe search then exclude special accounts using standard ldap
                If Settings.SafeSearch = True Then
                    'If user object then exclude special users
                    If Settings.AccountType = DomainInfo.AdObjectType.User Then
                        ldapQuery.Append("(|(&(!msExchRecipientTypeDetails=*)(!msExchRecipientType=*))(&(!msExchRecipientTypeDetails=16777216)(!msExchRecipientTypeDetails=536870912)(!msExchRecipientTypeDetails=8388608)(!msExchRecipientDisplayType:1.2.840.113556.1.4.803:=8)(!msExchRecipientDisplayType:1.2.840.113556.1.4.803:=7)))")
                    Else
                        'Otherwise exclude objects whose primary group is the domain controllers group
                        ldapQuery.Append("(|(!primaryGroupId=*)(!primaryGroupId=516))")
                    End If
                End If

                'If the filter can be included as a standard ldap filter, do so (otherwise this is done when the filter is re-built for each object)
                Dim plainLdapFilter As Boolean = CheckPlainLdap(rootFilterCondition)
                If plainLdapFilter = True Then
                    BuildLdapQuery(rootFilterCondition, ldapQuery, rootOfDomain)
                End If

                'End the ldap query
                ldapQuery.Append(")")

                'Save the current ldap query template (will be used for gathering non-replicated attributes also)
                _BaseLdapFilter = ldapQuery.ToString
                ' The page size of 1000 makes the searcher page through every result instead of
                ' stopping at the server's size limit.
                Log.WriteDebugEntry("Base LDAP filter: " & _BaseLdapFilter)

                'Create a directorysearcher to obtain a list of objects to include in the search, specifying the required attributes
                RaiseEvent ProgressChangedSummary(StageType.ExecutingLdapQuery, "Performing LDAP query")
                Using searcher As New DirectorySearcher(DirectoryRoot)

                    'Specify the page size
                    searcher.PageSize = 1000

                    'Specify not to utilise client caching as this means that when using a pagesize results may not be returned as clients get the results they cached previously
                    searcher.CacheResults = False

                    'Specify the filter
                    searcher.Filter = _BaseLdapFilter

                    'Specify the scope - searching based on selected container and sub containers if applicable
                    searcher.SearchScope = SearchScope.Subtree

                    'If a specific root OU was specified and subcontainers should not be included then specify OneLevel scope
                    If Not String.IsNullOrEmpty(Settings.RootOuPath) AndAlso Settings.IncludeSubContainers = False Then
                        ' Subtree is the default. OneLevel applies only when an OU is given and
                        ' sub-containers are excluded; the domain root is always searched as a
                        ' subtree.
                        searcher.SearchScope = SearchScope.OneLevel
                    End If

                    'Specify the LDAP attributes to be loaded when querying AD - saves downloading all attributes (in theory)
                    searcher.PropertiesToLoad.AddRange(ldapAttributes.ToArray)

                    'Now generate a list of account which match the base criteria
                    Log.WriteDebugEntry("Starting LDAP query")
                    RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Informational, "Performing LDAP query"))
                    ' SearchResultCollection holds unmanaged resources, so it is disposed through
                    ' Using.
                    Using searchResults As SearchResultCollection = searcher.FindAll

                        Dim resultsList As New List(Of ReportResultItem)
                        If searchResults Is Nothing Then
                            Log.WriteDebugEntry("Nothing returned from base LDAP query")
                            Return resultsList
                        Else
                            Log.WriteDebugEntry("Initial LDAP query finished. Processing results")
                            RaiseEvent ProgressChangedSummary(StageType.FilterAndIncludedAttributes, "Running results through filter conditions and collecting attribute values")

                            'Go through every result returned and check the attributes match the filters and generate a result object including only the selected attributes
                            'Each object returned will be assigned a ReportResultItem object such that other objects (those used in the results)
                            'will be assigned results so that other objects can use the information they have already obtained
                            'The key for accessing results will be the accounts distinguishedName
                            For Each result As SearchResult In searchResults

                                'It seems setting the maximum number of results per page at least on my underpowered laptop cause a massive cpu usage - in an attempt to reduce this check the value of savecpu
                                If SaveCpu = True Then
                                    ' 50 ms per object adds about 500 seconds to a run over 10,000
                                    ' objects.
                                    Thread.Sleep(50)
                                End If

                                'Check to see if this report has been cancelled
                                If Me.Cancelled = True Then Exit For

                                'Check this object is okay - ignore it if not
                                If result.Properties.Contains("distinguishedName") = False Then
                                    'Error - ignore this entry and log it
                                    Try
                                        Log.WriteDebugEntry("Object does not contain distinguishedName attribute: " & result.Path)
                                        RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Error, "Distinguished Name could not be found for object " & result.Path & " so this object will not appear in the results"))
                                    Catch ex As Exception
                                        Log.WriteDebugEntry("Error logging ""no distinguished name"" error message: " & ex.Message)
                                    End Try

                                    'Continue to the next object
                                    Continue For
                                End If

                                'Get the distinguishedName
                                Dim distinguishedName As String = result.Properties("distinguishedName")(0)
                                ' The item may already exist, created by an earlier lookup for
                                ' another account or by the ping or lastLogon pass. Reusing it
                                ' keeps the values already gathered.
                                Try

                                    'If the current account isn't in the current results list then add it
                                    If currentResults.ContainsKey(distinguishedName) = False Then currentResults.Add(distinguishedName, New ReportResultItem(distinguishedName))

                                    'Check the DN against the filters
                                    Log.WriteDebugEntry("Checking to see if " & distinguishedName & " matches filter")
                                    RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Informational, "Processing account " & Paths.GetCnFromDistinguishedName(distinguishedName)))
                                    ' When plainLdapFilter is True the whole filter was already
                                    ' sent to the server in _BaseLdapFilter, so every returned
                                    ' object counts as a match and MatchesFilter is skipped. This
                                    ' only holds while CheckPlainLdap and BuildLdapQuery accept
                                    ' exactly the same conditions.
                                    If plainLdapFilter = True OrElse Me.MatchesFilter(rootFilterCondition, result, currentResults.Item(distinguishedName), currentResults, False, rootOfDomain, domainController, globalCatalogWithPort) = True Then
                                        Log.WriteDebugEntry("This object matches the current filter, adding to results list")

                                        Dim currentResultItem As ReportResultItem = currentResults.Item(distinguishedName)

                                        'Get the required fields from the entry
                                        For Each adAttrib As AdAttribute In Settings.IncludedAttributes
                                            Try
                                                ' The value may already be present from evaluating
                                                ' the filter for this account.
                                                If Not currentResultItem.Properties.ContainsKey(adAttrib.UniqueId) Then

                                                    Dim value As Object = GetAttributeValue(adAttrib, result, currentResultItem, currentResults, rootOfDomain, domainController, globalCatalogWithPort)

                                                    'Make sure it hasn't been added already
                                                    If currentResultItem.Properties.ContainsKey(adAttrib.UniqueId) Then Continue For

                                                    'If the distinguished name must be shortened then shorten it here
                                                    If value Is Nothing = False AndAlso Settings.ShortenDistinguishedNames = True AndAlso adAttrib.ValueType = AdAttribute.AttributeValueType.DistinguishedName Then
                                                        ' A multi-valued DistinguishedName value must be a
                                                        ' List(Of String). Any other type makes CType throw,
                                                        ' and that is handled as a per-attribute error.
                                                        If adAttrib.IsMultiValued = True Then
                                                            Dim shortenedList As New List(Of String)
                                                            For Each dn As String In CType(value, List(Of String))
                                                                shortenedList.Add(Paths.GetCnFromDistinguishedName(dn))
                                                            Next
                                                            ' Sorting happens after shortening, so the list is
                                                            ' ordered by CN rather than by full DN.
                                                            shortenedList.Sort()
                                                            currentResultItem.Properties.Add(adAttrib.UniqueId, shortenedList)
                                                        Else
                                                            currentResultItem.Properties.Add(adAttrib.UniqueId, Paths.GetCnFromDistinguishedName(value))
                                                        End If
                                                    Else
                                                        currentResultItem.Properties.Add(adAttrib.UniqueId, value)
                                                    End If

                                                Else
                                                    'Make sure the DN is shortened as required
                                                    If Settings.ShortenDistinguishedNames = True AndAlso adAttrib.ValueType = AdAttribute.AttributeValueType.DistinguishedName Then
                                                        ' Values cached during filter matching were stored
                                                        ' unshortened, so shortening is also applied on this
                                                        ' path.
                                                        Dim value As Object = currentResultItem.Properties(adAttrib.UniqueId)
                                                        If value Is Nothing = False Then
                                                            If adAttrib.IsMultiValued = True Then
                                                                Dim shortenedList As New List(Of String)
                                                                For Each dn As String In CType(value, List(Of String))
                                                                    shortenedList.Add(Paths.GetCnFromDistinguishedName(dn))
                                                                Next
                                                                shortenedList.Sort()
                                                                currentResultItem.Properties(adAttrib.UniqueId) = shortenedList
                                                            Else
                                                                currentResultItem.Properties(adAttrib.UniqueId) = Paths.GetCnFromDistinguishedName(value)
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                            Catch ex As Exception
                                                'Log the error and continue with the next attribute
                                                Log.WriteDebugEntry("Error getting attribute value for attribute " & adAttrib.DisplayName & " from object " & distinguishedName & " : " & ex.Message)
                                                RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Error, "Error getting attribute value for attribute " & adAttrib.DisplayName & " from object " & distinguishedName & " : " & ex.Message))
                                            Finally

                                                'If the object still hasn't been added to the result item then add it now
                                                If currentResultItem.Properties.ContainsKey(adAttrib.UniqueId) = False Then
                                                    currentResultItem.Properties.Add(adAttrib.UniqueId, Nothing)
                                                End If
                                            End Try
                                        Next

                                        'Remove any items added as extras but not added to results
                                        For i As Integer = currentResultItem.Properties.Count - 1 To 0 Step -1
                                            ' This loop runs backwards because removing a key
                                            ' shifts the positions of those after it. It drops
                                            ' helper values such as filter-only attributes,
                                            ' LastLogonDC and AccountExpirationDate unless their
                                            ' key matches an included attribute's UniqueId.
                                            Dim matchFound As Boolean = False
                                            For Each attrib As AdAttribute In Settings.IncludedAttributes
                                                If attrib.UniqueId = currentResultItem.Properties.Keys(i) Then
                                                    matchFound = True
                                                    Exit For
                                                End If
                                            Next

                                            If matchFound = False Then
                                                currentResultItem.Properties.Remove(currentResultItem.Properties.Keys(i))
                                            End If
                                        Next

                                        'Add the result to the report results
                                        resultList.Add(currentResultItem)
                                    End If
                                Catch ex As Exception
                                    'Add an error to the progress detail info then continue with the next result
                                    RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Error, "Error encountered whilst processing account " & distinguishedName & " : " & ex.Message))
                                End Try
                            Next
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Unexpected errors are reported and then rethrown. The Finally block still disposes
            ' the domain entry and clears the cache.
            RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Error, "Fatal error: " & ex.Message.Trim))
            Throw
        Finally
            ' Early returns before this Try skip the timing log entry and the cache clear.
            timer.Stop()

            Log.WriteDebugEntry("Report finishing. Took " & timer.Elapsed.TotalSeconds & " seconds to complete")

            'Release the root of domain
            If Not rootOfDomain Is Nothing Then rootOfDomain.Dispose()
            ' Group caching was switched on at the start of the run. Clearing the cache here
            ' limits it to one report.
            AdAttribute.ClearCache()
        End Try

        'Finished
        RaiseEvent ProgressChangedSummary(StageType.Finished, "Finished")
        ' Finished is raised only when the method gets this far, including after cancellation.
        ' Early returns of Nothing and rethrown errors skip it.
        Return resultList
    End Function

#End Region

#Region "Private methods"


#Region "Pings"

    'Query pings if required and add the ping values to the results
    Private Sub GetPingResponses(ByVal CurrentResults As Dictionary(Of String, ReportResultItem), ByVal DomainController As String)
        'If the PING attribute is included then the pings must be sent to each computer which has included in the results
        'by a LDAP query to the whole domain
        RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Informational, "Getting ping results"))
        Try
            Dim rootPath As String = String.Empty
            If Not String.IsNullOrEmpty(Settings.RootOuPath) Then
                'An OU was specified so use that as the base
                rootPath = Settings.RootOuPath
            Else
                'Otherwise use the root of the domain
                rootPath = "DC=" & Settings.DomainName.TrimEnd(New Char() {"."c}).Replace(".", ",DC=")
            End If

            'Create a new directoryentry object to use as the searchroot
            Using searchEntry As New DirectoryEntry("LDAP://" & DomainController & ":389/" & rootPath)
                If Not String.IsNullOrEmpty(Settings.Username) Then
                    searchEntry.Username = Settings.Username
                    searchEntry.Password = Settings.Password
                End If
                searchEntry.AuthenticationType = AuthenticationTypes.Secure

                Using searcher As New DirectorySearcher(searchEntry)
                    'Specify a pagesize - not sure whether this would compromise this because we could only us the results immediately
                    searcher.PageSize = 1000

                    'If a specific root OU was specified and subcontainers should not be included then specify OneLevel scope
                    If Not String.IsNullOrEmpty(Settings.RootOuPath) AndAlso Settings.IncludeSubContainers = False Then
                        searcher.SearchScope = SearchScope.OneLevel
                    End If

                    'Specify the filter
                    searcher.Filter = _BaseLdapFilter

                    'Specify the LDAP attributes to be loaded when querying AD - saves downloading all attributes (in theory)
                    'The only attributes which we require the distinguishedName and the Ping attribute
                    searcher.PropertiesToLoad.Add(_PingAttribute.LdapName)
                    searcher.PropertiesToLoad.Add("distinguishedName")

                    'Run the search
                    Using searchResults As SearchResultCollection = searcher.FindAll
                        Dim pingSent As Boolean = False
                        If searchResults Is Nothing = False Then

                            ' The count is set before any work item is queued, so no callback can
                            ' decrement it early. Every result must later decrement it exactly
                            ' once, whether from a callback or from the no-ping branch below, or
                            ' the wait never ends.
                            _RemainingPingCount = searchResults.Count

                            For Each result As SearchResult In searchResults
                                Dim SendPing As Boolean = False

                                If Me.Cancelled = False Then
                                    'First get the distinguishedName
                                    Try
                                        If result.Properties.Contains("distinguishedName") = True Then
                                            Dim distinguishedName As String = result.Properties("distinguishedName").Item(0)

                                            'If the current account isn't in the current results list then add it
                                            If CurrentResults.ContainsKey(distinguishedName) = False Then CurrentResults.Add(distinguishedName, New ReportResultItem(distinguishedName))
                                            Dim currentObjectResult As ReportResultItem = CurrentResults(distinguishedName)

                                            'Ping has to be run on its own thread so that all ping responses can be obtained concurrently
                                            'rather than running one at a time
                                            pingSent = True
                                            SendPing = True
                                            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf GetPingResponse), New Tuple(Of SearchResult, ReportResultItem)(result, currentObjectResult))
                                        Else
                                            RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Error, "Unable to get ping response as could not find distinguishedName property for object " & result.Path))
                                        End If
                                    Catch ex As Exception
                                        RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Error, "Error getting ping response from object " & result.Path & " : " & ex.Message))
                                    End Try
                                End If

                                'If a ping was not sent (because of an error, or cancellation) then decrease the number of returned pings required
                                If SendPing = False Then
                                    ' Results that do not get a ping still count down so the total
                                    ' can reach zero. The signal is only set here once a ping has
                                    ' been sent, because with no pings sent nothing waits for it.
                                    SyncLock _PingLock
                                        _RemainingPingCount -= 1
                                        If _RemainingPingCount < 1 AndAlso pingSent = True Then
                                            _PingSignal.Set()
                                        End If
                                    End SyncLock
                                End If
                            Next
                        End If

                        'When the report is cancelled the pings will be multithreaded and the pings will continue even after
                        'the search is cancelled
                        If pingSent = True Then
                            ' The wait has no timeout. The report stays here until every queued
                            ' GetPingResponse has run its Finally block, including after
                            ' cancellation, when callbacks skip the ping and only count down.
                            Log.WriteDebugEntry("Waiting for pings to complete...")
                            'Wait for the last ping to be completed
                            _PingSignal.Wait()

                            'Reset the signal
                            _PingSignal.Reset()
                            ' The signal was reset after the wait so a later call in the same run
                            ' can block on it again.
                            Log.WriteDebugEntry("Ping completion signal received")
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Error, "Error getting ping responses: " & ex.Message))
        End Try
    End Sub

    'Run the ping from the result entry
    'item should be a tuple with the first value being the search result and the second value
    'being the current object result
    Private Sub GetPingResponse(ByVal Item As Object)
        Dim pingResult As Object = Nothing
        Dim searchResult As Tuple(Of SearchResult, ReportResultItem) = Nothing
        Try
            If Me.Cancelled = False Then
                searchResult = CType(Item, Tuple(Of SearchResult, ReportResultItem))
                Log.WriteDebugEntry("Attempting to get ping response from " & searchResult.Item2.DistinguishedName)
                pingResult = _PingAttribute.GetValue(searchResult.Item1, Nothing, Settings.DomainName, Nothing, Settings.Username, Settings.Password, Nothing)
            End If
        Catch ex As Exception
            Log.WriteDebugEntry("Error getting ping response: " & ex.Message)
        Finally

            Try
                ' A failed, cancelled or unanswered ping is stored as False. That way every pinged
                ' account has the key once the wait ends, and GetAttributeValue can read it from
                ' the cache.
                If pingResult Is Nothing Then
                    If searchResult.Item2.Properties.ContainsKey(_PingAttribute.UniqueId) = False Then
                        searchResult.Item2.Properties.Add(_PingAttribute.UniqueId, False)
                    Else
                        searchResult.Item2.Properties(_PingAttribute.UniqueId) = False
                    End If
                Else
                    'Add the result to the results item
                    If searchResult.Item2.Properties.ContainsKey(_PingAttribute.UniqueId) = False Then
                        searchResult.Item2.Properties.Add(_PingAttribute.UniqueId, pingResult)
                    Else
                        searchResult.Item2.Properties(_PingAttribute.UniqueId) = pingResult
                    End If
                End If
            Catch ex As Exception
                Log.WriteDebugEntry("Error adding ping response to result item: " & ex.Message)
            End Try

            'Set the handle
            SyncLock _PingLock
                ' The counter and the signal are only changed under _PingLock, because several
                ' callbacks can finish at once.
                _RemainingPingCount -= 1
                If _RemainingPingCount < 1 Then
                    _PingSignal.Set()
                Else
                    ' ProgressChangedDetail is raised here from pool threads. Handlers that touch
                    ' UI controls must marshal back to their own thread.
                    RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Informational, " Waiting for ping responses from " & _RemainingPingCount & " computer(s)"))
                End If
            End SyncLock
        End Try
    End Sub

#End Region


    'Get the non replicated last logon attribute from every domain controller and keep the highest value
    'This must be run when attributes are selected which are not replicated
    Private Sub GetNonReplicatedLastLogon(ByVal CurrentResults As Dictionary(Of String, ReportResultItem))

        'Get the root path for the LDAP queries
        Dim rootPath As String = String.Empty
        If Not String.IsNullOrEmpty(Settings.RootOuPath) Then
            'An OU was specified so use that as the base
            rootPath = Settings.RootOuPath
        Else
            'Otherwise use the root of the domain
            rootPath = "DC=" & Settings.DomainName.TrimEnd(New Char() {"."c}).Replace(".", ",DC=")
        End If

        'Create an AdAttribute for the lastlogon attribute - this is required in order to get the correct
        'value to add at the end - a reported result item may have multiple dns assigned to its property and raw values
        Dim lastLogonProperty As AdAttribute = AdAttribute.FromType(AdAttribute.AttributeType.LastLogon)

        'Connect to each domain controller in the list and get the lastlogon from each
        Dim counter As Integer = 1
        ' lastLogon is held separately on each domain controller, so each one is queried and the
        ' latest time kept. If one controller reports an earlier time and another a later one, the
        ' later time is stored and LastLogonDC is set to the second controller.
        For Each domainController As String In _DomainControllersForNonReplicated

            'Report the progress update
            RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Informational, "Getting last logons from DC " & domainController & " (" & counter & " of " & _DomainControllersForNonReplicated.Count & ")"))
            ' The counter is 1-based so progress reads "(1 of 3)" to "(3 of 3)".
            counter += 1

            'Try and bind to the DC and get the last logons
            Try
                'Create a new directoryentry object pointing to a specific domain controller
                Using searchEntry As New DirectoryEntry("LDAP://" & domainController & ":389/" & rootPath)
                    If Not String.IsNullOrEmpty(Settings.Username) Then
                        searchEntry.Username = Settings.Username
                        searchEntry.Password = Settings.Password
                    End If
                    searchEntry.AuthenticationType = AuthenticationTypes.Secure

                    Using searcher As New DirectorySearcher(searchEntry)
                        'Allow for LDAP paging and set to not cache results
                        searcher.CacheResults = False
                        searcher.PageSize = 1000

                        'If a specific root OU was specified and subcontainers should not be included then specify OneLevel scope
                        If Not String.IsNullOrEmpty(Settings.RootOuPath) AndAlso Settings.IncludeSubContainers = False Then
                            searcher.SearchScope = SearchScope.OneLevel
                        End If

                        'Specify the LDAP filter
                        searcher.Filter = _BaseLdapFilter

                        'When specifying attributes to load, the lastlogon and distinguishedName are also required
                        searcher.PropertiesToLoad.Add("lastLogon")
                        searcher.PropertiesToLoad.Add("distinguishedName")
                        ' The LastLogon attribute must supply a non-null
                        ' AdditionalLdapAttributesRequired list. Otherwise ToArray throws, and the
                        ' whole domain controller is reported as failed.
                        searcher.PropertiesToLoad.AddRange(lastLogonProperty.AdditionalLdapAttributesRequired.ToArray)
                        Using searchResults As SearchResultCollection = searcher.FindAll
                            'Check searchresults is not nothing
                            If searchResults Is Nothing = False Then
                                For Each result As SearchResult In searchResults
                                    Try
                                        'First check the result object has a distinguished name property
                                        If result.Properties.Contains("distinguishedName") = True Then
                                            'Get the distinguished name of the entry
                                            Dim distinguishedName As String = result.Properties("distinguishedName").Item(0)

                                            'If the current account isn't in the current results list then add it
                                            If CurrentResults.ContainsKey(distinguishedName) = False Then CurrentResults.Add(distinguishedName, New ReportResultItem(distinguishedName))
                                            Dim currentEntry As ReportResultItem = CurrentResults(distinguishedName)

                                            'Get the last logon from this domain controller and keep it if it is later than the stored last logon (if any)
                                            Dim currentLastLogon As Object = lastLogonProperty.GetValue(result, Nothing, Settings.DomainName, Nothing, Settings.Username, Settings.Password, Nothing)
                                            ' A missing value only creates the key with Nothing.
                                            ' It never overwrites a date already found on another
                                            ' domain controller.
                                            If currentLastLogon Is Nothing Then
                                                If currentEntry.Properties.ContainsKey(lastLogonProperty.UniqueId) = False Then
                                                    currentEntry.Properties.Add(lastLogonProperty.UniqueId, Nothing)
                                                End If
                                                Continue For
                                            End If

                                            'Convert to a datetime value
                                            Dim currentLogonDate As DateTime = CDate(currentLastLogon)

                                            If currentEntry.Properties.ContainsKey(lastLogonProperty.UniqueId) = False Then
                                                currentEntry.Properties.Add(lastLogonProperty.UniqueId, currentLogonDate)

                                                'Also add the domain controller
                                                If currentEntry.Properties.ContainsKey(AdAttribute.AttributeType.LastLogonDC.ToString) = False Then
                                                    currentEntry.Properties.Add(AdAttribute.AttributeType.LastLogonDC.ToString, domainController)
                                                Else
                                                    currentEntry.Properties(AdAttribute.AttributeType.LastLogonDC.ToString) = domainController
                                                End If
                                            Else
                                                'Compare with the current lastlogon
                                                Dim storedLastLogon As Object = currentEntry.Properties(lastLogonProperty.UniqueId)
                                                ' A Nothing stored by an earlier controller is
                                                ' replaced by the first real date found.
                                                If storedLastLogon Is Nothing = True OrElse currentLogonDate > CDate(storedLastLogon) Then
                                                    currentEntry.Properties(lastLogonProperty.UniqueId) = currentLogonDate
                                                    currentEntry.Properties(AdAttribute.AttributeType.LastLogonDC.ToString) = domainController
                                                End If
                                            End If
                                        Else
                                            RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Error, "Unable to get last logon date as could not find distinguishedName property for object " & result.Path))
                                        End If
                                    Catch ex As Exception
                                        RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Error, "Error getting last logon date from object " & result.Path & " : " & ex.Message))
                                    End Try
                                Next
                            End If
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                ' A domain controller that cannot be reached is reported and skipped. The stored
                ' value is then the latest among the controllers that did answer.
                RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Error, "Error encountered whilst getting last logon dates from domain controller " & domainController & " : " & ex.Message))
            End Try
        Next
    End Sub

    'Get the value of an attribute - used in addition to the standard attribute.getvalue routine
    Private Function GetAttributeValue(ByVal Attribute As AdAttribute, ByVal AdObject As System.DirectoryServices.SearchResult, ByVal AccountResult As ReportResultItem, ByVal CurrentResults As Dictionary(Of String, ReportResultItem), ByVal Domain As DirectoryEntry, ByVal DomainController As String, ByVal GlobalCatalogWithPort As String) As Object
        ' A key that exists with a value of Nothing counts as already retrieved and is returned as
        ' is.
        Log.WriteDebugEntry("Getting attribute " & Attribute.DisplayName & " from object " & AdObject.Path)

        'Check if the value has already been retrieved for this attribute - if not then get it
        If AccountResult.Properties.ContainsKey(Attribute.UniqueId) = False Then
            Log.WriteDebugEntry("Attribute value has not already been retrieved")
            Try
                'Get the last logon value from all dcs (we check if the selected last logon calculation method is the replicated attribute only - if this is the case then this special processing is not required
                If Attribute.Type = AdAttribute.AttributeType.LastLogon AndAlso Settings.LastLogonCalculation = ReportSettings.LastLogonCollectionType.LastLogon Then
                    Log.WriteDebugEntry("Getting non replicated last logon dates and DCs")
                    ' The first account that needs LastLogon triggers a sweep of every domain
                    ' controller. The sweep fills CurrentResults for every account the base filter
                    ' returns, so later accounts are served from the cache. If this account was
                    ' not returned by any domain controller, the key is still missing and Nothing
                    ' is returned uncached.
                    GetNonReplicatedLastLogon(CurrentResults)

                    'The last logon properties are added to the generic results object when getting the last logons
                    If AccountResult.Properties.ContainsKey(Attribute.UniqueId) = True Then Return AccountResult.Properties(Attribute.UniqueId)
                ElseIf Attribute.Type = AdAttribute.AttributeType.Ping Then
                    ' Pinging works the same way: one call pings every account from the base
                    ' filter and blocks until all answers are in.
                    GetPingResponses(CurrentResults, DomainController)

                    'The ping properties are added to the generic results object when getting ping responses
                    If AccountResult.Properties.ContainsKey(Attribute.UniqueId) = True Then Return AccountResult.Properties(Attribute.UniqueId)
                ElseIf Attribute.Type = AdAttribute.AttributeType.LastLogonDC AndAlso Settings.LastLogonCalculation = ReportSettings.LastLogonCollectionType.LastLogonTimeStamp Then
                    'The last logon DC is not available when only the replicated last logon value is used
                    Return "Not available when using last logon collection method of ""LastLogonTimeStamp only"""
                Else
                    ' GlobalCatalogWithPort is an empty string when the global catalog was not
                    ' required.
                    Return Attribute.GetValue(AdObject, Domain, Settings.DomainName, DomainController, Settings.Username, Settings.Password, GlobalCatalogWithPort)
                End If
            Catch ex As Exception
                ' Errors are reported and Nothing is returned, so callers cannot tell a failed
                ' lookup from an empty attribute.
                Log.WriteDebugEntry("Error getting value of attribute " & Attribute.DisplayName & " for account " & AccountResult.DistinguishedName & " : " & ex.Message)
                RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Error, "Error getting value of attribute " & Attribute.DisplayName & " for account " & AccountResult.DistinguishedName & " : " & ex.Message))
            End Try
        Else
            Log.WriteDebugEntry("Value was already retrieved. Returning existing value")
            Return AccountResult.Properties(Attribute.UniqueId)
        End If

        'Return nothing by default
        Return Nothing
    End Function

    'Check if an AD object matches the filter criteria
    'Will also use the current results because it is possible that the AD object has already been added to the account results used to get info from other ad objects
    Private Function MatchesFilter(ByVal Condition As FilterCondition, ByVal AdObject As System.DirectoryServices.SearchResult, ByVal AccountResultItem As ReportResultItem, ByVal CurrentResults As Dictionary(Of String, ReportResultItem), ByVal IgnorePlainLdap As Boolean, ByVal Domain As DirectoryEntry, ByVal DomainController As String, ByVal GlobalCatalogWithPort As String) As Boolean

        ' Children are evaluated left to right, each combined by its own OperatorToPrevious with
        ' no precedence. A matched child whose next sibling is OR ends the group as matched
        ' without evaluating later siblings. For [A, OR B, AND C] with A matched, the result is
        ' True whatever C is.
        Try
            Dim entryMatchesFilter As Boolean = True
            ' This records whether the previous child matched. It starts True so a first child
            ' that is OR-linked to nothing is judged by the outcome of the previous sibling.
            Dim lastEntryMatchesFilter As Boolean = True
            For i As Integer = 0 To Condition.Children.Count - 1
                Dim childCondition As FilterCondition = Condition.Children(i)

                'Check if the condition has already been checked as part of the plain ldap query
                Dim conditionChecked As Boolean = False
                If IgnorePlainLdap = True Then
                    conditionChecked = True
                End If

                'Check if the filter condition is a filter group
                If conditionChecked = False Then
                    If childCondition.IsGroup = True Then
                        'If this is a filter group, then call the current method (enter the filter) try and match child items
                        Log.WriteDebugEntry("Entering filter group """ & childCondition.DisplayText & """")
                        conditionChecked = MatchesFilter(childCondition, AdObject, AccountResultItem, CurrentResults, IgnorePlainLdap, Domain, DomainController, GlobalCatalogWithPort)
                    Else
                        'Otherwise check if the current DN matches the filter
                        Log.WriteDebugEntry("Checking filter condition """ & childCondition.DisplayText & """ for AD object = " & AccountResultItem.DistinguishedName)
                        conditionChecked = AccountMatchesFilterCondition(childCondition, AdObject, AccountResultItem, CurrentResults, Domain, DomainController, GlobalCatalogWithPort)
                        Log.WriteDebugEntry("Match result for filter item " & childCondition.DisplayText & " = " & conditionChecked.ToString)
                    End If
                End If

                ' For an unmatched child, an OR link to the next sibling defers the decision. An
                ' OR link back to a previous sibling that also failed ends the group as unmatched.
                ' Any other failure ends the group as unmatched.
                If conditionChecked = False Then
                    'Check if the item is linked to the next item with an OR operator - if so, continue with the current match
                    If i <> Condition.Children.Count - 1 AndAlso Condition.Children(i + 1).OperatorToPrevious = FilterCondition.FilterCombinationOperator.OrOperator Then
                        'If the next filter item is linked as an OR operator then save this filter item is not matched so that the OR check is not bypassed
                        Log.WriteDebugEntry("The next fitler item is linked with an OR operator so continuing filter check")
                        lastEntryMatchesFilter = False
                        Continue For
                    ElseIf childCondition.OperatorToPrevious = FilterCondition.FilterCombinationOperator.OrOperator Then
                        'If this filter was not matched but is linked to previous with OR operator, check if previous item was matched - if so then ignore status of this filter item
                        If lastEntryMatchesFilter = False Then
                            'The previous item was not matched so this item cannot be matched - return false
                            Log.WriteDebugEntry("The operator used to link this filter item to the previous item is an OR operator but the entry did not match the last filter item so this entry does not match the current filter/group")
                            entryMatchesFilter = False
                            Exit For
                        Else
                            'Previous filter item was matched so continue with current entry check
                            Log.WriteDebugEntry("The operator used to link this filter item to the previous item is an OR operator and entry did match the previous item so continuing with filter check")
                            Continue For
                        End If
                    Else
                        'Otherwise we know the current filter was not matched, so we can automatically return false
                        entryMatchesFilter = False
                        Exit For
                    End If
                Else
                    'Check if the item is linked to the next item with an OR operator - if so but current item has been matched then just stop here as the entry matches the filter
                    If i <> Condition.Children.Count - 1 AndAlso Condition.Children(i + 1).OperatorToPrevious = FilterCondition.FilterCombinationOperator.OrOperator Then
                        'Ignore the match status of the previous filter item because this item was matched and next is or so return true for the current group
                        Log.WriteDebugEntry("The next fitler item is linked with an OR operator so this item matches the current filter/group")
                        Return True
                    Else
                        lastEntryMatchesFilter = True
                    End If
                End If
            Next

            'Return the result
            Return entryMatchesFilter
        Catch ex As Exception
            'An error occured when checking the filter condition - class it as a fail, and log and display the error
            Log.WriteDebugEntry("Error encountered checking to see if account " & AccountResultItem.DistinguishedName & " matches filter condition " & Condition.DisplayText & " : " & ex.Message.Trim)
            RaiseEvent ProgressChangedDetail(New ProgressUpdateItem(ProgressUpdateItem.ProgressType.Error, "Error encountered checking to see if account " & AccountResultItem.DistinguishedName & " matches filter condition " & Condition.DisplayText & " : " & ex.Message.Trim & " - this account will be classed as not matching the filter"))
            Return False
        End Try
    End Function

    'Checks whether the account matches an individual filter condition - ie not called for a filter group
    Private Function AccountMatchesFilterCondition(ByVal Condition As FilterCondition, ByVal AdObject As System.DirectoryServices.SearchResult, ByVal ResultItem As ReportResultItem, ByVal CurrentResults As Dictionary(Of String, ReportResultItem), ByVal Domain As System.DirectoryServices.DirectoryEntry, ByVal DomainController As String, ByVal GlobalCatalogWithPort As String) As Boolean

        'First get the current value of the entry
        If ResultItem.Properties.ContainsKey(Condition.TargetProperty.LdapAttribute.UniqueId) = False Then
            Try

                ' GetAttributeValue may already have stored the key through the sweep or ping
                ' passes, so it is added only if still absent.
                Dim value As Object = GetAttributeValue(Condition.TargetProperty.LdapAttribute, AdObject, ResultItem, CurrentResults, Domain, DomainController, GlobalCatalogWithPort)

                'Store the value of the entry ldap attribute
                If ResultItem.Properties.ContainsKey(Condition.TargetProperty.LdapAttribute.UniqueId) = False Then
                    ResultItem.Properties.Add(Condition.TargetProperty.LdapAttribute.UniqueId, value)
                End If
            Catch ex As Exception
                'Error getting the value of the property - raise an exception
                Throw New ApplicationException("Error getting value of attribute " & Condition.TargetProperty.LdapAttribute.DisplayName & " : " & ex.Message)
            End Try
        End If

        ' From here on the cached value is used, so a value stored earlier by another pass is what
        ' gets compared.
        Dim valueOfEntry As Object = ResultItem.Properties(Condition.TargetProperty.LdapAttribute.UniqueId)


        'As an initial override of everything - if the operator only checks whether the property is set or not then
        'just return whether the property has a value
        If Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.PropertyIsSet Then
            ' PropertyIsSet and PropertyIsNoValue look only at Nothing, so an empty string or
            ' empty list counts as set.
            If valueOfEntry Is Nothing Then
                Return False
            Else
                Return True
            End If
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.PropertyIsNoValue Then
            If valueOfEntry Is Nothing Then
                Return True
            Else
                Return False
            End If

            'Attribute is multivalued?
        ElseIf Condition.TargetProperty.LdapAttribute.IsMultiValued = True Then
            'Don't bother enumerating items if null result

            If valueOfEntry Is Nothing Then
                'For multivalued attributes where currently null, then return true only when the property operator is a negative one such as doesn't equal, does not start with, not contains, not end with
                If Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_not_start_with OrElse Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_not_contains OrElse Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_not_end_with OrElse Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Dates_less_than_x_days_ago OrElse Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Values_no_items_match OrElse Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Dates_after_than_x_days_ago OrElse Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_Not_Equals Then
                    ' An unset multi-valued attribute matches only the negative operators listed
                    ' here.
                    Return True
                Else
                    Return False
                End If
            Else
                'Check each member of the list
                For Each listValue As Object In CType(valueOfEntry, IEnumerable)
                    Dim singleResult As Boolean = False

                    singleResult = Me.SingleValueMatchesFilter(Condition, AdObject, ResultItem, CurrentResults, Domain, DomainController, GlobalCatalogWithPort, listValue)

                    'As soon as one item is matched, return true that the filter matches
                    If singleResult = True Then Return True
                Next

                'No list item matched the filter, so return false
                Return False
            End If
        Else
            ' Single-valued attributes go straight to the per-value comparison.
            Return Me.SingleValueMatchesFilter(Condition, AdObject, ResultItem, CurrentResults, Domain, DomainController, GlobalCatalogWithPort, valueOfEntry)
        End If
    End Function

    ''' <summary>
    ''' Null values are settled first: negative operators match, and other operators continue only
    ''' for DateTime and Boolean attributes; for any other type Does_Not_Equals matches as well. Any
    ''' operator and value-type pair not handled below, including Equals on an unlisted value type,
    ''' ends in the ApplicationException at the bottom, which MatchesFilter turns into "no match".
    ''' </summary>
    Private Function SingleValueMatchesFilter(ByVal Condition As FilterCondition, ByVal AdObject As System.DirectoryServices.SearchResult, ByVal ResultItem As ReportResultItem, ByVal CurrentResults As Dictionary(Of String, ReportResultItem), ByVal Domain As System.DirectoryServices.DirectoryEntry, ByVal DomainController As String, ByVal GlobalCatalogWithPort As String, ByVal AttributeValue As Object) As Boolean

        'If the attribute is null then check if the filter condition is a negative one - in which case return true
        If AttributeValue Is Nothing = True Then
            If Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_not_start_with OrElse Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_not_contains OrElse Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_not_end_with OrElse Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Dates_less_than_x_days_ago OrElse Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Values_no_items_match OrElse Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Dates_after_than_x_days_ago Then
                Return True
            Else
                'Only date and boolean attributes can be compared any further when the attribute has no value - anything else is not matched, unless it is a does not equal condition
                If Condition.TargetProperty.LdapAttribute.ValueType <> AdAttribute.AttributeValueType.DateTime AndAlso Condition.TargetProperty.LdapAttribute.ValueType <> AdAttribute.AttributeValueType.Boolean Then
                    Return Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_Not_Equals
                End If
            End If
        End If

        'Check if the entry value equals the filter value
        If Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Equals Then
            If Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.Boolean Then
                ' A missing Boolean is treated as False, so it equals only a condition value of
                ' False.
                If AttributeValue Is Nothing Then
                    'A null value is equal to false so anything other than false is not matched
                    If CBool(Condition.Value.RawValue) = False Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    'An expired attribute is always disabled
                    'A disabled attribute which is not expired has a value of false only for disabled
                    If Condition.TargetProperty.LdapAttribute.Type = AdAttribute.AttributeType.Disabled Then
                        ' The account's own disabled flag is the starting point; an expired
                        ' account can only turn it to True.
                        Dim matchesFilterBasedOnMatchingValues As Boolean = CBool(AttributeValue)

                        'If the disabled property is selected then there is an option which can be specified to check for expiration in combination
                        If Condition.Value.Options = FilterValue.ValueOption.ClassExpiredAsDisabled Then
                            'Get the accountExpires date and check if this date has passed
                            If ResultItem.Properties.ContainsKey(AdAttribute.AttributeType.AccountExpirationDate.ToString) = False Then
                                ' The expiration date is cached under the AttributeType name so
                                ' Equals and Does_Not_Equals share one lookup. That key is removed
                                ' again before the result is reported unless it matches an
                                ' included attribute's UniqueId.
                                Dim expirationValue As Object = Me.GetAttributeValue(AdAttribute.FromType(AdAttribute.AttributeType.AccountExpirationDate), AdObject, ResultItem, CurrentResults, Domain, DomainController, GlobalCatalogWithPort)
                                ResultItem.Properties.Add(AdAttribute.AttributeType.AccountExpirationDate.ToString, expirationValue)
                            End If

                            ' An expiry counts only once more than a day has passed. A value at
                            ' 00:00 is treated as expired from 00:00 the next day.
                            Dim expirationDate As Object = ResultItem.Properties.Item(AdAttribute.AttributeType.AccountExpirationDate.ToString)
                            If expirationDate Is Nothing = False Then
                                'If the account has indeed expired then treat it as disabled (even if ti isn't marked as disabled)
                                If CDate(expirationDate).AddDays(1) < Now Then
                                    'The account has expired
                                    matchesFilterBasedOnMatchingValues = True
                                End If
                            End If
                        End If

                        ' The combined disabled-or-expired flag is compared with the True or False
                        ' chosen in the condition.
                        Return matchesFilterBasedOnMatchingValues = CBool(Condition.Value.RawValue)
                    Else
                        Return CBool(AttributeValue) = CBool(Condition.Value.RawValue)
                    End If
                End If
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.String Then
                Return String.Compare(CStr(AttributeValue), CStr(Condition.Value.RawValue), True) = 0
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.CommonName Then
                Return String.Compare(CStr(AttributeValue), CStr(Condition.Value.RawValue), True) = 0
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.Email Then
                Return String.Compare(CStr(AttributeValue), CStr(Condition.Value.RawValue), True) = 0
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.DateTime Then
                If AttributeValue Is Nothing Then
                    If Condition.Value.RawValue Is Nothing Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If Condition.Value.RawValue Is Nothing Then
                        Return False
                    Else
                        Return CDate(AttributeValue) = CDate(Condition.Value.RawValue)
                    End If
                End If
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.DNS Then
                Return String.Compare(CStr(AttributeValue), CStr(Condition.Value.RawValue), True) = 0
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.DistinguishedName Then
                Return String.Compare(CStr(AttributeValue), CStr(Condition.Value.RawValue), True) = 0
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.URL Then
                Return String.Compare(CStr(AttributeValue), CStr(Condition.Value.RawValue), True) = 0
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.Number Then
                ' CInt throws OverflowException for values outside the Int32 range, and that
                ' becomes a non-match in MatchesFilter.
                Return CInt(Condition.Value.RawValue) = CInt(AttributeValue)
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.NumberLong Then
                Return CLng(Condition.Value.RawValue) = CLng(AttributeValue)
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.Dn_Dateh Then
                Return String.Compare(CStr(AttributeValue), CStr(Condition.Value.RawValue), True) = 0
            End If
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_Not_Equals Then
            If Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.Boolean Then
                If AttributeValue Is Nothing Then
                    'If the value null then only return false if the condition expects false (ie not equal to true)
                    Return CBool(Condition.Value.RawValue)
                Else
                    'Sometimes a filter selection of Equals to True or Does not equal to False can be added - with type disabled, the difference should be specified
                    'In another way - ie instead of disabled equals false, should be treated as true - for filter conditions which can be ambiguous like this, an
                    'additional property can be used to clarify the meaning - in this case there is an option which specifies a disabled account is actually
                    'false = true

                    'A disabled attribute which is not expired has the actual string value false for disabled - so that its value is false
                    'However when a disabled attribute which has expired is included it has a string value of true
                    If Condition.TargetProperty.LdapAttribute.Type = AdAttribute.AttributeType.Disabled Then
                        ' This mirrors the Equals branch but negates the final comparison.
                        Dim matchesFilterBasedOnMatchingValues As Boolean = CBool(AttributeValue)

                        'If the disabled property is selected then there is an option which can be specified to check for expiration in combination
                        If Condition.Value.Options = FilterValue.ValueOption.ClassExpiredAsDisabled Then
                            'Get the accountExpires date and check if this date has passed
                            If ResultItem.Properties.ContainsKey(AdAttribute.AttributeType.AccountExpirationDate.ToString) = False Then
                                Dim expirationValue As Object = Me.GetAttributeValue(AdAttribute.FromType(AdAttribute.AttributeType.AccountExpirationDate), AdObject, ResultItem, CurrentResults, Domain, DomainController, GlobalCatalogWithPort)
                                ResultItem.Properties.Add(AdAttribute.AttributeType.AccountExpirationDate.ToString, expirationValue)
                            End If

                            Dim expirationDate As Object = ResultItem.Properties.Item(AdAttribute.AttributeType.AccountExpirationDate.ToString)
                            If expirationDate Is Nothing = False Then
                                'If the account has indeed expired then treat it as disabled (even if ti isn't marked as disabled)
                                If CDate(expirationDate).AddDays(1) < Now Then
                                    'The account has expired
                                    matchesFilterBasedOnMatchingValues = True
                                End If
                            End If
                        End If

                        ' Returns True when the combined disabled-or-expired flag differs from the
                        ' chosen value.
                        Return matchesFilterBasedOnMatchingValues <> CBool(Condition.Value.RawValue)
                    Else
                        Return CBool(AttributeValue) <> CBool(Condition.Value.RawValue)
                    End If
                End If
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.String Then
                If AttributeValue Is Nothing Then
                    Return True
                Else
                    Return String.Compare(CStr(AttributeValue), CStr(Condition.Value.RawValue), True) <> 0
                End If
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.CommonName Then
                If AttributeValue Is Nothing Then
                    Return True
                Else
                    Return String.Compare(CStr(AttributeValue), CStr(Condition.Value.RawValue), True) <> 0
                End If
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.Email Then
                If AttributeValue Is Nothing Then
                    Return True
                Else
                    Return String.Compare(CStr(AttributeValue), CStr(Condition.Value.RawValue), True) <> 0
                End If
            ElseIf Condition.TargetProperty.LdapAttribute.ValueType = AdAttribute.AttributeValueType.DateTime Then
                ' Two missing dates count as equal, and a missing date differs from any set one.
                If AttributeValue Is Nothing Then
                    If Condition.Value.RawValue Is Nothing Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    If Condition.Value.RawValue Is Nothing Then
                        Return True
                    Else
                        Return CDate(AttributeValue) <> CDate(Condition.Value.RawValue)
                    End If
                End If
            End If
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Starts_with Then
            ' String comparisons here use the current culture and ignore case, the same as the
            ' String.Compare(..., True) calls above.
            Return CStr(AttributeValue).StartsWith(CStr(Condition.Value.RawValue), StringComparison.CurrentCultureIgnoreCase)
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Contains Then
            Return CStr(AttributeValue).IndexOf(CStr(Condition.Value.RawValue), StringComparison.CurrentCultureIgnoreCase) > -1
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_not_start_with Then
            Return CStr(AttributeValue).StartsWith(CStr(Condition.Value.RawValue), StringComparison.CurrentCultureIgnoreCase) = False
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_not_contains Then
            Return CStr(AttributeValue).IndexOf(CStr(Condition.Value.RawValue), StringComparison.CurrentCultureIgnoreCase) <= -1
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_not_end_with Then
            Return CStr(AttributeValue).EndsWith(CStr(Condition.Value.RawValue), StringComparison.CurrentCultureIgnoreCase) = False
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Ends_with Then
            Return CStr(AttributeValue).EndsWith(CStr(Condition.Value.RawValue), StringComparison.CurrentCultureIgnoreCase)
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Days_in_The_Future Then
            If AttributeValue Is Nothing Then
                Return False
            Else
                ' This matches only dates after now and before midnight N days from today. With N
                ' = 7, a value six days ahead matches and one eight days ahead does not.
                If CDate(AttributeValue) <= Now = True OrElse CDate(AttributeValue) >= Today.AddDays(CInt(Condition.Value.RawValue)) = True Then
                    'If the value is not in the future or is after the date specified then return false
                    Return False
                Else
                    'The date is within the specified number of days in the future
                    Return True
                End If
            End If
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.DateIsLower Then
            If AttributeValue Is Nothing Then
                Return False
            Else
                ' DateIsLower compares against RawValue as a date, and the comparison is strict.
                Return CDate(AttributeValue) < CDate(Condition.Value.RawValue)
            End If
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.HigherThan Then
            If AttributeValue Is Nothing Then
                Return False
            Else
                ' Both sides are converted to Long, so Int32 and Int64 attribute values compare
                ' alike.
                Return CLng(AttributeValue) > CLng(Condition.Value.RawValue)
            End If
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.LowerThan Then
            If AttributeValue Is Nothing Then
                Return False
            Else
                Return CLng(AttributeValue) < CLng(Condition.Value.RawValue)
            End If
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Longer_than Then
            ' This compares string length against a count in RawValue. CheckPlainLdap keeps such
            ' conditions out of the LDAP query.
            Return CStr(AttributeValue).Length > CInt(Condition.Value.RawValue)
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Dates_before_than_x_days_ago Then
            If AttributeValue Is Nothing Then
                Return False
            Else
                ' Here RawValue is read as a date rather than a number of days, and values later
                ' than it match.
                Return CDate(AttributeValue) > CDate(Condition.Value.RawValue)
            End If
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Dates_less_than_x_days_ago Then
            If AttributeValue Is Nothing Then
                Return False
            Else
                ' This returns True for every date except those between now and midnight N days
                ' ahead.
                If CDate(AttributeValue) > Now = True AndAlso CDate(AttributeValue) < Today.AddDays(CInt(Condition.Value.RawValue)) = True Then
                    'If the value is in the future but before the date specified then return false
                    Return False
                Else
                    Return True
                End If
            End If
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Shorter_than Then
            Return CStr(AttributeValue).Length < CInt(Condition.Value.RawValue)
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Dates_after_than_x_days_ago Then
            If AttributeValue Is Nothing Then
                Return False
            Else
                If Condition.TargetProperty.LdapAttribute.Type = AdAttribute.AttributeType.LastLogon Then
                    ' For LastLogon the cut-off is midnight N days ago. With N = 30, a last logon
                    ' before midnight 30 days ago matches.
                    Return CDate(AttributeValue) < Today.Subtract(TimeSpan.FromDays(CInt(Condition.Value.RawValue)))
                Else
                    ' For other date attributes, past dates match only when they are older than
                    ' the cut-off, and any future date matches.
                    If CDate(AttributeValue) < Now = True Then
                        'Past date - therefore need to check if the time is before xxx days ago
                        If CDate(AttributeValue) > Today.Subtract(TimeSpan.FromDays(CInt(Condition.Value.RawValue))) = True Then
                            'If no then return false
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        'A date in the future so return true
                        Return True
                    End If
                End If
            End If
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Dates_greater_than_x_days_ago Then
            If AttributeValue Is Nothing Then
                Return False
            Else
                If Condition.TargetProperty.LdapAttribute.Type = AdAttribute.AttributeType.LastLogon Then
                    ' For LastLogon, dates later than midnight N days ago match. For other
                    ' attributes the date must also be earlier than now.
                    Return CDate(AttributeValue) > Today.Subtract(TimeSpan.FromDays(CInt(Condition.Value.RawValue)))
                Else
                    If CDate(AttributeValue) >= Now = True OrElse CDate(AttributeValue) <= Today.Subtract(TimeSpan.FromDays(CInt(Condition.Value.RawValue))) = True Then

                        Return False
                    Else
                        Return True
                    End If
                End If
            End If
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Values_one_item_matches Then
            'Get the current entry value - should be a string list as the attribute should be identified as multivalued
            Dim currentValue As List(Of String) = CType(AttributeValue, List(Of String))
            ' The value must be a List(Of String). Any other type throws InvalidCastException,
            ' which counts as no match.
            For Each entrySubValue As String In currentValue
                'Check if the entries value is equal to the filter entry
                If String.Compare(CStr(Condition.Value.RawValue), entrySubValue, True) = 0 Then Return True
            Next

            'Didn't find a match so return false
            Return False
        ElseIf Condition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Values_no_items_match Then
            'Get the current entry value - should be a string list as the attribute should be identified as multivalued
            Dim currentValue As List(Of String) = CType(AttributeValue, List(Of String))
            Dim selectedItemExists As Boolean = False
            For Each entrySubValue As String In currentValue
                'Check if the entries value is equal to the filter entry
                If String.Compare(CStr(Condition.Value.RawValue), entrySubValue, True) = 0 Then
                    selectedItemExists = True
                    Exit For
                End If
            Next
            ' An empty list has no matching item, so it satisfies this operator.
            Return selectedItemExists = False
        End If

        'New operators and value types should be accounted for above
        'throw an application exception because something has not been configured properly
        Throw New ApplicationException("Unexpected operator (" & Condition.PropertyOperator.Type.ToString & ") used in filter condition")
    End Function

    'Gets a list of all the ldap attributes which are required as part of the filter - used when compiling the list of ldap attributes to load
    'When the searcher object is created because the ldap attributes must be known in advance
    Private Sub GetAllRequiredLdapAttributes(ByVal Condition As FilterCondition, ByVal CurrentList As List(Of String))

        'Check if the filter condition is a filter group
        If Condition.IsGroup = True Then
            'If this is a filter group then call the current method to get the child results
            For Each child As FilterCondition In Condition.Children
                ' Groups add nothing themselves; only leaf conditions contribute attributes.
                GetAllRequiredLdapAttributes(child, CurrentList)
            Next
        Else
            ' LdapName is skipped when empty, because such attributes are computed rather than
            ' read from the directory.
            If Not String.IsNullOrEmpty(Condition.TargetProperty.LdapAttribute.LdapName) AndAlso CurrentList.Contains(Condition.TargetProperty.LdapAttribute.LdapName) = False Then CurrentList.Add(Condition.TargetProperty.LdapAttribute.LdapName)

            'Also add any additional property
            If Not Condition.TargetProperty.LdapAttribute.AdditionalLdapAttributesRequired Is Nothing Then
                For Each additionalAttrib As String In Condition.TargetProperty.LdapAttribute.AdditionalLdapAttributesRequired
                    If CurrentList.Contains(additionalAttrib) = False Then
                        CurrentList.Add(additionalAttrib)
                    End If
                Next
            End If
        End If
    End Sub

    'Checks to see if the global catalog is required to query for results because of the properties specified for inclusion or used in the filter
    Private Function IsGcRequired(ByVal FilterItem As FilterCondition, ByVal First As Boolean) As Boolean

        'First check if specific attributes are requested via the global catalog
        If First = True Then

            ' Included attributes are checked only on the top-level call; the recursive calls pass
            ' First as False.
            For Each attrib As AdAttribute In Me.Settings.IncludedAttributes
                If attrib.RequiresGlobalCatalog = True Then Return True
            Next
        End If

        ' Any one condition anywhere in the tree that needs the global catalog is enough, whatever
        ' the AND or OR links.
        If FilterItem.IsRoot OrElse FilterItem.IsGroup Then
            'With a filter root or filter group need to go through each child condition and account for the relationship of
            'each child condition with its final value (eg with or conditions it only matters if one is true etc)
            For Each filterCondition As FilterCondition In FilterItem.Children
                'Get the value of the current condition
                If IsGcRequired(filterCondition, False) = True Then Return True
            Next
        ElseIf FilterItem.TargetProperty.LdapAttribute.RequiresGlobalCatalog = True Then
            'In this case we are processing a condition - so check the condition against the current account
            'Return the condition value
            Return True
        End If

        'If the current method has completed then no properties in the report or filters require information only found in the global catalog
        Return False
    End Function

    'Constructs the base ldap query
    Private Sub BuildLdapQuery(ByVal CurrentCondition As FilterCondition, ByVal CurrentLdapQuery As System.Text.StringBuilder, ByVal Domain As DirectoryEntry)
        ' The root and groups add no brackets of their own, so children are flattened into the one
        ' AND list. If an operator is not in AllowedPlainLdapOperators, Exit Sub leaves out only
        ' that one condition.
        If CurrentCondition.IsRoot = False Then
            If CurrentCondition.IsGroup = True Then
                'Traverse each child condition
                For Each child As FilterCondition In CurrentCondition.Children
                    BuildLdapQuery(child, CurrentLdapQuery, Domain)
                Next
            Else
                'Check if the attribute can currently be added to the base filter
                If CurrentCondition.TargetProperty.LdapAttribute.AllowDirectLdapQuery = True OrElse CurrentCondition.TargetProperty.LdapAttribute.DirectLdapQuerySpecialCase = True Then
                    'Check if the ldap attribute allows the operator for direct plain ldap queries
                    If Not CurrentCondition.TargetProperty.LdapAttribute.AllowedPlainLdapOperators Is Nothing AndAlso CurrentCondition.TargetProperty.LdapAttribute.AllowedPlainLdapOperators.Contains(CurrentCondition.PropertyOperator) = False Then Exit Sub
                    'Okay, the ldap attribute cn be included in the current filter search
                    Dim beforeValue As String = String.Empty
                    ' Both stay empty for every operator except Equals and Does_Not_Equals, so
                    ' other operators get no expiry wrapping even when the option is set.
                    Dim afterValue As String = String.Empty
                    ' With ClassExpiredAsDisabled, beforeValue leaves one group open and
                    ' afterValue closes it around the attribute's own query string. For Equals
                    ' True this gives (|(&expired)(disabled query)); for Equals False it gives
                    ' (&(not expired)(disabled query)).
                    If CurrentCondition.Value.Options = FilterValue.ValueOption.ClassExpiredAsDisabled Then
                        'With this option of the disabled attribute there is a difference between true/false values and the accountExpires value
                        'If the value selected is true (disabled) then when checking for disabled = true, the query must also check for accountExpires to be
                        'both equal 0 or greater than the current date as a file time. For situations where disabled equals false, the ldap query built must then
                        'check for the alternative value
                        If CurrentCondition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Equals Then
                            'Check for disabled = true or false to determine the query to use
                            If CBool(CurrentCondition.Value.RawValue) = True Then
                                'The selected value is equals to true for the disabled type so the query should be disabled = true or the account has expired
                                beforeValue = "(|(&(!accountExpires=0)(accountExpires<=" & Today.ToFileTimeUtc.ToString & "))"
                                ' accountExpires is compared as a UTC file time taken at local
                                ' midnight today, so the LDAP cut-off moves once a day. The query
                                ' treats 0 and Long.MaxValue as an account with no expiry.
                                afterValue = ")"
                            Else
                                'The selected value is equals to false for disabled type so the query should be not disabled and the account has not expired
                                beforeValue = "(&(|(accountExpires=" & Long.MaxValue.ToString & ")(accountExpires=0)(accountExpires>=" & Today.ToFileTimeUtc.ToString & "))"
                                afterValue = ")"
                            End If
                        ElseIf CurrentCondition.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Does_Not_Equals Then
                            'Check for disabled = true or false to determine the query to use
                            If CBool(CurrentCondition.Value.RawValue) = True Then
                                'The selected value is not equal to true for the disabled type so the query should be not disabled and the account has not expired
                                beforeValue = "(&(|(accountExpires=" & Long.MaxValue.ToString & ")(accountExpires=0)(accountExpires>=" & Today.ToFileTimeUtc.ToString & "))"
                                afterValue = ")"
                            Else
                                'The selected value is not equal to false for disabled type so the query should be disabled = true or the account has expired
                                beforeValue = "(|(&(!accountExpires=0)(accountExpires<=" & Today.ToFileTimeUtc.ToString & "))"
                                afterValue = ")"
                            End If
                        End If

                    End If
                    ' Every rendered condition is appended in sequence inside the outer "(&"
                    ' opened in RunReport, so all plain conditions are ANDed. That is only correct
                    ' because CheckPlainLdap refuses any filter item linked with an OR operator.
                    CurrentLdapQuery.Append(beforeValue & CurrentCondition.TargetProperty.LdapAttribute.GetLdapQueryString(CurrentCondition.Value.RawValue, CurrentCondition.PropertyOperator.Type, Domain) & afterValue)
                End If
            End If
        Else
            'Traverse each child condition
            For Each child As FilterCondition In CurrentCondition.Children
                BuildLdapQuery(child, CurrentLdapQuery, Domain)
            Next
        End If
    End Sub

    'Checks to see if any results containing non replicated attributes need to be obtained
    Private Function CheckNonReplicatedRequired(ByVal FilterItem As FilterCondition, ByVal First As Boolean) As Boolean

        'First check if non replicated attributes are included in the report
        If First = True Then
            ' Included LastLogon or LastLogonDC attributes require the per-domain-controller sweep
            ' unless only LastLogonTimeStamp is used.
            For Each attrib As AdAttribute In Me.Settings.IncludedAttributes
                'Check for last logon or last logon DC
                If attrib.Type = AdAttribute.AttributeType.LastLogon OrElse attrib.Type = AdAttribute.AttributeType.LastLogonDC Then
                    'Last logon is always retrieved if selected, if a method other than LastLogonTimeStamp is selected
                    If Me.Settings.LastLogonCalculation <> ReportSettings.LastLogonCollectionType.LastLogonTimeStamp Then
                        Return True
                    End If
                End If
            Next
        End If

        ' A LastLogonDate condition anywhere in the filter also requires the sweep, under the same
        ' calculation rule.
        If FilterItem.IsRoot OrElse FilterItem.IsGroup Then
            'With a filter root or filter group need to go through each child condition and account for the relationship of
            'each child condition with its final value (eg with or conditions it only matters if one is true etc)
            For Each filterCondition As FilterCondition In FilterItem.Children
                'Get the value of the current condition
                If CheckNonReplicatedRequired(filterCondition, False) = True Then Return True
            Next
        ElseIf Me.Settings.LastLogonCalculation <> ReportSettings.LastLogonCollectionType.LastLogonTimeStamp AndAlso FilterItem.TargetProperty.Type = FilterTargetProperty.TargetPropertyType.LastLogonDate Then
            'Return the condition value
            Return True
        End If

        'If the current method has completed then no properties in the report or filters require non replicated information
        Return False
    End Function

    'Checks to see if the filter can be added as a base query on ad search
    Private Function CheckPlainLdap(ByVal FilterItem As FilterCondition) As Boolean
        'If the filter group is linked to its main condition with an OR operator then it cannot be included in the main query to get results to include
        If FilterItem.OperatorToPrevious = FilterCondition.FilterCombinationOperator.OrOperator Then Return False
        ' The filter is sent to LDAP all or nothing. One child that cannot be expressed keeps the
        ' whole filter out of the query, and it is then evaluated per object by MatchesFilter.
        If FilterItem.IsGroup = True Then
            'For all items in the group - if any one of them doesn't work as plain ldap then return false because all items must work as plain ldap
            For Each item As FilterCondition In FilterItem.Children
                If CheckPlainLdap(item) = False Then
                    Return False
                End If
            Next
        Else
            'If the filter item is not based on an ldap attribute then return false
            If FilterItem.TargetProperty.LdapAttribute Is Nothing Then
                ' A condition without an LDAP attribute can only be evaluated in code.
                Log.WriteDebugEntry("No LDAP attribute was specified in the filter item " & FilterItem.DisplayTextWithOperator)
                Return False
            End If

            'Check if the targetted attribute can be included as part of the main ldap query when gathering initial results
            If FilterItem.TargetProperty.LdapAttribute.AllowDirectLdapQuery = False AndAlso FilterItem.TargetProperty.LdapAttribute.DirectLdapQuerySpecialCase = False Then Return False

            'If the condition operator compares the length of the value then it cannot be a plain ldap query
            If FilterItem.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Longer_than OrElse FilterItem.PropertyOperator.Type = AdAttributeOperator.PropertyOperatorType.Shorter_than Then Return False

            'Check if the ldap attribute allows the operator for direct ldap queries
            If Not FilterItem.TargetProperty.LdapAttribute.AllowedPlainLdapOperators Is Nothing AndAlso FilterItem.TargetProperty.LdapAttribute.AllowedPlainLdapOperators.Contains(FilterItem.PropertyOperator) = False Then Return False
        End If
        ' Reaching this point means the item and all its children can be rendered by
        ' BuildLdapQuery without an OR link.
        Return True
    End Function

#End Region

#Region "Enums"

    ''' <summary>
    ''' Values are raised in this order through ProgressChangedSummary as the report advances.
    ''' </summary>
    Public Enum StageType
        Starting
        GatheringDomainInfo
        BuildingLdapQuery
        ExecutingLdapQuery
        FilterAndIncludedAttributes
        Finishing
        Finished
    End Enum

#End Region

End Class
