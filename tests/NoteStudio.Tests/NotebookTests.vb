''' <summary>
''' Tests how notebooks are saved, renamed and deleted through NotebookHelper, and how NoteHelper
''' files notes by drag and drop, on a fresh temp store for each test, reading the results back
''' through the helpers' own lookups.
''' </summary>
Public Class NotebookTests
    Inherits StoreTest

    ''' <summary>
    ''' New, rename and delete, each as the main window's view model calls NotebookHelper.
    ''' </summary>
    <Fact>
    Public Sub NotebooksAreSavedRenamedAndDeletedWithTheirNotesBecomingUnfiled()
        Dim nh As New NotebookHelper
        Dim work As New Notebook With {.Id = Guid.NewGuid().ToString(), .Title = "Work", .CreationDate = Now}
        Assert.False(nh.NotebookExists(work))
        nh.SaveNotebook(work)
        nh.SaveNotebook(New Notebook With {.Id = Guid.NewGuid().ToString(), .Title = "Home", .CreationDate = Now})
        ' NotebookExists matches on Title alone; this probe has no Id.
        Assert.True(nh.NotebookExists(New Notebook With {.Title = "Work"}))
        Dim total As Integer
        Assert.Equal({"Home", "Work"}, nh.GetNotebooks(total).Select(Function(n) n.Title))
        Assert.Equal(2, total)

        nh.UpdateNotebook("Work", "Job")
        Assert.Equal(work.Id, nh.GetNotebookId("Job"))
        Assert.Equal("Job", nh.GetNotebookTitle(work.Id))
        ' After the rename, the old title no longer resolves to any Id.
        Assert.Null(nh.GetNotebookId("Work"))

        AddNote("n1", "Plan", work.Id)
        Dim id As String = nh.GetNotebookId("Job")
        ' Both calls are made, as the view model makes them; afterwards the note that was in Job
        ' lists under notebook "1".
        nh.DeleteNotebook(id)
        nh.RemoveNotebook(id)
        Assert.Equal({"Home"}, nh.GetNotebooks().Select(Function(n) n.Title))
        Dim unfiled = New NoteHelper().GetNotes(New Notebook With {.Id = "1"}, "", total, False, "")
        Assert.Equal({"Plan"}, unfiled.Select(Function(n) n.Title))

        ' With no store file there are no notebooks, so none exists.
        File.Delete(IndexPath)
        Assert.False(nh.NotebookExists(New Notebook With {.Title = "Home"}))
    End Sub

    <Fact>
    Public Sub DraggingANoteOntoANotebookFilesIt_AndTheFixedNotebooksUnfileIt()
        Dim nh As New NoteHelper
        AddNote("n1", "Plan")
        nh.UpdateNotebookByDragDrop("n1", "nb1")
        Assert.Equal("nb1", nh.GetNoteById("n1").NotebookId)
        ' Dropping the note on either fixed notebook, "0" or "1", clears its NotebookId instead of
        ' storing that Id.
        nh.UpdateNotebookByDragDrop("n1", "0")
        Assert.Equal("", nh.GetNoteById("n1").NotebookId)
        nh.UpdateNotebookByDragDrop("n1", "nb1")
        nh.UpdateNotebookByDragDrop("n1", "1")
        Assert.Equal("", nh.GetNoteById("n1").NotebookId)
    End Sub

End Class
