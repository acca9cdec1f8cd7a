Imports MeldeTra.NoteStudio.My

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points the program's SavePath setting at a fresh temp folder for each test and builds the store
''' there with InitializeFiles, as the main window does on start.
''' </summary>
Public MustInherit Class StoreTest
    Implements IDisposable

    Protected ReadOnly SavePath As String = Path.Combine(Path.GetTempPath(), "NoteStudioTests", Guid.NewGuid().ToString())

    Protected Sub New()
        MySettings.Default.SavePath = SavePath
        Tools.InitializeFiles()
    End Sub

    Protected ReadOnly Property IndexPath As String
        Get
            Return Path.Combine(SavePath, "NoteStudio.xml")
        End Get
    End Property

    ''' <summary>
    ''' Writes a note entry and its body by hand, as NewNote would (NewNote itself needs WPF).
    ''' </summary>
    Protected Sub AddNote(id As String, title As String, Optional notebookId As String = "", Optional text As String = "",
                          Optional modified As Date = Nothing, Optional opened As Date = Nothing, Optional flagged As Boolean = False)
        If modified = Nothing Then modified = Now
        If opened = Nothing Then opened = modified
        Dim doc = XDocument.Load(IndexPath)
        doc.Element("NoteStudio").Element("Notes").Add(
            New XElement("Note", New XAttribute("Id", id), New XAttribute("NotebookId", notebookId), New XAttribute("Title", title),
                         New XAttribute("CreationDate", modified), New XAttribute("OpenDate", opened), New XAttribute("ModificationDate", modified),
                         New XAttribute("Flagged", flagged), New XAttribute("Text", text), New XAttribute("Width", 400), New XAttribute("Height", 300),
                         New XAttribute("Top", 20), New XAttribute("Left", 20), New XAttribute("Maximized", False)))
        doc.Save(IndexPath)
        File.WriteAllText(Path.Combine(SavePath, "Notes", id & ".xaml"), "body of " & title)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MySettings.Default.SavePath = ""
        Directory.Delete(SavePath, True)
    End Sub

End Class
