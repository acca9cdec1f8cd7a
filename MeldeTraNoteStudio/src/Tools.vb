Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Windows.Markup
Imports System.Windows.Media
Imports Ionic.Zip

''' <summary>
''' Helpers shared by the windows, the view models and the note store.
''' </summary>
Public Module Tools

    Private Const mLanguagesSubDir As String = "Languages"
    Private Const mDefaultLanguageFileName As String = "English.xaml"

    ''' <summary>
    ''' The user's documents folder.
    ''' </summary>
    Public Function GetUserDirectory() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    End Function

    ''' <summary>
    ''' The folder that holds the note store: the SavePath setting, or a folder named after the
    ''' program in the documents folder while that setting is empty.
    ''' </summary>
    Public Function GetSavePath() As String
        If String.IsNullOrEmpty(My.Settings.SavePath) Then Return Path.Combine(GetUserDirectory(), constAppName)
        Return My.Settings.SavePath
    End Function

    Public Function GetThemesHelpLink() As String
        Return Path.Combine(GetSavePath(), constThemesSubDir)
    End Function

    ''' <summary>
    ''' Creates what is missing of the store: the save folder, its Notes and Themes folders, the
    ''' example theme and the index. Files that exist stay as they are.
    ''' </summary>
    Public Sub InitializeFiles()
        Directory.CreateDirectory(Path.Combine(GetSavePath(), constNotesSubDir))
        Directory.CreateDirectory(GetThemesHelpLink())
        Dim exampleThemeFilePath As String = Path.Combine(GetThemesHelpLink(), constExampleThemeXmlFileName)
        If Not File.Exists(exampleThemeFilePath) Then
            Call New XDocument(New XElement("Theme", New XElement("AccentColor", "#E51400"))).Save(exampleThemeFilePath)
        End If
        Dim noteStudioXmlFilePath As String = Path.Combine(GetSavePath(), constNoteStudioXmlFileName)
        If Not File.Exists(noteStudioXmlFilePath) Then
            Call New XDocument(New XElement("NoteStudio", New XElement("Counters", New XAttribute("UntitledCount", 0)), New XElement("Notebooks"), New XElement("Notes"))).Save(noteStudioXmlFilePath)
        End If
    End Sub

    ''' <summary>
    ''' The language files that ship in the Languages folder beside the program.
    ''' </summary>
    Public Function GetAvailableLanguages() As ObservableCollection(Of Language)
        Dim languages As New ObservableCollection(Of Language)
        For Each languageFile In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, mLanguagesSubDir), "*.xaml")
            languages.Add(New Language With {.FileName = Path.GetFileName(languageFile), .DisplayName = Path.GetFileNameWithoutExtension(languageFile)})
        Next
        Return languages
    End Function

    ''' <summary>
    ''' The entry for a language file, or English when that file does not ship.
    ''' </summary>
    Public Function GetLanguage(ByVal iFileName As String) As Language
        Dim languages = GetAvailableLanguages()
        Return If(languages.FirstOrDefault(Function(l) l.FileName = iFileName), languages.First(Function(l) l.FileName = mDefaultLanguageFileName))
    End Function

    ''' <summary>
    ''' Loads the language's dictionary into the application's resources in place of the previous
    ''' language.
    ''' </summary>
    Public Sub SelectLanguage(ByVal iLanguage As Language)
        Dim languageFilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, mLanguagesSubDir, GetLanguage(iLanguage.FileName).FileName)
        Dim dictionary As ResourceDictionary
        Using fs As New FileStream(languageFilePath, FileMode.Open, FileAccess.Read)
            dictionary = CType(XamlReader.Load(fs), ResourceDictionary)
        End Using
        ' The previous language's dictionary is the one that holds the language keys.
        For Each previous In Application.Current.Resources.MergedDictionaries.Where(Function(d) d.Contains("Language_Button_Ok")).ToList()
            Application.Current.Resources.MergedDictionaries.Remove(previous)
        Next
        Application.Current.Resources.MergedDictionaries.Add(dictionary)
    End Sub

    Public Function GetAssemblyVersion() As String
        Return Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Function

    ''' <summary>
    ''' Calendar days from the first date's day to the second's: 0 for the same day, 1 for the
    ''' day after, whatever the times.
    ''' </summary>
    Public Function CountDays(ByVal iFrom As Date, ByVal iTo As Date) As Integer
        Return (iTo.Date - iFrom.Date).Days
    End Function

    ''' <summary>
    ''' True when iDate falls in iNow's week, which starts on Monday. DayOfWeek counts from Sunday = 0,
    ''' so Sunday counts as 7: on a Wednesday (3), dates for which CountDays returns 0, 1 or 2 pass.
    ''' </summary>
    Public Function IsThisWeek(ByVal iDate As Date, ByVal iNow As Date) As Boolean
        Return CountDays(iDate, iNow) < If(iNow.DayOfWeek = DayOfWeek.Sunday, 7, iNow.DayOfWeek)
    End Function

    ''' <summary>
    ''' The notes list's date text: "Today" or "Yesterday" followed by the time, else the date in
    ''' iFormat. Simple leaves the time out. iFormat's day part is what stands before its first
    ''' space ("dd/MM/yyyy HH:mm" gives "dd/MM/yyyy" and "HH:mm").
    ''' </summary>
    Public Function DateDifference(ByVal iDate As Date, ByVal iNow As Date, ByVal iFormat As String, ByVal iSimple As Boolean) As String
        Dim formatParts() As String = iFormat.Split(New Char() {" "c}, 2)
        Dim timeText As String = If(iSimple OrElse formatParts.Length < 2, "", " " & iDate.ToString(formatParts(1)))
        Select Case CountDays(iDate, iNow)
            Case 0 : Return "Today" & timeText
            Case 1 : Return "Yesterday" & timeText
            Case Else : Return iDate.ToString(If(iSimple, formatParts(0), iFormat))
        End Select
    End Function

    ''' <summary>
    ''' True for a file that ExportNoteStudioFile made: a zip whose first entry is a note body
    ''' "id.xaml" and that holds "id.xml" with a Meta/Note element. Anything else, a file that is
    ''' no zip included, gives False.
    ''' </summary>
    Public Function IsValidExportFile(ByVal iFileName As String) As Boolean
        Try
            Using zip As ZipFile = ZipFile.Read(iFileName)
                Dim bodyName As String = zip.ElementAt(0).FileName
                If Not bodyName.EndsWith(".xaml") Then Return False
                Dim metaEntry As ZipEntry = zip(Path.GetFileNameWithoutExtension(bodyName) & ".xml")
                If metaEntry Is Nothing Then Return False
                Using ms As New MemoryStream()
                    metaEntry.Extract(ms)
                    ms.Position = 0
                    Return XDocument.Load(ms).Element("Meta")?.Element("Note") IsNot Nothing
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The name with each character that a file name can't hold replaced by "_".
    ''' </summary>
    Public Function SanitizeFilename(ByVal iName As String) As String
        For Each c As Char In Path.GetInvalidFileNameChars()
            iName = iName.Replace(c, "_"c)
        Next
        Return iName
    End Function

    ''' <summary>
    ''' Every descendant of the element in the logical tree, such as the Hyperlinks of a
    ''' FlowDocument.
    ''' </summary>
    Public Iterator Function GetVisuals(ByVal iElement As DependencyObject) As IEnumerable(Of DependencyObject)
        For Each child In LogicalTreeHelper.GetChildren(iElement).OfType(Of DependencyObject)()
            Yield child
            For Each descendant In GetVisuals(child)
                Yield descendant
            Next
        Next
    End Function

    ''' <summary>
    ''' The nearest ancestor of type T, the element itself included, or Nothing. Content elements
    ''' such as a Run are walked up through the logical tree.
    ''' </summary>
    Public Function FindAncestor(Of T As DependencyObject)(ByVal iElement As DependencyObject) As T
        Do While iElement IsNot Nothing
            If TypeOf iElement Is T Then Return CType(iElement, T)
            iElement = If(TypeOf iElement Is Visual, VisualTreeHelper.GetParent(iElement), LogicalTreeHelper.GetParent(iElement))
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' The Windows colorization colour as "#RRGGBB", or "#FFFFFF" when it can't be read.
    ''' </summary>
    Public Function GetDWMColorizationColor() As String
        Try
            Dim argb As Object = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\DWM", "ColorizationColor", Nothing)
            If argb Is Nothing Then Return "#FFFFFF"
            Return "#" & (CInt(argb) And &HFFFFFF).ToString("X6")
        Catch ex As Exception
            Return "#FFFFFF"
        End Try
    End Function

    ''' <summary>
    ''' True while an open note window holds a change it could not save.
    ''' </summary>
    Public Function IsNotesRequireAttention() As Boolean
        Return Application.Current.Windows.OfType(Of NoteWindow)().Any(Function(w) w.RequiresAttention)
    End Function

End Module
