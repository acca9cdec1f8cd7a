' Keeps notebook records as Notebook elements under NoteStudio/Notebooks in one XML structure file
' found through Tools.GetSavePath(). Each method rebuilds that path and loads the whole document.
' Each change saves it back at once, so no state is held between calls. Notes sit in a sibling
' Notes section and point to a notebook through a NotebookId attribute. RemoveNotebook only clears
' those references and DeleteNotebook only drops the notebook element, so deleting a notebook
' fully takes both calls. Ids and titles are matched by exact, case-sensitive comparison.
Imports System.IO
Public Class NotebookHelper

	Public Sub SaveNotebook(iNotebook As Notebook)
		' The file must already exist with NoteStudio/Notebooks in it. Nothing checks for an
		' existing id or title, so NotebookExists can be called first.
		Dim xmlStructureFilePath As String = Path.Combine(Tools.GetSavePath(), Constants.constNoteStudioXmlFileName)
		Dim noteStudioStructureDocument As XDocument = XDocument.Load(xmlStructureFilePath)
		' CreationDate is written by XAttribute in XML date format, which DateTime.Parse in
		' GetNotebooks reads back.
		Dim newNotebook As New XElement("Notebook", New XAttribute("Id", iNotebook.Id), New XAttribute("Title", iNotebook.Title), New XAttribute("CreationDate", iNotebook.CreationDate))
		noteStudioStructureDocument.Element("NoteStudio").Element("Notebooks").Add(newNotebook)
		noteStudioStructureDocument.Save(xmlStructureFilePath)
	End Sub

	Public Sub RemoveNotebook(iNotebookId As String)
		Dim xmlStructureFilePath As String = Path.Combine(Tools.GetSavePath(), Constants.constNoteStudioXmlFileName)
		If (File.Exists(xmlStructureFilePath)) Then
			Dim document As XDocument = XDocument.Load(xmlStructureFilePath)
			' Every Note needs a NotebookId attribute here, or reading its Value fails.
			Dim notesWithRemovedNotebook As List(Of XElement) = (From x As XElement In document.Element("NoteStudio").Element("Notes").Elements("Note") Where x.Attribute("NotebookId").Value.Equals(iNotebookId) Select x).ToList()
			For Each note In notesWithRemovedNotebook
				' The attribute is kept but emptied, so these notes still carry a NotebookId and
				' simply match no notebook.
				note.SetAttributeValue("NotebookId", "")
			Next
			document.Save(xmlStructureFilePath)
		End If
	End Sub

	Public Function GetNotebooks(ByRef oTotalNotebooks As Integer) As List(Of Notebook)
		Dim xmlStructureFilePath As String = Path.Combine(Tools.GetSavePath(), Constants.constNoteStudioXmlFileName)
		Dim notebooks As New List(Of Notebook)
		If (File.Exists(xmlStructureFilePath)) Then
			Dim noteStudioStructureDocument As XDocument = XDocument.Load(xmlStructureFilePath)
			Try
				' One element with a missing attribute or an unparsable CreationDate makes the
				' whole call return an empty list.
				notebooks = (From x As XElement In noteStudioStructureDocument.Element("NoteStudio").Element("Notebooks").Elements("Notebook") Order By x.Attribute("Title").Value Select New Notebook With {
					.Id = x.Attribute("Id").Value,
					.Title = x.Attribute("Title").Value,
					.CreationDate = DateTime.Parse(x.Attribute("CreationDate").Value)
				}).ToList()
				' The count is set only on success; with no file or a bad element the caller's
				' variable keeps its old value.
				oTotalNotebooks = notebooks.Count
				Return notebooks
			Catch ex As Exception
				Return notebooks
			End Try
		Else
			Return notebooks
		End If
	End Function

	''' <summary>
	''' Same list as the other overload, sorted by title, with the count dropped.
	''' </summary>
	Public Function GetNotebooks() As List(Of Notebook)
		Dim totalNotebooks As Integer
		Return GetNotebooks(totalNotebooks)
	End Function

	Public Function NotebookExists(iNotebook As Notebook) As Boolean
		Dim exists As Boolean = False
		For Each n In GetNotebooks()
			' The match depends on how Notebook defines Equals. The loop runs to the end, so the
			' result is true if any notebook matches.
			If n.Equals(iNotebook) Then
				exists = True
			End If
		Next
		Return exists
	End Function

	Public Sub DeleteNotebook(iNotebookId As String)
		Dim xmlStructureFilePath As String = Path.Combine(Tools.GetSavePath(), Constants.constNoteStudioXmlFileName)
		Dim noteStudioStructureDocument As XDocument = XDocument.Load(xmlStructureFilePath)
		' Single throws when no notebook or more than one has this id.
		Dim noteBookElementToRemove As XElement = (From x As XElement In noteStudioStructureDocument.Element("NoteStudio").Element("Notebooks").Elements("Notebook") Where x.Attribute("Id").Value.Equals(iNotebookId) Select x).Single()
		noteBookElementToRemove.Remove()
		noteStudioStructureDocument.Save(xmlStructureFilePath)
	End Sub

	Public Sub UpdateNotebook(iOldTitle As String, iNewTitle As String)
		Dim xmlStructureFilePath As String = Path.Combine(Tools.GetSavePath(), Constants.constNoteStudioXmlFileName)
		Dim d As XDocument = XDocument.Load(xmlStructureFilePath)
		' Titles act as keys here: with zero or two notebooks titled iOldTitle, Single throws and
		' nothing is saved.
		Dim notebookToChange As XElement = (From x As XElement In d.Element("NoteStudio").Element("Notebooks").Elements("Notebook")
											Where x.Attribute("Title").Value.Equals(iOldTitle) Select x).Single()
		notebookToChange.SetAttributeValue("Title", iNewTitle)
		d.Save(xmlStructureFilePath)
	End Sub

	Public Function GetNotebookId(iNotebookTitle As String) As String
		Dim xmlStructureFilePath As String = Path.Combine(Tools.GetSavePath(), Constants.constNoteStudioXmlFileName)
		Dim d As XDocument = XDocument.Load(xmlStructureFilePath)
		' Only the query is guarded: no match or a duplicate title gives Nothing, but a missing
		' file still throws from Load.
		Try
			Dim notebook As XElement = (From x As XElement In d.Element("NoteStudio").Element("Notebooks").Elements("Notebook")
										Where x.Attribute("Title").Value.Equals(iNotebookTitle) Select x).Single()
			Return notebook.Attribute("Id").Value
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Function GetNotebookTitle(iNotebookId As String) As String
		Dim xmlStructureFilePath As String = Path.Combine(Tools.GetSavePath(), Constants.constNoteStudioXmlFileName)
		Dim d As XDocument = XDocument.Load(xmlStructureFilePath)
		' Gives Nothing for an unknown or repeated id.
		Try
			Dim notebook As XElement = (From x As XElement In d.Element("NoteStudio").Element("Notebooks").Elements("Notebook")
										Where x.Attribute("Id").Value.Equals(iNotebookId) Select x).Single()
			Return notebook.Attribute("Title").Value
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

End Class
