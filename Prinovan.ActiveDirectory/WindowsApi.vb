' Binds shell32's Unicode ExtractIconExW for use inside this assembly, returning large and small
' icon handles by reference.
Imports System.Runtime.InteropServices

Friend Class WindowsApi
    ''' <summary>
    ''' SetLastError keeps the Win32 error code for Marshal.GetLastWin32Error.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="ExtractIconExW", SetLastError:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function ExtractIconEx(<[In], MarshalAs(UnmanagedType.LPWStr)> ByVal lpszFile As String, ByVal nIconIndex As Int32, _
    ByRef phiconLarge As IntPtr, ByRef phiconSmall As IntPtr, ByVal nIcons As UInt32) As UInt32
    End Function

End Class
