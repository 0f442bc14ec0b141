''' <summary>
''' Grid row holding a profile, its ID, collection number, title and comma-separated Missing text.
''' </summary>
Public Class clsSummary
    Public Property Profile As ProfilerData.clsProfile
    Public Property ID As String
    Public Property CollectionNumber As Integer
    Public Property Title As String
    Public Property Missing As String
End Class
