''' <summary>
''' Counts a profile's running time as missing when RunningTime is zero.
''' </summary>
Public Class clsRunTime
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.RunningTime = 0
  End Function
End Class
