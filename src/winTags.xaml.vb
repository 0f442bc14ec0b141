' Shows a draggable window with one checkbox per entry in Tags, and keeps the window's position in
' the current user's registry between sessions. Tags must be assigned before the window loads,
' because the checkboxes are built from it in the Loaded handler.
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32

Public Class winTags
    Public Tags() As String

    Private Sub winTags_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        GetWindowPos()
        For Each s In Tags
            Dim newCB As New CheckBox
            ' Surrounding spaces are removed, so " red" shows as "red".
            newCB.Content = s.Trim
            spTags.Children.Add(newCB)
        Next
    End Sub

    Private Sub GetWindowPos()
        Dim winProfilerMissing As RegistryKey
        winProfilerMissing = Registry.CurrentUser.OpenSubKey(clsSettings.cRegKey)
        ' If the settings key or its winTag subkey is absent, such as on first run, the window
        ' keeps its default position.
        If winProfilerMissing Is Nothing Then Exit Sub

        Dim winTag As RegistryKey
        winTag = winProfilerMissing.OpenSubKey("winTag")
        winProfilerMissing.Close()
        If winTag Is Nothing Then Exit Sub

        With Me
            .Top = CDbl(winTag.GetValue("Top"))
            .Left = CDbl(winTag.GetValue("Left"))
        End With
        winTag.Close()
    End Sub

    Private Sub SaveWindowPos()
        Dim winProfilerMissing As RegistryKey
        winProfilerMissing = Registry.CurrentUser.CreateSubKey(clsSettings.cRegKey)
        Dim winTag As RegistryKey
        winTag = winProfilerMissing.CreateSubKey("winTag")
        winProfilerMissing.Close()

        winTag.SetValue("Top", Me.Top, RegistryValueKind.DWord)
        winTag.SetValue("Left", Me.Left, RegistryValueKind.DWord)
        winTag.Close()
    End Sub

    Private Sub winTags_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Saving runs on every close, so the next load restores this position.
        SaveWindowPos()
    End Sub

    Private Sub winTags_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Me.MouseDown
        ' DragMove needs the left button held down, so other buttons are ignored.
        If e.ChangedButton = Input.MouseButton.Left Then Me.DragMove()
    End Sub

End Class
