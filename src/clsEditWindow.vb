' Detects whether an edit window for a given profile is open in a running "dvdpro" process, by
' building the window-title ending expected for that profile and matching it against the titles of
' the process's top-level windows. IsOpen is the entry point: BuildText formats the ending (using
' SplitDiscID or SplitUPC), and CheckOpenWindows walks the handles from
' EnumerateProcessWindowHandles, reading each title through the user32 imports. Each step catches
' its own exceptions, reports them through clsError.ShowError and falls back to False or an empty
' string instead of throwing. The shared StringBuilder sb is reused for every title read.
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Text

Public Class clsEditWindow
#Region "Declarations"
    <DllImport("user32.dll")> _
    Public Shared Function FindWindow(className As String, windowTitle As String) As IntPtr
    End Function
    ''' <summary>
    ''' EnumThreadWindows calls the delegate once per top-level window owned by the thread and keeps
    ''' going while the callback returns True.
    ''' </summary>
    <DllImport("user32.dll")>
    Private Shared Function EnumThreadWindows(ByVal dwThreadId As Integer, ByVal lpfn As EnumThreadDelegate,
                                              ByVal lParam As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' Shared title buffer; CheckOpenWindows replaces it with a new one sized for each window
    ''' title.
    ''' </summary>
    Private Shared sb As StringBuilder
    Private Delegate Function EnumThreadDelegate(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean
    ''' <summary>
    ''' GetWindowText copies at most cch - 1 characters and then a terminating null into the buffer.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function GetWindowText(ByVal hwnd As System.IntPtr, ByVal lpString As System.Text.StringBuilder,
                                          ByVal cch As Integer) As Integer
    End Function

    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function GetWindowTextLength(ByVal hwnd As System.IntPtr) As Integer
    End Function
#End Region
    ''' <summary>
    ''' A null profile returns False with no message. A match returns True only after the user has
    ''' been shown a warning naming the profile's title, so callers can simply abort.
    ''' </summary>
    Public Shared Function IsOpen(profile As ProfilerData.clsProfile) As Boolean
        Dim AnyOpen As Boolean = False

        Try
            If profile Is Nothing Then Return AnyOpen
            If CheckOpenWindows(BuildText(profile)) = True Then
                System.Windows.MessageBox.Show(String.Format("Edit window is open for {0}{1}Close it before proceding!", profile.Title, vbCrLf),
                                "OverviewCheck",
                                System.Windows.MessageBoxButton.OK,
                                System.Windows.MessageBoxImage.Exclamation)
                AnyOpen = True
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return AnyOpen

    End Function
    ''' <summary>
    ''' With no "dvdpro" process, nothing can be open. With exactly one, its windows are scanned.
    ''' With more than one, the result is treated as open after a warning, so callers stop rather
    ''' than check only one instance.
    ''' </summary>
    Private Shared Function CheckOpenWindows(EndTitle As String) As Boolean

        Dim open As Boolean = False

        Try
            Dim processes() As Process = Process.GetProcessesByName("dvdpro")
            If processes.Count = 0 Then
                open = False    'No Pro running
            ElseIf processes.Count = 1 Then
                For Each hWnd In EnumerateProcessWindowHandles(processes(0).Id)
                    Dim length As Integer = GetWindowTextLength(hWnd)

                    ' Doesn't look like we can filter these ourselves so check for a length > 0 before proceeding
                    If length > 0 Then
                        ' Capacity is length + 1 to leave room for the terminating null, and it is
                        ' passed as cch so the whole title fits. For example, a 20-character title
                        ' gets capacity 21.
                        sb = New StringBuilder(length + 1)
                        GetWindowText(hWnd, sb, sb.Capacity)
                        If sb.Length > 0 Then
                            ' Only the end of the title is compared, so whatever text the window
                            ' puts before the ID and title is ignored.
                            If sb.ToString.EndsWith(EndTitle) Then
                                open = True
                                Exit For
                            End If
                        End If
                    End If
                Next
            Else
                System.Windows.MessageBox.Show("Warning: More than one instance of Profiler running!")
                open = True
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return open

    End Function
    ''' <summary>
    ''' Builds the expected title ending from the profile's ID type. For example, ManualID with
    ''' ID_Base "M123" and Title "Alien" gives "Manual DVD #123 - Alien". An unknown ID type throws,
    ''' is reported, and yields an empty string.
    ''' </summary>
    Private Shared Function BuildText(Profile As ProfilerData.clsProfile) As String
        Dim wt As String = String.Empty

        Try
            Select Case Profile.ID_Type
                Case "ManualID"
                    wt = String.Format(
                        "Manual DVD {0} - {1}",
                    Profile.ID_Base.Replace("M", "#"),
                    Profile.Title)
                Case "DiscID"
                    wt = String.Format(
                        "Disc ID: {0} - {1}",
                        SplitDiscID(Profile.ID_Base, Profile.ID_VariantNum),
                        Profile.Title)
                Case "UPCEAN"
                    wt = String.Format(
                        "{0} - {1}",
                        SplitUPC(Profile.ID_Base),
                        Profile.Title)
                Case Else
                    Throw New System.Exception(String.Format("Unexpected profile type: {0}", Profile.ID_Type))
            End Select
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return wt

    End Function
    ''' <summary>
    ''' Skips the first character and then takes consecutive 4-character groups: 17 characters give
    ''' four groups and 9 give two, joined by hyphens. For example, "xABCDEFGH" gives "ABCD-EFGH",
    ''' and a VariantNum of "2" makes it "ABCD-EFGH #2". Any other length leaves four empty slots,
    ''' which join to "---".
    ''' </summary>
    Private Shared Function SplitDiscID(DiscID As String, VariantNum As String) As String
        Dim id As String = String.Empty

        Try
            Dim ids(3) As String
            If DiscID.Length = 17 Then
                For ctr = 0 To 3
                    ids(ctr) = DiscID.Substring((ctr * 4) + 1, 4)
                Next
            ElseIf DiscID.Length = 9 Then
                ' Shrinks the array to two slots so the join does not add trailing hyphens for
                ' unused groups.
                ReDim ids(1)
                For ctr = 0 To 1
                    ids(ctr) = DiscID.Substring((ctr * 4) + 1, 4)
                Next
            End If

            id = String.Join("-", ids)
            If VariantNum <> "0" Then
                id &= String.Format(" #{0}", VariantNum)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return id

    End Function
    ''' <summary>
    ''' A 12-character code splits 6-6, e.g. "123456789012" gives "123456-789012". A 13-character
    ''' code splits 1-6-6, e.g. "0-123456-789012". Any other length throws, is reported, and returns
    ''' an empty string.
    ''' </summary>
    Private Shared Function SplitUPC(UPC As String) As String
        Dim id As String = String.Empty

        Try
            If UPC.Length = 12 Then
                id = String.Format("{0}-{1}",
                                   UPC.Substring(0, 6),
                                   UPC.Substring(6, 6))
            ElseIf UPC.Length = 13 Then
                id = String.Format("{0}-{1}-{2}",
                                   UPC.Substring(0, 1),
                                   UPC.Substring(1, 6),
                                   UPC.Substring(7, 6))
            Else
                Throw New ApplicationException(String.Format("Unexpected UPC length {0}", UPC.Length))
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return id

    End Function
    ''' <summary>
    ''' Gathers the top-level window handles of every thread in the process. The callback always
    ''' returns True, so enumeration never stops early.
    ''' </summary>
    Private Shared Function EnumerateProcessWindowHandles(processId As Integer) As List(Of IntPtr)
        Dim [handles] = New List(Of IntPtr)()

        For Each thread As ProcessThread In Process.GetProcessById(processId).Threads
            ' The lambda is only called during this synchronous EnumThreadWindows call, so it does
            ' not need to outlive the loop.
            EnumThreadWindows(thread.Id, Function(hWnd, lParam)
                                             [handles].Add(hWnd)
                                             Return True
                                         End Function, IntPtr.Zero)
        Next

        Return [handles]
    End Function

End Class
