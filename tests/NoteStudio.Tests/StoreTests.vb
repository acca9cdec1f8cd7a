''' <summary>
''' Checks the store that each test starts from: a Notes folder, an untitled counter at zero and the
''' built-in theme files on disk, and that calling InitializeFiles again keeps a note already added.
''' </summary>
Public Class StoreTests
    Inherits StoreTest

    <Fact>
    Public Sub InitializeFilesBuildsTheStoreAndKeepsWhatExists()
        Assert.True(Directory.Exists(Path.Combine(SavePath, "Notes")))
        Assert.Equal("0", XDocument.Load(IndexPath).Root.Element("Counters").Attribute("UntitledCount").Value)
        Assert.NotNull(XDocument.Load(Path.Combine(SavePath, "Themes", "Red.xml")).Root.Element("AccentColor"))
        AddNote("n1", "Kept")
        Tools.InitializeFiles()
        Assert.True(New NoteHelper().NoteExists("Kept"))
    End Sub

    <Fact>
    Public Sub UntitledCountIncreasesByOne()
        Dim nh As New NoteHelper
        Assert.Equal(0, nh.GetUntitledCount())
        nh.IncreaseUntitledCount()
        nh.IncreaseUntitledCount()
        Assert.Equal(2, nh.GetUntitledCount())
    End Sub

End Class
