' Stores per-user settings as registry values under REG_SETTINGS_PATH in the current user's hive,
' and exposes each one as a shared property so callers never handle keys. Booleans are written as
' DWORD 1 or 0, integers as DWORD and strings as REG_SZ, all through WriteSingleRegistryValue.
' ReadSingleValue reads them back as strings, and an absent value comes back empty, which each
' getter maps to its own default. List properties live in their own subkey ending in List;
' SaveMultiValue rewrites that subkey whole and ReadMultiValue reads it. REG_SETTINGS_PATH has no
' initializer, so it must be assigned before any property is used. Any registry failure surfaces
' as an ApplicationException carrying the inner message.
Imports Microsoft.Win32

Public Class SettingsEditor


#Region " Constants "

  ''' <summary>
  ''' Path relative to HKEY_CURRENT_USER that every setting shares; writes append an empty subkey
  ''' name to it, so single-value reads and writes address the same key.
  ''' </summary>
  Public Shared Property REG_SETTINGS_PATH As String


#End Region


#Region " Properties "

#Region " Boolean Options "

  Public Shared Property CheckForUpdates As Boolean
    Get
      Dim val As String = ReadSingleValue(NameOf(CheckForUpdates), REG_SETTINGS_PATH)
      ' A missing value counts as enabled; a stored DWORD comes back as the string "1" or "0",
      ' which CBool turns into True or False.
      If String.IsNullOrEmpty(val) Then Return True
      Return CBool(val)
    End Get
    Set(ByVal Value As Boolean)
      ' The If expression yields an Integer, so overload resolution picks the DWORD
      ' SaveSingleValue rather than the String one.
      SaveSingleValue(NameOf(CheckForUpdates), If(Value, 1, 0))
    End Set
  End Property

  Public Shared Property DoNotShowReversalConfirmation As Boolean
    Get
      Dim val As String = ReadSingleValue(NameOf(DoNotShowReversalConfirmation), REG_SETTINGS_PATH)
      ' Unlike CheckForUpdates, this setting defaults to False when nothing has been stored yet.
      If String.IsNullOrEmpty(val) Then Return False
      Return CBool(val)
    End Get
    Set(ByVal Value As Boolean)
      SaveSingleValue(NameOf(DoNotShowReversalConfirmation), If(Value, 1, 0))
    End Set
  End Property

  Public Shared Property ShortenDistinguishedNames As Boolean
    Get
      Dim val As String = ReadSingleValue(NameOf(ShortenDistinguishedNames), REG_SETTINGS_PATH)
      ' Defaults to True when unset, the same as CheckForUpdates.
      If String.IsNullOrEmpty(val) Then Return True
      Return CBool(val)
    End Get
    Set(ByVal Value As Boolean)
      SaveSingleValue(NameOf(ShortenDistinguishedNames), If(Value, 1, 0))
    End Set
  End Property

  Public Shared Property ColumnWarningShown As Boolean
    Get
      Dim val As String = ReadSingleValue(NameOf(ColumnWarningShown), REG_SETTINGS_PATH)
      If String.IsNullOrEmpty(val) Then Return False
      Return CBool(val)
    End Get
    Set(ByVal Value As Boolean)
      SaveSingleValue(NameOf(ColumnWarningShown), If(Value, 1, 0))
    End Set
  End Property

  Public Shared Property SafeSearch As Boolean
    Get
      Dim val As String = ReadSingleValue(NameOf(SafeSearch), REG_SETTINGS_PATH)
      ' Defaults to True when unset, so a fresh profile starts with this option on.
      If String.IsNullOrEmpty(val) Then Return True
      Return CBool(val)
    End Get
    Set(ByVal Value As Boolean)
      SaveSingleValue(NameOf(SafeSearch), If(Value, 1, 0))
    End Set
  End Property

  Public Shared Property ActionReversalPromptShown As Boolean
    Get
      Dim val As String = ReadSingleValue(NameOf(ActionReversalPromptShown), REG_SETTINGS_PATH)
      If String.IsNullOrEmpty(val) Then Return False
      Return CBool(val)
    End Get
    Set(ByVal Value As Boolean)
      SaveSingleValue(NameOf(ActionReversalPromptShown), If(Value, 1, 0))
    End Set
  End Property

  Public Shared Property SaveCpu As Boolean
    Get
      Dim val As String = ReadSingleValue(NameOf(SaveCpu), REG_SETTINGS_PATH)
      If String.IsNullOrEmpty(val) Then Return False
      Return CBool(val)
    End Get
    Set(ByVal Value As Boolean)
      SaveSingleValue(NameOf(SaveCpu), If(Value, 1, 0))
    End Set
  End Property

  Public Shared Property AutoCloseProgressWindow As Boolean
    Get
      Dim val As String = ReadSingleValue(NameOf(AutoCloseProgressWindow), REG_SETTINGS_PATH)
      If String.IsNullOrEmpty(val) Then Return False
      Return CBool(val)
    End Get
    Set(ByVal Value As Boolean)
      SaveSingleValue(NameOf(AutoCloseProgressWindow), If(Value, 1, 0))
    End Set
  End Property

  Public Shared Property ReversalFilesEnabled As Boolean
    Get
      ' The getter and setter use the same value name, so whatever the setter stores is read back
      ' here.
      Dim val As String = ReadSingleValue(NameOf(ReversalFilesEnabled), REG_SETTINGS_PATH)
      If String.IsNullOrEmpty(val) Then Return False
      Return CBool(val)
    End Get
    Set(ByVal Value As Boolean)
      SaveSingleValue(NameOf(ReversalFilesEnabled), If(Value, 1, 0))
    End Set
  End Property

  Public Shared Property DebugEnabled As Boolean
    Get
      Dim val As String = ReadSingleValue(NameOf(DebugEnabled), REG_SETTINGS_PATH)
      If String.IsNullOrEmpty(val) Then Return False
      Return CBool(val)
    End Get
    Set(ByVal Value As Boolean)
      SaveSingleValue(NameOf(DebugEnabled), If(Value, 1, 0))
    End Set
  End Property

