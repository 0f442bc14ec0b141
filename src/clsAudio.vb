''' <summary>
''' A profile misses audio when its Audio list holds no tracks.
''' </summary>
Public Class clsAudio
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.Audio.Count = 0
  End Function
End Class
