' Holds a theme's name and accent colour for binding. Name alone decides equality and hashing, so
' two themes with the same name but different accent colours are equal, and ToString shows the
' Name.
Imports MeldeTra.WPFTools

Public Class ThemeViewModel
    Inherits BaseViewModel

    Public Overrides Function ToString() As String
        Return Me.Name
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        'Check for null and compare run-time types.
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        Else
            Dim n As ThemeViewModel = DirectCast(obj, ThemeViewModel)
            ' String Equals compares case-sensitively, so "Dark" and "dark" are different themes.
            Return (Me.Name.Equals(n.Name))
        End If
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Me.Name.GetHashCode()
    End Function

    Private mName As String
    Public Property Name() As String
        Get
            Return Me.mName
        End Get
        Set(ByVal value As String)
            Me.mName = value
            NotifyPropertyChanged("Name")
        End Set
    End Property

    Private mAccentColor As String
    Public Property AccentColor() As String
        Get
            Return Me.mAccentColor
        End Get
        Set(ByVal value As String)
            Me.mAccentColor = value
            NotifyPropertyChanged("AccentColor")
        End Set
    End Property

End Class
