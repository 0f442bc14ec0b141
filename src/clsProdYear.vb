''' <summary>
''' A production year of 0, also given for unparseable text, counts as missing.
''' </summary>
Public Class clsProdYear
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.ProductionYear = 0
  End Function
End Class
