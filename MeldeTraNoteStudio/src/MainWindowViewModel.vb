' Drives the main notes window: it holds the notebook list, the filtered and searched note list,
' the option values and the selection state of the side menus, and exposes commands that the view
' binds to. The notebook and note helpers read and change the stored data, and every change ends
' in RefreshNotebooks or RefreshNotes, which rebuild the bound collections. Option setters only
' raise the OptionsChanged flag. SaveOptionsIfChanged later writes the settings through
' SaveSettings. Two timers move work from thread-pool ticks back to the UI dispatcher: one waits
' until typing in the search box stops, the other polls the system colorization color. The jump
' list is rebuilt on a BackgroundWorker and applied when the worker completes.
Imports System.Collections.ObjectModel
Imports MeldeTra.NoteStudio.Constants
Imports System.IO
Imports System.Net.Mail
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Threading
Imports Ionic.Zip
Imports Microsoft.Win32
Imports System.ComponentModel

''' <summary>
''' View model bound as the main window's DataContext. Several commands reach that DataContext again
''' through Application.Current.MainWindow instead of Me, so that instance's lists and theme are the
''' ones that change.
''' </summary>
Public Class MainWindowViewModel

    Inherits MeldeTra.WPFTools.BaseViewModel

#Region "Members"
    ''' <summary>
    ''' Holds the display name set from constAppName in the constructor.
    ''' </summary>
    Private mAppName As String
    Private mAppNameText1 As String
    Private mAppNameText2 As String
    ''' <summary>
    ''' Declared WithEvents. The Notebooks property replaces the whole collection on every
    ''' RefreshNotebooks, not just its contents.
    ''' </summary>
    Private WithEvents mNotebooks As ObservableCollection(Of NotebookViewModel)
    ''' <summary>
    ''' Created once in the constructor and never replaced. RefreshNotes clears and refills this
    ''' same instance, so it must exist before the first refresh.
    ''' </summary>
    Private mNotes As ObservableCollection(Of NoteViewModel)
    Private mThemeButtons As ObservableCollection(Of ThemeViewModel)
    Private mSelectedNotebook As NotebookViewModel
    Private mSelectedNote As NoteViewModel
    ''' <summary>
    ''' Note total from the last RefreshNotes. The Total setter copies it into NumberMatches.
    ''' </summary>
    Private mTotal As Integer
    Private mSearchText As String
    Private mMainWidth As Double
    Private mMainHeight As Double
    Private mNewNoteText As String
    ''' <summary>
    ''' Dirty flag for the options page. Nearly every option setter raises it, and
    ''' SaveOptionsIfChanged clears it after writing the settings.
    ''' </summary>
    Private mOptionsChanged As Boolean
    ''' <summary>
    ''' When set, the next SaveOptionsIfChanged also rebuilds the notebooks, notes and jump list,
    ''' and then lowers the flag.
    ''' </summary>
    Private mRefreshLists As Boolean
    Private mAnimationDuration As Integer
    Private mSMTPAddress As String
    Private mSMTPPort As String
    Private mSMTPUsername As String
    Private mSMTPPassword As String
    Private mSMTPSender As String
    Private mNumberMatches As Integer
    Private mNumberMatchesString As String
    Private mTotalNotebooks As Integer
    Private mPreviewFontSize As Integer
    Private mSavePathText As String
    Private mNumberOfNotesInJumpList As Integer
    Private mSelectedFontSizeCorrection As FontSizeCorrection
    Private mFontSizeCorrectionList As ObservableCollection(Of FontSizeCorrection)
    Private mLanguageList As ObservableCollection(Of Language)
    Private mSelectedLanguage As Language
    Private mCheckBoxSortChecked As Boolean
    Private mCheckBoxEscapeChecked As Boolean
    Private mCheckBoxEnableSSLChecked As Boolean
    Private mCheckBoxWikiWordsChecked As Boolean
    Private mCheckBoxAeroColorChecked As Boolean
    ''' <summary>
    ''' Search debounce timer. SearchText restarts it on each change, and its handler stops it and
    ''' runs RefreshNotes once.
    ''' </summary>
    Private mSearchTimer As New Timers.Timer
    ''' <summary>
    ''' Converted with TimeSpan.FromSeconds(0.2).TotalMilliseconds into a 200 ms interval in the
    ''' constructor.
    ''' </summary>
    Private mSearchSleepSeconds As Double = 0.2
    ''' <summary>
    ''' Polling timer that runs only while CheckBoxAeroColorChecked is true. Its handler does not
    ''' stop it, so it ticks every interval.
    ''' </summary>
    Private mColorizationTimer As New Timers.Timer
    ''' <summary>
    ''' Becomes a 1000 ms interval, so the accent color is read again once per second.
    ''' </summary>
    Private mColorizationSleepSeconds As Double = 1.0
    ''' <summary>
    ''' Theme chosen on the options page. LoadSettings may first set a placeholder that carries only
    ''' a name, and the constructor swaps it for the matching ThemeButtons entry.
    ''' </summary>
    Private mSelectedTheme As ThemeViewModel
    Private mMainMenu1Selected As Boolean
    Private mMainMenu2Selected As Boolean
    Private mMainMenu3Selected As Boolean
    Private mSubMenu11Selected As Boolean
    Private mSubMenu12Selected As Boolean
    Private mSubMenu13Selected As Boolean
    Private mSubMenu14Selected As Boolean
    Private mSubMenu15Selected As Boolean
    Private mSubMenu21Selected As Boolean
    Private mSubMenu22Selected As Boolean
    Private mSubMenu23Selected As Boolean
    Private mSubMenu24Selected As Boolean
    Private mSubMenu31Selected As Boolean
    Private mDefaultSavePathHelp As String
    Private mDefaultSavePathHelpLink As String
    Private mThemesHelp As String
    Public mThemesHelpLink As String
    Private mJumplistHelp As String
    Private mSearchHasKeyboardFocus As Boolean
    Private mAssemblyVersion As String
    Private mComponents As Array
    Private mDonateText As String
    Private mCopyright As String
    Private mButtonDonate As String
    Private mAllNotesCounter As Integer
    Private mTodayNotesCounter As Integer
    Private mYesterdayNotesCounter As Integer
    Private mThisWeekNotesCounter As Integer
    Private mFlaggedCounter As Integer
    ''' <summary>
    ''' Date or flag filter passed to NoteHelper.GetNotes. The submenu setters use "" for all notes,
    ''' and "today", "yesterday", "thisweek" or "flagged" for the other views.
    ''' </summary>
    Private mNoteFilter As String
    ''' <summary>
    ''' WithEvents, so the Handles clauses below follow whichever worker RefreshJumpList last
    ''' assigned.
    ''' </summary>
    Private WithEvents mRefreshJumpListWorker As BackgroundWorker
#End Region

#Region "Methods"

