Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Microsoft.Win32

''' <summary>
''' The window of one note. Its Title is the note's title, by which the main window finds it. Every
''' change is saved after a short pause and on closing; a title that is empty or taken is not
''' saved and keeps the window open until it is mended.
''' </summary>
Public Class NoteWindow

    Private mNote As Note
    Private mSaveTimer As New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(1)}
    Private mContentChanged As Boolean
    Private mBoundsChanged As Boolean
    Private mLoading As Boolean = True
    Private mDeleted As Boolean

    ''' <summary>
    ''' True while the window holds a change it could not save.
    ''' </summary>
    Public Property RequiresAttention As Boolean

    Public ReadOnly Property NoteId As String
        Get
            Return mNote.Id
        End Get
    End Property

    Private ReadOnly Property ViewModel As NoteWindowViewModel
        Get
            Return CType(DataContext, NoteWindowViewModel)
        End Get
    End Property

    ''' <summary>
    ''' A new note is added to the store at once; an existing one is loaded by its title, which
    ''' throws when no note has it.
    ''' </summary>
    Public Sub New(ByVal iTitle As String, ByVal iText As String, ByVal iNotebookTitle As String, ByVal iSearchText As String, ByVal iIsNew As Boolean)
        InitializeComponent()
        Dim nh As New NoteHelper
        Dim nbh As New NotebookHelper
        MinWidth = constMinimumNoteWidth
        MinHeight = constMinimumNoteHeight
        XAMLRichTextBox.FontFamily = New FontFamily(constNoteFont)
        XAMLRichTextBox.FontSize = constDefaultFontSize + My.Settings.FontSizeCorrection
        MetroNotification.Hide()
        DataContext = New NoteWindowViewModel(Me)
        ViewModel.InitialTitle = iTitle
        ViewModel.InitialText = iText

        If iIsNew Then
            mNote = New Note With {.Id = Guid.NewGuid().ToString(), .Title = iTitle, .NotebookId = If(nbh.GetNotebookId(iNotebookTitle), ""),
                                   .Width = constDefaultNoteWidth, .Height = constDefaultNoteHeight, .Top = constDefaultNoteTop, .Left = constDefaultNoteLeft}
            If iText <> "" Then XAMLRichTextBox.Document = New FlowDocument(New Paragraph(New Run(iText)))
            nh.NewNote(XAMLRichTextBox.Document, mNote.Id, mNote.Title, mNote.NotebookId)
        Else
            mNote = nh.GetNote(iTitle)
            nh.LoadNote(XAMLRichTextBox.Document, mNote)
            nh.UpdateOpenDate(mNote.Id)
        End If

        Title = mNote.Title
        Width = Math.Max(mNote.Width, constMinimumNoteWidth)
        Height = Math.Max(mNote.Height, constMinimumNoteHeight)
        Top = mNote.Top
        Left = mNote.Left
        If mNote.Maximized Then WindowState = WindowState.Maximized

        ViewModel.RefreshNotebooks()
        SelectNoteNotebook()
        ViewModel.TitleText = mNote.Title
        ViewModel.SearchText = iSearchText
        AddHandler ViewModel.PropertyChanged, AddressOf ViewModel_PropertyChanged
        AddHandler mSaveTimer.Tick, AddressOf SaveTimer_Tick
        mLoading = False
    End Sub

