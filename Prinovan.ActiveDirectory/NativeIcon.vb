Imports System.Runtime.InteropServices

Namespace Global.Prinovan.WindowsApi

    ''' <summary>
    ''' Reads icons out of executable and library files through ExtractIconEx.
    ''' </summary>
    Public Class NativeIcon

        ''' <summary>
        ''' Large picks the 32x32 icon, otherwise the 16x16 one. Throws when the file holds no
        ''' icon at that index or cannot be read.
        ''' </summary>
        Public Shared Function GetIconAtIndex(ByVal FileName As String, ByVal Index As Integer, ByVal Large As Boolean) As Icon
            Dim LargeIcon As IntPtr = IntPtr.Zero
            Dim SmallIcon As IntPtr = IntPtr.Zero

            If Global.Prinovan.ActiveDirectory.WindowsApi.ExtractIconEx(FileName, Index, LargeIcon, SmallIcon, 1) = 0 Then
                Throw New ComponentModel.Win32Exception(Marshal.GetLastWin32Error)
            End If

            If Large Then
                Return Icon.FromHandle(LargeIcon)
            Else
                Return Icon.FromHandle(SmallIcon)
            End If
        End Function

    End Class

End Namespace
