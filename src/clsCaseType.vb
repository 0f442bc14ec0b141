''' <summary>
''' A profile misses its case type when CaseType is empty.
''' </summary>
Public Class clsCaseType
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    Return Profile.CaseType = String.Empty
  End Function
End Class