#Region " Saving "

    ''' <summary>
    ''' The notebook chosen in the window; the "Unfiled" entry (Id "0") is stored as no notebook.
    ''' </summary>
    Private Function SelectedNotebookId() As String
        If ViewModel.SelectedNotebook Is Nothing OrElse ViewModel.SelectedNotebook.Id = "0" Then Return ""
        Return ViewModel.SelectedNotebook.Id
    End Function

    Private Sub ScheduleSave()
        mSaveTimer.Stop()
        mSaveTimer.Start()
    End Sub

    Private Sub SaveTimer_Tick(sender As Object, e As EventArgs)
        mSaveTimer.Stop()
        If mContentChanged Then
            SaveNote()
        ElseIf mBoundsChanged Then
            mBoundsChanged = False
            Call New NoteHelper().UpdateNoteParameters(mNote.Id, Width, Height, Top, Left, WindowState = WindowState.Maximized)
        End If
    End Sub

    ''' <summary>
    ''' Saves text, title, notebook and place, unless the title is empty or another note has it.
    ''' Returns False when the note could not be saved; the window then needs attention.
    ''' </summary>
    Public Function SaveNote() As Boolean
        mSaveTimer.Stop()
        If mDeleted Then Return True
        Dim nh As New NoteHelper
        Dim newTitle As String = If(ViewModel.TitleText, "")
        If newTitle.Trim() = "" Then
            Return RefuseSave(constTitleMissingErrorTitle, constTitleMissingErrorBody)
        ElseIf newTitle <> mNote.Title AndAlso nh.NoteExists(newTitle) Then
            Return RefuseSave(constTitleInUseErrorTitle, constTitleInUseErrorBody)
        End If
        MakeLinks()
        Try
            nh.UpdateNote(XAMLRichTextBox.Document, mNote.Id, newTitle, SelectedNotebookId(), Width, Height, Top, Left, WindowState = WindowState.Maximized)
        Catch ex As IOException When (ex.HResult And &HFFFF) = 112 OrElse (ex.HResult And &HFFFF) = 39
            Return RefuseSave(constCannotSaveNoteNotEnoughDiskSpaceErrorTitle, constCannotSaveNoteNotEnoughDiskSpaceErrorBody)
        End Try
        mContentChanged = False
        mBoundsChanged = False
        If RequiresAttention Then
            RequiresAttention = False
            MetroNotification.Hide()
        End If
        mNote.Title = newTitle
        mNote.NotebookId = SelectedNotebookId()
        Title = newTitle
        Dim mainViewModel = CType(Application.Current.MainWindow.DataContext, MainWindowViewModel)
        mainViewModel.RefreshNotes()
        mainViewModel.RefreshJumpList()
        Return True
    End Function

    Private Function RefuseSave(ByVal iTitle As String, ByVal iBody As String) As Boolean
        RequiresAttention = True
        MetroNotification.Show(iTitle, iBody)
        Return False
    End Function

    ''' <summary>
    ''' Shows the notebook that the store holds for the note, after it was dropped on one in the
    ''' main window; nothing is saved.
    ''' </summary>
    Public Sub ShowStoredNotebook()
        mNote.NotebookId = New NoteHelper().GetNoteById(mNote.Id).NotebookId
        SelectNoteNotebook()
    End Sub

    ''' <summary>
    ''' Selects the note's notebook in the box by Id, or Unfiled when the note has none.
    ''' </summary>
    Private Sub SelectNoteNotebook()
        ViewModel.SelectedNotebook = If(ViewModel.Notebooks.FirstOrDefault(Function(nb) nb.Id = mNote.NotebookId), ViewModel.Notebooks(0))
    End Sub

    ''' <summary>
    ''' Closes the window of a deleted note without saving it.
    ''' </summary>
    Public Sub CloseWithoutSaving()
        mDeleted = True
        RequiresAttention = False
        Close()
    End Sub

    ''' <summary>
    ''' A new list of notebooks is no change: the box empties while the list is replaced, and a
    ''' deleted notebook has already left its notes unfiled in the store.
    ''' </summary>
    Private Sub ViewModel_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName = "Notebooks" AndAlso Not ViewModel.Notebooks.Any(Function(nb) nb.Id = mNote.NotebookId) Then
            mNote.NotebookId = ""
        ElseIf e.PropertyName = "TitleText" OrElse (e.PropertyName = "SelectedNotebook" AndAlso ViewModel.SelectedNotebook IsNot Nothing AndAlso SelectedNotebookId() <> mNote.NotebookId) Then
            mContentChanged = True
            ScheduleSave()
        End If
    End Sub

    ''' <summary>
    ''' Runs a change of the document that is no edit of the note, such as making or recolouring
    ''' links.
    ''' </summary>
    Public Sub ChangeWithoutEdit(ByVal iChange As Action)
        Dim wasLoading As Boolean = mLoading
        mLoading = True
        iChange()
        mLoading = wasLoading
    End Sub

    Private Sub XAMLRichTextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        If mLoading Then Exit Sub
        mContentChanged = True
        ScheduleSave()
    End Sub

    ''' <summary>
    ''' Placing the window while it opens is no change.
    ''' </summary>
    Private Sub NoteWindow_BoundsChanged(sender As Object, e As EventArgs)
        If mLoading OrElse Not IsLoaded Then Exit Sub
        mBoundsChanged = True
        ScheduleSave()
    End Sub

    ''' <summary>
    ''' Closing saves the note; a note that can't be saved keeps its window open.
    ''' </summary>
    Private Sub NoteWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs)
        If mContentChanged AndAlso Not SaveNote() Then
            e.Cancel = True
            Exit Sub
        End If
        If mBoundsChanged AndAlso Not mDeleted Then Call New NoteHelper().UpdateNoteParameters(mNote.Id, Width, Height, Top, Left, WindowState = WindowState.Maximized)
        mSaveTimer.Stop()
        ViewModel.Dispose()
    End Sub

#End Region

#Region " Links "

    ''' <summary>
    ''' The part of a word that is a link: a URL or file link, a mail address, or, while wiki words
    ''' are enabled, a wiki word. Nothing when the word holds none.
    ''' </summary>
    Private Function FindLink(ByVal iWord As String) As Match
        For Each linkMatch In {Regex.Match(iWord, constUrlRegex), Regex.Match(iWord, constMailRegex, RegexOptions.IgnoreCase),
                               If(My.Settings.EnableWikiWords, Regex.Match(iWord, constWikiWordRegex), Match.Empty)}
            If linkMatch.Success Then Return linkMatch
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Turns each finished word (one followed by white space, or ending its paragraph, that the
    ''' caret is not in) that holds a link into a Hyperlink in LinkColor. A new link splits its run,
    ''' so the runs are read again after each one.
    ''' </summary>
    Private Sub MakeLinks()
        ChangeWithoutEdit(Sub()
                              Do While MakeNextLink()
                              Loop
                          End Sub)
    End Sub

    Private Function MakeNextLink() As Boolean
        For Each textRun In Tools.GetVisuals(XAMLRichTextBox.Document).OfType(Of Run)().ToList()
            If Tools.FindAncestor(Of Hyperlink)(textRun) IsNot Nothing Then Continue For
            Dim endsParagraph As Boolean = New TextRange(textRun.ContentEnd, textRun.ContentEnd.Paragraph.ContentEnd).Text = ""
            Dim caretOffset As Integer = textRun.ContentStart.GetOffsetToPosition(XAMLRichTextBox.CaretPosition)
            For Each word As Match In Regex.Matches(textRun.Text, If(endsParagraph, "\S+(?=\s|$)", "\S+(?=\s)"))
                If caretOffset >= word.Index AndAlso caretOffset <= word.Index + word.Length Then Continue For
                Dim linkMatch As Match = FindLink(word.Value)
                If linkMatch IsNot Nothing Then
                    Dim linkStart As TextPointer = textRun.ContentStart.GetPositionAtOffset(word.Index + linkMatch.Index)
                    Dim link As New Hyperlink(linkStart, linkStart.GetPositionAtOffset(linkMatch.Length))
                    link.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString(ViewModel.LinkColor), Color))
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Ctrl+click opens the link under the pointer.
    ''' </summary>
    Private Sub XAMLRichTextBox_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        If Keyboard.Modifiers <> ModifierKeys.Control Then Exit Sub
        Dim position As TextPointer = XAMLRichTextBox.GetPositionFromPoint(e.GetPosition(XAMLRichTextBox), False)
        If position Is Nothing Then Exit Sub
        Dim link As Hyperlink = Tools.FindAncestor(Of Hyperlink)(position.Parent)
        If link Is Nothing Then Exit Sub
        e.Handled = True
        OpenLink(New TextRange(link.ContentStart, link.ContentEnd).Text)
    End Sub

    ''' <summary>
    ''' A URL opens in its program, a mail address as mailto:, a wiki word as the note of that
    ''' title. A file link whose file is gone is reported.
    ''' </summary>
    Private Sub OpenLink(ByVal iLink As String)
        If Regex.IsMatch(iLink, constUrlRegex) Then
            If iLink.StartsWith("file:") Then
                Dim localPath As String = New Uri(iLink).LocalPath
                If Not File.Exists(localPath) AndAlso Not Directory.Exists(localPath) Then
                    MetroNotification.Show(constDeadLinkErrorTitle, constDeadLinkErrorBody, constShowNotificationSeconds)
                    Exit Sub
                End If
            End If
            Process.Start(iLink)
        ElseIf Regex.IsMatch(iLink, constMailRegex, RegexOptions.IgnoreCase) Then
            Process.Start("mailto:" & iLink)
        Else
            CType(Application.Current.MainWindow, MainWindow).OpenNote(iLink)
        End If
    End Sub

#End Region

#Region " Share "

    Private Sub ButtonPrint_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPrint.Click
        SaveNote()
        Call New NoteHelper().Print(mNote.Id, mNote.Title)
    End Sub

    ''' <summary>
    ''' Exports the note in the program's own format, which Import reads back, or as RTF.
    ''' </summary>
    Private Sub ButtonExport_Click(sender As Object, e As RoutedEventArgs) Handles ButtonExport.Click
        SaveNote()
        Dim sfd As New SaveFileDialog With {
            .Filter = constAppName & " file (*." & constNoteStudioExportExtension & ")|*." & constNoteStudioExportExtension & "|RTF file (*.rtf)|*.rtf",
            .FileName = Tools.SanitizeFilename(mNote.Title)}
        If String.IsNullOrEmpty(My.Settings.LastExportDirectory) Then
            sfd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Else
            sfd.InitialDirectory = My.Settings.LastExportDirectory
        End If
        If sfd.ShowDialog(Me) Then
            My.Settings.LastExportDirectory = Path.GetDirectoryName(sfd.FileName)
            My.Settings.Save()
            Dim nh As New NoteHelper
            If sfd.FilterIndex = 1 Then
                ' The dialog has confirmed overwriting; File.Move in the export refuses an existing file.
                File.Delete(sfd.FileName)
                nh.ExportNoteStudioFile(mNote.Id, sfd.FileName)
            Else
                nh.ExportToRtf(mNote.Id, mNote.Title, sfd.FileName)
            End If
        End If
    End Sub

