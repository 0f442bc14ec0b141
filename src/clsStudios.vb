''' <summary>
''' Returns True only when the given profile's Studios collection holds zero entries.
''' </summary>
Public Class clsStudios
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    ' Profile must not be Nothing, because its Studios member is read directly.
    Return Profile.Studios.Count = 0
  End Function
End Class
