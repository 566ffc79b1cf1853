' Gathers helpers shared across the application: lazily loaded Active Directory icons, an optional
' debug log, context help text for each screen area, and an online update check. Every failure
' path goes through WriteDebugEntry, which does nothing unless DebugModeEnabled has been set, so
' icon load errors and update check errors are silent by default. The log folder is rebuilt from
' the roaming application data folder, and CreateAppDataFolder runs before each write. All members
' are shared, so the icon cache and the debug flag are process-wide.
Imports Prinovan.ADTidy
Imports System.Net

Public Class Utility

    ''' <summary>
    ''' Backing caches for the icon properties below. Nothing means the icon is not loaded yet or an
    ''' earlier load failed.
    ''' </summary>
    Private Shared _DomainIcon As System.Drawing.Icon
    Private Shared _OUIcon As System.Drawing.Icon
    Private Shared _ComputerIcon As System.Drawing.Icon
    Private Shared _UserIcon As System.Drawing.Icon
    Private Shared _ContainerIcon As System.Drawing.Icon


    ''' <summary>
    ''' Loads the icon on first read and caches it. If GetIcon throws, the error is logged and
    ''' Nothing is returned. The field stays Nothing, so the next read tries again. Assigning
    ''' Nothing through the setter also forces a reload on the next read. Assigning an icon replaces
    ''' the cache without loading anything.
    ''' </summary>
    Public Shared Property DomainIcon As Icon
        Get
            If _DomainIcon Is Nothing Then
                Try
                    _DomainIcon = ActiveDirectoryIcon.GetIcon(ActiveDirectoryIcon.ActiveDirectoryIconType.Domain)
                Catch ex As Exception
                    WriteDebugEntry("Error loading domain icon: " & ex.Message)
                End Try
            End If
            Return _DomainIcon
        End Get
        Set(ByVal value As Icon)
            _DomainIcon = value
        End Set
    End Property

    ''' <summary>
    ''' Same load-once, retry-on-failure pattern as DomainIcon, for the OU icon type.
    ''' </summary>
    Public Shared Property OUIcon As Icon
        Get
            If _OUIcon Is Nothing Then
                Try
                    _OUIcon = ActiveDirectoryIcon.GetIcon(ActiveDirectoryIcon.ActiveDirectoryIconType.OU)
                Catch ex As Exception
                    WriteDebugEntry("Error loading OU icon: " & ex.Message)
                End Try
            End If
            Return _OUIcon
        End Get
        Set(ByVal value As Icon)
            _OUIcon = value
        End Set
    End Property

    ''' <summary>
    ''' Same load-once pattern as DomainIcon, for the computer icon type.
    ''' </summary>
    Public Shared Property ComputerIcon As Icon
        Get
            If _ComputerIcon Is Nothing Then
                Try
                    _ComputerIcon = ActiveDirectoryIcon.GetIcon(ActiveDirectoryIcon.ActiveDirectoryIconType.Computer)
                Catch ex As Exception
                    WriteDebugEntry("Error loading OU icon: " & ex.Message)
                End Try
            End If
            Return _ComputerIcon
        End Get
        Set(ByVal value As Icon)
            _ComputerIcon = value
        End Set
    End Property

    ''' <summary>
    ''' Same load-once pattern as DomainIcon, for the user icon type.
    ''' </summary>
    Public Shared Property UserIcon As Icon
        Get
            If _UserIcon Is Nothing Then
                Try
                    _UserIcon = ActiveDirectoryIcon.GetIcon(ActiveDirectoryIcon.ActiveDirectoryIconType.User)
                Catch ex As Exception
                    WriteDebugEntry("Error loading OU icon: " & ex.Message)
                End Try
            End If
            Return _UserIcon
        End Get
        Set(ByVal value As Icon)
            _UserIcon = value
        End Set
    End Property

    ''' <summary>
    ''' Same load-once pattern as DomainIcon, for the container icon type.
    ''' </summary>
    Public Shared Property ContainerIcon As Icon
        Get
            If _ContainerIcon Is Nothing Then
                Try
                    _ContainerIcon = ActiveDirectoryIcon.GetIcon(ActiveDirectoryIcon.ActiveDirectoryIconType.Container)
                Catch ex As Exception
                    WriteDebugEntry("Error loading container icon: " & ex.Message)
                End Try
            End If
            Return _ContainerIcon
        End Get
        Set(ByVal value As Icon)
            _ContainerIcon = value
        End Set
    End Property

    ''' <summary>
    ''' Identifies which screen area ShowHelpDialog explains. Numbering starts at 1, so the default
    ''' value 0 matches no member. Each later member counts up by one, e.g. Actions is 3 and
    ''' Selection is 7.
    ''' </summary>
    Public Enum ApplicationPart
        SelectDomainControllers = 1
        ContainerLocation
        Actions
        DomainLocation
        NeverLoggedOn
        NoLogonForXDays
        Selection
    End Enum

    ''' <summary>
    ''' Gate for all debug logging. While it is False, WriteDebugEntry returns at once and never
    ''' touches the file system. As a public shared field, it applies process-wide from the moment
    ''' it is set.
    ''' </summary>
    Public Shared DebugModeEnabled As Boolean = False

    ''' <summary>
    ''' Shared lock object that serializes appends to the log file across threads.
    ''' </summary>
    Private Shared ReadOnly DebugLogLock As New Object

    ''' <summary>
    ''' Appends one line to the debug log when debug mode is on. The folder is ensured first. If
    ''' that fails, a message box appears and the write is still attempted, so one call can raise
    ''' two boxes.
    ''' </summary>
    Friend Shared Sub WriteDebugEntry(ByVal message As String)
        If DebugModeEnabled = False Then
            Exit Sub
        End If

        CreateAppDataFolder()

        Try
            ' The last argument True appends one line per call: local time, " - ", then the
            ' trimmed message. A failure shows a message box instead of throwing, so every failed
            ' entry raises its own box. The search, update and action threads write here too, so
            ' one write at a time.
            SyncLock DebugLogLock
                My.Computer.FileSystem.WriteAllText(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "PrinoVan\ADTidy\ADTidyDebug.txt"), Now.ToString & " - " & message.Trim & vbNewLine, True)
            End SyncLock
        Catch ex As Exception
            MessageBox.Show("Error writing to debug log file: " & ex.Message, "Unable To Write To Debug Log", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the log folder, including any missing parent folders, under the roaming application
    ''' data folder. Errors are shown in a message box rather than thrown, so the caller carries on
    ''' either way.
    ''' </summary>
    Private Shared Sub CreateAppDataFolder()

        Dim AppDataPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "PrinoVan\ADTidy")

        Try
            If System.IO.Directory.Exists(AppDataPath) = False Then
                System.IO.Directory.CreateDirectory(AppDataPath)
            End If

        Catch ex As Exception
            MessageBox.Show("Error creating debug log folder (" & AppDataPath & ") : " & ex.Message, "Unable To Create Debug Log Folder", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Fills the help dialog's summary label and description box with text for the chosen screen
    ''' area and shows it modally. The Using block disposes the dialog once it closes. A value that
    ''' matches no branch, such as 0, shows the dialog without setting either text.
    ''' </summary>
    Friend Shared Sub ShowHelpDialog(ByVal Part As ApplicationPart)
        Using dlg As New HelpDialog
            If Part = ApplicationPart.SelectDomainControllers Then
                dlg.SummaryLbl.Text = "Select domain controllers to query for last logons"
                dlg.DescriptionBox.Text = "When a user/computer logs on to the network, the lastLogon attribute on the domain controller that authenticated them is updated to the current date and time. As the lastLogon attribute is not replicated between domain controllers, only one domain controller in the domain will hold the most recent logon for a particular user/computer account. So to get the most recent lastLogon value, the application will query each domain controller in the domain, or you can specify which domain controllers to query." & vbNewLine & vbNewLine & "If you know that the users/computers can be logged on by any domain controller in your domain then select the first option ""Get last logons from all domain controllers in the domain"" (recommended) but if you know that only specific domain controllers will be authenticating the accounts that you are interested in then you can manually select those domain controllers by using the second option."

            ElseIf Part = ApplicationPart.ContainerLocation Then
                dlg.SummaryLbl.Text = "Optionally select a container to search for accounts in"
                dlg.DescriptionBox.Text = "If you need to narrow your search down further than just to the domain level, you can select the container or OU within your specified domain to search for user/computer accounts in. You can either manually enter an LDAP path (do not prefix the path with LDAP://) or you can use the Browse button to select the container or OU from a visual representation of your specified domain." & vbNewLine & vbNewLine & "The path format should be similar to the following example:" & vbNewLine & "OU=Desktops, OU=Workstations, OU=My Office, DC=MyDomain, DC=local"

            ElseIf Part = ApplicationPart.Actions Then
                dlg.SummaryLbl.Text = "Actions that can be performed against selected accounts"
                dlg.DescriptionBox.Text = "A number of different actions can be performed against the user/computer accounts that your search returns. Any actions performed will only affect accounts that you have selected from the results grid (by checking the checkbox in the ""Select"" column for that row). " & vbNewLine & vbNewLine & "The Perform Multiple Actions button can be used when you want to perform more than one action at the same time on all selected accounts- for example you could move the accounts to another OU, disable the accounts and also set their description to specify the date they were moved all in one go by using the Perform Multiple Actions feature."

            ElseIf Part = ApplicationPart.DomainLocation Then
                dlg.SummaryLbl.Text = "Select the domain to search for accounts in"
                dlg.DescriptionBox.Text = "Specify which domain you would like to find user/computer accounts in. You can either enter the full DNS name of the domain manually or click the Browse button to select from a list of available domains"

            ElseIf Part = ApplicationPart.NeverLoggedOn Then
                dlg.SummaryLbl.Text = "Should accounts that have never logged on be included in your search results?"
                dlg.DescriptionBox.Text = "The application will class an account as having never logged on if none of the domain controllers that are queried have a value in the lastLogon attribute for the account, so if you select this option then you must be confident that accounts are only being logged on by the domain controllers that you have selected. If other domain controllers are authenticating accounts then there is the potential for active accounts to be classed as inactive."

            ElseIf Part = ApplicationPart.NoLogonForXDays Then
                dlg.SummaryLbl.Text = "Only find accounts that have not logged on within X number of days"
                dlg.DescriptionBox.Text = "Using this option you can include only accounts that have not logged on for a specified number of days. Any accounts that were created during this period will not be included, as these accounts may not have logged on yet and as such could be classed as inactive even though they were only created very recently."

            ElseIf Part = ApplicationPart.Selection Then
                dlg.SummaryLbl.Text = "Select accounts to perform an action on"
                dlg.DescriptionBox.Text = "Once you have used the Search button to load accounts into the results grid, you can select the accounts that you would like to perform an action on (disable, enable, delete etc) by using one of the following methods:" & vbNewLine & vbNewLine & "--- Use the Select All or Deselect All buttons to select/deselect every account in the results grid" & vbNewLine & "--- Double click a single account to select it (or deselect it if it was already selected)" & vbNewLine & "--- Highlight a number of accounts (by clicking and dragging or by using Ctrl or Shift whilst you click on individual accounts) and then right click and choose the Select Highlighted Accounts option" & vbNewLine & "--- Click the checkbox in the Select column of the results grid for the account you want to select"

            End If
            dlg.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Returns True only when the version published online is strictly newer than the running
    ''' assembly's version. With Silent set, any failure (network error, empty file, unparsable
    ''' text) is logged and reported as no update. Otherwise the same exception is rethrown to the
    ''' caller after logging.
    ''' </summary>
    Friend Shared Function IsUpdateAvailable(ByVal Silent As Boolean) As Boolean
        Try
            WriteDebugEntry("Checking for updates (Silent=" & Silent.ToString & ")...")

            Dim wc As New WebClient
            ' The downloaded text is expected to hold only a version string, possibly with
            ' surrounding whitespace or a trailing newline, which Trim removes before logging and
            ' parsing.
            Dim LatestVersionInformationFromFile As String = wc.DownloadString("https://www.toolmaker.example/Software/ADTidy/LatestVersion.txt")
            ' An empty download is turned into an exception so that it follows the same log, then
            ' rethrow-or-swallow path as network errors.
            If String.IsNullOrEmpty(LatestVersionInformationFromFile) = True Then
                Throw New ApplicationException("Could not find valid version information file online - please report this error to support@toolmaker.example")
            End If

            WriteDebugEntry("Checked for updates successfully - current version is " & My.Application.Info.Version.ToString & " and latest version is " & LatestVersionInformationFromFile.Trim)

            ' The Version constructor throws on text that is not two to four dot-separated
            ' numbers, and that exception also lands in the catch below.
            Dim LatestVersion As New Version(LatestVersionInformationFromFile.Trim)
            Dim CurrentVersion As Version = My.Application.Info.Version

            Return (LatestVersion > CurrentVersion)

        Catch ex As Exception
            WriteDebugEntry("Error checking for updates: " & ex.Message)
            If Not Silent Then
                ' A bare Throw keeps the original exception and its stack trace for the caller.
                Throw
            Else
                Return False
            End If

        End Try

    End Function

End Class
