''' <summary>
''' Shows an error box titled with the product name; an exception shows its Message.
''' </summary>
Public Class clsError
  Public Shared Sub ShowError(ex As Exception)
    ShowError(ex.Message)
  End Sub

  Public Shared Sub ShowError(Message As String)
    MessageBox.Show(Message, My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Error)
  End Sub
End Class
