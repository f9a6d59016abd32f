''' <summary>
''' Checks that CheckKey maps a key by the position of its letter in ShortCuts: first AddMember,
''' second AddDivider, fifth Paste, sixth CheckCast. Letters missing from the string and non-letter
''' keys give None, and a new string takes effect at once.
''' </summary>
Public Class ShortCutTests
    Inherits SharedState

    <Fact>
    Public Sub CheckKeyFollowsTheShortCutLetters()
        clsSettings.ShortCuts = "ADHTVX"
        Assert.Equal(clsSettings.eShortCut.AddMember, clsSettings.CheckKey(Key.A))
        Assert.Equal(clsSettings.eShortCut.Paste, clsSettings.CheckKey(Key.V))
        Assert.Equal(clsSettings.eShortCut.CheckCast, clsSettings.CheckKey(Key.X))
        Assert.Equal(clsSettings.eShortCut.None, clsSettings.CheckKey(Key.B))
        Assert.Equal(clsSettings.eShortCut.None, clsSettings.CheckKey(Key.Enter))
        clsSettings.ShortCuts = "QWERTY"
        Assert.Equal(clsSettings.eShortCut.AddDivider, clsSettings.CheckKey(Key.W))
        Assert.Equal(clsSettings.eShortCut.CheckCast, clsSettings.CheckKey(Key.Y))
        Assert.Equal(clsSettings.eShortCut.None, clsSettings.CheckKey(Key.A))
    End Sub
End Class
