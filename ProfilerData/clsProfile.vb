''' <summary>
''' One profile (a DVD element) of an exported collection.
''' </summary>
Public Class clsProfile
    ''' <summary>
    ''' ProData stores each profile in ProfilerDictionary under this ID, so when two DVD elements
    ''' share an ID only the last one read stays in the dictionary.
    ''' </summary>
    Public Property ID As String
    Public Property ID_Type As String
    Public Property ID_Base As String
    Public Property ID_VariantNum As String
    Public Property Title As String
    Public Property OriginalTitle As String
    ''' <summary>
    ''' CollectionNumber, ProductionYear and RunningTime come from Number, so 0 stands for a
    ''' missing, empty or unparseable value, and the collection number and production year rules
    ''' test for that 0.
    ''' </summary>
    Public Property CollectionNumber As Integer
    Public Property ProductionYear As Integer
    Public Property RunningTime As Integer
    ''' <summary>
    ''' Left unset when the export has no date.
    ''' </summary>
    Public Property Released As Date
    Public Property Rating As String
    Public Property CaseType As String
    Public Property CountryOfOrigin As String
    Public Property Overview As String
    Public Property FormatAspectRatio As String
    ''' <summary>
    ''' The colour and dimension flags come from Flag: they are true only for the text "true" in any
    ''' letter case, and a missing element or "false" gives False.
    ''' </summary>
    Public Property Color As Boolean
    Public Property BlackAndWhite As Boolean
    Public Property Colorized As Boolean
    Public Property Mixed As Boolean
    Public Property Dim2D As Boolean
    Public Property Dim3DAnaglyph As Boolean
    Public Property Dim3DBluRay As Boolean
    ''' <summary>
    ''' Every list is built by Texts, so none is Nothing: an absent element gives an empty list,
    ''' which the IsMissing rules count as missing.
    ''' </summary>
    Public Property Studios As List(Of String)
    Public Property Audio As List(Of String)
    Public Property Subtitles As List(Of String)
    Public Property Genres As List(Of String)
    Public Property MediaCompanies As List(Of String)
    ''' <summary>
    ''' The cast: Actor elements only, without the dividers.
    ''' </summary>
    Public Property Actors As List(Of String)
    ''' <summary>
    ''' The crew: Credit elements only, without the dividers.
    ''' </summary>
    Public Property Credits As List(Of String)
    Public Property Discs As List(Of String)
    Public Property IsBoxSetParent As Boolean

    ''' <summary>
    ''' Each field is read by an XPath relative to the DVD node, and every helper falls back to a
    ''' default, so a profile with missing elements still constructs.
    ''' </summary>
    Friend Sub New(Node As XmlNode)
        ID = Text(Node, "ID")
        ID_Type = Text(Node, "ID_Type")
        ID_Base = Text(Node, "ID_Base")
        ID_VariantNum = Text(Node, "ID_VariantNum")
        Title = Text(Node, "Title")
        OriginalTitle = Text(Node, "OriginalTitle")
        CollectionNumber = Number(Node, "CollectionNumber")
        ProductionYear = Number(Node, "ProductionYear")
        RunningTime = Number(Node, "RunningTime")
        ' The text is parsed with the invariant culture, so "2001-02-03" gives 3 February 2001; an
        ' empty or unparseable value makes TryParse fail, Released keeps the default Date, and no
        ' error is raised.
        Date.TryParse(Text(Node, "Released"), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Released)
        Rating = Text(Node, "Rating")
        CaseType = Text(Node, "CaseType")
        CountryOfOrigin = Text(Node, "CountryOfOrigin")
        Overview = Text(Node, "Overview")
        ' A nested path takes the first match of the whole chain, so "Format/Color/Color" is the
        ' Color flag inside the Color group, not the group itself.
        FormatAspectRatio = Text(Node, "Format/FormatAspectRatio")
        Color = Flag(Node, "Format/Color/Color")
        BlackAndWhite = Flag(Node, "Format/Color/BlackAndWhite")
        Colorized = Flag(Node, "Format/Color/Colorized")
        Mixed = Flag(Node, "Format/Color/Mixed")
        Dim2D = Flag(Node, "Format/Dimensions/Dim2D")
        Dim3DAnaglyph = Flag(Node, "Format/Dimensions/Dim3DAnaglyph")
        Dim3DBluRay = Flag(Node, "Format/Dimensions/Dim3DBluRay")
        Studios = Texts(Node, "Studios/Studio")
        Audio = Texts(Node, "Audio/AudioTrack")
        Subtitles = Texts(Node, "Subtitles/Subtitle")
        Genres = Texts(Node, "Genres/Genre")
        MediaCompanies = Texts(Node, "MediaCompanies/MediaCompany")
        Actors = Texts(Node, "Actors/Actor")
        Credits = Texts(Node, "Credits/Credit")
        Discs = Texts(Node, "Discs/Disc")
        ' A box-set parent needs at least one Content under BoxSet/Contents, so a profile that
        ' names a Parent but has an empty Contents is not one.
        IsBoxSetParent = Node.SelectSingleNode("BoxSet/Contents/Content") IsNot Nothing
    End Sub

    Private Shared Function Text(Node As XmlNode, Path As String) As String
        Dim Found As XmlNode = Node.SelectSingleNode(Path)
        ' Trimming makes whitespace-only text count as empty, the value the text rules test for.
        Return If(Found Is Nothing, String.Empty, Found.InnerText.Trim)
    End Function

    ''' <summary>
    ''' 0 when the element is missing, empty or not a whole number.
    ''' </summary>
    Private Shared Function Number(Node As XmlNode, Path As String) As Integer
        Dim MyReturn As Integer
        ' TryParse sets MyReturn to 0 on failure, so "abc" or "1.5" gives 0, and the result is
        ' returned either way.
        Integer.TryParse(Text(Node, Path), MyReturn)
        Return MyReturn
    End Function

    Private Shared Function Flag(Node As XmlNode, Path As String) As Boolean
        ' The comparison is ordinal and ignores case, so "True" and "TRUE" count, while "1" or
        ' "yes" do not.
        Return String.Equals(Text(Node, Path), "true", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Cast and crew keep their names in attributes, the other lists in the element's text.
    ''' </summary>
    Private Shared Function Texts(Node As XmlNode, Path As String) As List(Of String)
        Dim MyReturn As New List(Of String)
        ' Only elements at the exact path match, in document order, so Divider siblings under
        ' Actors or Credits are never taken.
        For Each Found As XmlNode In Node.SelectNodes(Path)
            ' An element with a LastName attribute is a person: FirstName="Ann" LastName="Lee"
            ' gives "Ann Lee", and without a first name the Trim leaves just the last name.
            Dim LastName As XmlAttribute = Found.Attributes("LastName")
            If LastName Is Nothing Then
                ' Other elements give their trimmed inner text, which joins the text of any child
                ' elements, so an AudioTrack holding only AudioContent "English" gives "English".
                MyReturn.Add(Found.InnerText.Trim)
            Else
                MyReturn.Add($"{Found.Attributes("FirstName")?.Value} {LastName.Value}".Trim)
            End If
        Next
        Return MyReturn
    End Function

End Class
