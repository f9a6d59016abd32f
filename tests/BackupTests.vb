Imports System.Collections.ObjectModel

Public Class BackupTests
    Inherits SharedState

    <Fact>
    Public Sub BackupIsFoundRestoredAndDeleted()
        Dim Backup As New clsBackup
        ' Clears any backup left over from an earlier run so that StartupCheck starts out false; a
        ' stale backup would fail the first assertion.
        Backup.DeleteBackup()
        Assert.False(Backup.StartupCheck())

        Backup.CastBackup = New ObservableCollection(Of clsCast) From {New clsCast("John", "", "Smith", "", "Bob", 1970, False, False, False)}
        Backup.CrewBackup = New ObservableCollection(Of clsCrew) From {New clsCrew("Ann", "", "Lee", "", 0, "Music", "Composer", "")}
        Backup.BackupCast("A Title")
        Backup.BackupCrew("A Title")
        ' The check runs on a new instance, so the backup it finds must be stored outside this
        ' object's fields.
        Assert.True(New clsBackup().StartupCheck())

        Dim Restored As New clsBackup
        Restored.Restore()
        Assert.Equal("A Title", Restored.CastDocument.SelectSingleNode("CastInformation/Title").InnerText)
        Assert.Equal("Smith", Restored.CastDocument.SelectSingleNode("CastInformation/Actors/Actor/@LastName").Value)
        Assert.Equal("A Title", Restored.CrewDocument.SelectSingleNode("CrewInformation/Title").InnerText)
        Assert.Equal("Composer", Restored.CrewDocument.SelectSingleNode("CrewInformation/Credits/Credit/@CreditSubtype").Value)

        Restored.DeleteBackup()
        ' The first instance reports false after a different instance deleted the backup, so both
        ' read the same stored backup.
        Assert.False(Backup.StartupCheck())
    End Sub
End Class
