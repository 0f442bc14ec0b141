''' <summary>
''' A profile misses its country of origin when CountryOfOrigin is empty.
''' </summary>
Public Class clsCoO
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.CountryOfOrigin = String.Empty
  End Function
End Class
