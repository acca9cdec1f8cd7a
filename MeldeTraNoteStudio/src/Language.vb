''' <summary>
''' Identity is FileName alone, so two entries with different DisplayName but the same file count as
''' equal.
''' </summary>
Public Class Language
    Private mDisplayName As String
    Private mFilename As String

    ''' <summary>
    ''' The text that will be displayed in language lists, example: English
    ''' </summary>
    Public Property DisplayName As String
        Get
            Return mDisplayName
        End Get
        Set(value As String)
            mDisplayName = value
        End Set
    End Property

    ''' <summary>
    ''' The physical name of the language file, example: English.xaml
    ''' </summary>
    Public Property FileName As String
        Get
            Return mFilename
        End Get
        Set(value As String)
            mFilename = value
        End Set
    End Property

    ''' <summary>
    ''' Override default method
    ''' </summary>
    Public Overrides Function ToString() As String
        ' List controls call ToString, so this is the text they show.
        Return DisplayName
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Not Me.GetType() Is obj.GetType() Then
            Return False
        End If

        ' Ordinal, case-sensitive comparison: "English.xaml" and "english.xaml" differ. FileName
        ' must be set first, or this throws.
        Return mFilename.Equals(CType(obj, Language).FileName)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Don't change FileName while the object sits in a hashed collection; its lookup would be
        ' lost.
        Return mFilename.GetHashCode
    End Function

End Class
