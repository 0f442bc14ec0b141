''' <summary>
''' A collection number of 0, also given for unparseable text, counts as missing.
''' </summary>
Public Class clsCollNum
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.CollectionNumber = 0
  End Function
End Class