#Region "Properties"

    ''' <summary>
    ''' Filter keyword read by RefreshNotes. Changing it alone does not refresh the list; the
    ''' submenu setters call RefreshNotes right after.
    ''' </summary>
    Public Property NoteFilter As String
        Get
            Return mNoteFilter
        End Get
        Set(value As String)
            mNoteFilter = value
            NotifyPropertyChanged("NoteFilter")
        End Set
    End Property

    ''' <summary>
    ''' Filled by NoteHelper.CountNotes at the end of each RefreshNotes, together with the other
    ''' four counters below, for the side menu badges.
    ''' </summary>
    Public Property AllNotesCounter As Integer
        Get
            Return mAllNotesCounter
        End Get
        Set(value As Integer)
            mAllNotesCounter = value
            NotifyPropertyChanged("AllNotesCounter")
        End Set
    End Property

    Public Property TodayNotesCounter As Integer
        Get
            Return mTodayNotesCounter
        End Get
        Set(value As Integer)
            mTodayNotesCounter = value
            NotifyPropertyChanged("TodayNotesCounter")
        End Set
    End Property

    Public Property YesterdayNotesCounter As Integer
        Get
            Return mYesterdayNotesCounter
        End Get
        Set(value As Integer)
            mYesterdayNotesCounter = value
            NotifyPropertyChanged("YesterdayNotesCounter")
        End Set
    End Property

    Public Property ThisWeekNotesCounter As Integer
        Get
            Return mThisWeekNotesCounter
        End Get
        Set(value As Integer)
            mThisWeekNotesCounter = value
            NotifyPropertyChanged("ThisWeekNotesCounter")
        End Set
    End Property

    Public Property FlaggedCounter As Integer
        Get
            Return mFlaggedCounter
        End Get
        Set(value As Integer)
            mFlaggedCounter = value
            NotifyPropertyChanged("FlaggedCounter")
        End Set
    End Property

    Public Property DonateText As String
        Get
            Return mDonateText
        End Get
        Set(value As String)
            mDonateText = value
            NotifyPropertyChanged("DonateText")
        End Set
    End Property

    Public Property ButtonDonate As String
        Get
            Return mButtonDonate
        End Get
        Set(value As String)
            mButtonDonate = value
            NotifyPropertyChanged("ButtonDonate")
        End Set
    End Property

    Public Property Copyright As String
        Get
            Return mCopyright
        End Get
        Set(value As String)
            mCopyright = value
            NotifyPropertyChanged("Copyright")
        End Set
    End Property
    Public Property AssemblyVersion As String
        Get
            Return mAssemblyVersion
        End Get
        Set(value As String)
            mAssemblyVersion = value
            NotifyPropertyChanged("AssemblyVersion")
        End Set
    End Property

    ''' <summary>
    ''' Set once from constComponents. The setter raises no change notification, so a later
    ''' assignment does not reach an already bound view.
    ''' </summary>
    Public Property Components As Array
        Get
            Return mComponents
        End Get
        Set(value As Array)
            mComponents = value
        End Set
    End Property

    Public Property SearchHasKeyboardFocus As Boolean
        Get
            Return mSearchHasKeyboardFocus
        End Get
        Set(value As Boolean)
            mSearchHasKeyboardFocus = value
            NotifyPropertyChanged("SearchHasKeyboardFocus")
        End Set
    End Property

    ''' <summary>
    ''' Selecting or leaving this main menu entry saves any pending option changes, so edits on the
    ''' options page are kept when the user switches views.
    ''' </summary>
    Public Property MainMenu1Selected As Boolean
        Get
            Return mMainMenu1Selected
        End Get
        Set(value As Boolean)
            mMainMenu1Selected = value
            SaveOptionsIfChanged()
            NotifyPropertyChanged("MainMenu1Selected")
        End Set
    End Property

    ''' <summary>
    ''' Unlike entries 1 and 3, this setter does not call SaveOptionsIfChanged.
    ''' </summary>
    Public Property MainMenu2Selected As Boolean
        Get
            Return mMainMenu2Selected
        End Get
        Set(value As Boolean)
            mMainMenu2Selected = value
            NotifyPropertyChanged("MainMenu2Selected")
        End Set
    End Property

    ''' <summary>
    ''' Also saves pending option changes whenever the selection changes, in either direction.
    ''' </summary>
    Public Property MainMenu3Selected As Boolean
        Get
            Return mMainMenu3Selected
        End Get
        Set(value As Boolean)
            mMainMenu3Selected = value
            SaveOptionsIfChanged()
            NotifyPropertyChanged("MainMenu3Selected")
        End Set
    End Property

    ''' <summary>
    ''' Only selection (True) changes the filter and reloads the notes. Deselecting leaves
    ''' NoteFilter as it was, because the newly selected sibling sets its own filter.
    ''' </summary>
    Public Property SubMenu11Selected As Boolean
        Get
            Return mSubMenu11Selected
        End Get
        Set(value As Boolean)
            mSubMenu11Selected = value
            If value = True Then
                Me.NoteFilter = ""
                RefreshNotes()
            End If
            NotifyPropertyChanged("SubMenu11Selected")
        End Set
    End Property

    ''' <summary>
    ''' Selecting this entry switches the list to the "today" filter. The next three setters follow
    ''' the same pattern with "yesterday", "thisweek" and "flagged".
    ''' </summary>
    Public Property SubMenu12Selected As Boolean
        Get
            Return mSubMenu12Selected
        End Get
        Set(value As Boolean)
            mSubMenu12Selected = value
            If value = True Then
                Me.NoteFilter = "today"
                RefreshNotes()
            End If
            NotifyPropertyChanged("SubMenu12Selected")
        End Set
    End Property

    Public Property SubMenu13Selected As Boolean
        Get
            Return mSubMenu13Selected
        End Get
        Set(value As Boolean)
            mSubMenu13Selected = value
            If value = True Then
                Me.NoteFilter = "yesterday"
                RefreshNotes()
            End If
            NotifyPropertyChanged("SubMenu13Selected")
        End Set
    End Property

    Public Property SubMenu14Selected As Boolean
        Get
            Return mSubMenu14Selected
        End Get
        Set(value As Boolean)
            mSubMenu14Selected = value
            If value = True Then
                Me.NoteFilter = "thisweek"
                RefreshNotes()
            End If
            NotifyPropertyChanged("SubMenu14Selected")
        End Set
    End Property

    Public Property SubMenu15Selected As Boolean
        Get
            Return mSubMenu15Selected
        End Get
        Set(value As Boolean)
            mSubMenu15Selected = value
            If value = True Then
                Me.NoteFilter = "flagged"
                RefreshNotes()
            End If
            NotifyPropertyChanged("SubMenu15Selected")
        End Set
    End Property

    ''' <summary>
    ''' Selection state only. The 2x and 3x submenus trigger no filter or refresh here.
    ''' </summary>
    Public Property SubMenu21Selected As Boolean
        Get
            Return mSubMenu21Selected
        End Get
        Set(value As Boolean)
            mSubMenu21Selected = value
            NotifyPropertyChanged("SubMenu21Selected")
        End Set
    End Property

    Public Property SubMenu22Selected As Boolean
        Get
            Return mSubMenu22Selected
        End Get
        Set(value As Boolean)
            mSubMenu22Selected = value
            NotifyPropertyChanged("SubMenu22Selected")
        End Set
    End Property

    Public Property SubMenu23Selected As Boolean
        Get
            Return mSubMenu23Selected
        End Get
        Set(value As Boolean)
            mSubMenu23Selected = value
            NotifyPropertyChanged("SubMenu23Selected")
        End Set
    End Property

    Public Property SubMenu24Selected As Boolean
        Get
            Return mSubMenu24Selected
        End Get
        Set(value As Boolean)
            mSubMenu24Selected = value
            NotifyPropertyChanged("SubMenu24Selected")
        End Set
    End Property

    Public Property SubMenu31Selected As Boolean
        Get
            Return mSubMenu31Selected
        End Get
        Set(value As Boolean)
            mSubMenu31Selected = value
            NotifyPropertyChanged("SubMenu31Selected")
        End Set
    End Property

    Public Property AnimationDuration As Integer
        Get
            Return mAnimationDuration
        End Get
        Set(value As Integer)
            mAnimationDuration = value

            NotifyPropertyChanged("AnimationDuration")
        End Set
    End Property

    ''' <summary>
    ''' While the system color is followed, the chosen theme is stored in the field but does not
    ''' change the accent, does not mark options changed and raises no notification. Otherwise it
    ''' copies the theme's AccentColor into the settings before raising ThemeChangedEvent, so
    ''' listeners read the new color.
    ''' </summary>
    Public Property SelectedTheme As ThemeViewModel
        Get
            Return mSelectedTheme
        End Get
        Set(value As ThemeViewModel)
            mSelectedTheme = value
            If Not CheckBoxAeroColorChecked Then
                ' A value of Nothing would throw here; every caller in this class passes a
                ' ThemeViewModel instance.
                My.Settings.AccentColor = value.AccentColor
                RaiseEvent ThemeChangedEvent(Me, Nothing)
                Me.OptionsChanged = True
                NotifyPropertyChanged("SelectedTheme")
            End If


        End Set

    End Property

    Public Property PreviewFontSize As Integer
        Get
            Return mPreviewFontSize
        End Get
        Set(value As Integer)
            mPreviewFontSize = value
            NotifyPropertyChanged("PreviewFontSize")
        End Set
    End Property

    Public Property FontSizeCorrectionList As ObservableCollection(Of FontSizeCorrection)
        Get
            Return mFontSizeCorrectionList
        End Get
        Set(value As ObservableCollection(Of FontSizeCorrection))
            mFontSizeCorrectionList = value
            NotifyPropertyChanged("FontSizeCorrectionList")
        End Set
    End Property

    Public Property LanguageList As ObservableCollection(Of Language)
        Get
            Return mLanguageList
        End Get
        Set(value As ObservableCollection(Of Language))
            mLanguageList = value
            NotifyPropertyChanged("LanguageList")
        End Set
    End Property

    ''' <summary>
    ''' A Nothing value leaves OptionsChanged alone, but an empty string still counts as a change,
    ''' so restoring the default path ("") gets saved.
    ''' </summary>
    Public Property SavePathText As String
        Get
            Return mSavePathText
        End Get
        Set(value As String)
            mSavePathText = value
            If value IsNot Nothing Then
                Me.OptionsChanged = True
            End If
            NotifyPropertyChanged("SavePathText")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other options, the language file name is written into My.Settings at once;
    ''' SaveSettings writes the same value again later.
    ''' </summary>
    Public Property SelectedLanguage As Language
        Get
            Return mSelectedLanguage
        End Get
        Set(value As Language)
            mSelectedLanguage = value

            Me.OptionsChanged = True
            My.Settings.Language = value.FileName
            NotifyPropertyChanged("SelectedLanguage")
        End Set
    End Property

    ''' <summary>
    ''' Assigning this property marks the options as changed, including the assignment made by
    ''' LoadSettings.
    ''' </summary>
    Public Property NumberOfNotesInJumpList As Integer
        Get
            Return mNumberOfNotesInJumpList
        End Get
        Set(value As Integer)
            mNumberOfNotesInJumpList = value
            If Not value.Equals("") Then
                Me.OptionsChanged = True
            End If
            NotifyPropertyChanged("NumberOfNotesInJumpList")
        End Set
    End Property


    Public Property CheckBoxEnableSSLChecked As Boolean
        Get
            Return mCheckBoxEnableSSLChecked
        End Get
        Set(value As Boolean)
            mCheckBoxEnableSSLChecked = value
            Me.OptionsChanged = True
            NotifyPropertyChanged("CheckBoxEnableSSLChecked")
        End Set
    End Property

    ''' <summary>
    ''' Checking starts the color polling timer; unchecking stops it and puts the chosen theme's
    ''' accent back. LoadSettings sets this option before any theme exists, so SelectedTheme can be
    ''' Nothing here, and the Try keeps that first load from failing.
    ''' </summary>
    Public Property CheckBoxAeroColorChecked As Boolean
        Get
            Return mCheckBoxAeroColorChecked
        End Get
        Set(value As Boolean)
            mCheckBoxAeroColorChecked = value
            If value = True Then
                mColorizationTimer.Start()
            Else
                mColorizationTimer.Stop()
                Try
                    My.Settings.AccentColor = Me.SelectedTheme.AccentColor
                Catch ex As Exception

                End Try
                RaiseEvent ThemeChangedEvent(Me, Nothing)
            End If
            Me.OptionsChanged = True
            NotifyPropertyChanged("CheckBoxAeroColorChecked")
        End Set
    End Property


    Public Property CheckBoxSortChecked As Boolean
        Get
            Return mCheckBoxSortChecked
        End Get
        Set(value As Boolean)
            mCheckBoxSortChecked = value
            Me.OptionsChanged = True
            NotifyPropertyChanged("CheckBoxSortChecked")
        End Set
    End Property

    Public Property CheckBoxEscapeChecked As Boolean
        Get
            Return mCheckBoxEscapeChecked
        End Get
        Set(value As Boolean)
            mCheckBoxEscapeChecked = value
            Me.OptionsChanged = True
            NotifyPropertyChanged("CheckBoxEscapeChecked")
        End Set
    End Property


    Public Property CheckBoxWikiWordsChecked As Boolean
        Get
            Return mCheckBoxWikiWordsChecked
        End Get
        Set(value As Boolean)
            mCheckBoxWikiWordsChecked = value
            Me.OptionsChanged = True
            NotifyPropertyChanged("CheckBoxWikiWordsChecked")
        End Set
    End Property


    ''' <summary>
    ''' LoadSettings assigns this only when a list entry's Correction matches the stored setting.
    ''' </summary>
    Public Property SelectedFontSizeCorrection As FontSizeCorrection
        Get
            Return mSelectedFontSizeCorrection
        End Get
        Set(value As FontSizeCorrection)
            mSelectedFontSizeCorrection = value
            Me.OptionsChanged = True
            NotifyPropertyChanged("SelectedFontSizeCorrection")
        End Set
    End Property

    ''' <summary>
    ''' Also read by CanSaveOptionsExecute, so the save command is enabled only while changes are
    ''' pending.
    ''' </summary>
    Public Property OptionsChanged As Boolean
        Get
            Return mOptionsChanged
        End Get
        Set(value As Boolean)
            mOptionsChanged = value
            NotifyPropertyChanged("OptionsChanged")
        End Set
    End Property

    Public Property RefreshLists As Boolean
        Get
            Return mRefreshLists
        End Get
        Set(value As Boolean)
            mRefreshLists = value
            NotifyPropertyChanged("RefreshLists")
        End Set
    End Property

    Public Property DefaultSavePathHelp As String
        Get
            Return mDefaultSavePathHelp
        End Get
        Set(value As String)
            mDefaultSavePathHelp = value
            NotifyPropertyChanged("DefaultSavePathHelp")
        End Set
    End Property


    Public Property DefaultSavePathHelpLink As String
        Get
            Return mDefaultSavePathHelpLink
        End Get
        Set(value As String)
            mDefaultSavePathHelpLink = value
            NotifyPropertyChanged("DefaultSavePathHelpLink")
        End Set
    End Property

    Public Property JumplistHelp As String
        Get
            Return mJumplistHelp
        End Get
        Set(value As String)
            mJumplistHelp = value
            NotifyPropertyChanged("JumplistHelp")
        End Set
    End Property

    Public Property ThemesHelp As String
        Get
            Return mThemesHelp
        End Get
        Set(value As String)
            mThemesHelp = value
            NotifyPropertyChanged("ThemesHelp")
        End Set
    End Property

    Public Property ThemesHelpLink As String
        Get
            Return mThemesHelpLink
        End Get
        Set(value As String)
            mThemesHelpLink = value
            NotifyPropertyChanged("ThemesHelpLink")
        End Set
    End Property

    Public Property Notebooks As ObservableCollection(Of NotebookViewModel)
        Get
            Return mNotebooks
        End Get
        Set(value As ObservableCollection(Of NotebookViewModel))
            mNotebooks = value
            NotifyPropertyChanged("Notebooks")
        End Set
    End Property

    Public Property Notes As ObservableCollection(Of NoteViewModel)
        Get
            Return mNotes
        End Get
        Set(value As ObservableCollection(Of NoteViewModel))
            mNotes = value
            NotifyPropertyChanged("Notes")
        End Set
    End Property

    Public Property ThemeButtons As ObservableCollection(Of ThemeViewModel)
        Get
            Return mThemeButtons
        End Get
        Set(value As ObservableCollection(Of ThemeViewModel))
            mThemeButtons = value
            NotifyPropertyChanged("ThemeButtons")
        End Set
    End Property


    ''' <summary>
    ''' Setting the notebook reloads the notes for it and sets the new-note caption. The fixed
    ''' entries with Ids "0" and "1" give "New note"; any other notebook, for example "Work", gives
    ''' "New Work note".
    ''' </summary>
    Public Property SelectedNotebook As NotebookViewModel
        Get
            Return mSelectedNotebook
        End Get
        Set(value As NotebookViewModel)
            mSelectedNotebook = value
            NotifyPropertyChanged("SelectedNotebook")
            ' A Nothing value ends up in the Catch. RefreshNotes sees no notebook and assigns the
            ' default one through this setter, which runs fully. Then value.Id throws back in the
            ' outer call and is swallowed, so the default notebook stays selected.
            Try
                RefreshNotes()
                If Not value.Id = "0" AndAlso Not value.Id = "1" Then
                    NewNoteText = "New " + value.Title + " note"
                Else
                    NewNoteText = "New note"
                End If

            Catch ex As Exception


            End Try
        End Set
    End Property

    Public Property SelectedNote As NoteViewModel
        Get
            Return mSelectedNote
        End Get
        Set(value As NoteViewModel)
            mSelectedNote = value
            NotifyPropertyChanged("SelectedNote")
        End Set
    End Property

    Public Property NewNoteText As String
        Get
            Return mNewNoteText
        End Get
        Set(value As String)
            mNewNoteText = value
            NotifyPropertyChanged("NewNoteText")
        End Set
    End Property

    Public Property NumberMatchesString As String
        Get
            Return mNumberMatchesString
        End Get
        Set(value As String)
            mNumberMatchesString = value
            NotifyPropertyChanged("NumberMatchesString")
        End Set
    End Property

    ''' <summary>
    ''' Builds the match caption only while a search is active. For example, 1 gives "1 match", 0
    ''' gives "No matches" and 3 gives "3 matches"; with no search text the caption is empty.
    ''' </summary>
    Public Property NumberMatches As Integer
        Get
            Return mNumberMatches
        End Get
        Set(value As Integer)
            mNumberMatches = value
            If SearchText IsNot Nothing AndAlso Not SearchText.Equals("") Then
                If value = 1 Then
                    NumberMatchesString = value.ToString + " match"
                ElseIf value = 0 Then
                    NumberMatchesString = "No matches"
                Else
                    NumberMatchesString = value.ToString + " matches"
                End If
            Else
                NumberMatchesString = ""
            End If

            NotifyPropertyChanged("NumberMatches")

        End Set
    End Property

    ''' <summary>
    ''' Every assignment of Total also updates NumberMatches and, through it, the match caption.
    ''' </summary>
    Public Property Total As Integer
        Get
            Return mTotal
        End Get
        Set(value As Integer)
            mTotal = value
            NumberMatches = value
            NotifyPropertyChanged("Total")
        End Set
    End Property

    Public Property TotalNotebooks As Integer
        Get
            Return mTotalNotebooks
        End Get
        Set(value As Integer)
            mTotalNotebooks = value
            NotifyPropertyChanged("TotalNotebooks")
        End Set
    End Property

    ''' <summary>
    ''' Each keystroke stops and restarts the 200 ms timer, so the notes are reloaded only after
    ''' typing has paused for that long, not once per character.
    ''' </summary>
    Public Property SearchText As String
        Get
            Return mSearchText
        End Get
        Set(value As String)
            mSearchText = value
            mSearchTimer.Stop()
            mSearchTimer.Start()
            NotifyPropertyChanged("SearchText")

        End Set
    End Property


    Public Property AppName As String
        Get
            Return mAppName
        End Get
        Set(value As String)
            mAppName = value
            NotifyPropertyChanged("AppName")
        End Set
    End Property

    Public Property AppNameText1 As String
        Get
            Return mAppNameText1
        End Get
        Set(value As String)
            mAppNameText1 = value
            NotifyPropertyChanged("AppNameText1")
        End Set
    End Property

    Public Property AppNameText2 As String
        Get
            Return mAppNameText2
        End Get
        Set(value As String)
            mAppNameText2 = value
            NotifyPropertyChanged("AppNameText2")
        End Set
    End Property


    Public Property MainWidth As Double
        Get
            Return mMainWidth
        End Get
        Set(value As Double)
            mMainWidth = value
            NotifyPropertyChanged("MainWidth")
        End Set
    End Property

    Public Property MainHeight As Double
        Get
            Return mMainHeight
        End Get
        Set(value As Double)
            mMainHeight = value
            NotifyPropertyChanged("MainHeight")
        End Set
    End Property

    ''' <summary>
    ''' Each SMTP setter below marks the options as changed. SaveSettings writes all five values
    ''' together.
    ''' </summary>
    Public Property SMTPSender() As String
        Get
            Return mSMTPSender
        End Get
        Set(ByVal Value As String)
            mSMTPSender = Value
            Me.OptionsChanged = True
            NotifyPropertyChanged("SMTPSender")
        End Set
    End Property

    Public Property SMTPAddress As String
        Get
            Return Me.mSMTPAddress
        End Get
        Set(ByVal Value As String)
            Me.mSMTPAddress = Value
            Me.OptionsChanged = True
            NotifyPropertyChanged("SMTPAddress")
        End Set
    End Property

    Public Property SMTPPort As String
        Get
            Return Me.mSMTPPort
        End Get
        Set(ByVal Value As String)
            Me.mSMTPPort = Value
            Me.OptionsChanged = True
            NotifyPropertyChanged("SMTPPort")
        End Set
    End Property

    Public Property SMTPUsername As String
        Get
            Return Me.mSMTPUsername
        End Get
        Set(ByVal Value As String)
            Me.mSMTPUsername = Value
            Me.OptionsChanged = True
            NotifyPropertyChanged("SMTPUsername")
        End Set
    End Property


    Public Property SMTPPassword() As String
        Get
            Return Me.mSMTPPassword
        End Get
        Set(ByVal Value As String)
            Me.mSMTPPassword = Value
            Me.OptionsChanged = True
            NotifyPropertyChanged("SMTPPassword")
        End Set
    End Property

#End Region

#Region "Constructors / Methods"

#Region "Constructors"

    ''' <summary>
    ''' The order of steps matters here. The files and the language are set up before any resource
    ''' text is read. The option lists exist before LoadSettings selects from them. Notes is created
    ''' before the first RefreshNotes clears it. The theme buttons are built before the stored theme
    ''' is matched against them.
    ''' </summary>
    Public Sub New()
        Tools.InitializeFiles()
        Dim l As New Language
        l.FileName = My.Settings.Language
        Tools.SelectLanguage(l)
        ' The setters called from here onward mark options as changed. Because of that, the later
        ' MainMenu1Selected assignment runs SaveOptionsIfChanged once during construction.
        AnimationDuration = constAnimationDuration
        OptionsChanged = False
        DefaultSavePathHelp = constDefaultSavePathHelp
        DefaultSavePathHelpLink = constDefaultSavePathHelpLink
        ThemesHelp = constThemesHelp
        ThemesHelpLink = Tools.GetThemesHelpLink()
        JumplistHelp = constJumplistHelp
        ' The Correction values 0 to 4 are what is stored in My.Settings.FontSizeCorrection; a
        ' stored 2 selects "Large".
        mFontSizeCorrectionList = New ObservableCollection(Of FontSizeCorrection)
        mFontSizeCorrectionList.Add(New FontSizeCorrection With {.Name = "Small", .Correction = 0})
        mFontSizeCorrectionList.Add(New FontSizeCorrection With {.Name = "Normal", .Correction = 1})
        mFontSizeCorrectionList.Add(New FontSizeCorrection With {.Name = "Large", .Correction = 2})
        mFontSizeCorrectionList.Add(New FontSizeCorrection With {.Name = "Larger", .Correction = 3})
        mFontSizeCorrectionList.Add(New FontSizeCorrection With {.Name = "Largest", .Correction = 4})
        mLanguageList = Tools.GetAvailableLanguages()
        LoadSettings()

        AppName = constAppName
        AppNameText1 = constAppNameText1
        AppNameText2 = constAppNameText2
        Notes = New ObservableCollection(Of NoteViewModel)

        ' LoadSettings left SelectedTheme holding either a theme from earlier or a name-only
        ' placeholder. This loop swaps it for the button with the same name, so SelectedTheme
        ' carries an AccentColor and is the same object the buttons show.
        ThemeButtons = New ObservableCollection(Of ThemeViewModel)
        Dim th As New ThemeHelper
        For Each Theme In th.ThemeList
            Dim tvm As New ThemeViewModel() With {.Name = Theme.Name, .AccentColor = Theme.AccentColor}
            ThemeButtons.Add(tvm)
            If SelectedTheme.Name.Equals(tvm.Name) Then
                SelectedTheme = tvm
            End If
        Next
        ' The notebooks are rebuilt before the default notebook is selected. The selection below
        ' then reloads the notes for it.
        RefreshNotebooks()
        ' Id "0" is the first fixed notebook, the same one RefreshNotebooks puts at the top of the
        ' list.
        SelectedNotebook = New NotebookViewModel With {.Title = constDefaultNotebooks(0), .Id = "0"}
        NewNoteText = "New note"

        NoteFilter = ""
        RefreshNotes()
        ' System.Timers.Timer takes its interval in milliseconds, hence the TimeSpan conversion.
        ' Handlers are attached only after the initial loads, so these loads do not start a search
        ' or a color poll.
        mSearchTimer.Interval = TimeSpan.FromSeconds(mSearchSleepSeconds).TotalMilliseconds
        AddHandler mSearchTimer.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf SearchTimerHandler)
        mColorizationTimer.Interval = TimeSpan.FromSeconds(mColorizationSleepSeconds).TotalMilliseconds
        AddHandler mColorizationTimer.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf ColorizationTimerHandler)
        AssemblyVersion = "Version: " + Tools.GetAssemblyVersion()
        Components = constComponents
        DonateText = constDonateText
        Copyright = constCopyright
        ' Read only after Tools.SelectLanguage has run, so the caption uses the selected
        ' language's resources.
        ButtonDonate = Application.Current.FindResource("Language_Button_Donate").ToString.ToLower()
        ' Initial menu selections come last. Setting SubMenu11Selected sets the filter to "" and
        ' reloads the notes one more time.
        MainMenu1Selected = True
        SubMenu11Selected = True
        SubMenu21Selected = True
        SubMenu31Selected = True
    End Sub

    ''' <summary>
    ''' Raised at the end of RefreshNotebooks, after the new collection has been assigned.
    ''' </summary>
    Event NotebooksChangedEvent As NotebooksChangedDelegate
    Delegate Sub NotebooksChangedDelegate(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised after My.Settings.AccentColor has been updated, so handlers can read the new accent
    ''' from the settings.
    ''' </summary>
    Event ThemeChangedEvent As ThemeChangedDelegate
    Delegate Sub ThemeChangedDelegate(ByVal sender As Object, ByVal e As System.EventArgs)

#End Region

#Region "ChoosePath"
    ''' <summary>
    ''' Tests the chosen folder by creating a file with a GUID name in it. The folder is accepted as
    ''' the storage path only if that write works; an UnauthorizedAccessException shows the
    ''' access-denied notification instead.
    ''' </summary>
    Public Sub ChoosePathExecute()

        Dim FolderDialog As New WPFFolderBrowser.WPFFolderBrowserDialog

        If FolderDialog.ShowDialog = True Then
            Dim folderName As String = FolderDialog.FileName
            Dim probeFileName As String = Guid.NewGuid().ToString()

            Try
                Using sw = New StreamWriter(System.IO.Path.Combine(folderName, probeFileName), False)
                    ' Opening the StreamWriter has already created the file, so this check
                    ' confirms the write went through. Then the access-denied notice is hidden,
                    ' every window except the main one is closed, and the path is stored.
                    If File.Exists(System.IO.Path.Combine(folderName, probeFileName)) Then

                        DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.ConditionalHide(constAccessDeniedErrorBody)
                        For Each item In Application.Current.Windows
                            Dim w = CType(item, Window)
                            If Not w.Equals(Application.Current.MainWindow) Then
                                w.Close()
                            End If
                        Next
                        SavePathText = FolderDialog.FileName
                    End If
                End Using
            Catch ex As UnauthorizedAccessException
                DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constAccessDeniedErrorTitle, constAccessDeniedErrorBody)

            End Try
            ' Runs after the Using block has closed the writer, so the probe file is no longer
            ' held open when it is removed.
            File.Delete(System.IO.Path.Combine(folderName, probeFileName))
        End If

    End Sub

    Public Function CanChoosePathExecute() As Boolean
        Return True
    End Function

    Public ReadOnly Property ChoosePath As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf ChoosePathExecute, AddressOf CanChoosePathExecute)
        End Get
    End Property

#End Region

#Region "SetDefaultPath"

    ''' <summary>
    ''' After confirmation it stores an empty path, which the SavePathText setter still counts as an
    ''' option change.
    ''' </summary>
    Public Sub SetDefaultPathExecute()
        Dim c As New ConfirmWindow("Restore path", "Are you sure you want to restore the default storage path?", Application.Current.FindResource("Language_Button_Yes").ToString.ToLower(), Application.Current.FindResource("Language_Button_No").ToString.ToLower())
        c.Owner = Application.Current.MainWindow
        c.ShowDialog()
        If c.DialogResult.HasValue And c.DialogResult.Value Then
            SavePathText = ""
        End If
    End Sub

    Public Function CanSetDefaultPathExecute() As Boolean
        Return True
    End Function

    Public ReadOnly Property SetDefaultPath As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf SetDefaultPathExecute, AddressOf CanSetDefaultPathExecute)
        End Get
    End Property


#End Region

#Region "ApplyTheme"

    ''' <summary>
    ''' The parameter is compared with each button's Name. First throws InvalidOperationException if
    ''' no button matches.
    ''' </summary>
    Public Sub ApplyThemeExecute(ByVal param As Object)
        ' The command parameter is the theme name; the matching theme button carries its
        ' AccentColor.
        SelectedTheme = ThemeButtons.First(Function(t) t.Name.Equals(param))

        ' The SelectedTheme setter skips marking a change while the system color is followed, so
        ' the change is marked here in every case.
        Me.OptionsChanged = True


    End Sub

    Public Function CanApplyThemeExecute(ByVal param As Object) As Boolean
        Return True
    End Function

    Public ReadOnly Property ApplyTheme As WPFTools.RelayCommand(Of Object)
        Get
            Return New WPFTools.RelayCommand(Of Object)(AddressOf ApplyThemeExecute, AddressOf CanApplyThemeExecute)
        End Get
    End Property

#End Region

#Region "OpenPath"

    ''' <summary>
    ''' The command parameter is turned into a string and handed to Process.Start, which opens it
    ''' with the registered handler.
    ''' </summary>
    Public Sub OpenPathExecute(ByVal param As Object)
        Process.Start(CStr(param))
    End Sub

    Public Function CanOpenPathExecute(ByVal param As Object) As Boolean
        Return True
    End Function

    Public ReadOnly Property OpenPath As WPFTools.RelayCommand(Of Object)
        Get
            Return New WPFTools.RelayCommand(Of Object)(AddressOf OpenPathExecute, AddressOf CanOpenPathExecute)
        End Get
    End Property


#End Region

#Region "ShowOptions"

    ''' <summary>
    ''' Reloads the stored settings into the option properties. The setters mark every assignment as
    ''' a change, so the flag is cleared afterward; otherwise just opening the page would count as
    ''' unsaved edits.
    ''' </summary>
    Public Sub ShowOptionsExecute()
        Try
            LoadSettings()
            OptionsChanged = False

        Catch ex As Exception
            DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constUnexpectedErrorTitle, constUnexpectedErrorBody, constShowNotificationSeconds)
        End Try

    End Sub

    Public Function CanShowOptionsExecute() As Boolean
        Return True
    End Function

    Public ReadOnly Property ShowOptions As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf ShowOptionsExecute, AddressOf CanShowOptionsExecute)
        End Get
    End Property

