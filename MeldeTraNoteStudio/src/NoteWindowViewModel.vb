' Drives one note window: bound properties feed its panels, search box and notebook picker, and
' the ICommand properties carry the window's actions. Each change to SearchText restarts a short
' timer. When the timer fires, the search runs on the UI thread, walks the rich text document for
' every typed word, counts the matches and collects rectangles for the visible ones in
' SearchRectangles. The constructor ties this object to its NoteWindow and subscribes to the main
' window view model's notebook and theme events, which rebuild the notebook list and recolour
' links. Dispose must be called to undo those subscriptions and release the timer.
Imports MeldeTra.WPFTools
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Input
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Timers


Public Class NoteWindowViewModel
    Inherits BaseViewModel

    Private mNotebookTitle As String
    Public Property NotebookTitle() As String
        Get
            Return Me.mNotebookTitle
        End Get
        Set(ByVal value As String)
            Me.mNotebookTitle = value
            NotifyPropertyChanged("NotebookTitle")
        End Set
    End Property

    Private mInitialTitle As String
    Public Property InitialTitle() As String
        Get
            Return Me.mInitialTitle
        End Get
        Set(ByVal value As String)
            Me.mInitialTitle = value
            NotifyPropertyChanged("InitialTitle")
        End Set
    End Property

    Private mInitialText As String
    Public Property InitialText() As String
        Get
            Return Me.mInitialText
        End Get
        Set(ByVal value As String)
            Me.mInitialText = value
            NotifyPropertyChanged("InitialText")
        End Set
    End Property

    ''' <summary>
    ''' Taken from the window in the constructor; search, clearing of formatting and link
    ''' recolouring all act on this control's document.
    ''' </summary>
    Private mXAMLRichTextBox As System.Windows.Controls.RichTextBox
    Public Property XAMLRichTextBox() As System.Windows.Controls.RichTextBox
        Get
            Return Me.mXAMLRichTextBox
        End Get
        Set(ByVal value As System.Windows.Controls.RichTextBox)
            Me.mXAMLRichTextBox = value
            NotifyPropertyChanged("XAMLRichTextBox")
        End Set
    End Property

    ''' <summary>
    ''' The owning window, which supplies the note id and title and performs the save, close and
    ''' notifications the commands ask for.
    ''' </summary>
    Private mNoteWindow As NoteWindow

    ''' <summary>
    ''' Holds the recipients parsed by the last send; the background send itself works on a local
    ''' copy.
    ''' </summary>
    Private mRecipients As String()

    ''' <summary>
    ''' Rebuilt as a whole by RefreshNotebooks, where index 0 is always the Unfiled entry with Id
    ''' "0".
    ''' </summary>
    Private mNotebooks As ObservableCollection(Of Notebook)
    Public Property Notebooks() As ObservableCollection(Of Notebook)
        Get
            Return Me.mNotebooks
        End Get
        Set(ByVal value As ObservableCollection(Of Notebook))
            Me.mNotebooks = value
            NotifyPropertyChanged("Notebooks")
        End Set
    End Property

    Private mSelectedNotebook As Notebook
    Public Property SelectedNotebook() As Notebook
        Get
            Return Me.mSelectedNotebook
        End Get
        Set(ByVal value As Notebook)
            Me.mSelectedNotebook = value
            ' A Nothing value, or a notebook without a title, throws here and the exception is
            ' swallowed, so SelectedNotebook still changes while SelectedNotebookUpper keeps its
            ' previous text.
            Try
                Me.SelectedNotebookUpper = value.Title.ToUpper
            Catch ex As Exception
            End Try
            NotifyPropertyChanged("SelectedNotebook")
        End Set
    End Property

    Private mSelectedNotebookUpper As String
    Public Property SelectedNotebookUpper() As String
        Get
            Return Me.mSelectedNotebookUpper
        End Get
        Set(ByVal value As String)
            Me.mSelectedNotebookUpper = value
            NotifyPropertyChanged("SelectedNotebookUpper")
        End Set
    End Property

    Private mSearchText As String
    Public Property SearchText() As String
        Get
            Return Me.mSearchText
        End Get
        Set(ByVal value As String)
            Me.mSearchText = value
            NotifyPropertyChanged("SearchText")
            ' Stopping before starting restarts the countdown, so the search runs once, one
            ' interval after the last change: five letters typed 0.1 s apart give a single search
            ' about 0.2 s after the fifth.
            Me.mSearchTimer.Stop()
            Me.mSearchTimer.Start()

        End Set
    End Property


    ''' <summary>
    ''' Field initializers run before this body, so mSearchTimer already exists when its interval is
    ''' set; the main window's DataContext must already be a MainWindowViewModel or the casts throw.
    ''' </summary>
    Sub New(ByRef iNoteWindow As NoteWindow)
        Me.AnimationDuration = Constants.constAnimationDuration
        Me.NumberMatches = 0
        Me.mNoteWindow = iNoteWindow
        Me.XAMLRichTextBox = iNoteWindow.XAMLRichTextBox
        Me.LinkColor = My.Settings.AccentColor
        ' 0.2 seconds becomes an interval of 200 milliseconds.
        Me.mSearchTimer.Interval = TimeSpan.FromSeconds(Me.mSearchSleepSeconds).TotalMilliseconds
        AddHandler Me.mSearchTimer.Elapsed, AddressOf Me.SearchTimerHandler
        AddHandler CType(Application.Current.MainWindow.DataContext, MainWindowViewModel).NotebooksChangedEvent, AddressOf NotebookChangedEventHandler
        AddHandler CType(Application.Current.MainWindow.DataContext, MainWindowViewModel).ThemeChangedEvent, AddressOf ThemeChangedEventHandler
        ' The main panel starts in front; after each panel command exactly one of the three panels
        ' has ZIndex 1.
        Me.MainPanelZIndex = 1
        Me.TextPanelZIndex = 0
        Me.SharePanelZIndex = 0
        Me.SearchBoxVisible = False

    End Sub

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, which is why SearchTimerHandler
    ''' hands the search to the dispatcher.
    ''' </summary>
    Private mSearchTimer As New Timers.Timer
    Private mSearchSleepSeconds As Double = 0.2

    ''' <summary>
    ''' Each entry is one visible match's box in the root visual's coordinates; DoSearch adds
    ''' entries and ClearSearch empties the collection.
    ''' </summary>
    Private mSearchRectangles As New ObservableCollection(Of Windows.Rect)
    Public Property SearchRectangles() As ObservableCollection(Of Windows.Rect)
        Get
            Return Me.mSearchRectangles
        End Get
        Set(ByVal value As ObservableCollection(Of Windows.Rect))
            Me.mSearchRectangles = value
            NotifyPropertyChanged("SearchRectangles")
        End Set
    End Property

    Private mSearchHasKeyboardFocus As Boolean
    Public Property SearchHasKeyboardFocus() As Boolean
        Get
            Return Me.mSearchHasKeyboardFocus
        End Get
        Set(ByVal value As Boolean)
            Me.mSearchHasKeyboardFocus = value
            NotifyPropertyChanged("SearchHasKeyboardFocus")
        End Set
    End Property


    Private mMainPanelZIndex As Integer
    Public Property MainPanelZIndex() As Integer
        Get
            Return Me.mMainPanelZIndex
        End Get
        Set(ByVal value As Integer)
            Me.mMainPanelZIndex = value
            NotifyPropertyChanged("MainPanelZIndex")
        End Set
    End Property

    Private mTextPanelZIndex As Integer
    Public Property TextPanelZIndex() As Integer
        Get
            Return Me.mTextPanelZIndex
        End Get
        Set(ByVal value As Integer)
            Me.mTextPanelZIndex = value
            NotifyPropertyChanged("TextPanelZIndex")
        End Set
    End Property


    Private mSharePanelZIndex As Integer
    Public Property SharePanelZIndex() As Integer
        Get
            Return Me.mSharePanelZIndex
        End Get
        Set(ByVal value As Integer)
            Me.mSharePanelZIndex = value
            NotifyPropertyChanged("SharePanelZIndex")
        End Set
    End Property

    Private mSearchBoxVisible As Boolean
    Public Property SearchBoxVisible() As Boolean
        Get
            Return Me.mSearchBoxVisible
        End Get
        Set(ByVal value As Boolean)
            Me.mSearchBoxVisible = value
            NotifyPropertyChanged("SearchBoxVisible")
        End Set
    End Property

    Private mAnimationDuration As Integer
    Public Property AnimationDuration() As Integer
        Get
            Return Me.mAnimationDuration
        End Get
        Set(ByVal value As Integer)
            Me.mAnimationDuration = value
            NotifyPropertyChanged("AnimationDuration")
        End Set
    End Property

    Private mTitleText As String

    Public Property TitleText() As String
        Get
            Return Me.mTitleText
        End Get
        Set(ByVal value As String)
            Me.mTitleText = value
            NotifyPropertyChanged("TitleText")
        End Set
    End Property

    Private mLinkColor As String
    Public Property LinkColor() As String
        Get
            Return Me.mLinkColor
        End Get
        Set(ByVal value As String)
            Me.mLinkColor = value
            NotifyPropertyChanged("LinkColor")
        End Set
    End Property

    Private mNumberMatchesString As String
    Public Property NumberMatchesString() As String
        Get
            Return Me.mNumberMatchesString
        End Get
        Set(ByVal value As String)
            Me.mNumberMatchesString = value
            NotifyPropertyChanged("NumberMatchesString")
        End Set
    End Property

    Private mNumberMatches As Integer
    Public Property NumberMatches() As Integer
        Get
            Return Me.mNumberMatches
        End Get
        Set(ByVal value As Integer)
            Me.mNumberMatches = value
            ' The text depends on both the count and SearchText: 1 gives "1 match", 0 gives "No
            ' matches", 4 gives "4 matches", and empty search text gives "". Any non-empty search
            ' text also makes the search box visible.
            If Not Me.SearchText Is Nothing AndAlso Not Me.SearchText.Equals("") Then
                Me.SearchBoxVisible = True
                If value = 1 Then
                    Me.NumberMatchesString = value.ToString & " match"
                ElseIf value = 0 Then
                    Me.NumberMatchesString = "No matches"
                Else
                    Me.NumberMatchesString = value.ToString & " matches"
                End If
            Else
                Me.NumberMatchesString = ""
            End If

            NotifyPropertyChanged("NumberMatches")
        End Set
    End Property

