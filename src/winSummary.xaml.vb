''' <summary>
''' Checklist of the categories that the edited profile misses. It stays on top of the edit window
''' and remembers where it was closed.
''' </summary>
Public Class winSummary

  Public Sub Add(Chk As CheckBox)
    spMissing.Children.Add(Chk)
  End Sub

  Private Sub winSummary_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
    clsSettings.wsLeft = Left
    clsSettings.wsTop = Top
  End Sub

End Class