#End Region


#Region "HideOptions"

    ''' <summary>
    ''' Leaving the options page saves pending edits first, then hides a lingering access-denied
    ''' notice from ChoosePath.
    ''' </summary>
    Public Sub HideOptionsExecute()
        SaveOptionsIfChanged()
        DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.ConditionalHide(constAccessDeniedErrorBody)
    End Sub

    Public Function CanHideOptionsExecute() As Boolean
        Return True
    End Function

    Public ReadOnly Property HideOptions As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf HideOptionsExecute, AddressOf CanHideOptionsExecute)
        End Get
    End Property

#End Region

#Region "Donate"

    Public Sub DonateExecute()

        Process.Start(constPaypalLink)


    End Sub

    Public Function CanDonateExecuteExecute() As Boolean
        Return True
    End Function

    Public ReadOnly Property Donate As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf DonateExecute, AddressOf CanDonateExecuteExecute)
        End Get
    End Property

#End Region

#Region "SaveOptions"

    ''' <summary>
    ''' Does nothing unless an option changed. Tools.InitializeFiles runs after SaveSettings, so it
    ''' sees the newly written settings. The lists are rebuilt only when RefreshLists was raised,
    ''' and the dirty flag is cleared last.
    ''' </summary>
    Private Sub SaveOptionsIfChanged()
        If OptionsChanged Then

            SaveSettings()
            ThemesHelp = constThemesHelp
            ThemesHelpLink = Tools.GetThemesHelpLink
            Tools.InitializeFiles()

            If RefreshLists = True Then
                RefreshLists = False
                RefreshNotebooks()
                RefreshNotes()
                RefreshJumpList()
            End If


            OptionsChanged = False

        End If

    End Sub

    Public Sub SaveOptionsExecute()
        SaveOptionsIfChanged()
    End Sub

    Public Function CanSaveOptionsExecute() As Boolean
        Return OptionsChanged

    End Function

    Public ReadOnly Property SaveOptions As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf SaveOptionsExecute, AddressOf CanSaveOptionsExecute)
        End Get
    End Property

#End Region


#Region "NewNotebook"

    ''' <summary>
    ''' The selection field is cleared directly, without notification. After a cancel or failure no
    ''' notebook is selected until something assigns SelectedNotebook again.
    ''' </summary>
    Public Sub NewNotebookExecute()
        mSelectedNotebook = Nothing
        Dim c As New InputWindow("New notebook", "Enter a name for your new notebook", "", Application.Current.FindResource("Language_Button_Ok").ToString.ToLower(), Application.Current.FindResource("Language_Button_Cancel").ToString.ToLower())
        c.Owner = Application.Current.MainWindow
        c.ShowDialog()
        If c.DialogResult.HasValue And c.DialogResult.Value Then
            If c.ResponseText IsNot Nothing AndAlso Not c.ResponseText = "" Then
                Dim nh As New NotebookHelper
                ' Each new notebook gets a fresh GUID as its Id. The duplicate check uses
                ' NotebookHelper.NotebookExists on this Notebook before anything is saved.
                Dim nb As New Notebook With {.Title = c.ResponseText, .CreationDate = Now}
                nb.Id = Guid.NewGuid().ToString

                Try
                    If Not nh.NotebookExists(nb) Then

                        nh.SaveNotebook(nb)
                        RefreshNotebooks()

                        ' Selecting the new notebook through the property reloads the (empty) note
                        ' list and sets the caption to "New <title> note".
                        SelectedNotebook = New NotebookViewModel With {.Id = nb.Id, .Title = nb.Title}

                    Else
                        DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constNotebookAlreadyExistsErrorTitle, constNotebookAlreadyExistsErrorBody, constShowNotificationSeconds)

                    End If
                Catch ex As Exception
                    DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constCannotCreateNotebookErrorTitle, constCannotCreateNotebookErrorBody, constShowNotificationSeconds)
                End Try

            Else
                ' An empty or missing name is refused with a notification, and nothing is created.
                DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constNotebookEmptyErrorTitle, constNotebookEmptyErrorBody, constShowNotificationSeconds)

            End If

        Else

        End If


    End Sub

    Public Function CanNewNotebookExecute() As Boolean
        Return True
    End Function

    Public ReadOnly Property NewNotebook As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf NewNotebookExecute, AddressOf CanNewNotebookExecute)
        End Get
    End Property

#End Region
#Region "DeleteNoteFromList"

    ''' <summary>
    ''' The note is deleted only after the user confirms. The note list is refreshed on the main
    ''' window's view model, and any note window whose title equals the deleted note's title is
    ''' closed.
    ''' </summary>
    Public Sub DeleteNoteFromListExecute(ByVal obj As Object)
        If Not obj Is Nothing Then
            Dim nh As New NoteHelper
            ' The parameter is a note Id. The note is read back by Id to get its title for the
            ' prompt and for finding open windows.
            Dim n As Note = nh.GetNoteById(TryCast(obj, String))


            ' Chr(34) puts double quotes around the title in the prompt.
            Dim c As New ConfirmWindow("Delete note", "Are you sure you want to delete the note " + Chr(34) + n.Title + Chr(34) + "?", Application.Current.FindResource("Language_Button_Yes").ToString.ToLower(), Application.Current.FindResource("Language_Button_No").ToString.ToLower())

            c.Owner = Application.Current.MainWindow
            c.ShowDialog()
            If c.DialogResult.HasValue And c.DialogResult.Value Then

                nh.DeleteNote(n.Id)
                RefreshJumpList()

                Try
                    DirectCast(Application.Current.MainWindow.DataContext, MainWindowViewModel).RefreshNotes() 'This is important. Do not remove!

                Catch ex As Exception

                End Try


                ' Note windows are identified by their Title, which is the note title also used by
                ' OpenNoteExecute. Every open window with that title is closed, including the main
                ' window if its title matched.
                For Each item In Application.Current.Windows
                    Dim w = CType(item, Window)
                    If w.Title = n.Title Then
                        w.Close()

                    End If
                Next
            Else

            End If

        End If
    End Sub

    Public Function CanDeleteNoteFromListExecute(ByVal obj As Object) As Boolean

        Return True
    End Function

    Public ReadOnly Property DeleteNoteFromList As WPFTools.RelayCommand(Of Object)
        Get
            Return New WPFTools.RelayCommand(Of Object)(AddressOf DeleteNoteFromListExecute, AddressOf CanDeleteNoteFromListExecute)
        End Get
    End Property

