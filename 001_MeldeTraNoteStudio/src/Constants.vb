''' <summary>
''' Shared names, sizes and notebook ids. These are compile-time constants, so a changed value only
''' takes effect in assemblies rebuilt against it.
''' </summary>
Public Class Constants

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

End Class
