''' <summary>
''' Shared names, sizes and notebook ids. These are compile-time constants, so a changed value only
''' takes effect in assemblies rebuilt against it.
''' The fields after the region are mutable Public fields, not Const. They initialize in declaration order, so
''' constAppName must stay above every field built from it, or those fields capture Nothing.
''' </summary>
Public Module Constants

#Region "Note Studio"
    Public Const constNoteStudioVersion As String = "1.0"
    Public Const constNoteStudioConfigFileName As String = "NoteStudio.Config"
    ''' <summary>
    ''' Index file under the save path. NoteHelper reads and rewrites it whole on every call.
    ''' </summary>
    Public Const constNoteStudioXmlFileName As String = "NoteStudio.xml"
    ''' <summary>
    ''' Folder under the save path that holds one "&lt;note id&gt;.xaml" body per note.
    ''' </summary>
    Public Const constNotesSubDir As String = "Notes"
    Public Const constApplicationName As String = "Note Studio"
    Public Const constApplicationFileExtension As String = ".ntsx"
    ''' <summary>
    ''' The trailing space is part of the value.
    ''' </summary>
    Public Const constUntitledNote As String = "Untitled "
    Public Const constAboutCommand As String = "ABOUT"
    Public Const constHideCommand As String = "HIDE"
    Public Const constNormalCommand As String = "NORMAL"
    Public Const constQuitCommand As String = "QUIT"
    ''' <summary>
    ''' NoteHelper matches notebook ids as the literal strings "0" and "1", not through these
    ''' constants, so editing these values does not change that matching.
    ''' </summary>
    Public Const constDefaultNotebookId As Integer = 0
    Public Const constDefaultNotebookName As String = "All Notes"
    Public Const constTodayNotebookId As Integer = 1
    Public Const constYesterdayNotebookId As Integer = 2
    Public Const constThisWeekNotebookId As Integer = 3
    Public Const constFlaggedNotebookId As Integer = 4
    Public Const constSettingsFontContent As String = "Font"
    Public Const constSettingsFontTitle As String = "Select your font"
    Public Const constSettingsFontSize As String = "Select your font size"
    Public Const constSettingsDisplayFontContent As String = "Customize Font"
    Public Const constSettingsDisplayFontTitle As String = "Settings"
    Public Const constSettingsDisplaySaveDirectoryTitle As String = "Save Directory"
    Public Const constSettingsUI As String = "Note Interface"
    Public Const constSettingsNoteInterface As String = "Note Interface"
    Public Const constMigrateDataCommand As String = "Migrate Data"
    Public Const constPrintCommand As String = "PRINT"
    Public Const constExportCommand As String = "EXPORT"
    Public Const constCloseCommand As String = "Close"
    Public Const constMinimizeCommand As String = "Minimize"
    Public Const constMaximizeCommand As String = "Maximize"
    Public Const constNoteFilterTimer As Integer = 1000
    Public Const constDropFileTimer As Integer = 1000
    Public Const constDefaultNotebookXOffset As Integer = 10
    ''' <summary>
    ''' NewNote writes these as a new note's geometry. GetNote and GetNoteById fall back to them for
    ''' entries that lack geometry attributes.
    ''' </summary>
    Public Const constDefaultNoteWidth As Integer = 400
    Public Const constDefaultNoteHeight As Integer = 300
    Public Const constDefaultNoteTop As Integer = 200
    Public Const constDefaultNoteLeft As Integer = 200
    Public Const constMinimumNoteWidth As Integer = 300
    Public Const constMinimumNoteHeight As Integer = 300
    ''' <summary>
    ''' Colour strings in #AARRGGBB form, parsed by ColorConverter in MergeDocument for the printed
    ''' title and links.
    ''' </summary>
    Public Const constPrintTitleColor As String = "#ffb6afc5"
    Public Const constPrintLinkColor As String = "#FFC0C0ED"
    Public Const constWorkspaceMinimumWidth As Integer = 810
#End Region


    ' Public
    Public constAppName As String = "NoteStudio"
    ''' <summary>
    ''' Joined with constAppNameText2 this spells constAppName ("Note" &amp; "Studio" =
    ''' "NoteStudio"), so change all three together.
    ''' </summary>
    Public constAppNameText1 As String = "Note"
    Public constAppNameText2 As String = "Studio"
    ' Dirs
    Public constThemesSubDir As String = "Themes"
    ' Files
    Public constExampleThemeXmlFileName As String = "Red.xml"
    ' Defaults
    Public constDefaultNotebooks As String() = {"all notes", "unfiled notes"}
    Public constUnfiledNotebookName As String = "Unfiled"
    ' Help
    Public constDonateText As String = "Is " & constAppName & " useful?"
    Public constCopyright As String = "Copyright Jane Doe © 2013-2014"
    ' Regex
    Public constMailRegex As String = "\b[A-Z0-9._%+-]+@[A-Z0-9.-]+\.[A-Z]{2,4}\b"
    Public constUrlRegex As String = "^(file|http|https):/{2}[a-zA-Z./&\d_-]+"
    ''' <summary>
    ''' Needs two runs of uppercase followed by lowercase or digits: "NoteStudio" matches,
    ''' "Notestudio" does not. The \p classes also accept non-ASCII letters.
    ''' </summary>
    Public constWikiWordRegex As String = "\b((\p{Lu}+[\p{Ll}0-9]+){2}([\p{Lu}\p{Ll}0-9])*)\b"
    ' Help
    Public constThemesHelp As String = "You can add more themes in "
    ''' <summary>
    ''' Ends in a trailing space so a path can follow directly.
    ''' </summary>
    Public constDefaultSavePathHelp As String = "Choose where your notes are saved. If you are unsure, don't change this." & vbNewLine & "By default, your notes are saved in "
    ''' <summary>
    ''' Runs Tools.GetUserDirectory once, when the module is first touched. An exception there
    ''' becomes a TypeInitializationException on first use of any member of this module.
    ''' </summary>
    Public constDefaultSavePathHelpLink As String = System.IO.Path.Combine(Tools.GetUserDirectory(), constAppName)
    Public constJumplistHelp As String = "If you want more than 10 notes in the Jump List, also verify the Jump List settings" & vbNewLine & "in the Windows Taskbar properties. Windows limits Jump Lists to 10 items by default."
    ' Welcome
    Public constWelcomeHeader As String = "Hi."
    Public constWelcomeText As String = "Welcome to " & constAppName & "!" & vbNewLine & "Please choose a language and press start to begin organizing your notes."
    ' Animations
    Public constAppFrameRate As Integer = 5
    Public constAnimationDuration As Integer = 0
    Public constShowNotificationSeconds As Integer = 10
    ' Defaults
    Public constDefaultMainWindowWidth As Integer = 950
    Public constDefaultMainWindowHeight As Integer = 500
    Public constDefaultFontSize As Integer = 12
    Public constDefaultTheme As String = "Default"
    ' Export
    Public constNoteStudioExportExtension As String = "nsf"
    ' Donate
    Public constPaypalLink As String = "https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=YOUR_BUTTON_ID"
    ' Fonts
    Public constNoteFont As String = "Calibri"
    Public constNoteFWFont As String = "Courier New"
    ' Notes
    Public constMailSubject As String = ""
    ''' <summary>
    ''' The body is HTML markup and needs an HTML mail body to render.
    ''' </summary>
    Public constMailBody As String = "<html><body>Hi.<br/><br/>Someone sent you a note.<br/>Bye.<br/><br/>" & constAppName & "</body></html>"

    ' Messages
    ''' <summary>
    ''' "Error"
    ''' </summary>
    Public constUnexpectedErrorTitle As String = "Error"
    ''' <summary>
    ''' "There was an unexpected error."
    ''' </summary>
    Public constUnexpectedErrorBody As String = "There was an unexpected error."
    ''' <summary>
    ''' "Error"
    ''' </summary>
    Public constNoteCannotBeOpenedErrorTitle As String = "Error"
    ''' <summary>
    ''' "The note could not be opened."
    ''' </summary>
    Public constNoteCannotBeOpenedErrorBody As String = "The note could not be opened."
    ''' <summary>
    ''' "Error"
    ''' </summary>
    Public constCannotSaveNoteNotEnoughDiskSpaceErrorTitle As String = "Error"
    ''' <summary>
    ''' "There is not enough disk space to save this note."
    ''' </summary>
    Public constCannotSaveNoteNotEnoughDiskSpaceErrorBody As String = "There is not enough disk space to save this note."
    ''' <summary>
    ''' "Error"
    ''' </summary>
    Public constCannotCreateNotebookErrorTitle As String = "Error"
    ''' <summary>
    ''' "There was a problem creating the notebook."
    ''' </summary>
    Public constCannotCreateNotebookErrorBody As String = "There was a problem creating the notebook."
    ''' <summary>
    ''' "Error"
    ''' </summary>
    Public constCannotCreateNoteErrorTitle As String = "Error"
    ''' <summary>
    ''' "There was a problem creating the note."
    ''' </summary>
    Public constCannotCreateNoteErrorBody As String = "There was a problem creating the note."
    ''' <summary>
    ''' "Warning"
    ''' </summary>
    Public constAccessDeniedErrorTitle As String = "Warning"
    ''' <summary>
    ''' "You can't save your notes there. Please choose another location."
    ''' </summary>
    Public constAccessDeniedErrorBody As String = "You can't save your notes there. Please choose another location."
    ''' <summary>
    ''' "Warning"
    ''' </summary>
    Public constAttentionRequiredErrorTitle As String = "Warning"
    ''' <summary>
    ''' "One or more notes require your attention."
    ''' </summary>
    Public constAttentionRequiredErrorBody As String = "One or more notes require your attention."
    ''' <summary>
    ''' "Warning"
    ''' </summary>
    Public constTitleMissingErrorTitle As String = "Warning"
    ''' <summary>
    ''' "Your note needs a name."
    ''' </summary>
    Public constTitleMissingErrorBody As String = "Your note needs a name."
    ''' <summary>
    ''' "Warning"
    ''' </summary>
    Public constTitleInUseErrorTitle As String = "Warning"
    ''' <summary>
    ''' "There is already a note with that name."
    ''' </summary>
    Public constTitleInUseErrorBody As String = "There is already a note with that name."
    ''' <summary>
    ''' "Warning"
    ''' </summary>
    Public constNotebookEmptyErrorTitle As String = "Warning"
    ''' <summary>
    ''' "Your notebook needs a name. Please try again."
    ''' </summary>
    Public constNotebookEmptyErrorBody As String = "Your notebook needs a name. Please try again."
    ''' <summary>
    ''' "Warning"
    ''' </summary>
    Public constNotebookAlreadyExistsErrorTitle As String = "Warning"
    ''' <summary>
    ''' "There is already a notebook with that name. Please try again."
    ''' </summary>
    Public constNotebookAlreadyExistsErrorBody As String = "There is already a notebook with that name. Please try again."
    ''' <summary>
    ''' "Error"
    ''' </summary>
    Public constInvalidExportFileErrorTitle As String = "Error"
    ''' <summary>
    ''' "This is not a valid " & constAppName & " file."
    ''' </summary>
    Public constInvalidExportFileErrorBody As String = "This is not a valid " & constAppName & " file."
    ''' <summary>
    ''' "Error"
    ''' </summary>
    Public constDeadLinkErrorTitle As String = "Error"
    ''' <summary>
    ''' "This link does not work anymore."
    ''' </summary>
    Public constDeadLinkErrorBody As String = "This link does not work anymore."
    ''' <summary>
    ''' "Error"
    ''' </summary>
    Public constMissingRecipientTitle As String = "Error"
    ''' <summary>
    ''' "You forgot to provide mail recipients."
    ''' </summary>
    Public constMissingRecipientBody As String = "You forgot to provide mail recipients."
    ''' <summary>
    ''' "Info"
    ''' </summary>
    Public constMailSendingTitle As String = "Info"
    ''' <summary>
    ''' "Sending your mail."
    ''' </summary>
    Public constMailSendingBody As String = "Sending your mail."
    ''' <summary>
    ''' "Info"
    ''' </summary>
    Public constMailSentTitle As String = "Info"
    ''' <summary>
    ''' "Your mail was sent."
    ''' </summary>
    Public constMailSentBody As String = "Your mail was sent."
    ''' <summary>
    ''' "Error"
    ''' </summary>
    Public constMailNotSentTitle As String = "Error"
    ''' <summary>
    ''' "Your mail was not sent. Please check the mail settings."
    ''' </summary>
    Public constMailNotSentBody As String = "Your mail was not sent. Please check the mail settings."

    ' Components
    Public constComponents As Component() = New Component(3) {
        New Component With {.Name = "DotNetZip", .Link = "http://dotnetzip.codeplex.com"},
        New Component With {.Name = "MahApps.Metro", .Link = "http://mahapps.com/MahApps.Metro"},
        New Component With {.Name = "Windows Installer XML Toolset (WiX)", .Link = "http://wix.codeplex.com"},
        New Component With {.Name = "WPF Native Folder Browser", .Link = "http://wpffolderbrowser.codeplex.com"}
    }

    ' Version
    Public constVersionSuffix As String = "DEV"
    Public constDevStartDay As Integer = 3
    Public constDevStartMonth As Integer = 4
    Public constDevStartYear As Integer = 2013

End Module