#End Region

#Region "ToggleNoteFlag"

    ''' <summary>
    ''' Reads the note by Id, inverts its flag and stores the new value through UpdateNoteFlag.
    ''' Reloading afterwards updates the flagged counter and the "flagged" filter view, and the jump
    ''' list is rebuilt.
    ''' </summary>
    Public Sub ToggleNoteFlagFromListExecute(ByVal obj As Object)

        If Not obj Is Nothing Then
            Dim nh As New NoteHelper
            ' The parameter is a note Id.
            Dim n As Note = nh.GetNoteById(TryCast(obj, String))
            If n.Flagged Then
                n.Flagged = False
                nh.UpdateNoteFlag(n.Id, False)
            Else
                n.Flagged = True
                nh.UpdateNoteFlag(n.Id, True)
            End If
            RefreshNotes()
            RefreshJumpList()

        End If


    End Sub

    Public Function CanToggleNoteFlagFromListExecute(ByVal obj As Object) As Boolean

        Return True
    End Function

    Public ReadOnly Property ToggleNoteFlagFromList As WPFTools.RelayCommand(Of Object)
        Get
            Return New WPFTools.RelayCommand(Of Object)(AddressOf ToggleNoteFlagFromListExecute, AddressOf CanToggleNoteFlagFromListExecute)
        End Get
    End Property

#End Region

#Region "DeleteNotebook"

    ''' <summary>
    ''' Works on the current selection. After confirmation, both NotebookHelper calls get the same
    ''' Id, the notebook list is rebuilt, and the first fixed notebook is selected, which also
    ''' reloads the notes.
    ''' </summary>
    Public Sub DeleteNotebookExecute()
        Dim nh As New NotebookHelper
        If Not SelectedNotebook Is Nothing Then

            Dim c As New ConfirmWindow("Delete notebook", "Are you sure you want to delete the notebook " + Chr(34) + SelectedNotebook.Title + Chr(34) + "? The notes in this notebook will not be deleted, they will just become unfiled.", Application.Current.FindResource("Language_Button_Yes").ToString.ToLower(), Application.Current.FindResource("Language_Button_No").ToString.ToLower())
            c.Owner = Application.Current.MainWindow
            c.ShowDialog()
            If c.DialogResult.HasValue And c.DialogResult.Value Then
                nh.DeleteNotebook(SelectedNotebook.Id)
                nh.RemoveNotebook(SelectedNotebook.Id)
                RefreshNotebooks()
                SelectedNotebook = New NotebookViewModel With {.Id = "0", .Title = constDefaultNotebooks(0)}

            Else

            End If
        Else
            MessageBox.Show("The notebook could not be deleted.", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End If


    End Sub

    Public Function CanDeleteNotebookExecute() As Boolean

        Return True
    End Function

    Public ReadOnly Property DeleteNotebook As ICommand

        Get
            Return New WPFTools.RelayCommand(AddressOf DeleteNotebookExecute, AddressOf CanDeleteNotebookExecute)
        End Get
    End Property

#End Region

#Region "DeleteNotebookFromList"

    ''' <summary>
    ''' The parameter is a notebook title. The fixed notebook titles in constDefaultNotebooks are
    ''' refused here and also in CanExecute. The Id is looked up by title before the prompt, and
    ''' after confirmation the steps match DeleteNotebookExecute.
    ''' </summary>
    Public Sub DeleteNotebookFromListExecute(ByVal obj As Object)
        If obj IsNot Nothing AndAlso Not constDefaultNotebooks.Contains(TryCast(obj, String)) Then
            Dim nh As New NotebookHelper
            Dim title As String = TryCast(obj, String)
            Dim notebookId As String = nh.GetNotebookId(title)
            Dim c As New ConfirmWindow("Delete notebook", "Are you sure you want to delete the notebook " + Chr(34) + title + Chr(34) + "? The notes in this notebook will not be deleted, they will just become unfiled.", Application.Current.FindResource("Language_Button_Yes").ToString.ToLower(), Application.Current.FindResource("Language_Button_No").ToString.ToLower())
            c.Owner = Application.Current.MainWindow
            c.ShowDialog()
            If c.DialogResult.HasValue And c.DialogResult.Value Then
                nh.DeleteNotebook(notebookId)
                nh.RemoveNotebook(notebookId)
                RefreshNotebooks()
                SelectedNotebook = New NotebookViewModel With {.Id = "0", .Title = constDefaultNotebooks(0)}

            Else

            End If
        End If


    End Sub

    ''' <summary>
    ''' A Nothing parameter or any default notebook title disables the command.
    ''' </summary>
    Public Function CanDeleteNotebookFromListExecute(ByVal obj As Object) As Boolean
        If obj IsNot Nothing AndAlso Not constDefaultNotebooks.Contains(TryCast(obj, String)) Then
            Return True
        End If
        Return False
    End Function

    Public ReadOnly Property DeleteNotebookFromList As WPFTools.RelayCommand(Of Object)

        Get
            Return New WPFTools.RelayCommand(Of Object)(AddressOf DeleteNotebookFromListExecute, AddressOf CanDeleteNotebookFromListExecute)
        End Get
    End Property

#End Region

#Region "EditNotebookFromList"
    ''' <summary>
    ''' Renames by title: the prompt is pre-filled with the current name, and UpdateNotebook gets
    ''' the old and the new title. Entering the unchanged name, for example "Work" again, matches an
    ''' existing notebook and shows the already-exists notification.
    ''' </summary>
    Public Sub EditNotebookFromListExecute(ByVal obj As Object)
        If obj IsNot Nothing AndAlso Not constDefaultNotebooks.Contains(TryCast(obj, String)) Then
            Dim nh As New NotebookHelper
            Dim title As String = TryCast(obj, String)
            Dim c As New InputWindow("Edit notebook", "Enter a new name for the notebook " + Chr(34) + title + Chr(34), title, Application.Current.FindResource("Language_Button_Ok").ToString.ToLower(), Application.Current.FindResource("Language_Button_Cancel").ToString.ToLower())
            c.Owner = Application.Current.MainWindow
            c.ShowDialog()
            If c.DialogResult.HasValue And c.DialogResult.Value Then
                If c.ResponseText IsNot Nothing AndAlso Not c.ResponseText = "" Then

                    If Not nh.NotebookExists(New Notebook With {.Title = c.ResponseText}) Then
                        nh.UpdateNotebook(title, c.ResponseText)
                        RefreshNotebooks()
                    Else
                        DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constNotebookAlreadyExistsErrorTitle, constNotebookAlreadyExistsErrorBody, constShowNotificationSeconds)

                    End If

                Else
                    DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constNotebookEmptyErrorTitle, constNotebookEmptyErrorBody, constShowNotificationSeconds)

                End If

            Else


            End If
        End If


    End Sub

    Public Function CanEditNotebookFromListExecute(ByVal obj As Object) As Boolean
        If obj IsNot Nothing AndAlso Not constDefaultNotebooks.Contains(TryCast(obj, String)) Then
            Return True
        End If
        Return False
    End Function

    Public ReadOnly Property EditNotebookFromList As WPFTools.RelayCommand(Of Object)

        Get
            Return New WPFTools.RelayCommand(Of Object)(AddressOf EditNotebookFromListExecute, AddressOf CanEditNotebookFromListExecute)
        End Get
    End Property

#End Region

#Region "DeleteNote"

    ''' <summary>
    ''' Deletes the selected note by Id after confirmation, then reloads the main window's note list
    ''' and rebuilds the jump list.
    ''' </summary>
    Public Sub DeleteNoteExecute()
        ' The Delete key in the notes list runs this without asking CanExecute.
        If SelectedNote Is Nothing Then Exit Sub

        Dim c As New ConfirmWindow("Delete note", "Are you sure you want to delete the note " + Chr(34) + SelectedNote.Title + Chr(34) + "?", Application.Current.FindResource("Language_Button_Yes").ToString.ToLower(), Application.Current.FindResource("Language_Button_No").ToString.ToLower())
        c.Owner = Application.Current.MainWindow
        c.ShowDialog()
        If c.DialogResult.HasValue And c.DialogResult.Value Then
            Dim nh As New NoteHelper
            nh.DeleteNote(SelectedNote.Id)
            Try
                DirectCast(Application.Current.MainWindow.DataContext, MainWindowViewModel).RefreshNotes() 'This is important. Do not remove!

            Catch ex As Exception

            End Try

            RefreshJumpList()


        Else

        End If


    End Sub

    Public Function CanDeleteNoteExecute() As Boolean

        Return True
    End Function

    Public ReadOnly Property DeleteNote As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf DeleteNoteExecute, AddressOf CanDeleteNoteExecute)
        End Get
    End Property

#End Region
#Region "OpenNote"

    ''' <summary>
    ''' If a window with the selected note's title is already open, it is restored and brought to
    ''' the front instead of opening a second one. Otherwise a new NoteWindow is opened with the
    ''' current search text. Any failure shows the cannot-open notification.
    ''' </summary>
    Public Sub OpenNoteExecute()
        If SelectedNote Is Nothing Then

        Else
            Try
                Dim newNoteWindow As NoteWindow
                For Each item In Application.Current.Windows
                    Dim w = CType(item, Window)
                    If Not w.Equals(Application.Current.MainWindow) AndAlso w.Title = SelectedNote.Title Then
                        w.WindowState = WindowState.Normal
                        CType(w, NoteWindow).SetTopmost()
                        Return
                    End If
                Next
                newNoteWindow = New NoteWindow(SelectedNote.Title, "", "", SearchText, False)
                newNoteWindow.SetTopmost()
            Catch ex As Exception
                DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constNoteCannotBeOpenedErrorTitle, constNoteCannotBeOpenedErrorBody, constShowNotificationSeconds)

            End Try

        End If

    End Sub

    Public Function CanOpenNoteExecute() As Boolean

        Return True
    End Function

    Public ReadOnly Property OpenNote As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf OpenNoteExecute, AddressOf CanOpenNoteExecute)
        End Get
    End Property

