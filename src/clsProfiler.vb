Imports System.ComponentModel
Imports ProfilerData.Enums
Imports ProfilerData

Public Class clsProfiler
  ''' <summary>
  ''' Typed into the run-command dialog, so the dialog is found by this exact title.
  ''' </summary>
  Private Const CommandWindowTitle As String = "Run Command File..."
  ''' <summary>
  ''' Alt+F opens the File menu, then six Down presses and Enter pick its seventh entry. If that
  ''' menu's order changes, the wrong command runs.
  ''' </summary>
  Private Const ExportCommands As String = "!f{down 6}{enter}"
  Private Shared WithEvents m_bgw As BackgroundWorker
  Private Shared Edit As Boolean = False
  ''' <summary>
  ''' Keystrokes sent after Ctrl+E once the edit window is active; empty sends none.
  ''' </summary>
  Private Shared EditKeys As String = String.Empty
  ''' <summary>
  ''' The profile last opened for editing, so that its edit window can be looked for.
  ''' </summary>
  Public Shared LastOpenedProfile As clsProfile

  Public Shared Function BringWindowToFront() As Boolean
    Dim res As Boolean = False
    Try
      Dim hwnd As IntPtr = AutoIt.AutoItX.WinGetHandle("[Class:TfrmMain]", "")
      ' A zero handle means no window of class TfrmMain exists.
      If hwnd = IntPtr.Zero Then
        Windows.MessageBox.Show("DVD Profiler is not running")
        Exit Try
      End If
      ' Bit 2 of the AutoIt window state means visible. State 5 shows a hidden window before it is
      ' activated.
      If (AutoIt.AutoItX.WinGetState(hwnd) And 2) = 0 Then
        AutoIt.AutoItX.WinSetState(hwnd, 5)
        AutoIt.AutoItX.Sleep(500)
      End If
      AutoIt.AutoItX.WinActivate(hwnd)
      AutoIt.AutoItX.Sleep(500)
      res = True
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
    Return res
  End Function

  Public Shared Function IsProfilerRunning() As Boolean
    Dim res As Boolean
    Try
      Dim hwnd As IntPtr = AutoIt.AutoItX.WinGetHandle("[Class:TfrmMain]", "")
      res = (hwnd <> IntPtr.Zero)
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
    Return res
  End Function

  Public Shared Sub RunCommandFile(CommandFile As String)
    Try
      If Not IO.File.Exists(CommandFile) Then
        Windows.MessageBox.Show($"Command file not found:{vbNewLine}{CommandFile}", "ProfilerQuery", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
        Exit Try
      End If

      If Not BringWindowToFront() Then
        Exit Try
      End If
      If AutoIt.AutoItX.WinWaitActive("[Class:TfrmMain]", "", 0) = 0 Then
        Exit Try
      End If
      'Send the accelerator to open export commands
      AutoIt.AutoItX.Sleep(10)
      ' Send flag 0 makes AutoIt read ! ^ + # and braces as special keys.
      AutoIt.AutoItX.Send(ExportCommands, 0)
      'Now wait for the command window to open
      AutoIt.AutoItX.Sleep(10)
      If AutoIt.AutoItX.WinWait(CommandWindowTitle, "", 100) = 0 Then
        clsError.ShowError("Could not find command window!")
        Exit Try
      End If
      'And send a complete command in the form of a path to
      'a commandfile
      AutoIt.AutoItX.Sleep(10)
      ' Flag 1 types the path literally, so + ^ ! # and braces in it are not read as special keys.
      AutoIt.AutoItX.Send(CommandFile, 1)
      AutoIt.AutoItX.Send(vbNewLine, 0)
      ' The progress window must appear within 5 seconds or the run is reported as failed.
      If AutoIt.AutoItX.WinWait("[Class:TfrmGeneralProgress]", "", 5) = 0 Then
        clsError.ShowError("Could not find export window!")
        Exit Try
      End If
      ' Blocks the caller, polling every half second, until the progress window is no longer
      ' active.
      Do While AutoIt.AutoItX.WinActive("[Class:TfrmGeneralProgress]", "") = 1
        AutoIt.AutoItX.Sleep(500)
      Loop
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Public Shared Sub RunCommandFile(Data As List(Of String))
    Try
      'Store the data in a temporary file
      Dim Tmp As String = $"{IO.Path.GetTempPath}CommandFile.txt"
      ' Each list item becomes one line of the command file.
      IO.File.WriteAllLines(Tmp, Data.ToArray)
      RunCommandFile(Tmp)
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Public Shared Sub RunCustom(KeyStrokes As String)
    Try
      If Not BringWindowToFront() Then
        Exit Try
      End If
      If AutoIt.AutoItX.WinWaitActive("[Class:TfrmMain]", "", 0) = 0 Then
        Exit Try
      End If
      AutoIt.AutoItX.Send(KeyStrokes, 0)
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Friend Shared Sub SelectProfile(ID As String)
    Try
      If clsSettings.UseHttpJolie Then
        clsJolie.SelectProfile(ID)
        Exit Try
      End If
      'Must use backgroundworker since the first thing
      'SelectProfile does is bring the main window into
      'focus
      m_bgw = New BackgroundWorker()
      ' DoWork and its sleeps run off the calling thread. The keystrokes are sent later, in
      ' RunWorkerCompleted.
      m_bgw.RunWorkerAsync(ID)
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Shared Sub m_bgw_DoWork(sender As Object, e As DoWorkEventArgs) Handles m_bgw.DoWork
    Try
      BringWindowToFront()
      Threading.Thread.Sleep(500)
      e.Result = e.Argument
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Shared Sub m_bgw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles m_bgw.RunWorkerCompleted
    Try
      Dim ID As String = CStr(e.Result)
      ' Cleared so the next SelectProfile starts a fresh worker.
      m_bgw = Nothing
      'Then focus the profile list
      AutoIt.AutoItX.Send("!{F10}", 0)
      AutoIt.AutoItX.Sleep(300)
      'Select the specific profile
      AutoIt.AutoItX.Send(ID & vbNewLine, 0)
      If Edit Then
        'Allow time for the profile to be selected
        'otherwise the Ctrl+E may go to the command line
        AutoIt.AutoItX.Sleep(300)
        AutoIt.AutoItX.Send("^e", 0)
        Edit = False
        If EditKeys <> String.Empty Then
          AutoIt.AutoItX.WinWaitActive("[CLASS:TfrmDVDEdit]", "", 5)
          AutoIt.AutoItX.Send(EditKeys, 0)
          EditKeys = String.Empty
        End If
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Public Shared Sub EditProfile(ID As String)
    SelectProfile(ID)
    ' Set after SelectProfile returns. When called from the UI thread, the completion handler runs
    ' later on that thread and already sees True.
    Edit = True
  End Sub

  Friend Shared Sub SelectProfile(Profile As clsProfile)
    SelectProfile(Profile.ID)
  End Sub

  ''' <summary>
  ''' Selects the profile and, when clsSettings.EditProfile is set, opens it for editing and sends
  ''' Command's keystrokes after Ctrl+E.
  ''' </summary>
  Friend Shared Sub SelectProfile(Profile As clsProfile, Command As String)
    If Not clsSettings.EditProfile Then
      SelectProfile(Profile.ID)
      Exit Sub
    End If
    LastOpenedProfile = Profile
    If clsSettings.UseHttpJolie Then
      clsJolie.EditProfile(Profile.ID)
    Else
      EditKeys = If(Command, String.Empty)
      EditProfile(Profile.ID)
    End If
  End Sub

End Class