#End Region

#Region " Numerical Options "

  Public Shared Property ServerPort As Integer
    Get
      Dim val As String = ReadSingleValue(NameOf(ServerPort), REG_SETTINGS_PATH)
      If String.IsNullOrWhiteSpace(val) Then
        'If it hasn't been set return default
        Return ADTidyServerClient.DEFAULT_TCP_PORT
      Else
        ' A stored DWORD arrives as its decimal text, so a saved 8080 reads back as "8080" and
        ' CInt turns it into 8080.
        Return CInt(val)
      End If
    End Get
    Set(ByVal Value As Integer)
      ' An Integer argument selects the DWORD overload, so the port is stored as a number rather
      ' than as text.
      SaveSingleValue(NameOf(ServerPort), Value)
    End Set
  End Property

#End Region

#Region " String Options "

  Public Shared Property LastDomainName As String
    Get
      Dim val As String = ReadSingleValue(NameOf(LastDomainName), REG_SETTINGS_PATH)
      ' Whitespace-only text is treated as unset and comes back as an empty string, so callers
      ' never receive Nothing.
      If String.IsNullOrWhiteSpace(val) Then
        Return String.Empty
      Else
        Return val
      End If
    End Get
    Set(ByVal Value As String)
      ' Nothing becomes an empty string before the write, so the String overload stores REG_SZ,
      ' and the value later reads back as empty.
      If Value Is Nothing Then Value = String.Empty
      SaveSingleValue(NameOf(LastDomainName), Value)
    End Set
  End Property

  Public Shared Property ServerName As String
    Get
      Dim val As String = ReadSingleValue(NameOf(ServerName), REG_SETTINGS_PATH)
      If String.IsNullOrWhiteSpace(val) Then
        Return String.Empty
      Else
        Return val
      End If
    End Get
    Set(ByVal Value As String)
      If Value Is Nothing Then Value = String.Empty
      SaveSingleValue(NameOf(ServerName), Value)
    End Set
  End Property

  Public Shared Property ActionReversalPath As String
    Get
      Dim val As String = ReadSingleValue(NameOf(ActionReversalPath), REG_SETTINGS_PATH)
      If String.IsNullOrWhiteSpace(val) Then
        Return String.Empty
      Else
        Return val
      End If
    End Get
    Set(ByVal Value As String)
      If Value Is Nothing Then Value = String.Empty
      SaveSingleValue(NameOf(ActionReversalPath), Value)
    End Set
  End Property

  Public Shared Property ActionSequenceLocation As String
    Get
      Dim val As String = ReadSingleValue(NameOf(ActionSequenceLocation), REG_SETTINGS_PATH)
      If String.IsNullOrWhiteSpace(val) Then
        Return String.Empty
      Else
        Return val
      End If
    End Get
    Set(ByVal Value As String)
      If Value Is Nothing Then Value = String.Empty
      SaveSingleValue(NameOf(ActionSequenceLocation), Value)
    End Set
  End Property

  Public Shared Property FilterFilesLocation As String
    Get
      Dim val As String = ReadSingleValue(NameOf(FilterFilesLocation), REG_SETTINGS_PATH)
      If String.IsNullOrWhiteSpace(val) Then
        Return String.Empty
      Else
        Return val
      End If
    End Get
    Set(ByVal Value As String)
      If Value Is Nothing Then Value = String.Empty
      SaveSingleValue(NameOf(FilterFilesLocation), Value)
    End Set
  End Property

  Public Shared Property UserLdapDefinitionFilePath As String
    Get
      Dim val As String = ReadSingleValue(NameOf(UserLdapDefinitionFilePath), REG_SETTINGS_PATH)
      If String.IsNullOrWhiteSpace(val) Then
        Return String.Empty
      Else
        Return val
      End If
    End Get
    Set(ByVal Value As String)
      If Value Is Nothing Then Value = String.Empty
      SaveSingleValue(NameOf(UserLdapDefinitionFilePath), Value)
    End Set
  End Property

  ''' <summary>
  ''' Stored under its own value name, so it is kept independently of LastDomainName.
  ''' </summary>
  Public Shared Property LastDomainNameAltCredentials As String
    Get
      Dim val As String = ReadSingleValue(NameOf(LastDomainNameAltCredentials), REG_SETTINGS_PATH)
      If String.IsNullOrWhiteSpace(val) Then
        Return String.Empty
      Else
        Return val
      End If
    End Get
    Set(ByVal Value As String)
      If Value Is Nothing Then Value = String.Empty
      SaveSingleValue(NameOf(LastDomainNameAltCredentials), Value)
    End Set
  End Property

#End Region

#Region " Lists (Multi-value) "

  Public Shared Property RememberedContainers As List(Of String)
    Get
      ' Each list gets its own key, such as REG_SETTINGS_PATH\RememberedContainers\List, with one
      ' string value per item, so different lists never share value names.
      Return ReadMultiValue(REG_SETTINGS_PATH + "\" + NameOf(RememberedContainers) + "\" + "List")
    End Get
    Set(ByVal Value As List(Of String))
      ' Assigning replaces the whole stored list; the getter builds a new list each time, so
      ' changing a returned list in place writes nothing back.
      SaveMultiValue(REG_SETTINGS_PATH + "\" + NameOf(RememberedContainers) + "\" + "List", Value)
    End Set
  End Property

  Public Shared Property RememberedUsernames As List(Of String)
    Get
      Return ReadMultiValue(REG_SETTINGS_PATH + "\" + NameOf(RememberedUsernames) + "\" + "List")
    End Get
    Set(ByVal Value As List(Of String))
      SaveMultiValue(REG_SETTINGS_PATH + "\" + NameOf(RememberedUsernames) + "\" + "List", Value)
    End Set
  End Property

  Public Shared Property RecentReportSettings As List(Of String)
    Get
      Return ReadMultiValue(REG_SETTINGS_PATH + "\" + NameOf(RecentReportSettings) + "\" + "List")
    End Get
    Set(ByVal Value As List(Of String))
      SaveMultiValue(REG_SETTINGS_PATH + "\" + NameOf(RecentReportSettings) + "\" + "List", Value)
    End Set
  End Property

  Public Shared Property VisibleColumns As List(Of String)
    Get
      Return ReadMultiValue(REG_SETTINGS_PATH + "\" + NameOf(VisibleColumns) + "\" + "List")
    End Get
    Set(ByVal Value As List(Of String))
      SaveMultiValue(REG_SETTINGS_PATH + "\" + NameOf(VisibleColumns) + "\" + "List", Value)
    End Set
  End Property

  Public Shared Property RememberedDomains As List(Of String)
    Get
      Return ReadMultiValue(REG_SETTINGS_PATH + "\" + NameOf(RememberedDomains) + "\" + "List")
    End Get
    Set(ByVal Value As List(Of String))
      SaveMultiValue(REG_SETTINGS_PATH + "\" + NameOf(RememberedDomains) + "\" + "List", Value)
    End Set
  End Property

#End Region

#End Region

#Region " Methods "


#Region " Save "

  Private Shared Sub SaveSingleValue(ByVal ValueName As String, ByVal Value As String)
    WriteSingleRegistryValue(ValueName, Value, Microsoft.Win32.RegistryValueKind.String)
  End Sub

  Private Shared Sub SaveSingleValue(ByVal ValueName As String, ByVal Value As Integer)
    WriteSingleRegistryValue(ValueName, Value, Microsoft.Win32.RegistryValueKind.DWord)
  End Sub

  ''' <summary>
  ''' Passes an empty subkey name so the value lands directly in the REG_SETTINGS_PATH key.
  ''' </summary>
  Private Shared Sub WriteSingleRegistryValue(ByVal ValueName As String, ByVal Value As Object, ByVal RegType As Microsoft.Win32.RegistryValueKind)

    WriteSingleRegistryValue(ValueName, Value, RegType, String.Empty) 'If no subkey name provided then use default

  End Sub

  Private Shared Sub WriteSingleRegistryValue(ByVal ValueName As String, ByVal Value As Object, ByVal RegType As Microsoft.Win32.RegistryValueKind, ByVal SubKeyName As String)

    Dim parent As RegistryKey = Nothing
    Dim key As RegistryKey = Nothing

    Try
      parent = Registry.CurrentUser
      ' CreateSubKey opens the key for writing and creates it, along with any missing parents, so
      ' the first save on a new profile works.
      key = parent.CreateSubKey(REG_SETTINGS_PATH + SubKeyName)

      key.SetValue(ValueName, Value, RegType)
    Catch ex As Exception
      ' Wraps any failure, such as an unassigned path or denied access, and keeps only the inner
      ' message text.
      Throw New ApplicationException("Error writing to registry: " + ex.Message)
    Finally
      ' Runs on both success and failure, so the opened key is closed even when SetValue throws.
      If key IsNot Nothing Then key.Close()
      If parent IsNot Nothing Then parent.Close()
    End Try

  End Sub

  Private Shared Sub SaveMultiValue(ByVal RegistryPath As String, ByVal ValueList As List(Of String))

    Dim parent As RegistryKey = Nothing
    Dim key As RegistryKey = Nothing

    Try
      parent = Registry.CurrentUser
      ' The full path arrives from the property, so this method never adds REG_SETTINGS_PATH
      ' itself.
      key = parent.CreateSubKey(RegistryPath)

      Dim newValue As String
      Dim valueNumber As Integer

      'Remove all values from the saved key
      For Each savedValue As String In key.GetValueNames()
        ' Clearing first stops stale entries: saving two items over three stored ones would
        ' otherwise leave the old Item3 behind.
        key.DeleteValue(savedValue)
      Next

      'Save values in key
      For valueNumber = 0 To ValueList.Count - 1
        ' Value names are one-based: index 0 is stored as Item1 and index 1 as Item2.
        newValue = ValueList(valueNumber)
        key.SetValue("Item" + CStr(valueNumber + 1), newValue, Microsoft.Win32.RegistryValueKind.String)
      Next

    Catch ex As Exception
      Throw New ApplicationException("Error writing to registry: " + ex.Message)
    Finally
      If key IsNot Nothing Then key.Close()
      If parent IsNot Nothing Then parent.Close()
    End Try

  End Sub

