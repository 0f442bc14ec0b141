''' <summary>
''' Talks to DVD Profiler through its HTTPJolie plug-in at clsSettings.IpAddress and PortNum.
''' </summary>
Public Class clsJolie
  ''' <summary>
  ''' Returns the answer's text, or Nothing when HTTPJolie does not answer or answers with an error.
  ''' </summary>
  Public Shared Function GetResult(Query As String) As String
    Try
      Using Client As New WebClient
        Return Client.DownloadString($"http://{clsSettings.IpAddress}:{clsSettings.PortNum}/{Query}")
      End Using
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Sub SelectProfile(ID As String)
    GetResult($"?cmd=select&id={Uri.EscapeDataString(ID)}")
  End Sub

  ''' <summary>
  ''' Opens the selected profile for editing.
  ''' </summary>
  Public Shared Sub EditProfile()
    GetResult("?cmd=edit")
  End Sub

  Public Shared Sub EditProfile(ID As String)
    SelectProfile(ID)
    EditProfile()
  End Sub
End Class
