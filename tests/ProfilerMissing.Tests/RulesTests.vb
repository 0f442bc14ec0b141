Public Class RulesTests

    ''' <summary>
    ''' The 19 rules in the order ExamineProfile applies them.
    ''' </summary>
    Private Shared ReadOnly Rules As Func(Of clsProfile, Boolean)() = {
        AddressOf clsAspect.IsMissing, AddressOf clsAudio.IsMissing, AddressOf clsCaseType.IsMissing,
        AddressOf clsCast.IsMissing, AddressOf clsCollNum.IsMissing, AddressOf clsColorFormat.IsMissing,
        AddressOf clsCoO.IsMissing, AddressOf clsCrew.IsMissing, AddressOf clsDiscs.IsMissing,
        AddressOf clsGenres.IsMissing, AddressOf clsMediaCompanies.IsMissing, AddressOf clsOverview.IsMissing,
        AddressOf clsProdYear.IsMissing, AddressOf clsRating.IsMissing, AddressOf clsRelease.IsMissing,
        AddressOf clsRunTime.IsMissing, AddressOf clsStudios.IsMissing, AddressOf clsSubtitles.IsMissing,
        AddressOf clsVideoDimensions.IsMissing}

    <Fact>
    Public Sub CompleteProfileMissesNothingAndBareOneMissesAll()
        Dim Data As ProData = ProDataTests.LoadExport(String.Empty)

        Assert.Equal(Enumerable.Repeat(False, 19), Rules.Select(Function(Rule) Rule(Data.ProfilerDictionary("012345678901.1"))))
        ' The bare profile has a cast divider and a colour flag set to false: neither counts.
        Assert.Equal(Enumerable.Repeat(True, 19), Rules.Select(Function(Rule) Rule(Data.ProfilerDictionary("M1"))))
    End Sub

End Class
