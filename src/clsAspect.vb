''' <summary>
''' A profile misses its aspect ratio when FormatAspectRatio is empty.
''' </summary>
Public Class clsAspect
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.FormatAspectRatio = String.Empty
  End Function
End Class
