''' <summary>
''' A profile misses subtitles when the Subtitles list is empty.
''' </summary>
Public Class clsSubtitles
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.Subtitles.Count = 0
  End Function
End Class
