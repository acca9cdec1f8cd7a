''' <summary>
''' Builds the list of colour themes on offer, each a name with a hex accent colour. The constructor
''' fills one shared list in a fixed order: five hard-coded themes first, then one per XML file in
''' the themes folder under the save path. Neither loader checks names, so a custom file named like
''' a built-in theme, or a repeated call, adds duplicates. ThemeExists looks up names in whatever
''' the list then holds.
''' </summary>
Public Class ThemeHelper

    '-------------------------
    ' Properties
    '-------------------------
#Region " :: Properties "
    Private mThemeList As List(Of ThemeViewModel) = New List(Of ThemeViewModel)
    Public Property ThemeList As List(Of ThemeViewModel)
        Get
            Return mThemeList
        End Get
        Set(ByVal value As List(Of ThemeViewModel))
            mThemeList = value
        End Set
    End Property
#End Region

    '---------------
    ' Constructors
    '---------------
#Region " :: Constructors "
    Public Sub New()

        GetBuiltInThemes()
        GetCustomThemes()
    End Sub
#End Region

    '-------------
    ' Public API
    '-------------
#Region " :: Public API "
    ''' <summary>
    ''' Matches with case-sensitive ordinal String.Equals, so "green" does not match "Green". It
    ''' scans every entry without stopping early and returns False for an empty list.
    ''' </summary>
    Public Function ThemeExists(iName As String) As Boolean
        Dim result As Boolean = False
        For Each theme As ThemeViewModel In mThemeList
            If theme.Name.Equals(iName) Then
                result = True
            End If
        Next
        Return result
    End Function
#End Region

    '------------------
    ' Theme loading
    '------------------
#Region " :: Theme loading "
    Public Sub GetBuiltInThemes()
        ThemeList.Add(New ThemeViewModel() With {
                          .Name = Constants.constDefaultTheme,
                          .AccentColor = "#1E95CF"})
        ThemeList.Add(New ThemeViewModel() With {
                          .Name = "Office",
                          .AccentColor = "#2B579A"})
        ThemeList.Add(New ThemeViewModel() With {
                          .Name = "Purple",
                          .AccentColor = "#802B88"})
        ThemeList.Add(New ThemeViewModel() With {
                          .Name = "Green",
                          .AccentColor = "#7FB718"})
        ThemeList.Add(New ThemeViewModel() With {
                          .Name = "Yellow",
                          .AccentColor = "#F09609"})
    End Sub

    Public Sub GetCustomThemes()
        Dim themesPath As String = IO.Path.Combine(Tools.GetSavePath(), Constants.constThemesSubDir)
        Dim di As New IO.DirectoryInfo(themesPath)
        ' GetFiles sits outside the Try, so a missing themes folder throws out of this method and
        ' out of the constructor.
        For Each themeFile As IO.FileInfo In di.GetFiles("*.xml")
            Try
                Dim xdoc As XDocument = XDocument.Load(themeFile.FullName)
                ' Replace strips every ".xml" in the name, not just the extension: "my.xml.xml"
                ' becomes "my".
                Dim themeName As String = themeFile.Name.Replace(".xml", "")
                ' Single throws when the root element isn't Theme. A missing AccentColor child
                ' makes .Value throw below. Either way the empty Catch skips that file and moves
                ' on.
                Dim themeXElementFromFile = (From themeElement In xdoc.Elements("Theme")).Single
                Dim theme As New ThemeViewModel() With {
                        .Name = themeName,
                        .AccentColor = themeXElementFromFile.Element("AccentColor").Value}
                ThemeList.Add(theme)

            Catch ex As Exception

            End Try
        Next
    End Sub
#End Region

End Class
