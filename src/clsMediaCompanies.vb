''' <summary>
''' A profile misses media companies when none were read.
''' </summary>
Public Class clsMediaCompanies
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.MediaCompanies.Count = 0
  End Function
End Class