#End Region

#Region " Load "

  Private Shared Function ReadSingleValue(ByVal ValueName As String, ByVal RegistryPath As String) As String

    Dim parent As RegistryKey = Nothing
    Dim key As RegistryKey = Nothing

    Try
      parent = Registry.CurrentUser
      key = parent.OpenSubKey(RegistryPath)
      ' OpenSubKey gives Nothing for a missing key, so an absent key and an absent value both
      ' return an empty string, which getters treat as unset.
      If key Is Nothing OrElse Not key.GetValueNames().Contains(ValueName) Then Return String.Empty

      ' GetValue returns an Object that is converted to String on return, so a DWORD 1 arrives as
      ' "1".
      Return key.GetValue(ValueName, String.Empty)


    Catch ex As Exception
      ' The message includes the value name so the failing setting can be identified.
      Throw New ApplicationException("Error reading " + ValueName + " setting from registry: " + ex.Message)
    Finally
      If key IsNot Nothing Then key.Close()
      If parent IsNot Nothing Then parent.Close()
    End Try

  End Function

  Private Shared Function ReadMultiValue(ByVal RegistryPath As String) As List(Of String)

    Dim parent As RegistryKey = Nothing
    Dim key As RegistryKey = Nothing

    Try
      parent = Registry.CurrentUser
      ' A missing key leaves key as Nothing, and the method then returns an empty list instead of
      ' failing.
      key = parent.OpenSubKey(RegistryPath)
      Dim readValues As New List(Of String) 'The values read
      Dim readValue As String

      If key IsNot Nothing Then
        'Read values from key
        For Each readValue In key.GetValueNames()
          ' Items are added in the order GetValueNames returns them; the Item numbers written by
          ' SaveMultiValue are not used for sorting.
          readValues.Add(key.GetValue(readValue))
        Next
      End If

      Return readValues

    Catch ex As Exception
      ' The message includes the registry path so the failing list can be identified.
      Throw New ApplicationException("Error reading from " + RegistryPath + " : " + ex.Message)
    Finally
      If key IsNot Nothing Then key.Close()
      If parent IsNot Nothing Then parent.Close()
    End Try

  End Function

#End Region

#End Region

End Class
