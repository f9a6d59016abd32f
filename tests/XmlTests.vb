Imports System.Collections.ObjectModel
Imports System.Xml

Public Class XmlTests
    Inherits SharedState

    ''' <summary>
    ''' Joins the attributes as "name=value" in document order, so the assertions also fix the
    ''' attribute order, and an empty value shows as "Name=".
    ''' </summary>
    Private Shared Function Attrs(Node As XmlNode) As String
        Return String.Join(" ", Node.Attributes.Cast(Of XmlAttribute).Select(Function(a) $"{a.Name}={a.Value}"))
    End Function

    <Fact>
    Public Sub CastToDocWritesMembersAndDividersInOrder()
        Dim Cast As New ObservableCollection(Of clsCast) From {
            New clsCast("Main", clsCommon.eItemType.GroupDivider) With {.IsDivider = True, .IsChecked = True},
            New clsCast("John", "", "Smith", "Johnny", "Bob", 1970, True, False, True) With {.IsChecked = True},
            New clsCast("Ann", "B", "Lee", "", "Sue", 0, False, True, False),
            New clsCast("Pilot", clsCommon.eItemType.EpisodeDivider) With {.IsDivider = True},
            New clsCast(String.Empty, clsCommon.eItemType.EndDivider) With {.IsDivider = True, .IsChecked = True}}

        ' False writes every item; the second half of the test shows that True keeps only checked
        ' items.
        Dim Doc As XmlDocument = clsXml.CastToDoc(Cast, "A Title", False)
        Assert.Equal("A Title", Doc.SelectSingleNode("CastInformation/Title").InnerText)
        Dim Nodes As XmlNodeList = Doc.SelectSingleNode("CastInformation/Actors").ChildNodes
        ' All dividers use the Divider element and differ only in the Type attribute (Group,
        ' Episode, EndDiv), while members become Actor elements in list order.
        Assert.Equal({"Divider", "Actor", "Actor", "Divider", "Divider"}, Nodes.Cast(Of XmlNode).Select(Function(n) n.Name))
        Assert.Equal("Caption=Main Type=Group IsChecked=True", Attrs(Nodes(0)))
        Assert.Equal("FirstName=John MiddleName= LastName=Smith CreditedAs=Johnny BirthYear=1970 Role=Bob Voice=True Uncredited=False Puppeteer=True IsChecked=True", Attrs(Nodes(1)))
        Assert.Equal("Caption=Pilot Type=Episode IsChecked=False", Attrs(Nodes(3)))
        ' An end divider still writes an empty Caption attribute instead of leaving it out.
        Assert.Equal("Caption= Type=EndDiv IsChecked=True", Attrs(Nodes(4)))

        ' With the filter on, the checked group divider, John and the checked end divider make 3
        ' children, one of them an Actor, and the unchecked Ann and Pilot are left out.
        Dim Checked As XmlDocument = clsXml.CastToDoc(Cast, "A Title", True)
        Assert.Equal(3, Checked.SelectSingleNode("CastInformation/Actors").ChildNodes.Count)
        Assert.Equal(1, Checked.SelectNodes("CastInformation/Actors/Actor").Count)
    End Sub

    <Fact>
    Public Sub CrewToDocWritesCreditTypesOnGroupAndEndDividers()
        Dim Crew As New ObservableCollection(Of clsCrew) From {
            New clsCrew("Main", clsCommon.eItemType.GroupDivider) With {.IsDivider = True, .CreditType = "Sound", .IsChecked = True},
            New clsCrew("John", "", "Smith", "", 1970, "Sound", "Sound Designer", "Foley") With {.IsChecked = True},
            New clsCrew("Pilot", clsCommon.eItemType.EpisodeDivider) With {.IsDivider = True, .IsChecked = True},
            New clsCrew(String.Empty, clsCommon.eItemType.EndDivider) With {.IsDivider = True, .CreditType = "Sound"}}

        Dim Doc As XmlDocument = clsXml.CrewToDoc(Crew, "A Title", False)
        Assert.Equal("A Title", Doc.SelectSingleNode("CrewInformation/Title").InnerText)
        Dim Nodes As XmlNodeList = Doc.SelectSingleNode("CrewInformation/Credits").ChildNodes
        ' Crew group and end dividers carry CreditType, but the episode divider does not.
        Assert.Equal("Caption=Main Type=Group CreditType=Sound IsChecked=True", Attrs(Nodes(0)))
        Assert.Equal("FirstName=John MiddleName= LastName=Smith CreditedAs= BirthYear=1970 CreditType=Sound CreditSubtype=Sound Designer CustomRole=Foley IsChecked=True", Attrs(Nodes(1)))
        Assert.Equal("Caption=Pilot Type=Episode IsChecked=True", Attrs(Nodes(2)))
        Assert.Equal("Caption= Type=EndDiv CreditType=Sound IsChecked=False", Attrs(Nodes(3)))

        Dim Checked As XmlDocument = clsXml.CrewToDoc(Crew, "A Title", True)
        ' The filter keeps the checked group divider, John and the checked Pilot divider, which is
        ' 3 children, and drops the unchecked end divider.
        Assert.Equal(3, Checked.SelectSingleNode("CrewInformation/Credits").ChildNodes.Count)
        Assert.Equal(1, Checked.SelectNodes("CrewInformation/Credits/Credit").Count)
    End Sub

    <Fact>
    Public Sub CopiedTextDropsForbiddenCharactersAndLoads()
        Dim Cast As New ObservableCollection(Of clsCast) From {
            New clsCast("Jo" & ChrW(1) & "hn", "", "Smith" & ChrW(&HFFFF), "", "R" & ChrW(&HD83C) & ChrW(&HDFAC), 0, False, False, False) With {.IsChecked = True}}

        ' The purge runs on the serialized text, so LoadXml afterwards succeeds only if every
        ' forbidden character was removed from it.
        Dim Text As String = clsCommon.PurgeUnsupportedCharacters(clsXml.CastToDoc(Cast, "T", True).OuterXml)
        Dim Doc As New XmlDocument
        Doc.LoadXml(Text)
        Dim Actor As XmlNode = Doc.SelectSingleNode("CastInformation/Actors/Actor")
        Assert.Equal("John", Actor.Attributes("FirstName").Value)
        Assert.Equal("Smith", Actor.Attributes("LastName").Value)
        ' A complete surrogate pair passes through the purge unchanged.
        Assert.Equal("R" & ChrW(&HD83C) & ChrW(&HDFAC), Actor.Attributes("Role").Value)
        ' A high surrogate with no low surrogate after it is removed just like the control
        ' character, leaving "xy".
        Assert.Equal("<a>xy</a>", clsCommon.PurgeUnsupportedCharacters("<a>x" & ChrW(1) & ChrW(&HD83C) & "y</a>"))
    End Sub
End Class
