''' <summary>
''' Reads an exported collection in the background. Progress is reported in percent, and when the
''' work completes ProfilerDictionary and TitleList hold the profiles read.
''' </summary>
Public Class ProData
    Inherits BackgroundWorker

    Public Structure TitleID
        Public Title As String
        Public ID As String
    End Structure

    Public ProfilerDictionary As New Dictionary(Of String, clsProfile)
    Public TitleList As TitleID() = {}
    Private m_CollectionType As String

    ''' <summary>
    ''' Starts the load. Only profiles whose CollectionType equals CollectionType are kept; an empty
    ''' string keeps all.
    ''' </summary>
    Public Sub Load(FileName As String, CollectionType As String)
        m_CollectionType = CollectionType
        WorkerReportsProgress = True
        RunWorkerAsync(FileName)
    End Sub

    Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
        Dim Doc As New XmlDocument
        Doc.Load(CStr(e.Argument))
        Dim Nodes As XmlNodeList = Doc.SelectNodes("/Collection/DVD")
        Dim Titles As New List(Of TitleID)
        Dim Percent As Integer = -1

        For n As Integer = 0 To Nodes.Count - 1
            If m_CollectionType = String.Empty OrElse Nodes(n).SelectSingleNode("CollectionType")?.InnerText = m_CollectionType Then
                Dim Profile As New clsProfile(Nodes(n))
                ProfilerDictionary(Profile.ID) = Profile
                Titles.Add(New TitleID With {.Title = Profile.Title, .ID = Profile.ID})
            End If
            ' Reported only when the percentage changes, so a large file does not flood the caller.
            If (n + 1) * 100 \ Nodes.Count <> Percent Then
                Percent = (n + 1) * 100 \ Nodes.Count
                ReportProgress(Percent)
            End If
        Next

        TitleList = Titles.ToArray
    End Sub

End Class
