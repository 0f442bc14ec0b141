<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' clsJolie and clsSettings share the settings, so these tests don't run in parallel.
''' </summary>
Public Class JolieTests

    ''' <summary>
    ''' Binding port 0 lets the system pick a free loopback port, which is released at once; nothing
    ''' holds it after the function returns.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port As Integer = CType(Listener.LocalEndpoint, Net.IPEndPoint).Port
        Listener.Stop()
        Return Port
    End Function

    <Fact>
    Public Sub SelectThenEditReachTheStandInWithTheID()
        Dim Output As New IO.StringWriter
        ' The server prints each command it gets to the console, so capturing console output shows
        ' what reached it.
        Console.SetOut(Output)
        Dim Port As Integer = FreePort()
        ' Main loops forever, so it runs on a background thread that does not keep the test
        ' process alive.
        Dim Server As New Threading.Thread(Sub() HttpJolie.Program.Main({Port.ToString})) With {.IsBackground = True}
        Server.Start()
        clsSettings.IpAddress = "127.0.0.1"
        clsSettings.PortNum = Port

        ' The server may not be listening yet, and GetResult returns Nothing until it answers, so
        ' the test pings for up to 5 seconds.
        Assert.True(Threading.SpinWait.SpinUntil(Function() clsJolie.GetResult("?cmd=ping") IsNot Nothing, 5000))
        clsJolie.EditProfile("M 1")

        Dim Lines As String() = Output.ToString.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        ' The ID is sent escaped as M%201 and comes back decoded, and edit acts on the ID that
        ' select stored; only the last two lines are compared because earlier lines hold the
        ' startup message and pings.
        Assert.Equal({"?cmd=select&id=M%201: Selected M 1", "?cmd=edit: Editing M 1"}, Lines.Skip(Lines.Length - 2))
    End Sub

    <Fact>
    Public Sub GetResultWithNothingListeningReturnsNothing()
        clsSettings.IpAddress = "127.0.0.1"
        ' Nothing listens on a port that was just freed, so the request fails and GetResult
        ' returns Nothing instead of throwing.
        clsSettings.PortNum = FreePort()
        Assert.Null(clsJolie.GetResult("?cmd=ping"))
    End Sub

    <Fact>
    Public Sub SaveThenLoadBringsBackTheSettings()
        clsSettings.Load()
        clsSettings.UseLocalIP = False
        clsSettings.IpAddress = "127.0.0.1"
        clsSettings.PortNum = 41999
        clsSettings.UseHttpJolie = False
        clsSettings.UseSummary = False
        clsSettings.wsLeft = 120
        clsSettings.CopyTitle = clsSettings.eCopyTitle.OriginalTitle
        clsSettings.SetShortCut(clsSettings.eExclusions.Crew, "{TAB 3}")
        clsSettings.Save()

        clsSettings.UseLocalIP = True
        clsSettings.IpAddress = "changed"
        clsSettings.PortNum = 1
        clsSettings.UseHttpJolie = True
        clsSettings.UseSummary = True
        clsSettings.wsLeft = -1
        clsSettings.CopyTitle = clsSettings.eCopyTitle.None
        clsSettings.SetShortCut(clsSettings.eExclusions.Crew, String.Empty)
        clsSettings.Load()

        Assert.False(clsSettings.UseLocalIP)
        Assert.Equal("127.0.0.1", clsSettings.IpAddress)
        Assert.Equal(41999, clsSettings.PortNum)
        Assert.False(clsSettings.UseHttpJolie)
        Assert.False(clsSettings.UseSummary)
        Assert.Equal(120, clsSettings.wsLeft)
        Assert.Equal(clsSettings.eCopyTitle.OriginalTitle, clsSettings.CopyTitle)
        Assert.Equal("{TAB 3}", clsSettings.GetShortCut(clsSettings.eExclusions.Crew))
        ' The registry value is read directly to check that the setting is stored under cRegKey as
        ' the text False.
        Assert.Equal("False", Microsoft.Win32.Registry.CurrentUser.OpenSubKey(clsSettings.cRegKey).GetValue("UseHttpJolie"))
    End Sub

End Class
