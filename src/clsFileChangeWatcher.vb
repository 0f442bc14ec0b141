' Watches a single file with a FileSystemWatcher on the file's directory, filtered to its file
' name. It re-raises the watcher's Changed and Deleted notifications as its own events, carrying
' the watched path. The constructor starts watching at once. StopWatching unhooks and disposes the
' watcher, after which StartWatching may be called again with a new path. m_IsWatching guards both
' methods, so repeated calls are no-ops.
Imports System.IO

Friend Class clsFileChangeWatcher

#Region "Declarations"
    Private WithEvents watcher As FileSystemWatcher
    Private m_FileName As String
    Private m_IsWatching As Boolean
#End Region

#Region "Events"
    Friend Event Changed(FileName As String)
    Friend Event Deleted(FileName As String)
#End Region
    ''' <summary>
    ''' FileSystemWatcher raises these on a thread-pool thread unless a synchronizing object is set,
    ''' so handlers that touch UI must marshal.
    ''' </summary>
    Private Sub fsw_Changed(sender As Object, e As FileSystemEventArgs)
        ' Reports the stored path rather than e.FullPath, so subscribers always get the name
        ' exactly as it was passed in.
        RaiseEvent Changed(m_FileName)
    End Sub
    Private Sub fsw_Deleted(sender As Object, e As FileSystemEventArgs)
        RaiseEvent Deleted(m_FileName)
    End Sub
    Friend Sub New(FileName As String)
        StartWatching(FileName)
    End Sub
    Friend Sub StartWatching(FileName As String)
        Try
            ' A second start while already watching keeps the first file and ignores the new name.
            If m_IsWatching Then Return
            m_FileName = FileName
            watcher = New FileSystemWatcher

            With watcher
                .Path = Path.GetDirectoryName(FileName)
                .NotifyFilter = _
                    NotifyFilters.FileName Or
                    NotifyFilters.DirectoryName Or
                    NotifyFilters.LastWrite Or
                    NotifyFilters.LastAccess
                .Filter = Path.GetFileName(FileName)
                AddHandler .Changed, AddressOf fsw_Changed
                AddHandler .Deleted, AddressOf fsw_Deleted
                .EnableRaisingEvents = True
            End With

            m_IsWatching = True

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub
    Friend Sub StopWatching()
        Try
            If Not m_IsWatching Then Return

            With watcher
                RemoveHandler .Changed, AddressOf fsw_Changed
                RemoveHandler .Deleted, AddressOf fsw_Deleted
                .EnableRaisingEvents = False
                .Dispose()
            End With

            m_IsWatching = False

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
