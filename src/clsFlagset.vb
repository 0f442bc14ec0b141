''' <summary>
''' A flagset is a text file with one profile ID a line.
''' </summary>
Public Class clsFlagset
  Private Const FileFilter As String = "Flagsets (*.txt)|*.txt|All files (*.*)|*.*"

  ''' <summary>
  ''' Writes the ID of every row the grid lists.
  ''' </summary>
  Public Shared Sub SaveFlagset(Grid As DataGrid)
    Try
      Dim dlg As New SaveFileDialog With {.InitialDirectory = clsSettings.ExportFolder, .Filter = FileFilter, .Title = "Save flagset"}
      If dlg.ShowDialog Then
        IO.File.WriteAllLines(dlg.FileName, From Row As DataRowView In Grid.Items Select CStr(Row("ID")))
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Returns the IDs of a saved flagset; an empty array when the dialog is cancelled.
  ''' </summary>
  Public Shared Function LoadFlagset() As String()
    Dim MyReturn As String() = {}
    Try
      Dim dlg As New OpenFileDialog With {.InitialDirectory = clsSettings.ExportFolder, .Filter = FileFilter, .Title = "Select flagset"}
      If dlg.ShowDialog Then
        MyReturn = IO.File.ReadAllLines(dlg.FileName)
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
    Return MyReturn
  End Function
End Class