#End Region

#Region " Window "

    Private Sub NoteWindow_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Escape AndAlso My.Settings.PressingEscapeClosesNotes Then Close()
    End Sub

    Private Sub XAMLRichTextBox_ScrollChanged(sender As Object, e As ScrollChangedEventArgs)
        ViewModel.RefreshSearchAfterScroll()
    End Sub

    ''' <summary>
    ''' Any click in this window drops Topmost from every window in the application.
    ''' </summary>
    Private Sub NoteWindow_MouseDown(sender As Object, e As MouseButtonEventArgs)
        For Each lWindow As Window In Application.Current.Windows
            lWindow.Topmost = False
        Next
    End Sub

    Private mTopmostTimer As New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(1)}

    ''' <summary>
    ''' Brings the window in front, then drops Topmost after a second, so it does not stay above
    ''' other windows.
    ''' </summary>
    Public Sub SetTopmost()
        Show()
        Topmost = True
        AddHandler mTopmostTimer.Tick, AddressOf TopmostTimer_Tick
        mTopmostTimer.Start()
    End Sub

    Private Sub TopmostTimer_Tick(sender As Object, e As EventArgs)
        mTopmostTimer.Stop()
        RemoveHandler mTopmostTimer.Tick, AddressOf TopmostTimer_Tick
        Topmost = False
    End Sub

#End Region

End Class
