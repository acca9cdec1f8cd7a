' Keeps notes in two stores under the save path: an XML index file holding each note's metadata, a
' plain-text copy and window bounds, and one XAML package per note in the Notes folder, named by
' note id. The class holds no state. Every method loads the index fresh, edits or queries it with
' LINQ to XML, and saves it again, so each call sees what the previous one wrote. Create, update
' and import write the index entry and the XAML file together, while the list and count queries
' read only the index. Export, print and RTF output build a merged document with MergeDocument
' first, and import rebuilds a note through NewNote.
Imports System.Linq
Imports System.Xml.Linq
Imports System.IO
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Documents
Imports Ionic.Zip

''' <summary>
''' Methods that do not check File.Exists first expect the index file to exist with a NoteStudio
''' root holding Notes and Counters elements; otherwise XDocument.Load or a chained Element call
''' throws.
''' </summary>
Public Class NoteHelper

    ''' <summary>
    ''' Reads the UntitledCount attribute of the first Counters element and returns 0 when the index
    ''' file is missing. The attribute text becomes an Integer by implicit conversion on return, so
    ''' "7" gives 7. A missing Counters element makes First throw.
    ''' </summary>
    Public Function GetUntitledCount() As Integer
        Dim XMLFile As String, doc As XDocument, untitledCount As String
        XMLFile = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        If Not File.Exists(XMLFile) Then Return 0
        doc = XDocument.Load(XMLFile)
        untitledCount = (From xe In doc.Element("NoteStudio").Elements("Counters")
                Select xe.Attribute("UntitledCount").Value).First()
        Return untitledCount
    End Function

    ''' <summary>
    ''' Adds one to the stored counter, so "4" becomes "5". GetUntitledCount loads the file on its
    ''' own before this document is changed, so the value incremented is the one on disk. Unlike
    ''' GetUntitledCount, this method needs the file to exist.
    ''' </summary>
    Public Sub IncreaseUntitledCount()
        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim doc = XDocument.Load(noteStudioXmlFilePath)
        doc.Element("NoteStudio").Element("Counters").SetAttributeValue("UntitledCount", Convert.ToString(GetUntitledCount() + 1))
        doc.Save(noteStudioXmlFilePath)
    End Sub

    ''' <summary>
    ''' Appends a Note element to the index, with all three dates set to the same moment, the
    ''' default window bounds and Flagged False. It then writes the rich content to &lt;id&gt;.xaml
    ''' in the Notes folder. The caller supplies id and title and nothing here checks that either is
    ''' unused, so ImportNoteStudioFile tests NoteExists before calling.
    ''' </summary>
    Public Sub NewNote(ByRef iDocument As FlowDocument, iId As String, iTitle As String, iNotebookId As String)
        Dim textContent As String
        Dim notesDirectoryPath As String = IO.Path.Combine(GetSavePath(), Constants.constNotesSubDir)
        Dim noteStudioXmlFilePath As String
        Dim xmlDocument As XDocument
        Dim currentDate As Date = Now
        Dim notebookId As String
        ' In Visual Basic a String compared with Nothing counts as equal when it is empty, so both
        ' Nothing and "" leave notebookId as "", which the queries treat as Unfiled.
        If iNotebookId <> Nothing Then
            notebookId = iNotebookId
        Else
            notebookId = ""
        End If

        ' The range spans the whole document. Its Text is the plain copy kept in the Text
        ' attribute, which GetNotes searches without opening any XAML file, and the same range is
        ' saved as the XAML package below.
        Dim tr As New TextRange(iDocument.ContentStart, iDocument.ContentEnd)
        'Add note to xml file used for Note Studio
        textContent = tr.Text

        noteStudioXmlFilePath = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        xmlDocument = XDocument.Load(noteStudioXmlFilePath)
        ' XAttribute writes the Date values as XML date text, which the readers turn back into
        ' dates with DateTime.Parse.
        xmlDocument.Element("NoteStudio").Element("Notes").Add(
            New XElement("Note",
                         New XAttribute("Id", iId),
                         New XAttribute("NotebookId", notebookId),
                         New XAttribute("Title", iTitle),
                         New XAttribute("CreationDate", currentDate),
                         New XAttribute("OpenDate", currentDate),
                         New XAttribute("ModificationDate", currentDate),
                         New XAttribute("Flagged", False),
                         New XAttribute("Text", textContent),
                         New XAttribute("Width", Constants.constDefaultNoteWidth),
                         New XAttribute("Height", Constants.constDefaultNoteHeight),
                         New XAttribute("Top", Constants.constDefaultNoteTop),
                         New XAttribute("Left", Constants.constDefaultNoteLeft),
                         New XAttribute("Maximized", False)
                        ))
        ' The index is saved before the XAML file is written, so if that write fails the entry
        ' stays in the index while LoadNote finds no file for it.
        xmlDocument.Save(noteStudioXmlFilePath)

        'Save to xaml file used by RichTestCtrl
        Using fs As New FileStream(IO.Path.Combine(notesDirectoryPath, iId & ".xaml"), FileMode.Create)
            ' XamlPackage keeps the formatting. LoadNote, MergeDocument and ImportNoteStudioFile
            ' all read this same format back.
            tr.Save(fs, DataFormats.XamlPackage)
            fs.Close()
        End Using


    End Sub

    ''' <summary>
    ''' Sets OpenDate to now for the given id; GetRecentlyOpenedNotes and GetFlaggedNotes sort by
    ''' this value.
    ''' </summary>
    Public Sub UpdateOpenDate(iId As String)
        Dim xmlFilePath = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim xmlDocument = XDocument.Load(xmlFilePath)
        Dim noteFromXmlFile = From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note") Where n.Attribute("Id").Value.Equals(iId) Select n

        ' Indexing the query returns its first match, or Nothing when no note has this id, so the
        ' id must exist or this call throws.
        noteFromXmlFile(0).SetAttributeValue("OpenDate", Now)

        'Save xml file
        xmlDocument.Save(xmlFilePath)
    End Sub

    Public Sub UpdateNotebookByDragDrop(iId As String, iNotebookId As String)
        Dim notebookId As String
        ' Dropping a note on id "0" or "1" files it as unfiled by storing "", the value that
        ' CountNotes and GetNotes test for id "1". Any other non-empty id, such as "7", is stored
        ' as given.
        If iNotebookId <> Nothing AndAlso (Not iNotebookId.Equals("0") And Not iNotebookId.Equals("1")) Then
            notebookId = iNotebookId
        Else
            notebookId = ""
        End If

        'Save file
        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim xmlDocument As XDocument = XDocument.Load(noteStudioXmlFilePath)
        Dim noteFromXmlFile = From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note") Where n.Attribute("Id").Value.Equals(iId) Select n
        ' As in UpdateOpenDate, an unknown id leaves Nothing here and the call throws.
        noteFromXmlFile(0).SetAttributeValue("NotebookId", notebookId)

        xmlDocument.Save(noteStudioXmlFilePath)
    End Sub

    ''' <summary>
    ''' Stores the window bounds and the maximized flag. An unknown id returns without saving
    ''' anything.
    ''' </summary>
    Public Sub UpdateNoteParameters(iId As String, iWidth As Double, iHeight As Double, iTop As Double, iLeft As Double, iMaximized As Boolean)
        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim xmlDocument As XDocument = XDocument.Load(noteStudioXmlFilePath)

        Dim noteElement = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note") Where n.Attribute("Id").Value.Equals(iId) Select n).FirstOrDefault()
        If noteElement Is Nothing Then Exit Sub

        ' Bounds are written only while the window is not maximized, so the last normal size
        ' survives. A note at 400 by 300 that is saved maximized keeps 400 by 300 and restores to
        ' that size.
        If Not iMaximized Then
            noteElement.SetAttributeValue("Width", iWidth)
            noteElement.SetAttributeValue("Height", iHeight)
            noteElement.SetAttributeValue("Top", iTop)
            noteElement.SetAttributeValue("Left", iLeft)
        End If
        noteElement.SetAttributeValue("Maximized", iMaximized)

        xmlDocument.Save(noteStudioXmlFilePath)
    End Sub

    ''' <summary>
    ''' The Flagged value decides whether GetRecentlyOpenedNotes or GetFlaggedNotes lists the note.
    ''' An unknown id is ignored.
    ''' </summary>
    Public Sub UpdateNoteFlag(iId As String, iFlagged As Boolean)
        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim xmlDocument As XDocument = XDocument.Load(noteStudioXmlFilePath)

        Dim noteElement = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note") Where n.Attribute("Id").Value.Equals(iId) Select n).FirstOrDefault()
        If noteElement Is Nothing Then Exit Sub

        noteElement.SetAttributeValue("Flagged", iFlagged)

        xmlDocument.Save(noteStudioXmlFilePath)
    End Sub

    ''' <summary>
    ''' Saves an edited note: title, notebook, plain text and a new ModificationDate go into the
    ''' index, then the XAML file is overwritten. OpenDate and CreationDate are left unchanged, and
    ''' an unknown id returns before either store is touched.
    ''' </summary>
    Public Sub UpdateNote(ByRef iDocument As FlowDocument, iId As String, iTitle As String, iNotebookId As String, iWidth As Double, iHeight As Double, iTop As Double, iLeft As Double, iMaximized As Boolean)
        Dim NotesDirectoryPath As String = IO.Path.Combine(GetSavePath(), Constants.constNotesSubDir)
        Dim currentDate As Date = Now
        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim xmlDocument As XDocument = XDocument.Load(noteStudioXmlFilePath)
        Dim notebookId As String
        ' Nothing and "" both become "", meaning Unfiled, as in NewNote.
        If iNotebookId <> Nothing Then
            notebookId = iNotebookId
        Else
            notebookId = ""
        End If
        Dim tr As New TextRange(iDocument.ContentStart, iDocument.ContentEnd)
        Dim textContent = tr.Text

        Dim noteElement = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note") Where n.Attribute("Id").Value.Equals(iId) Select n).FirstOrDefault()
        If noteElement Is Nothing Then Exit Sub

        noteElement.SetAttributeValue("Title", iTitle)
        noteElement.SetAttributeValue("ModificationDate", currentDate)
        noteElement.SetAttributeValue("NotebookId", notebookId)
        noteElement.SetAttributeValue("Text", textContent)

        ' Same bounds rule as UpdateNoteParameters: a maximized window keeps its last normal
        ' bounds.
        If Not iMaximized Then
            noteElement.SetAttributeValue("Width", iWidth)
            noteElement.SetAttributeValue("Height", iHeight)
            noteElement.SetAttributeValue("Top", iTop)
            noteElement.SetAttributeValue("Left", iLeft)
        End If
        noteElement.SetAttributeValue("Maximized", iMaximized)

        xmlDocument.Save(noteStudioXmlFilePath)

        ' FileMode.Create truncates the old package, so no bytes from a longer earlier version
        ' remain.
        Using fs As New FileStream(IO.Path.Combine(NotesDirectoryPath, iId & ".xaml"), FileMode.Create)
            tr.Save(fs, DataFormats.XamlPackage)
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the whole content of iDoc with the note's XAML package. Only iNote.Id is read,
    ''' which lets MergeDocument pass a Note that carries just the id. A missing file makes
    ''' FileMode.Open throw.
    ''' </summary>
    Public Sub LoadNote(iDoc As FlowDocument, iNote As Note)
        Dim NotesDirectoryPath As String = IO.Path.Combine(GetSavePath(), Constants.constNotesSubDir)
        Dim tr = New System.Windows.Documents.TextRange(iDoc.ContentStart, iDoc.ContentEnd)
        Using fs As New FileStream(IO.Path.Combine(NotesDirectoryPath, iNote.Id & ".xaml"), FileMode.Open)
            tr.Load(fs, DataFormats.XamlPackage)
        End Using
    End Sub

    ''' <summary>
    ''' Returns the first note whose title equals iTitle exactly, compared case-sensitively. It
    ''' returns Nothing only when the index file is missing.
    ''' </summary>
    Public Function GetNote(iTitle As String) As Note
        Dim xmlFilePath = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim foundNote As Note
        If Not File.Exists(xmlFilePath) Then Return Nothing
        Dim xmlDocument = XDocument.Load(xmlFilePath)
        ' The first query reads the window attributes, and attribute text such as Flagged and
        ' Width reaches the Note properties by implicit conversion. An entry without those
        ' attributes makes .Value on Nothing throw, and the Catch repeats the search with the
        ' default bounds, 400 by 300 at 200,200, and Maximized False. When no title matches, First
        ' throws here and again in the Catch, so the exception reaches the caller.
        Try
            foundNote = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note")
                    Where n.Attribute("Title").Value.Equals(iTitle)
                    Select New Note With {.Id = n.Attribute("Id").Value, .NotebookId = n.Attribute("NotebookId").Value, .Title = n.Attribute("Title").Value,
                                          .CreationDate = DateTime.Parse(n.Attribute("CreationDate").Value), .OpenDate = DateTime.Parse(n.Attribute("OpenDate").Value), .ModificationDate = DateTime.Parse(n.Attribute("ModificationDate").Value),
                                          .Flagged = n.Attribute("Flagged").Value, .Width = n.Attribute("Width").Value, .Height = n.Attribute("Height").Value,
                                          .Top = n.Attribute("Top").Value, .Left = n.Attribute("Left").Value, .Maximized = n.Attribute("Maximized").Value}).First()
        Catch ex As Exception
            'For note already existing when feature was first introduced
            foundNote = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note")
                    Where n.Attribute("Title").Value.Equals(iTitle)
                    Select New Note With {.Id = n.Attribute("Id").Value, .NotebookId = n.Attribute("NotebookId").Value, .Title = n.Attribute("Title").Value, .CreationDate = DateTime.Parse(n.Attribute("CreationDate").Value), .OpenDate = DateTime.Parse(n.Attribute("OpenDate").Value), .ModificationDate = DateTime.Parse(n.Attribute("ModificationDate").Value), .Flagged = n.Attribute("Flagged").Value, .Width = Constants.constDefaultNoteWidth, .Height = Constants.constDefaultNoteHeight, .Top = Constants.constDefaultNoteTop, .Left = Constants.constDefaultNoteLeft, .Maximized = False}).First()
        End Try
        Return foundNote
    End Function

    ''' <summary>
    ''' Works like GetNote but matches on Id, with the same fallback for entries that lack window
    ''' attributes. ExportNoteStudioFile uses it for the exported metadata.
    ''' </summary>
    Public Function GetNoteById(iId As String) As Note
        Dim xmlFilePath = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim foundNote As Note
        If Not File.Exists(xmlFilePath) Then Return Nothing
        Dim xmlDocument = XDocument.Load(xmlFilePath)
        Try
            foundNote = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note")
                    Where n.Attribute("Id").Value.Equals(iId)
                    Select New Note With {.Id = n.Attribute("Id").Value, .NotebookId = n.Attribute("NotebookId").Value, .Title = n.Attribute("Title").Value,
                                          .CreationDate = DateTime.Parse(n.Attribute("CreationDate").Value), .OpenDate = DateTime.Parse(n.Attribute("OpenDate").Value), .ModificationDate = DateTime.Parse(n.Attribute("ModificationDate").Value),
                                          .Flagged = n.Attribute("Flagged").Value, .Width = n.Attribute("Width").Value, .Height = n.Attribute("Height").Value,
                                          .Top = n.Attribute("Top").Value, .Left = n.Attribute("Left").Value, .Maximized = n.Attribute("Maximized").Value}).First()
        Catch ex As Exception
            'For note already existing when feature was first introduced
            foundNote = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note")
                    Where n.Attribute("Id").Value.Equals(iId)
                    Select New Note With {.Id = n.Attribute("Id").Value, .NotebookId = n.Attribute("NotebookId").Value, .Title = n.Attribute("Title").Value, .CreationDate = DateTime.Parse(n.Attribute("CreationDate").Value), .OpenDate = DateTime.Parse(n.Attribute("OpenDate").Value), .ModificationDate = DateTime.Parse(n.Attribute("ModificationDate").Value), .Flagged = n.Attribute("Flagged").Value, .Width = Constants.constDefaultNoteWidth, .Height = Constants.constDefaultNoteHeight, .Top = Constants.constDefaultNoteTop, .Left = Constants.constDefaultNoteLeft, .Maximized = False}).First()
        End Try
        Return foundNote
    End Function

    ''' <summary>
    ''' Removes the index entry first, then the XAML file. Single throws before anything is saved if
    ''' no entry, or more than one, carries this id. Errors while deleting the file are swallowed,
    ''' so the index change stands. Nothing happens when the index file is missing.
    ''' </summary>
    Public Sub DeleteNote(iId As String)
        Dim xmlFilePath = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim noteElement As XElement
        If File.Exists(xmlFilePath) Then
            Dim xmlDocument = XDocument.Load(xmlFilePath)
            noteElement = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note") Where n.Attribute("Id").Value.Equals(iId) Select n).Single()
            noteElement.Remove()
            xmlDocument.Save(xmlFilePath)
            Try
                Dim NotesDirectoryPath As String = IO.Path.Combine(GetSavePath(), Constants.constNotesSubDir)
                File.Delete(IO.Path.Combine(NotesDirectoryPath, iId & ".xaml"))
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' True when at least one note has exactly this title, compared case-sensitively. Matching
    ''' entries are projected to Note objects, so a date in a matching entry that DateTime.Parse
    ''' cannot read throws.
    ''' </summary>
    Public Function NoteExists(iTitle As String) As Boolean
        Dim exists As Boolean = False
        Dim xmlFilePath = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim notes As List(Of Note)
        If File.Exists(xmlFilePath) Then
            Dim xmlDocument = XDocument.Load(xmlFilePath)
            notes = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note") Where n.Attribute("Title").Value.Equals(iTitle)
                    Select New Note With {.Id = n.Attribute("Id").Value, .NotebookId = n.Attribute("NotebookId").Value, .Title = n.Attribute("Title").Value, .CreationDate = DateTime.Parse(n.Attribute("CreationDate").Value), .OpenDate = DateTime.Parse(n.Attribute("OpenDate").Value), .ModificationDate = DateTime.Parse(n.Attribute("ModificationDate").Value)}).ToList
            If notes.Count > 0 Then exists = True
        End If
        Return exists
    End Function

    ''' <summary>
    ''' Same test as NoteExists, applied to the Id attribute.
    ''' </summary>
    Public Function NoteIdExists(iId As String) As Boolean
        Dim exists As Boolean = False
        Dim xmlFilePath = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim notes As List(Of Note)
        If File.Exists(xmlFilePath) Then
            Dim xmlDocument = XDocument.Load(xmlFilePath)
            notes = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note") Where n.Attribute("Id").Value.Equals(iId)
                    Select New Note With {.Id = n.Attribute("Id").Value, .NotebookId = n.Attribute("NotebookId").Value, .Title = n.Attribute("Title").Value, .CreationDate = DateTime.Parse(n.Attribute("CreationDate").Value), .OpenDate = DateTime.Parse(n.Attribute("OpenDate").Value), .ModificationDate = DateTime.Parse(n.Attribute("ModificationDate").Value)}).ToList
            If notes.Count > 0 Then exists = True
        End If
        Return exists
    End Function

    ''' <summary>
    ''' Returns all notes sorted by title, with Id, Title, the three dates and Flagged filled in;
    ''' NotebookId, Text and the window bounds stay unset. Returns Nothing rather than an empty list
    ''' when the index file is missing.
    ''' </summary>
    Public Function GetNotes() As List(Of Note)
        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        If Not File.Exists(noteStudioXmlFilePath) Then Return Nothing
        Dim xmlDocument = XDocument.Load(noteStudioXmlFilePath)
        Dim notes As List(Of Note) = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note").OrderBy(Function(t) t.Attribute("Title").Value)
                Select New Note With {.Id = n.Attribute("Id").Value, .Title = n.Attribute("Title").Value, .CreationDate = DateTime.Parse(n.Attribute("CreationDate").Value), .OpenDate = DateTime.Parse(n.Attribute("OpenDate").Value), .ModificationDate = DateTime.Parse(n.Attribute("ModificationDate").Value), .Flagged = n.Attribute("Flagged").Value}).ToList
        Return notes
    End Function

    ''' <summary>
    ''' Counts the notes in one notebook. Id "0" counts every note, "1" counts those with an empty
    ''' NotebookId, and any other id counts exact matches, so "7" counts entries whose NotebookId is
    ''' "7". Returns 0 when the index file is missing.
    ''' </summary>
    Public Function CountNotes(iNotebook As Notebook) As Integer
        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        If File.Exists(noteStudioXmlFilePath) Then
            Dim xmlDocument As XDocument = XDocument.Load(noteStudioXmlFilePath)
            Dim noteQueryable As IEnumerable(Of XElement) = From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note") Select n
            If iNotebook.Id.Equals("0") Then
                'Do nothing
            ElseIf iNotebook.Id.Equals("1") Then
                noteQueryable = noteQueryable.Where(Function(t) t.Attribute("NotebookId").Value.Equals(""))
            Else
                noteQueryable = noteQueryable.Where(Function(t) t.Attribute("NotebookId").Value.Equals(iNotebook.Id.ToString()))
            End If
            Return noteQueryable.Count()
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns up to iNumber notes, newest ModificationDate first. Take returns fewer when fewer
    ''' notes exist and none for 0 or less. Returns Nothing if the index is missing.
    ''' </summary>
    Public Function GetRecentNotes(iNumber As Integer) As List(Of Note)
        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        If Not File.Exists(noteStudioXmlFilePath) Then Return Nothing
        Dim xmlDocument = XDocument.Load(noteStudioXmlFilePath)
        Dim notes As List(Of Note) = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note").OrderByDescending(Function(t) DateTime.Parse(t.Attribute("ModificationDate").Value))
                Select New Note With {.Id = n.Attribute("Id").Value, .Title = n.Attribute("Title").Value, .CreationDate = DateTime.Parse(n.Attribute("CreationDate").Value), .OpenDate = DateTime.Parse(n.Attribute("OpenDate").Value), .ModificationDate = DateTime.Parse(n.Attribute("ModificationDate").Value)}).Take(iNumber).ToList
        Return notes
    End Function

    ''' <summary>
    ''' Returns at most iNumber unflagged notes, newest OpenDate first. CBool reads the stored
    ''' Flagged text, and GetFlaggedNotes applies the opposite test, so the two lists never share a
    ''' note.
    ''' </summary>
    Public Function GetRecentlyOpenedNotes(iNumber As Integer) As List(Of Note)
        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        If Not File.Exists(noteStudioXmlFilePath) Then Return Nothing
        Dim xmlDocument = XDocument.Load(noteStudioXmlFilePath)
        Dim notes As List(Of Note) = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note").Where(Function(t) Not CBool(t.Attribute("Flagged").Value)).OrderByDescending(Function(t) DateTime.Parse(t.Attribute("OpenDate").Value))
                Select New Note With {.Id = n.Attribute("Id").Value, .Title = n.Attribute("Title").Value, .CreationDate = DateTime.Parse(n.Attribute("CreationDate").Value), .OpenDate = DateTime.Parse(n.Attribute("OpenDate").Value), .ModificationDate = DateTime.Parse(n.Attribute("ModificationDate").Value)}).Take(iNumber).ToList
        Return notes
    End Function

    ''' <summary>
    ''' Returns every flagged note, newest OpenDate first, with no limit on the count.
    ''' </summary>
    Public Function GetFlaggedNotes() As List(Of Note)
        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        If Not File.Exists(noteStudioXmlFilePath) Then Return Nothing
        Dim xmlDocument As XDocument = XDocument.Load(noteStudioXmlFilePath)
        Dim notes As List(Of Note) = (From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note").Where(Function(t) CBool(t.Attribute("Flagged").Value)).OrderByDescending(Function(t) DateTime.Parse(t.Attribute("OpenDate").Value))
                Select New Note With {.Id = n.Attribute("Id").Value, .Title = n.Attribute("Title").Value, .CreationDate = DateTime.Parse(n.Attribute("CreationDate").Value), .OpenDate = DateTime.Parse(n.Attribute("OpenDate").Value), .ModificationDate = DateTime.Parse(n.Attribute("ModificationDate").Value)}).ToList
        Return notes
    End Function

    ''' <summary>
    ''' Builds a lazy pipeline of Note objects, narrows it by the date or flag filter, then by
    ''' notebook and search text, and sorts it. It returns the list and gives its size through
    ''' oCount. When the index file is missing it returns Nothing with oCount 0.
    ''' </summary>
    Public Function GetNotes(iNotebook As Notebook, iSearchString As String, ByRef oCount As Integer, iOrderByLastChanged As Boolean, iNoteFilter As String) As List(Of Note)
        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim xmlDocument As XDocument
        Dim noteQueryable As IEnumerable(Of Note)
        ' iSearchString must not be Nothing, because Split here and the ToLower calls below need a
        ' string.
        Dim keywords() As String = iSearchString.Split(" ")

        If File.Exists(noteStudioXmlFilePath) Then
            xmlDocument = XDocument.Load(noteStudioXmlFilePath)
            ' The query is deferred: no element is parsed until Count or ToList runs, and each of
            ' them runs the whole pipeline again over the loaded document.
            noteQueryable = From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note")
                Select New Note With {.Id = n.Attribute("Id").Value, .NotebookId = n.Attribute("NotebookId").Value,
                                      .Title = n.Attribute("Title").Value, .Text = n.Attribute("Text").Value,
                                      .CreationDate = DateTime.Parse(n.Attribute("CreationDate").Value),
                                      .OpenDate = DateTime.Parse(n.Attribute("OpenDate").Value),
                                      .ModificationDate = DateTime.Parse(n.Attribute("ModificationDate").Value),
                                      .Flagged = n.Attribute("Flagged").Value}

            ' iNoteFilter is matched as exact lowercase text, and any other value, including "",
            ' applies no date or flag filter. "yesterday" keeps the notes for which
            ' Tools.CountDays against now minus one day returns 0, the same test that "today"
            ' applies against now.
            Select Case iNoteFilter
                Case "today" : noteQueryable = noteQueryable.Where(Function(n) Tools.CountDays(n.ModificationDate, Now) = 0)
                Case "yesterday" : noteQueryable = noteQueryable.Where(Function(n) Tools.CountDays(n.ModificationDate, Now.AddDays(-1)) = 0)
                Case "thisweek" : noteQueryable = noteQueryable.Where(Function(n) Tools.IsThisWeek(n.ModificationDate, Now))
                Case "flagged" : noteQueryable = noteQueryable.Where(Function(n) n.Flagged)
                Case Else
            End Select

            ' Each branch matches the search text case-insensitively against both title and body
            ' text.
            If iNotebook.Id.Equals("0") Then 'iNotebook is All Notes
                ' An empty search string keeps every note, because Contains("") is True, so the
                ' list then shows the whole notebook.
                noteQueryable = noteQueryable.Where(Function(n) n.Title.ToLower.Contains(iSearchString.ToLower) Or n.Text.ToLower.Contains(iSearchString.ToLower()))
            ElseIf iNotebook.Id.Equals("1") Then 'iNotebook is Unfiled
                ' Unfiled is stored as an empty NotebookId, which is what NewNote and
                ' UpdateNotebookByDragDrop write.
                noteQueryable = noteQueryable.Where(Function(n) n.NotebookId.Equals("") And (n.Title.ToLower.Contains(iSearchString.ToLower) Or n.Text.ToLower.Contains(iSearchString.ToLower())))
            Else
                ' Any other notebook needs an exact NotebookId match.
                noteQueryable = noteQueryable.Where(Function(n) n.NotebookId.Equals(iNotebook.Id) And (n.Title.ToLower.Contains(iSearchString.ToLower) Or n.Text.ToLower.Contains(iSearchString.ToLower())))
            End If

            ' Title order is ascending, while last-changed order puts the most recent
            ' ModificationDate first.
            If Not iOrderByLastChanged Then
                noteQueryable = noteQueryable.OrderBy(Function(n) n.Title)
            Else
                noteQueryable = noteQueryable.OrderByDescending(Function(n) n.ModificationDate)
            End If
            ' Count runs the pipeline once and ToList runs it a second time, so each pass reads
            ' Now in the date filters on its own.
            oCount = noteQueryable.Count()
            Return noteQueryable.ToList
        Else
            oCount = 0
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Fills the five counters in one pass over the index. All outputs are reset to 0 first, so a
    ''' missing index file leaves them at 0 instead of the caller's old values. The buckets are
    ''' independent: a flagged note changed today adds to All, Today and Flagged, and also to This
    ''' Week if Tools.IsThisWeek accepts it.
    ''' </summary>
    Public Sub CountNotes(ByRef oAllNotesCount As Integer, ByRef oTodayNotesCount As Integer, ByRef oYesterdayNotesCount As Integer, ByRef oThisWeekNotesCount As Integer, ByRef oFlaggedNotesCount As Integer)
        oAllNotesCount = 0
        oTodayNotesCount = 0
        oYesterdayNotesCount = 0
        oThisWeekNotesCount = 0
        oFlaggedNotesCount = 0

        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        If File.Exists(noteStudioXmlFilePath) Then
            Dim xmlDocument = XDocument.Load(noteStudioXmlFilePath)
            Dim notes As IEnumerable(Of Note) = From n In xmlDocument.Element("NoteStudio").Element("Notes").Elements("Note")
                Select New Note With {.Id = n.Attribute("Id").Value, .NotebookId = n.Attribute("NotebookId").Value,
                                      .Title = n.Attribute("Title").Value, .Text = n.Attribute("Text").Value,
                                      .CreationDate = DateTime.Parse(n.Attribute("CreationDate").Value),
                                      .OpenDate = DateTime.Parse(n.Attribute("OpenDate").Value),
                                      .ModificationDate = DateTime.Parse(n.Attribute("ModificationDate").Value),
                                      .Flagged = n.Attribute("Flagged").Value}

            For Each n As Note In notes
                oAllNotesCount += 1
                If Tools.CountDays(n.ModificationDate, Now) = 0 Then oTodayNotesCount += 1
                If Tools.CountDays(n.ModificationDate, Now.AddDays(-1)) = 0 Then oYesterdayNotesCount += 1
                If Tools.IsThisWeek(n.ModificationDate, Now) Then oThisWeekNotesCount += 1
                If n.Flagged Then oFlaggedNotesCount += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes the merged title and content to iFileName as RTF, replacing any existing file.
    ''' </summary>
    Public Sub ExportToRtf(iId As String, iTitle As String, iFileName As String)
        Dim fd As FlowDocument = MergeDocument(iId, iTitle)
        Dim tr As New TextRange(fd.ContentStart, fd.ContentEnd)
        Using fs As New FileStream(iFileName, FileMode.Create)
            tr.Save(fs, DataFormats.Rtf)
            fs.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Prints the merged document once the user confirms the print dialog.
    ''' </summary>
    Public Sub Print(iId As String, iTitle As String)
        Dim fd As FlowDocument = MergeDocument(iId, iTitle)
        Dim pd As New PrintDialog
        Dim dps As IDocumentPaginatorSource
        ' Sizing the page to the printable area and setting ColumnWidth to that full width, with
        ' no gap, keeps the content in a single column instead of the several columns FlowDocument
        ' lays out on wide pages. The 50-unit padding forms the margins.
        fd.PageHeight = pd.PrintableAreaHeight
        fd.PageWidth = pd.PrintableAreaWidth
        fd.PagePadding = New Thickness(50)
        fd.ColumnGap = 0
        fd.ColumnWidth = pd.PrintableAreaWidth
        dps = fd
        ' ShowDialog returns a nullable Boolean and only True prints. The sanitized title names
        ' the print job.
        If pd.ShowDialog Then pd.PrintDocument(dps.DocumentPaginator, Tools.SanitizeFilename(iTitle))
    End Sub

    ''' <summary>
    ''' Builds a new document that opens with the note title as a 24-point colored heading and an
    ''' empty paragraph, then appends a copy of the note's content with its hyperlinks recolored.
    ''' ExportToRtf and Print both use it.
    ''' </summary>
    Public Function MergeDocument(iId As String, iTitle As String) As FlowDocument
        Dim mergedDocument As New FlowDocument()
        Dim hyperLinks As IEnumerable(Of Hyperlink)

        'Append title
        Dim runTitle = New Run(iTitle)
        Dim runEmpty = New Run("")
        Dim paragraphTitle = New Paragraph()
        Dim paragraphNoteContent = New Paragraph()
        paragraphTitle.Margin = New Thickness(0, 0, 0, 20)
        paragraphTitle.FontSize = 24
        paragraphTitle.FontFamily = New FontFamily(Constants.constNoteFont)
        paragraphTitle.Foreground = New SolidColorBrush() With {.Color = ColorConverter.ConvertFromString(Constants.constPrintTitleColor)}
        paragraphTitle.Inlines.Add(runTitle)
        paragraphNoteContent.Inlines.Add(runEmpty)
        mergedDocument.Blocks.Add(paragraphTitle)
        mergedDocument.Blocks.Add(paragraphNoteContent)

        'Read note text
        Dim noteDocument = New FlowDocument()
        ' A Note that carries only the id is enough, because LoadNote reads nothing else.
        LoadNote(noteDocument, New Note With {.Id = iId})

        'Change hyperlink forecolor
        hyperLinks = Tools.GetVisuals(noteDocument).OfType(Of Hyperlink)
        For Each link As Hyperlink In hyperLinks
            link.Foreground = New SolidColorBrush() With {.Color = ColorConverter.ConvertFromString(Constants.constPrintLinkColor)}
        Next

        'Append to title
        Dim tr = New TextRange(noteDocument.ContentStart, noteDocument.ContentEnd)
        ' The content is copied by saving it as RTF to memory and loading that into an empty range
        ' at the end of the merged document, which keeps its formatting. Position must return to
        ' 0, or Load would start at the end of the stream and read nothing.
        Using ms As New MemoryStream()
            tr.Save(ms, DataFormats.Rtf)
            ms.Position = 0
            Dim trAppend = New TextRange(mergedDocument.ContentEnd, mergedDocument.ContentEnd)
            trAppend.Load(ms, DataFormats.Rtf)
            ms.Close()
        End Using

        'Return document
        Return mergedDocument
    End Function

    ''' <summary>
    ''' Packs one note into a zip file. It copies the XAML package to the temp folder, writes an XML
    ''' file whose Meta root holds one Note element built from GetNoteById, zips both at the archive
    ''' root, and moves the zip to iFileName under the save path. The Note element has no Text
    ''' attribute, since the XAML holds the content.
    ''' </summary>
    Public Sub ExportNoteStudioFile(iNoteId As String, iFileName As String)
        Dim noteStudioXmlFilePath As String = IO.Path.Combine(GetSavePath(), Constants.constNoteStudioXmlFileName)
        Dim NotesDirectoryPath As String = IO.Path.Combine(GetSavePath(), Constants.constNotesSubDir)
        Dim noteFilePath As String
        Dim tempNoteFilePath As String
        Dim tempNoteStudioFilePath As String
        Dim tempPath = Path.GetTempPath()
        noteFilePath = IO.Path.Combine(NotesDirectoryPath, iNoteId & ".xaml")
        tempNoteFilePath = IO.Path.Combine(tempPath, iNoteId & ".xaml")
        tempNoteStudioFilePath = IO.Path.Combine(tempPath, iNoteId & ".xml")
        Dim tempNoteZipFilePath As String = IO.Path.Combine(tempPath, iNoteId & ".zip")
        ' Overwrite is True, so a copy left by an earlier export does not stop this one.
        File.Copy(noteFilePath, tempNoteFilePath, True)

        'Read note from Xml
        Dim exportedNote As Note = GetNoteById(iNoteId)

        ' The Meta file is created only when absent. If a file of that name already sits in the
        ' temp folder, this note is appended to what it holds.
        If Not File.Exists(tempNoteStudioFilePath) Then
            Dim metaElement As New XElement(XName.Get("Meta", ""))
            metaElement.Add("")
            metaElement.Save(tempNoteStudioFilePath)
        End If

        'Save to Temp note studio Xml file
        Dim xmlDocument = XDocument.Load(tempNoteStudioFilePath)
        xmlDocument.Element("Meta").Add(
            New XElement("Note",
                         New XAttribute("Id", exportedNote.Id),
                         New XAttribute("NotebookId", exportedNote.NotebookId),
                         New XAttribute("Title", exportedNote.Title),
                         New XAttribute("CreationDate", exportedNote.CreationDate),
                         New XAttribute("OpenDate", exportedNote.OpenDate),
                         New XAttribute("ModificationDate", exportedNote.ModificationDate),
                         New XAttribute("Flagged", exportedNote.Flagged),
                         New XAttribute("Width", exportedNote.Width),
                         New XAttribute("Height", exportedNote.Height),
                         New XAttribute("Top", exportedNote.Top),
                         New XAttribute("Left", exportedNote.Left),
                         New XAttribute("Maximized", exportedNote.Maximized)
                        ))
        xmlDocument.Save(tempNoteStudioFilePath)

        'Create Zip
        Using zip As New ZipFile
            ' The empty directory name puts both files at the archive root. ImportNoteStudioFile
            ' reads the first entry's name, and adding the XAML first makes that name <id>.xaml.
            zip.AddFile(tempNoteFilePath, "")
            zip.AddFile(tempNoteStudioFilePath, "")
            zip.Save(tempNoteZipFilePath)
            ' tempNoteZipFilePath is already absolute, so Path.Combine returns it unchanged.
            ' iFileName is combined with the save path, and a rooted iFileName replaces that path.
            ' File.Move throws if the target exists, which leaves the zip in temp.
            File.Move(IO.Path.Combine(tempPath, tempNoteZipFilePath), IO.Path.Combine(GetSavePath(), iFileName))
        End Using

        'Delete temporary files
        File.Delete(tempNoteFilePath)
        File.Delete(tempNoteStudioFilePath)
    End Sub

    ''' <summary>
    ''' Recreates a note from a file made by ExportNoteStudioFile. It extracts the file to the temp
    ''' folder, loads the XAML package into a new document, takes the title from the Meta XML, and
    ''' saves the note through NewNote under a fresh id in the unfiled notebook.
    ''' </summary>
    Public Sub ImportNoteStudioFile(iNoteStudioFile As String)
        Dim tempFilesPath = Path.GetTempPath()
        Dim zipRoot As String = ""
        Using zip As ZipFile = ZipFile.Read(iNoteStudioFile)
            ' The first entry's name gives the base name of both extracted files; for an export of
            ' id abc it is abc.xaml, which yields abc.
            zipRoot = zip.ElementAt(0).FileName
            ' Each entry's full path must stay inside the temp folder. The base gets a trailing
            ' separator so that a sibling folder whose name starts with the same text fails
            ' StartsWith. Any entry outside aborts the import before ExtractAll writes anything.
            Dim extractBasePath As String = Path.GetFullPath(tempFilesPath)
            If Not extractBasePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then extractBasePath &= Path.DirectorySeparatorChar
            For Each entry As ZipEntry In zip
                Dim entryFullPath As String = Path.GetFullPath(IO.Path.Combine(extractBasePath, entry.FileName))
                If Not entryFullPath.StartsWith(extractBasePath, StringComparison.OrdinalIgnoreCase) Then
                    Throw New InvalidDataException("Zip entry '" & entry.FileName & "' lies outside the extraction folder.")
                End If
            Next
            ' Files of the same names already in temp are overwritten.
            zip.ExtractAll(tempFilesPath, ExtractExistingFileAction.OverwriteSilently)
        End Using
        ' Split keeps the text before the first dot, so "abc.xaml" gives "abc". An id without dots
        ' survives whole.
        Dim tempFileName() = zipRoot.Split(".")
        zipRoot = tempFileName(0)

        'Create Note
        Dim id = Guid.NewGuid().ToString
        Dim noteDocument = New FlowDocument()
        Dim tr = New TextRange(noteDocument.ContentStart, noteDocument.ContentEnd)
        Using fs As New FileStream(IO.Path.Combine(tempFilesPath, zipRoot & ".xaml"), FileMode.Open)
            tr.Load(fs, DataFormats.XamlPackage)
        End Using
        Dim xmlDocument = XDocument.Load(IO.Path.Combine(tempFilesPath, zipRoot & ".xml"))
        ' FirstOrDefault gives Nothing when Meta holds no Note element, and ToString on it then
        ' throws.
        Dim title As String = xmlDocument.Element("Meta").Elements("Note").Select(Function(t) t.Attribute("Title").Value).FirstOrDefault().ToString()
        Dim newTitle As String = title & " (Imported)"
        ' The suffix grows until the title is free: if "Plan (Imported)" exists, the loop tries
        ' "Plan (Imported) (1)", then "Plan (Imported) (1) (1)".
        While NoteExists(newTitle)
            newTitle &= " (1)"
        End While
        ' The empty notebook id files the note as Unfiled, and NewNote also copies its plain text
        ' into the index for searching.
        NewNote(noteDocument, id, newTitle, "")

        'Delete temp files
        File.Delete(IO.Path.Combine(tempFilesPath, zipRoot & ".xaml"))
        File.Delete(IO.Path.Combine(tempFilesPath, zipRoot & ".xml"))
    End Sub

End Class
