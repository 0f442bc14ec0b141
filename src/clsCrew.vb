''' <summary>
''' A profile misses its crew when no Credit element was read.
''' </summary>
Public Class clsCrew
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.Credits.Count = 0
  End Function
End Class
