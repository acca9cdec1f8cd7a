''' <summary>
''' Tests NoteHelper's queries and changes on the per-test store that StoreTest builds, with notes
''' written straight into the index and Notes folder by AddNote and then read back through
''' NoteHelper. Titles is the common path: it calls GetNotes, checks that the count it returns
''' through its ByRef argument equals the length of the list, and reduces the notes to their titles
''' so each test can compare exact, ordered arrays.
''' </summary>
Public Class NoteTests
    Inherits StoreTest

    Private Function Titles(notebookId As String, search As String, Optional filter As String = "", Optional byLastChange As Boolean = False) As String()
        Dim count As Integer
        Dim notes = New NoteHelper().GetNotes(New Notebook With {.Id = notebookId}, search, count, byLastChange, filter)
        Assert.Equal(notes.Count, count)
        Return notes.Select(Function(n) n.Title).ToArray()
    End Function

    <Fact>
    Public Sub GetNotesListsANotebookAndSearchesTitleAndText()
        AddNote("a", "Beta", "nb1", "groceries")
        AddNote("b", "Alpha", "", "Call Bob")
        AddNote("c", "Gamma shopping", "nb1", "")
        ' Notebook "0" lists every note and "1" only the notes with an empty NotebookId; the
        ' results come back ordered by title.
        Assert.Equal({"Alpha", "Beta", "Gamma shopping"}, Titles("0", ""))
        Assert.Equal({"Alpha"}, Titles("1", ""))
        Assert.Equal({"Beta", "Gamma shopping"}, Titles("nb1", ""))
        ' The search matches the text as well as the title and ignores case: "bob" finds Alpha
        ' through its text "Call Bob", and "SHOP" finds "Gamma shopping" through its title.
        Assert.Equal({"Alpha"}, Titles("0", "bob"))
        Assert.Equal({"Gamma shopping"}, Titles("0", "SHOP"))
        Assert.Equal({"Beta"}, Titles("nb1", "grocer"))
        ' The search stays inside the notebook: "groceries" is Beta's text, but Beta is filed in
        ' nb1, so notebook "1" finds nothing.
        Assert.Empty(Titles("1", "groceries"))
    End Sub

    <Fact>
    Public Sub FiltersOrderAndCountersFollowTheDates()
        AddNote("a", "Old", modified:=Now.AddDays(-30))
        AddNote("b", "Yesterday's", modified:=Now.AddDays(-1))
        AddNote("c", "Today's", modified:=Now, flagged:=True)
        Assert.Equal({"Today's"}, Titles("0", "", "today"))
        Assert.Equal({"Yesterday's"}, Titles("0", "", "yesterday"))
        Assert.Equal({"Today's"}, Titles("0", "", "flagged"))
        ' Contains rather than Equal, because by IsThisWeek a note from yesterday is outside this
        ' week when today is a Monday.
        Assert.Contains("Today's", Titles("0", "", "thisweek"))
        Assert.Equal({"Old", "Today's", "Yesterday's"}, Titles("0", ""))
        ' byLastChange puts the newest ModificationDate first in place of the title order of the
        ' line above.
        Assert.Equal({"Today's", "Yesterday's", "Old"}, Titles("0", "", byLastChange:=True))

        Dim all, today, yesterday, week, flagged As Integer
        Call New NoteHelper().CountNotes(all, today, yesterday, week, flagged)
        ' week is left out of the array because it depends on the weekday; the next line checks it
        ' against the thisweek filter instead.
        Assert.Equal({3, 1, 1, 1}, {all, today, yesterday, flagged})
        Assert.Equal(Titles("0", "", "thisweek").Length, week)
    End Sub

    <Fact>
    Public Sub FlaggedNotesLeaveTheRecentlyOpenedList()
        Dim nh As New NoteHelper
        AddNote("a", "First", opened:=Now.AddHours(-2))
        AddNote("b", "Second", opened:=Now.AddHours(-1))
        AddNote("c", "Third", opened:=Now)
        ' The most recent OpenDate comes first, and the list stops at the count that is passed.
        Assert.Equal({"Third", "Second"}, nh.GetRecentlyOpenedNotes(2).Select(Function(n) n.Title))
        nh.UpdateNoteFlag("c", True)
        Assert.Equal({"Third"}, nh.GetFlaggedNotes().Select(Function(n) n.Title))
        ' Once it is flagged, Third leaves the recently opened list even though the limit of 10
        ' would have room for it.
        Assert.Equal({"Second", "First"}, nh.GetRecentlyOpenedNotes(10).Select(Function(n) n.Title))
        nh.UpdateNoteFlag("c", False)
        Assert.Empty(nh.GetFlaggedNotes())
    End Sub

    <Fact>
    Public Sub DeleteNoteRemovesEntryAndBody()
        AddNote("a", "Gone")
        AddNote("b", "Stays")
        Call New NoteHelper().DeleteNote("a")
        Assert.Equal({"Stays"}, Titles("0", ""))
        ' DeleteNote also deletes the body file id.xaml in the Notes folder and leaves the other
        ' bodies alone.
        Assert.False(File.Exists(Path.Combine(SavePath, "Notes", "a.xaml")))
        Assert.True(File.Exists(Path.Combine(SavePath, "Notes", "b.xaml")))
    End Sub

    ''' <summary>
    ''' The note window's title rule and the list's flag and delete buttons look notes up here: by
    ''' exact title, and by Id.
    ''' </summary>
    <Fact>
    Public Sub NotesAreFoundByExactTitleAndById()
        Dim nh As New NoteHelper
        AddNote("id-1", "Plan")
        Assert.True(nh.NoteExists("Plan"))
        ' Titles are compared case-sensitively, so "plan" does not match "Plan".
        Assert.False(nh.NoteExists("plan"))
        Assert.Equal("Plan", nh.GetNoteById("id-1").Title)
        Assert.Equal("id-1", nh.GetNote("Plan").Id)
    End Sub

    <Fact>
    Public Sub AnExportedNoteIsAValidExportFile_AndOtherFilesAreNot()
        AddNote("a", "Plan")
        Dim exportPath = Path.Combine(SavePath, "Plan.nsf")
        Call New NoteHelper().ExportNoteStudioFile("a", exportPath)
        Assert.True(Tools.IsValidExportFile(exportPath))
        Dim notAZip = Path.Combine(SavePath, "Plain.nsf")
        File.WriteAllText(notAZip, "just text")
        Assert.False(Tools.IsValidExportFile(notAZip))
        Dim otherZip = Path.Combine(SavePath, "Other.nsf")
        Using zip As New Ionic.Zip.ZipFile
            zip.AddEntry("a.xaml", "body")
            zip.AddEntry("a.xml", "<Meta />")
            zip.Save(otherZip)
        End Using
        ' Entry names that fit are not enough: a Meta element without a Note element is rejected.
        Assert.False(Tools.IsValidExportFile(otherZip))
    End Sub

End Class
