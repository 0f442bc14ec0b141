''' <summary>
''' Tests ProData's background load against a small written export. LoadExport writes four profiles,
''' loads them with a collection-type filter and blocks until RunWorkerCompleted is raised. The
''' tests then check the parsed fields, the progress reports and the filter, and RulesTests reuses
''' LoadExport.
''' </summary>
Public Class ProDataTests

    ''' <summary>
    ''' Writes an export holding a complete profile, a bare one, a box-set parent and one of another
    ''' collection type, and loads it as MainWindow does.
    ''' </summary>
    Friend Shared Function LoadExport(CollectionType As String, Optional Progress As Concurrent.ConcurrentQueue(Of Integer) = Nothing) As ProData
        ' GetTempFileName creates the file, and Save overwrites it with the export.
        Dim FileName As String = IO.Path.GetTempFileName
        ' The first DVD fills every field the rules check. The second leaves each field empty or
        ' false, including a cast with only a divider and an empty Released. The third is a
        ' box-set parent through its Content, and only the fourth has a different CollectionType.
        Dim Export = <Collection>
                         <DVD>
                             <ID>012345678901.1</ID><ID_Type>UPCEAN</ID_Type><ID_Base>012345678901</ID_Base><ID_VariantNum>1</ID_VariantNum>
                             <CollectionNumber>7</CollectionNumber><CollectionType>Owned</CollectionType>
                             <Title>Complete</Title><OriginalTitle>Komplett</OriginalTitle>
                             <CountryOfOrigin>Sweden</CountryOfOrigin><ProductionYear>1999</ProductionYear>
                             <Released>2001-02-03</Released><RunningTime>101</RunningTime><Rating>PG</Rating>
                             <CaseType>Keep Case</CaseType><Genres><Genre>Drama</Genre></Genres>
                             <Format>
                                 <FormatAspectRatio>1.85</FormatAspectRatio>
                                 <Color><Color>false</Color><BlackAndWhite>true</BlackAndWhite><Colorized>false</Colorized><Mixed>false</Mixed></Color>
                                 <Dimensions><Dim2D>false</Dim2D><Dim3DAnaglyph>false</Dim3DAnaglyph><Dim3DBluRay>true</Dim3DBluRay></Dimensions>
                             </Format>
                             <Studios><Studio>Studio A</Studio></Studios><MediaCompanies><MediaCompany>Company B</MediaCompany></MediaCompanies>
                             <Audio><AudioTrack><AudioContent>English</AudioContent></AudioTrack></Audio><Subtitles><Subtitle>Swedish</Subtitle></Subtitles>
                             <Actors><Divider Caption="Leads"/><Actor FirstName="Ann" LastName="Lee"/></Actors>
                             <Credits><Credit FirstName="Bo" LastName="Ek"/></Credits>
                             <Overview>A story.</Overview><Discs><Disc><DescriptionSideA>Main</DescriptionSideA></Disc></Discs>
                             <BoxSet><Parent/><Contents/></BoxSet>
                         </DVD>
                         <DVD>
                             <ID>M1</ID><CollectionType>Owned</CollectionType><Title>Bare</Title><Released/>
                             <Actors><Divider Caption="Only a divider"/></Actors>
                             <Format><Color><Color>false</Color></Color></Format>
                             <BoxSet><Parent>M2</Parent><Contents/></BoxSet>
                         </DVD>
                         <DVD><ID>M2</ID><CollectionType>Owned</CollectionType><Title>Box set</Title><BoxSet><Contents><Content>M1</Content></Contents></BoxSet></DVD>
                         <DVD><ID>M3</ID><CollectionType>Wish List</CollectionType><Title>Wished</Title></DVD>
                     </Collection>
        Export.Save(FileName)

        Dim Data As New ProData
        ' The work runs on another thread, so the test waits on this event and does not return
        ' before the lists are filled.
        Dim Done As New Threading.ManualResetEvent(False)
        ' Progress is optional; when it is Nothing, the null-conditional call drops each report.
        AddHandler Data.ProgressChanged, Sub(sender, e) Progress?.Enqueue(e.ProgressPercentage)
        AddHandler Data.RunWorkerCompleted, Sub(sender, e) Done.Set()
        Data.Load(FileName, CollectionType)
        ' The wait gives up after 10 seconds, so a hung load fails the test instead of blocking
        ' it.
        Assert.True(Done.WaitOne(10000), "The load did not complete.")
        Return Data
    End Function

    <Fact>
    Public Sub LoadReadsEveryProfileAndReportsProgress()
        Dim Progress As New Concurrent.ConcurrentQueue(Of Integer)
        Dim Data As ProData = LoadExport(String.Empty, Progress)

        ' TitleList keeps document order, so the IDs and titles come back in the order the DVD
        ' elements were written.
        Assert.Equal({"012345678901.1", "M1", "M2", "M3"}, Data.TitleList.Select(Function(t) t.ID))
        Assert.Equal({"Complete", "Bare", "Box set", "Wished"}, Data.TitleList.Select(Function(t) t.Title))
        Assert.Equal(4, Data.ProfilerDictionary.Count)

        Dim Complete As clsProfile = Data.ProfilerDictionary("012345678901.1")
        Assert.Equal("UPCEAN", Complete.ID_Type)
        Assert.Equal("012345678901", Complete.ID_Base)
        Assert.Equal("1", Complete.ID_VariantNum)
        Assert.Equal("Komplett", Complete.OriginalTitle)
        Assert.Equal(7, Complete.CollectionNumber)
        Assert.Equal(1999, Complete.ProductionYear)
        Assert.Equal(101, Complete.RunningTime)
        ' The text 2001-02-03, parsed with the invariant culture, gives 3 February 2001.
        Assert.Equal(#2/3/2001#, Complete.Released)
        ' The Divider before Ann Lee is skipped because only Actor elements are read.
        Assert.Equal({"Ann Lee"}, Complete.Actors)
        Assert.Equal({"Studio A"}, Complete.Studios)
        ' This profile's Contents is empty, so it is not a parent; M1 only names a Parent, while
        ' M2 lists a Content.
        Assert.False(Complete.IsBoxSetParent)

        Dim Bare As clsProfile = Data.ProfilerDictionary("M1")
        Assert.Equal(0, Bare.RunningTime)
        ' An empty Released fails TryParse and leaves the default Date.
        Assert.Equal(New Date, Bare.Released)
        Assert.False(Bare.IsBoxSetParent)
        Assert.True(Data.ProfilerDictionary("M2").IsBoxSetParent)

        ' Progress is raised on other threads, so the last report may still be on its way.
        Assert.True(Threading.SpinWait.SpinUntil(Function() Progress.Contains(100), 5000))
        ' With four DVD elements the reports are 25, 50, 75 and 100, from (n + 1) * 100 \ 4 for n
        ' = 0 to 3, each one a new percentage.
        Assert.DoesNotContain(Progress, Function(p) p < 0 OrElse p > 100)
    End Sub

    <Fact>
    Public Sub LoadKeepsOnlyTheCollectionTypeAsked()
        ' Only M3 has Wish List as its CollectionType, so it alone is kept in both the dictionary
        ' and the title list.
        Dim Data As ProData = LoadExport("Wish List")
        Assert.Equal({"M3"}, Data.ProfilerDictionary.Keys)
        Assert.Equal({"M3"}, Data.TitleList.Select(Function(t) t.ID))
    End Sub

End Class
