''' <summary>
''' Tests for how clsCast and clsCrew turn given name parts into LastName, CreditedName,
''' FormattedName and FormattedSubtype, covering Jr and Sr suffixes, the two credited-name settings,
''' divider captions and the birth-year marker. SharedState resets the settings and ByList in its
''' constructor, so each test starts from the defaults, and parallel runs are switched off for the
''' whole assembly.
''' </summary>
Public Class NameTests
    Inherits SharedState

    <Fact>
    Public Sub JrAndSrGetTheCommaForm()
        ' A trailing Jr becomes ", Jr." whatever its case, comma or period, as the next lines
        ' check.
        Assert.Equal("Smith, Jr.", New clsCast("John", "", "Smith Jr.", "", "", 0, False, False, False).LastName)
        Assert.Equal("Smith, Jr.", New clsCast("John", "", "Smith, jr", "", "", 0, False, False, False).LastName)
        Assert.Equal("Smith, Sr.", New clsCast("John", "", "Smith sr", "", "", 0, False, False, False).LastName)
        Assert.Equal("Smith, Jr.", New clsCrew("John", "", "Smith Jr.", "", 0, "", "", "").LastName)
        Assert.Equal("Smith, Jr.", New clsCrew("John", "", "Smith, jr", "", 0, "", "", "").LastName)
        ' Only a trailing Jr or Sr gets the comma, so this two-word last name stays as given.
        Assert.Equal("Van Smith", New clsCast("John", "", "Van Smith", "", "", 0, False, False, False).LastName)
    End Sub

    <Fact>
    Public Sub UseAsCreditedSplitsTheCreditedName()
        clsSettings.UseAsCredited = True
        ' The credited name replaces X, Y and Z: first word, last word, and the words between as
        ' the middle name.
        Dim Cast As New clsCast("X", "Y", "Z", "John Ronald Reuel Tolkien", "", 0, False, False, False)
        Assert.Equal({"John", "Ronald Reuel", "Tolkien"}, {Cast.FirstName, Cast.MiddleName, Cast.LastName})
        ' After the split the credited name no longer counts as its own.
        Assert.False(Cast.HasCreditedName)
        Dim OneWord As New clsCast("X", "Y", "Z", "Cher", "", 0, False, False, False)
        ' A one-word credited name fills only the first name.
        Assert.Equal({"Cher", "", ""}, {OneWord.FirstName, OneWord.MiddleName, OneWord.LastName})
    End Sub

    <Fact>
    Public Sub AsCreditedIfFixedKeepsTheNameAsGiven()
        clsSettings.AsCreditedIfFixed = True
        Assert.Equal("John Smith Jr.", New clsCast("John", "", "Smith Jr.", "", "", 0, False, False, False).CreditedName)
        Assert.Equal("John Smith Jr.", New clsCrew("John", "", "Smith Jr.", "", 0, "", "", "").CreditedName)
        Assert.Equal("", New clsCast("John", "", "Smith", "", "", 0, False, False, False).CreditedName)
    End Sub

    <Fact>
    Public Sub FormattedNameShowsYearFlagsAndDividerCaptions()
        ' Voice and Puppeteer are True here, so both show; Uncredited is False and is left out.
        Assert.Equal("John Smith [1970] (Voice, Puppeteer)", New clsCast("John", "", "Smith", "", "", 1970, True, False, True).FormattedName)
        ' The credited name "Johnny" stands in place of the full name.
        Assert.Equal("Johnny [1970]", New clsCrew("John", "", "Smith", "Johnny", 1970, "", "", "").FormattedName)
        Assert.Equal("Group: Main", New clsCast("Main", clsCommon.eItemType.GroupDivider).FormattedName)
        Assert.Equal("Episode: Pilot", New clsCast("Pilot", clsCommon.eItemType.EpisodeDivider).FormattedName)
        Assert.Equal("Group End", New clsCast("", clsCommon.eItemType.EndDivider).FormattedName)
        ' Crew dividers show the CreditType where cast dividers show "Group".
        Assert.Equal("Sound: Main", New clsCrew("Main", clsCommon.eItemType.GroupDivider) With {.IsDivider = True, .CreditType = "Sound"}.FormattedName)
        Assert.Equal("Sound End", New clsCrew("", clsCommon.eItemType.EndDivider) With {.IsDivider = True, .CreditType = "Sound"}.FormattedName)
        Assert.Equal("S (Custom: C)", New clsCrew("A", "", "B", "", 0, "Other", "S", "C").FormattedSubtype)
        ' With no custom role, the "(Custom: …)" part is dropped.
        Assert.Equal("S", New clsCrew("A", "", "B", "", 0, "Other", "S", "").FormattedSubtype)
    End Sub

    <Fact>
    Public Sub MissingYearOfAListedNameShowsQuestionMarks()
        clsCommon.ByList = New SortedList(Of String, List(Of String)) From {{"John Smith", New List(Of String) From {"1950", "1970"}}}
        Assert.Equal("John Smith [????]", New clsCast("John", "", "Smith", "", "", 0, False, False, False).FormattedName)
        Assert.Equal("John Smith [????]", New clsCrew("John", "", "Smith", "", 0, "", "", "").FormattedName)
        Assert.Equal("John Smith [1960]", New clsCast("John", "", "Smith", "", "", 1960, False, False, False).FormattedName)
        ' Ann Lee is not in ByList, so no brackets are shown.
        Assert.Equal("Ann Lee", New clsCast("Ann", "", "Lee", "", "", 0, False, False, False).FormattedName)
    End Sub
End Class
