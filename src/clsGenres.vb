''' <summary>
''' A profile misses its genres when no Genre element was read.
''' </summary>
Public Class clsGenres
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.Genres.Count = 0
  End Function
End Class