#End Region
#Region "SaveWindowSize"

    Public Sub SaveWindowSizeExecute()
    End Sub

    Public Function CanSaveWindowSizeExecute() As Boolean

        Return True
    End Function

    Public ReadOnly Property SaveWindowSize As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf SaveWindowSizeExecute, AddressOf CanSaveWindowSizeExecute)
        End Get
    End Property

#End Region
#Region "EditNotebook"

    Public Sub EditNotebookExecute()

        Dim c As New InputWindow("Edit notebook", "Enter a new name for the notebook " + Chr(34) + mSelectedNotebook.Title + Chr(34), mSelectedNotebook.Title, Application.Current.FindResource("Language_Button_Ok").ToString.ToLower(), Application.Current.FindResource("Language_Button_Cancel").ToString.ToLower())
        c.Owner = Application.Current.MainWindow
        c.ShowDialog()

        If c.DialogResult.HasValue And c.DialogResult.Value Then
            If c.ResponseText IsNot Nothing AndAlso Not c.ResponseText = "" Then
                Dim nh As New NotebookHelper
                If Not nh.NotebookExists(New Notebook With {.Title = c.ResponseText}) Then
                    nh.UpdateNotebook(SelectedNotebook.Title, c.ResponseText)
                    RefreshNotebooks()
                Else
                    DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constNotebookAlreadyExistsErrorTitle, constNotebookAlreadyExistsErrorBody, constShowNotificationSeconds)

                End If

            Else
                DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constNotebookEmptyErrorTitle, constNotebookEmptyErrorBody, constShowNotificationSeconds)

            End If

        Else


        End If

    End Sub

    Public Function CanEditNotebookExecute() As Boolean
        ' A cancelled new notebook leaves no notebook selected.
        Return mSelectedNotebook IsNot Nothing
    End Function

    Public ReadOnly Property EditNotebook As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf EditNotebookExecute, AddressOf CanEditNotebookExecute)
        End Get
    End Property

