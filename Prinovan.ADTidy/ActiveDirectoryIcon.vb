' Loads Active Directory object icons from the system folder's dsuiext.dll, passing each enum
' value to the native icon loader as the icon's index within that DLL.
Imports Prinovan.WindowsApi

Public Class ActiveDirectoryIcon

#Region "Active Directory Icons"

    ''' <summary>
    ''' The values are gaps-and-all icon positions in dsuiext.dll, so changing one selects a
    ''' different icon.
    ''' </summary>
    Public Enum ActiveDirectoryIconType
        Computer = 1
        Contact = 3
        Container = 4
        Domain = 5
        Group = 7
        User = 12
        OU = 13
    End Enum

    Public Shared Function GetIcon(ByVal IconType As ActiveDirectoryIconType) As System.Drawing.Icon

        Return NativeIcon.GetIconAtIndex(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.System), "dsuiext.dll"), _
                                         IconType, _
                                         True)

    End Function

#End Region

End Class
