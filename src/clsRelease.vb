''' <summary>
''' Counts a profile's release as missing when Released falls in year 1.
''' </summary>
Public Class clsRelease
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.Released.Year = 1
  End Function
End Class
