' Stand-in for the AutoIt window-automation library (AutoIt.AutoItX), which no package registry
' serves. What it drives is DVD Profiler's windows, a host program that is not rebuilt here, so no
' such window exists: every search finds none (0 or IntPtr.Zero), Sleep sleeps and Send types
' nowhere. Only the members that ProfilerMissing calls are here.

Public Class AutoItX

    Public Shared Function WinExists(Title As String, Text As String) As Integer
        Return 0
    End Function

    Public Shared Function WinGetHandle(Title As String, Text As String) As IntPtr
        Return IntPtr.Zero
    End Function

    Public Shared Function WinGetState(Handle As IntPtr) As Integer
        Return 0
    End Function

    Public Shared Function WinSetState(Handle As IntPtr, Flags As Integer) As Integer
        Return 0
    End Function

    Public Shared Function WinActivate(Handle As IntPtr) As Integer
        Return 0
    End Function

    Public Shared Sub Sleep(Milliseconds As Integer)
        Threading.Thread.Sleep(Milliseconds)
    End Sub

    Public Shared Function WinWaitActive(Title As String, Text As String, Timeout As Integer) As Integer
        Return 0
    End Function

    Public Shared Function WinWait(Title As String, Text As String, Timeout As Integer) As Integer
        Return 0
    End Function

    Public Shared Function WinActive(Title As String, Text As String) As Integer
        Return 0
    End Function

    Public Shared Sub Send(Keys As String, Mode As Integer)
    End Sub

End Class
