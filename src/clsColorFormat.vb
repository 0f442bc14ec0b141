Public Class clsColorFormat
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    ' Missing when none of the colour flags is set.
    Return Not (Profile.Color OrElse Profile.BlackAndWhite OrElse Profile.Colorized OrElse Profile.Mixed)
  End Function
End Class
