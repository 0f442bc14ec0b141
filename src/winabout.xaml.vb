Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Windows.Navigation
Imports System.Windows

Public Class winAbout
  Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' Handled is set only after the process starts, so a failed start shows the error and leaves the
  ''' event unhandled.
  ''' </summary>
  Private Sub hlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs) Handles hlink.RequestNavigate
    Try
      Dim psi As ProcessStartInfo = New ProcessStartInfo(e.Uri.AbsoluteUri)
      Process.Start(psi)
      e.Handled = True
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    Try
      ' The date shown is the executable's last write time.
      Dim dt As DateTime = (New FileInfo(Assembly.GetExecutingAssembly.Location)).LastWriteTime

      txtProgram.Text = My.Application.Info.ProductName
      Dim NewVersion As String
      Dim v As Version = My.Application.Info.Version
      txtVersion.Text = $"Version {v.Major}.{v.Minor}.{v.Build} {dt.ToShortDateString}"
      v = Nothing
      txtCopyright.Text = My.Application.Info.Copyright
      ' Runs the online check synchronously, so loading waits for it; an empty result, which also
      ' covers no network or an unreadable file, shows the current-version panel.
      NewVersion = clsUpdate.CheckUpdate
      If NewVersion = String.Empty Then
        brdCurrent.Visibility = Windows.Visibility.Visible
      Else
        brdNewVersion.Visibility = Windows.Visibility.Visible
        txtNewVer.Text = $"Version {NewVersion} is available."
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

End Class
