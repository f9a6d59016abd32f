''' <summary>
''' Runs the birth-year list and the update check against files that Serve hosts locally. "Name
''' (year)" lines ending in &lt;br&gt; are grouped by name with sorted keys, and the final line
''' without &lt;br&gt; adds no entry. CheckUpdate returns the program's listed version only when it
''' is newer, compared part by part as numbers, so 3.10.0 counts as newer than 3.2.1. Otherwise it
''' returns an empty string.
''' </summary>
Public Class OnlineTests
    Inherits SharedState

    <Fact>
    Public Sub BirthYearListCollectsRecords()
        Serve("birthyears.example", "BY.html", String.Join(vbLf,
            "<html><body>", "John Smith (1950)<br>", "Ann Lee (1961)<br>", "John Smith (1970)<br>", "Not a record (1980)", "</body></html>"))
        clsCommon.ByList = clsBirthYear.GetBirthyearList()
        Assert.Equal({"Ann Lee", "John Smith"}, clsCommon.ByList.Keys)
        Assert.Equal({"1950", "1970"}, clsCommon.GetBYs("John Smith"))
        Assert.Null(clsCommon.GetBYs("Not a record"))
    End Sub

    <Fact>
    Public Sub UpdateCheckGivesOnlyANewerListedVersion()
        Serve("updates.example", "Versions.txt", "Other 9.9.9" & vbCrLf & "CastCrewCheck 3.2.1" & vbCrLf)
        Assert.Equal("3.2.1", clsUpdate.CheckUpdate("CastCrewCheck", "3.2.0"))
        Assert.Equal("3.2.1", clsUpdate.CheckUpdate("CastCrewCheck", "2.9.9"))
        Assert.Equal("", clsUpdate.CheckUpdate("CastCrewCheck", "3.2.1"))
        Assert.Equal("", clsUpdate.CheckUpdate("CastCrewCheck", "3.10.0"))
        Assert.Equal("", clsUpdate.CheckUpdate("Unlisted", "1.0.0"))
    End Sub
End Class
