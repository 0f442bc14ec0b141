' Stand-in for HTTPJolie, DVD Profiler's HTTP plug-in (DVD Profiler is a host program and is not
' rebuilt here). A small HTTP server on 127.0.0.1 that takes the ?cmd=... commands ProfilerMissing
' sends: ping answers, select remembers the profile, edit reports an edit of the selected profile;
' any other command gets an error status. Each command is printed.
' Start: HttpJolie.exe [port], under mono on Linux; the port defaults to 41415.

Public Module Program

    Public Sub Main(args As String())
        Dim Port As Integer = If(args.Length > 0, CInt(args(0)), 41415)
        Dim Listener As New Net.HttpListener
        Listener.Prefixes.Add($"http://127.0.0.1:{Port}/")
        Listener.Start()
        Console.WriteLine($"HTTPJolie stand-in listening on 127.0.0.1:{Port}")
        Dim Selected As String = Nothing

        Do
            Dim Context As Net.HttpListenerContext = Listener.GetContext
            Dim Query As Specialized.NameValueCollection = Context.Request.QueryString
            Dim Answer As String = Nothing
            Select Case Query("cmd")
                Case "ping"
                    Answer = "pong"
                Case "select"
                    Selected = Query("id")
                    Answer = $"Selected {Selected}"
                Case "edit"
                    If Selected IsNot Nothing Then Answer = $"Editing {Selected}"
            End Select
            If Answer Is Nothing Then
                Context.Response.StatusCode = 400
                Answer = $"Cannot do {Query("cmd")}"
            End If
            Console.WriteLine($"{Context.Request.Url.Query}: {Answer}")

            Dim Bytes As Byte() = Text.Encoding.UTF8.GetBytes(Answer)
            Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
            Context.Response.Close()
        Loop
    End Sub

End Module
