Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The program's user-scoped settings (My Project/Settings.settings). Each setter raises
    ''' PropertyChanged, so a binding to My.Settings follows a changed value.
    ''' </summary>
    Public NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property UpgradeRequired() As Boolean
            Get
                Return CType(Me("UpgradeRequired"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("UpgradeRequired") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property OpenFromJumpList() As String
            Get
                Return CType(Me("OpenFromJumpList"), String)
            End Get
            Set(ByVal value As String)
                Me("OpenFromJumpList") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property NewFromJumpList() As Boolean
            Get
                Return CType(Me("NewFromJumpList"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("NewFromJumpList") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property Width() As Double
            Get
                Return CType(Me("Width"), Double)
            End Get
            Set(ByVal value As Double)
                Me("Width") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property Height() As Double
            Get
                Return CType(Me("Height"), Double)
            End Get
            Set(ByVal value As Double)
                Me("Height") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property Top() As Double
            Get
                Return CType(Me("Top"), Double)
            End Get
            Set(ByVal value As Double)
                Me("Top") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property Left() As Double
            Get
                Return CType(Me("Left"), Double)
            End Get
            Set(ByVal value As Double)
                Me("Left") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Maximized() As Boolean
            Get
                Return CType(Me("Maximized"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Maximized") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("#1E95CF")>
        Public Property AccentColor() As String
            Get
                Return CType(Me("AccentColor"), String)
            End Get
            Set(ByVal value As String)
                Me("AccentColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("English.xaml")>
        Public Property Language() As String
            Get
                Return CType(Me("Language"), String)
            End Get
            Set(ByVal value As String)
                Me("Language") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SavePath() As String
            Get
                Return CType(Me("SavePath"), String)
            End Get
            Set(ByVal value As String)
                Me("SavePath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("1")>
        Public Property FontSizeCorrection() As Integer
            Get
                Return CType(Me("FontSizeCorrection"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("FontSizeCorrection") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("10")>
        Public Property NumberOfNotesInJumpList() As Integer
            Get
                Return CType(Me("NumberOfNotesInJumpList"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("NumberOfNotesInJumpList") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property SortByLastChanged() As Boolean
            Get
                Return CType(Me("SortByLastChanged"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SortByLastChanged") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property PressingEscapeClosesNotes() As Boolean
            Get
                Return CType(Me("PressingEscapeClosesNotes"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("PressingEscapeClosesNotes") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property SMTPEnableSSL() As Boolean
            Get
                Return CType(Me("SMTPEnableSSL"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SMTPEnableSSL") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SMTPAddress() As String
            Get
                Return CType(Me("SMTPAddress"), String)
            End Get
            Set(ByVal value As String)
                Me("SMTPAddress") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("25")>
        Public Property SMTPPort() As String
            Get
                Return CType(Me("SMTPPort"), String)
            End Get
            Set(ByVal value As String)
                Me("SMTPPort") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SMTPUsername() As String
            Get
                Return CType(Me("SMTPUsername"), String)
            End Get
            Set(ByVal value As String)
                Me("SMTPUsername") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SMTPPassword() As String
            Get
                Return CType(Me("SMTPPassword"), String)
            End Get
            Set(ByVal value As String)
                Me("SMTPPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SMTPSender() As String
            Get
                Return CType(Me("SMTPSender"), String)
            End Get
            Set(ByVal value As String)
                Me("SMTPSender") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property EnableWikiWords() As Boolean
            Get
                Return CType(Me("EnableWikiWords"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("EnableWikiWords") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property FollowAeroColor() As Boolean
            Get
                Return CType(Me("FollowAeroColor"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("FollowAeroColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Default")>
        Public Property Theme() As String
            Get
                Return CType(Me("Theme"), String)
            End Get
            Set(ByVal value As String)
                Me("Theme") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastExportDirectory() As String
            Get
                Return CType(Me("LastExportDirectory"), String)
            End Get
            Set(ByVal value As String)
                Me("LastExportDirectory") = value
            End Set
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.MeldeTra.NoteStudio.My.MySettings
            Get
                Return Global.MeldeTra.NoteStudio.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
