''' <summary>
''' Bare data record pairing a profile with its ID, titles, collection number and Produced value.
''' </summary>
Public Class clsData
    Public Property Profile As ProfilerData.clsProfile
    Public Property ID As String
    Public Property SearchTitle As String
    Public Property CollectionNumber As Integer
    Public Property Title As String
    Public Property Produced As Integer

End Class
