Public Class clsVideoDimensions
  Public Shared Function IsMissing(Profile As ProfilerData.clsProfile) As Boolean
    ' Missing when none of the dimension flags is set.
    Return Not (Profile.Dim2D OrElse Profile.Dim3DAnaglyph OrElse Profile.Dim3DBluRay)
  End Function
End Class
