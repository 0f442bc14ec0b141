''' <summary>
''' The WPF application class, with no code of its own.
''' </summary>
Class Application

End Class
