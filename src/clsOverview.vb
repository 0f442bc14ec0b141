''' <summary>
''' A profile misses its overview when the trimmed Overview text is empty.
''' </summary>
Public Class clsOverview
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.Overview = String.Empty
  End Function
End Class
