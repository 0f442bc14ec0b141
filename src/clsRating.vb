''' <summary>
''' Reports a profile's rating as missing when Rating is empty.
''' </summary>
Public Class clsRating
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.Rating = String.Empty
  End Function
End Class
