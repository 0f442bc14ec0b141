''' <summary>
''' A profile misses its cast when no Actor element was read.
''' </summary>
Public Class clsCast
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.Actors.Count = 0
  End Function
End Class