#End Region
#Region "NewNote"

    ''' <summary>
    ''' The title is built from the untitled counter plus one; a stored count of 4 gives "New note
    ''' 5". The counter is raised only after the NoteWindow constructor returns, so a failed window
    ''' does not use up a number.
    ''' </summary>
    Public Sub NewNoteExecute()
        Try


            Dim nh As New NoteHelper
            Dim title As String = "New note " + Convert.ToString(nh.GetUntitledCount() + 1)


            Dim newNoteWindow As NoteWindow
            Dim notebookTitle As String = ""
            ' Fixed notebooks are not real notebooks, so with one of them selected, or none, the
            ' note gets an empty notebook title.
            If Not SelectedNotebook Is Nothing AndAlso Not SelectedNotebook.IsFixedNotebook Then

                notebookTitle = SelectedNotebook.Title
            Else
            End If

            newNoteWindow = New NoteWindow(title, "", notebookTitle, SearchText, True)
            nh.IncreaseUntitledCount()
            newNoteWindow.SetTopmost()
            RefreshNotes()
        Catch ex As Exception
            DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constCannotCreateNoteErrorTitle, constCannotCreateNoteErrorBody, constShowNotificationSeconds)

        End Try

    End Sub

    Public Function CanNewNoteExecute() As Boolean
        Return True
    End Function

    Public ReadOnly Property NewNote As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf NewNoteExecute, AddressOf CanNewNoteExecute)
        End Get
    End Property

#End Region
#Region "ImportNote"

    Public Sub ImportNoteExecute()
        Dim ofd As New OpenFileDialog
        ' Builds a two-entry filter, "<app> file (*.<ext>)|*.<ext>" followed by "All files
        ' (*.*)|*.*", so files with the export extension are shown first.
        ofd.Filter = constAppName + " file (*." + constNoteStudioExportExtension + ")|*." + constNoteStudioExportExtension + "|All files (*.*)|*.*"

        If Not My.Settings.LastExportDirectory Is Nothing AndAlso Not My.Settings.LastExportDirectory.Equals("") Then
            ofd.InitialDirectory = My.Settings.LastExportDirectory
        Else
            ofd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If
        ' ShowDialog returns a Nullable(Of Boolean); a Nothing result counts as False here, so
        ' closing the dialog imports nothing.
        If ofd.ShowDialog() Then
            Dim sourceFile As String = ofd.FileName
            Try


                ' The file is checked with Tools.IsValidExportFile before import; an invalid file
                ' only shows a notification. Only UnauthorizedAccessException is caught around the
                ' import.
                If Not Tools.IsValidExportFile(sourceFile) Then
                    DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constInvalidExportFileErrorTitle, constInvalidExportFileErrorBody, constShowNotificationSeconds)
                Else
                    Dim nh As New NoteHelper
                    nh.ImportNoteStudioFile(sourceFile)
                    RefreshNotes()

                End If

            Catch ex As UnauthorizedAccessException
                DirectCast(Application.Current.MainWindow, MainWindow).MetroNotification.Show(constUnexpectedErrorTitle, constUnexpectedErrorBody, constShowNotificationSeconds)

            End Try

        End If

    End Sub

    Public Function CanImportNoteExecute() As Boolean

        Return True
    End Function

    Public ReadOnly Property ImportNote As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf ImportNoteExecute, AddressOf CanImportNoteExecute)
        End Get
    End Property

#End Region
#Region "Quit"

    Public Sub QuitExecute()
        Application.Current.Shutdown()

    End Sub

    Public Function CanQuitExecute() As Boolean

        Return True
    End Function

    Public ReadOnly Property Quit As ICommand
        Get
            Return New WPFTools.RelayCommand(AddressOf QuitExecute, AddressOf CanQuitExecute)
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Builds a new collection every time. The two fixed entries with Ids "0" and "1" come first,
    ''' in bold, followed by the stored notebooks. The Notebooks setter notifies the view before
    ''' NotebooksChangedEvent is raised.
    ''' </summary>
    Public Sub RefreshNotebooks()

        Dim nh As New NotebookHelper
        Notebooks = New ObservableCollection(Of NotebookViewModel)
        Notebooks.Add(New NotebookViewModel With {.Title = constDefaultNotebooks(0), .Id = "0", .IsFixedNotebook = True, .FontWeight = "Bold", .IsDragOver = False})
        Notebooks.Add(New NotebookViewModel With {.Title = constDefaultNotebooks(1), .Id = "1", .IsFixedNotebook = True, .FontWeight = "Bold", .IsDragOver = False})
        For Each n As Notebook In nh.GetNotebooks(TotalNotebooks)
            Notebooks.Add(New NotebookViewModel With {.Id = n.Id, .Title = n.Title, .CreationDate = n.CreationDate, .IsFixedNotebook = False, .FontWeight = "Normal", .IsDragOver = False})
        Next

        RaiseEvent NotebooksChangedEvent(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Reloads the notes for the selected notebook, using the trimmed search text, the sort setting
    ''' and NoteFilter together. Each note gets its open and modification date texts formatted
    ''' against the current time, and the side menu counters are recomputed at the end.
    ''' </summary>
    Public Sub RefreshNotes()
        Dim h As New NoteHelper
        Dim modificationDateFormat = "dd/MM/yyyy HH:mm"

        Dim trimmedSearchText As String = ""
        If Not SearchText Is Nothing Then

            ' Trimming means a search of only spaces is treated like an empty search.
            trimmedSearchText = SearchText.Trim()
        End If

        ' Falls back to the first fixed notebook when none is selected, for example after a
        ' cancelled NewNotebook.
        If SelectedNotebook Is Nothing Then
            SelectedNotebook = New NotebookViewModel With {.Title = constDefaultNotebooks(0), .Id = "0"}
        End If

        ' The bound collection is cleared and refilled in place instead of being replaced.
        Notes.Clear()
        For Each n As Note In h.GetNotes(New Notebook With {.Id = SelectedNotebook.Id, .Title = SelectedNotebook.Title, .CreationDate = SelectedNotebook.CreationDate}, trimmedSearchText, Total, My.Settings.SortByLastChanged, NoteFilter)
            Notes.Add(New NoteViewModel With {.Title = n.Title, .Id = n.Id, .NotebookId = n.NotebookId, .OpenDate = n.OpenDate, .OpenDateText = Tools.DateDifference(n.OpenDate, DateTime.Now, modificationDateFormat, False), .ModificationDate = n.ModificationDate, .Flagged = n.Flagged, .ModificationDateText = Tools.DateDifference(n.ModificationDate, DateTime.Now, modificationDateFormat, False), .ModificationDateTextSimple = Tools.DateDifference(n.ModificationDate, DateTime.Now, modificationDateFormat, True)})

        Next
        h.CountNotes(AllNotesCounter, TodayNotesCounter, YesterdayNotesCounter, ThisWeekNotesCounter, FlaggedCounter)

    End Sub
    ' Timerhandler for the search TextBox.
    Private Sub SearchTimerHandler(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' The timer is stopped so each pause in typing gives exactly one refresh. The Elapsed
        ' event runs on a thread-pool thread, so the refresh is moved to the UI thread through the
        ' dispatcher, because it changes bound collections.
        mSearchTimer.Stop()
        Try
            Application.Current.Dispatcher.Invoke(New Action(AddressOf RefreshNotes))
        Catch ex As Exception
        End Try
    End Sub

    ' Timerhandler for following the system colorization color.
    Private Sub ColorizationTimerHandler(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Try
            ' Marshals to the UI thread on every tick. Exceptions, for example during shutdown
            ' when the dispatcher is gone, are swallowed so the timer thread is not brought down.
            Application.Current.Dispatcher.Invoke(New Action(AddressOf GetColorizationColor))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Uses the DWM colorization color as the accent unless it reads as white. The check is made
    ''' after ToUpper, so "#ffffff" also counts as white, and the chosen theme's accent from the
    ''' main window's view model is used instead.
    ''' </summary>
    Private Sub GetColorizationColor()
        Dim c As String = Tools.GetDWMColorizationColor()
        If Not c.ToUpper().Equals("#FFFFFF") Then
            My.Settings.AccentColor = c
        Else

            My.Settings.AccentColor = CType(Application.Current.MainWindow.DataContext, MainWindowViewModel).SelectedTheme.AccentColor
        End If

        RaiseEvent ThemeChangedEvent(Me, Nothing)

    End Sub
    ''' <summary>
    ''' Copies each stored setting into its option property. Because those setters mark options as
    ''' changed, callers clear OptionsChanged afterward when that is wanted.
    ''' </summary>
    Private Sub LoadSettings()
        SavePathText = My.Settings.SavePath
        ' If no entry's Correction equals the stored number, the previous selection stays.
        For Each c In Me.FontSizeCorrectionList
            If My.Settings.FontSizeCorrection = c.Correction Then
                SelectedFontSizeCorrection = c

            End If
        Next
        SelectedLanguage = Tools.GetLanguage(My.Settings.Language)
        NumberOfNotesInJumpList = My.Settings.NumberOfNotesInJumpList
        CheckBoxSortChecked = My.Settings.SortByLastChanged
        CheckBoxEscapeChecked = My.Settings.PressingEscapeClosesNotes
        CheckBoxEnableSSLChecked = My.Settings.SMTPEnableSSL
        SMTPAddress = My.Settings.SMTPAddress
        SMTPPort = My.Settings.SMTPPort
        SMTPUsername = My.Settings.SMTPUsername
        SMTPPassword = My.Settings.SMTPPassword
        SMTPSender = My.Settings.SMTPSender
        CheckBoxWikiWordsChecked = My.Settings.EnableWikiWords
        CheckBoxAeroColorChecked = My.Settings.FollowAeroColor


        ' A theme already chosen is kept. Only the first load sets a name-only placeholder, using
        ' the stored theme name if ThemeHelper knows it and constDefaultTheme otherwise.
        If Me.SelectedTheme Is Nothing Then
            Dim currentTheme As String = ""
            Dim th As New ThemeHelper
            If th.ThemeExists(My.Settings.Theme) Then
                currentTheme = My.Settings.Theme
            Else
                currentTheme = constDefaultTheme
            End If


            Me.SelectedTheme = New ThemeViewModel With {.Name = currentTheme}
        End If


    End Sub
    ''' <summary>
    ''' Writes every option property back into My.Settings and persists them with My.Settings.Save.
    ''' Only the theme name is stored, not its color.
    ''' </summary>
    Private Sub SaveSettings()
        My.Settings.SavePath = SavePathText
        My.Settings.FontSizeCorrection = SelectedFontSizeCorrection.Correction
        My.Settings.NumberOfNotesInJumpList = NumberOfNotesInJumpList
        My.Settings.SortByLastChanged = CheckBoxSortChecked
        My.Settings.PressingEscapeClosesNotes = CheckBoxEscapeChecked
        My.Settings.SMTPEnableSSL = CheckBoxEnableSSLChecked
        My.Settings.SMTPAddress = Me.SMTPAddress
        My.Settings.SMTPPort = Me.SMTPPort
        My.Settings.SMTPUsername = Me.SMTPUsername
        My.Settings.SMTPPassword = Me.SMTPPassword
        My.Settings.SMTPSender = Me.SMTPSender
        My.Settings.Theme = SelectedTheme.Name
        My.Settings.EnableWikiWords = CheckBoxWikiWordsChecked
        My.Settings.FollowAeroColor = CheckBoxAeroColorChecked
        My.Settings.Language = SelectedLanguage.FileName
        My.Settings.Save()
    End Sub
    ''' <summary>
    ''' A new worker is created on every call. Assigning it to the WithEvents field detaches the
    ''' handlers from the previous worker, so only the latest worker's completion applies a jump
    ''' list.
    ''' </summary>
    Public Sub RefreshJumpList()
        mRefreshJumpListWorker = New BackgroundWorker()
        mRefreshJumpListWorker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. The helper is prepared here and passed out through e.Result.
    ''' </summary>
    Private Sub mRefreshJumpListWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles mRefreshJumpListWorker.DoWork

        Dim h As New JumpListHelper

        h.RefreshJumpList()
        e.Result = h

    End Sub
    ''' <summary>
    ''' With the worker started from the UI thread, this completion handler runs back on that
    ''' thread, so the jump list is applied there. If DoWork threw, reading e.Result rethrows that
    ''' error wrapped in a TargetInvocationException.
    ''' </summary>
    Private Sub mRefreshJumpListWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles mRefreshJumpListWorker.RunWorkerCompleted

        Dim h As JumpListHelper = DirectCast(e.Result, JumpListHelper)
        h.ApplyJumpList()

    End Sub


#End Region

#End Region
End Class
