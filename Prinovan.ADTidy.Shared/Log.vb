' Appends timestamped, thread-tagged debug lines to one shared log file, and does nothing unless
' DebugEnabled is set and LogPath is non-empty. A single shared lock keeps writers in the process
' from interleaving entries, and the target directory is created the first time it is found
' missing. Any failure to create the directory or write the file is rethrown as an
' ApplicationException carrying the path and the underlying message.
Imports System.IO
Imports System.Threading

Public Class Log

#Region "Public Fields"

    Public Shared Property LogPath As String = String.Empty

    Public Shared Property DebugEnabled As Boolean

#End Region

#Region "Private Fields"

    ''' <summary>
    ''' Shared by every call, so only one thread at a time checks or creates the directory and
    ''' appends.
    ''' </summary>
    Private Shared _Lock As New Object

#End Region

#Region "Public Methods"

    <DebuggerStepThrough()>
    Public Shared Sub WriteDebugEntry(ByVal Message As String)
        If DebugEnabled AndAlso Not String.IsNullOrEmpty(_LogPath) Then

            SyncLock _Lock

                Dim targetDirectory As String = Path.GetDirectoryName(_LogPath)
                If Not Directory.Exists(targetDirectory) Then
                    Try
                        Directory.CreateDirectory(targetDirectory)
                    Catch ex As Exception
                        Throw New ApplicationException("Error writing to debug log file, target directory (" & _
                        targetDirectory & ") could not be created due to the following error: " & ex.Message)
                    End Try
                End If

                Try
                    ' The True argument appends rather than overwrites; an unnamed thread leaves
                    ' an empty column between the two tabs.
                    My.Computer.FileSystem.WriteAllText( _
                    _LogPath, _
                    DateAndTime.Now.ToString & " " & vbTab & Thread.CurrentThread.Name & " " & vbTab & _
                    Message.Trim & vbCrLf, _
                    True)


                Catch ex As Exception
                    Throw New ApplicationException("Error writing to debug log file (" & _LogPath & ") : " & ex.Message)
                End Try
            End SyncLock
        End If
    End Sub

#End Region

End Class
