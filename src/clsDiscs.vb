''' <summary>
''' A profile misses its discs when the Discs list is empty.
''' </summary>
Public Class clsDiscs
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.Discs.Count = 0
  End Function
End Class