#Region "Commands"
    ''' <summary>
    ''' Panel commands: each Execute raises one panel to ZIndex 1 and drops the other two to 0, and
    ''' both Hide commands bring the main panel back to the front.
    ''' </summary>
    Sub ShowTextPanelExecute()
        Me.MainPanelZIndex = 0
        Me.TextPanelZIndex = 1
        Me.SharePanelZIndex = 0
    End Sub
    Function CanShowTextPanelExecute() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Every read builds a new RelayCommand, and every Can function in this region returns True, so
    ''' none of these commands is ever disabled.
    ''' </summary>
    ReadOnly Property ShowTextPanel() As ICommand
        Get
            Return New RelayCommand(AddressOf ShowTextPanelExecute, AddressOf CanShowTextPanelExecute)
        End Get
    End Property

    Sub HideTextPanelExecute()
        Me.MainPanelZIndex = 1
        Me.TextPanelZIndex = 0
        Me.SharePanelZIndex = 0
    End Sub
    Function CanHideTextPanelExecute() As Boolean
        Return True
    End Function
    ReadOnly Property HideTextPanel() As ICommand
        Get
            Return New RelayCommand(AddressOf HideTextPanelExecute, AddressOf CanHideTextPanelExecute)
        End Get
    End Property

    Sub ShowSharePanelExecute()
        Me.MainPanelZIndex = 0
        Me.TextPanelZIndex = 0
        Me.SharePanelZIndex = 1
    End Sub
    Function CanShowSharePanelExecute() As Boolean
        Return True
    End Function
    ReadOnly Property ShowSharePanel() As ICommand
        Get
            Return New RelayCommand(AddressOf ShowSharePanelExecute, AddressOf CanShowSharePanelExecute)
        End Get
    End Property

    Sub HideSharePanelExecute()
        Me.MainPanelZIndex = 1
        Me.TextPanelZIndex = 0
        Me.SharePanelZIndex = 0
    End Sub
    Function CanHideSharePanelExecute() As Boolean
        Return True
    End Function
    ReadOnly Property HideSharePanel() As ICommand
        Get
            Return New RelayCommand(AddressOf HideSharePanelExecute, AddressOf CanHideSharePanelExecute)
        End Get
    End Property

    Sub ShowSearchBoxExecute()
        Me.SearchBoxVisible = True
        Me.SearchHasKeyboardFocus = True
    End Sub

    Function CanShowSearchBoxExecute() As Boolean
        Return True
    End Function
    ReadOnly Property ShowSearchBox() As ICommand
        Get
            Return New RelayCommand(AddressOf ShowSearchBoxExecute, AddressOf CanShowSearchBoxExecute)
        End Get
    End Property

    ''' <summary>
    ''' Clearing SearchText restarts the timer, so shortly afterwards HighLightSearch empties
    ''' SearchRectangles and resets the count; because the text is then empty, NumberMatches leaves
    ''' the box hidden and sets its string to "".
    ''' </summary>
    Sub HideSearchBoxExecute()
        Me.SearchHasKeyboardFocus = False
        Me.SearchBoxVisible = False
        Me.SearchText = ""
    End Sub

    Function CanHideSearchBoxExecute() As Boolean
        Return True
    End Function
    ReadOnly Property HideSearchBox() As ICommand
        Get
            Return New RelayCommand(AddressOf HideSearchBoxExecute, AddressOf CanHideSearchBoxExecute)
        End Get
    End Property

    ''' <summary>
    ''' Asks first, then deletes the note, closes its window and refreshes the main window's notes
    ''' list and the jump list.
    ''' </summary>
    Sub DeleteNoteExecute()
        ' The note title is wrapped in double quotes through Chr(34), and the button captions come
        ' from the application's language resources in lower case.
        Dim c As New ConfirmWindow("Delete note", "Are you sure you want to delete the note " + Chr(34) + Me.mNoteWindow.Title + Chr(34) + "?", Application.Current.FindResource("Language_Button_Yes").ToString.ToLower(), Application.Current.FindResource("Language_Button_No").ToString.ToLower())
        c.Owner = Me.mNoteWindow
        c.ShowDialog()
        ' Only an explicit Yes, a DialogResult of True, deletes anything.
        If c.DialogResult.HasValue And c.DialogResult.Value Then
            Dim nh As New NoteHelper
            ' The note is deleted before its window closes, and the main notes list and jump list
            ' are refreshed last so that neither still shows it.
            nh.DeleteNote(Me.mNoteWindow.NoteId)
            Me.mNoteWindow.CloseWithoutSaving()
            Dim mainViewModel = CType(Application.Current.MainWindow.DataContext, MainWindowViewModel)
            mainViewModel.RefreshNotes()
            mainViewModel.RefreshJumpList()
        End If
    End Sub
    Function CanDeleteNoteExecute() As Boolean
        Return True
    End Function
    ReadOnly Property DeleteNote() As ICommand
        Get
            Return New RelayCommand(AddressOf DeleteNoteExecute, AddressOf CanDeleteNoteExecute)
        End Get
    End Property
    ''' <summary>
    ''' Mails the note, as RTF, to the recipients given in the share panel (separated by ; or ,).
    ''' The mail is sent in the background; a notification tells how it went.
    ''' </summary>
    Sub SendMailExecute(ByVal param As Object)
        ' Example: "ann; ,bob " splits into "ann", " " and "bob ", and trimming and dropping the
        ' empty entries gives {"ann", "bob"}.
        Me.mRecipients = CStr(param).Split(New Char() {";"c, ","c}).Select(Function(r) r.Trim()).Where(Function(r) r <> "").ToArray()
        If Me.mRecipients.Length = 0 Then
            Me.mNoteWindow.MetroNotification.Show(Constants.constMissingRecipientTitle, Constants.constMissingRecipientBody, Constants.constShowNotificationSeconds)
            Exit Sub
        End If
        ' ExportToRtf works only from the note id and title, so the note is saved first and the
        ' export reflects the current text.
        Me.mNoteWindow.SaveNote()
        Me.mNoteWindow.MetroNotification.Show(Constants.constMailSendingTitle, Constants.constMailSendingBody)
        Dim title As String = Me.mNoteWindow.Title
        ' The attachment goes to the temp folder, named after the sanitized title with ".rtf"
        ' appended.
        Dim attachmentPath As String = IO.Path.Combine(IO.Path.GetTempPath(), Tools.SanitizeFilename(title) & ".rtf")
        Call New NoteHelper().ExportToRtf(Me.mNoteWindow.NoteId, title, attachmentPath)
        ' Title, recipients and path are held in locals, so a later send that overwrites
        ' mRecipients cannot change what this background send uses.
        Dim recipients As String() = Me.mRecipients
        ' The send runs on a pool thread. The continuation is scheduled on the synchronization
        ' context current when the command runs, normally the UI thread, so it can show the
        ' window's notification: a faulted task shows the not-sent message, any other outcome the
        ' sent message.
        Task.Run(Sub() MailHelper.SendNote(title, recipients, attachmentPath)).ContinueWith(
            Sub(t)
                If t.IsFaulted Then
                    Me.mNoteWindow.MetroNotification.Show(Constants.constMailNotSentTitle, Constants.constMailNotSentBody, Constants.constShowNotificationSeconds)
                Else
                    Me.mNoteWindow.MetroNotification.Show(Constants.constMailSentTitle, Constants.constMailSentBody, Constants.constShowNotificationSeconds)
                End If
            End Sub, TaskScheduler.FromCurrentSynchronizationContext())
    End Sub
    Function CanSendMailExecute(ByVal param As Object) As Boolean
        Return True
    End Function
    ReadOnly Property SendMail() As RelayCommand(Of Object)
        Get
            Return New RelayCommand(Of Object)(AddressOf SendMailExecute, AddressOf CanSendMailExecute)
        End Get
    End Property

    Sub ClearFormattingExecute()
        Dim font As New Media.FontFamily(Constants.constNoteFont)

        ' Clearing removes every formatting property from the selection, font and size included,
        ' so the note font and the default size plus the user's FontSizeCorrection are applied
        ' again; a correction of 2 gives a size two points above the default.
        Me.XAMLRichTextBox.Selection.ClearAllProperties()
        Me.XAMLRichTextBox.Selection.ApplyPropertyValue(TextElement.FontFamilyProperty, font)
        Me.XAMLRichTextBox.Selection.ApplyPropertyValue(TextElement.FontSizeProperty, CDbl(Constants.constDefaultFontSize + My.Settings.FontSizeCorrection))
    End Sub
    Function CanClearFormattingExecute() As Boolean
        Return True
    End Function

    ReadOnly Property ClearFormatting() As ICommand
        Get
            Return New RelayCommand(AddressOf ClearFormattingExecute, AddressOf CanClearFormattingExecute)
        End Get
    End Property
#End Region

#Region "Public routines"

    ''' <summary>
    ''' Raised through the main window view model when notebooks change; the list is rebuilt and
    ''' each title is written to the debug output.
    ''' </summary>
    Sub NotebookChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        Me.RefreshNotebooks()
        For Each nb As Notebook In Me.Notebooks
            Debug.WriteLine(nb.Title)
        Next
    End Sub

    ''' <summary>
    ''' Links already in the document keep their old brush until recoloured here. LinkColor must be
    ''' a string ColorConverter can parse. An unchanged colour changes nothing, and recolouring is
    ''' no edit of the note.
    ''' </summary>
    Sub ThemeChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        If My.Settings.AccentColor = Me.LinkColor Then Exit Sub
        Me.LinkColor = My.Settings.AccentColor

        Me.mNoteWindow.ChangeWithoutEdit(
            Sub()
                ' Tools.GetVisuals supplies the document's elements and OfType keeps only the
                ' Hyperlinks; each one gets a new brush built from LinkColor.
                For Each link In Tools.GetVisuals(Me.XAMLRichTextBox.Document).OfType(Of Documents.Hyperlink)()
                    With link
                        .Foreground = New SolidColorBrush() With {.Color = ColorConverter.ConvertFromString(Me.LinkColor)}
                    End With
                Next
            End Sub)

    End Sub

    ''' <summary>
    ''' Notebooks is replaced only by the complete list. The selection is read before and found
    ''' again by Id afterwards, so a renamed notebook shows its new title and a deleted one gives
    ''' Unfiled. This also re-raises SelectedNotebook and refreshes SelectedNotebookUpper.
    ''' </summary>
    Sub RefreshNotebooks()

        Dim selectedNotebook As Notebook = Me.SelectedNotebook

        Dim nh As New NotebookHelper
        Dim newNotebooks As New ObservableCollection(Of Notebook)
        ' Unfiled does not come from NotebookHelper; it is placed first with Id "0", which makes
        ' it the fallback used below.
        newNotebooks.Add(New Notebook With {.Title = Constants.constUnfiledNotebookName, .Id = "0"})
        For Each nb As Notebook In nh.GetNotebooks()
            ' New Notebook objects are built with copied Id and Title, so the list shares no
            ' instances with the helper's result.
            newNotebooks.Add(New Notebook With {.Id = nb.Id, .Title = nb.Title})
        Next
        Me.Notebooks = newNotebooks
        ' Example: a selection with Id "5" maps to the new notebook with Id "5"; if no notebook
        ' has that Id, Notebooks(0), Unfiled, is chosen; if nothing was selected, nothing stays
        ' selected.
        Me.SelectedNotebook = If(selectedNotebook Is Nothing, Nothing, If(Me.Notebooks.FirstOrDefault(Function(nb) nb.Id = selectedNotebook.Id), Me.Notebooks(0)))
    End Sub

    ''' <summary>
    ''' Turns one match range into a rectangle in SearchRectangles, or drops it when its top-left
    ''' corner falls outside the visible text box.
    ''' </summary>
    Sub DoSearch(ByVal range As TextRange)

        Dim firstCharacterRect As Windows.Rect = range.Start.GetCharacterRect(LogicalDirection.Forward)
        Dim lastCharacterRect As Windows.Rect = range.End.GetCharacterRect(LogicalDirection.Backward)
        ' The match box spans from the first character's top-left corner to the last character's
        ' bottom-right corner.
        Dim matchRect As Windows.Rect = New Windows.Rect(firstCharacterRect.TopLeft, lastCharacterRect.BottomRight)

        ' TranslatePoint with Nothing gives the text box corners in the coordinates of the root
        ' visual.
        Dim TopLeftText As Windows.Point = XAMLRichTextBox.TranslatePoint(New Point(0, 0), Nothing)
        Dim BottomRightText As Windows.Point = XAMLRichTextBox.TranslatePoint(New Point(XAMLRichTextBox.ActualWidth, XAMLRichTextBox.ActualHeight), Nothing)

        ' Shifting by the box origin minus 1 moves the character rectangle into those root
        ' coordinates with a one-unit margin.
        matchRect.Offset(TopLeftText.X - 1, TopLeftText.Y - 1)

        ' Only the top-left corner is tested. Example: a box at (20, 50) of size 300 by 200
        ' accepts X from 19 to 320 and Y from 49 to 240, leaving out the last 10 units of height,
        ' and a match scrolled above the box has a Y below 49 and is skipped.
        If matchRect.X >= TopLeftText.X - 1 And matchRect.X <= BottomRightText.X And matchRect.Y >= TopLeftText.Y - 1 And matchRect.Y <= BottomRightText.Y - 10 Then

            Me.SearchRectangles.Add(matchRect)
        End If
    End Sub

    Sub ClearSearch()
        Me.SearchRectangles.Clear()
    End Sub

    ''' <summary>
    ''' Each space-separated word is searched on its own over the whole document, so counts and
    ''' rectangles add up across words: "ab ab" finds every "ab" twice.
    ''' </summary>
    Sub HighLightSearch()
        Me.ClearSearch()
        Me.NumberMatches = 0
        If Me.SearchText Is Nothing OrElse Me.SearchText.Equals("") Then Exit Sub
        For Each word As String In Me.SearchText.Trim.Split(" "c)
            If Not word.Trim.Equals("") Then
                Dim tp As TextPointer = Me.XAMLRichTextBox.Document.ContentStart
                ' Walks the document's context positions from start to end, reading text only
                ' where the position is followed by text, so a match must lie inside one text run;
                ' a word split across two runs, such as a partly bold word, is not found.
                Do Until tp Is Nothing
                    If (tp.GetPointerContext(LogicalDirection.Forward) = TextPointerContext.Text) Then
                        ' Lowering both the run text and the word makes the search
                        ' case-insensitive, and the resulting index is used directly as a symbol
                        ' offset from tp within the run.
                        Dim runtext As String = tp.GetTextInRun(LogicalDirection.Forward).ToLower
                        While runtext.ToLower.Contains(word.ToLower)
                            Dim index As Integer = runtext.IndexOf(word.ToLower, StringComparison.Ordinal)
                            If index >= 0 Then

                                tp = tp.GetPositionAtOffset(index)

                                Dim textRange = New TextRange(tp, tp.GetPositionAtOffset(word.Length))

                                Me.DoSearch(textRange)

                                ' Each increment goes through the NumberMatches setter, which
                                ' updates NumberMatchesString.
                                Me.NumberMatches += 1

                                ' Scanning resumes after the match, so matches never overlap: "aa"
                                ' in "aaa" counts once, because the remaining run text is "a".
                                tp = textRange.End
                                runtext = tp.GetTextInRun(LogicalDirection.Forward).ToLower
                            End If
                        End While
                    End If
                    tp = tp.GetNextContextPosition(LogicalDirection.Forward)
                Loop
            End If
        Next

    End Sub

    ''' <summary>
    ''' Colours a range with a TextEffect. PositionStart is the distance from the content start of
    ''' the range's parent Inline or Block to the range start, and PositionCount is the range
    ''' length, with Math.Abs making the offsets positive; for example, a range from symbol 3 to
    ''' symbol 8 of a Run gives a start of 3 and a count of 5. If the parent is neither an Inline
    ''' nor a Block, both values stay 0.
    ''' </summary>
    Private Sub ApplyTextEffect(ByVal range As TextRange, ByVal brush As SolidColorBrush)
        Dim textEffect As New TextEffect()
        textEffect.Foreground = brush

        If TypeOf range.Start.Parent Is Inline Then
            Dim inline As Inline = TryCast(range.Start.Parent, Inline)
            textEffect.PositionStart = Math.Abs(range.Start.GetOffsetToPosition(inline.ContentStart))
            textEffect.PositionCount = Math.Abs(range.[End].GetOffsetToPosition(range.Start))
        Else
            If TypeOf range.Start.Parent Is Block Then
                Dim block As Block = TryCast(range.Start.Parent, Block)
                textEffect.PositionStart = Math.Abs(range.Start.GetOffsetToPosition(block.ContentStart))
                textEffect.PositionCount = Math.Abs(range.[End].GetOffsetToPosition(range.Start))
            End If
        End If

        ' TextEffectResolver returns a target for each visual the range spans, and each target has
        ' to be enabled before the effect shows.
        Dim affectedTargets As TextEffectTarget() = TextEffectResolver.Resolve(range.Start, range.[End], textEffect)
        For Each ta As TextEffectTarget In affectedTargets
            ta.Enable()
        Next

    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Stopping the timer makes it fire once per restart. Invoke is synchronous, so this pool
    ''' thread waits until HighLightSearch has finished on the UI thread.
    ''' </summary>
    Public Sub SearchTimerHandler(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        Me.mSearchTimer.Stop()
        Windows.Application.Current.Dispatcher.Invoke(New Action(AddressOf HighLightSearch))
    End Sub

#End Region

    ''' <summary>
    ''' Old rectangles are removed at once because after a scroll they mark the wrong places; the
    ''' timer then reruns the search, which recomputes the visible matches.
    ''' </summary>
    Public Sub RefreshSearchAfterScroll()
        Me.ClearSearch()

        Me.mSearchTimer.Start()

    End Sub

    ''' <summary>
    ''' The main view model's events hold this object through its handlers, so until this runs it
    ''' stays reachable and keeps reacting to notebook and theme changes after its window is gone.
    ''' </summary>
    Public Sub Dispose()
        RemoveHandler Me.mSearchTimer.Elapsed, AddressOf Me.SearchTimerHandler
        RemoveHandler CType(Application.Current.MainWindow.DataContext, MainWindowViewModel).NotebooksChangedEvent, AddressOf NotebookChangedEventHandler
        RemoveHandler CType(Application.Current.MainWindow.DataContext, MainWindowViewModel).ThemeChangedEvent, AddressOf ThemeChangedEventHandler
        If Not Me.mSearchTimer Is Nothing Then
            Me.mSearchTimer.Dispose()
        End If

    End Sub
End Class
