''' <summary>
''' Dialog for the HTTPJolie connection settings: it fills its controls from clsSettings when it
''' loads and writes them back only when OK is pressed with a whole-number port.
''' </summary>
Public Class winJolieSettings

  Private Sub winJolieSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    chkUseHttpJolie.IsChecked = clsSettings.UseHttpJolie
    chkUseLocalIP.IsChecked = clsSettings.UseLocalIP
    txtIpAddress.Text = clsSettings.IpAddress
    txtPortNum.Text = clsSettings.PortNum.ToString
  End Sub

  ''' <summary>
  ''' The address is edited only when the local one is not used.
  ''' </summary>
  Private Sub chkUseLocalIP_Changed(sender As Object, e As RoutedEventArgs) Handles chkUseLocalIP.Checked, chkUseLocalIP.Unchecked
    txtIpAddress.IsEnabled = Not chkUseLocalIP.IsChecked
  End Sub

  Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
    Dim Port As Integer
    ' A non-numeric port stops OK before any setting is written, so the dialog stays open and the
    ' old settings stay as they were.
    If Not Integer.TryParse(txtPortNum.Text, Port) Then
      clsError.ShowError($"The port must be a number: {txtPortNum.Text}")
      Exit Sub
    End If
    clsSettings.UseHttpJolie = chkUseHttpJolie.IsChecked.Value
    clsSettings.UseLocalIP = chkUseLocalIP.IsChecked.Value
    clsSettings.IpAddress = txtIpAddress.Text
    clsSettings.PortNum = Port
    DialogResult = True
  End Sub

End Class
