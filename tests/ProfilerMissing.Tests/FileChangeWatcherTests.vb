''' <summary>
''' Checks that deleting a watched file raises Deleted exactly once, with the file's name.
''' </summary>
Public Class FileChangeWatcherTests

    <Fact>
    Public Sub DeletingTheWatchedFileIsRaisedOnce()
        Dim FileName As String = IO.Path.GetTempFileName()
        Dim Deleted As New List(Of String)
        Dim Watcher As New clsFileChangeWatcher(FileName)
        AddHandler Watcher.Deleted, Sub(Name) Deleted.Add(Name)

        IO.File.Delete(FileName)
        ' The wait lasts until a second event arrives or 2 seconds pass, so a duplicate event
        ' would be caught.
        Threading.SpinWait.SpinUntil(Function() Deleted.Count > 1, 2000)
        Watcher.StopWatching()

        Assert.Equal({FileName}, Deleted)
    End Sub

End Class
