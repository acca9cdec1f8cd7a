' Holds a notebook's bindable data, with every property raising change notification through
' BaseViewModel. Identity rests on Id alone: Equals and GetHashCode both use it, so two instances
' with the same Id are equal whatever their title, date or flags.
Imports MeldeTra.WPFTools

Public Class NotebookViewModel
    Inherits BaseViewModel

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns Title, so a list that shows the object without a template displays the notebook's
    ''' title.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Title
    End Function

    ''' <summary>
    ''' An instance of a derived type never equals a NotebookViewModel, because the run-time types
    ''' must match exactly.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        'Check for null and compare run-time types.
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        Else
            Dim n As NotebookViewModel = DirectCast(obj, NotebookViewModel)
            Return (Me.Id.Equals(n.Id))
        End If
    End Function

    ''' <summary>
    ''' The hash comes from Id, matching Equals, so equal objects get equal hashes; changing Id
    ''' while the object sits in a dictionary or set makes it unfindable there.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me.Id.GetHashCode()
    End Function

    Private mId As String
    Public Property Id() As String
        Get
            Return Me.mId
        End Get
        Set(ByVal value As String)
            Me.mId = value
            NotifyPropertyChanged("Id")
        End Set
    End Property

    Private mTitle As String
    Public Property Title() As String
        Get
            Return Me.mTitle
        End Get
        Set(ByVal value As String)
            Me.mTitle = value
            NotifyPropertyChanged("Title")
        End Set
    End Property

    Private mCreationDate As DateTime
    Public Property CreationDate() As DateTime
        Get
            Return Me.mCreationDate
        End Get
        Set(ByVal value As DateTime)
            Me.mCreationDate = value
            NotifyPropertyChanged("CreationDate")
        End Set
    End Property

    Private mFontWeight As String
    Public Property FontWeight() As String
        Get
            Return Me.mFontWeight
        End Get
        Set(ByVal value As String)
            Me.mFontWeight = value
            NotifyPropertyChanged("FontWeight")
        End Set
    End Property

    Private mIsFixedNotebook As Boolean
    Public Property IsFixedNotebook() As Boolean
        Get
            Return Me.mIsFixedNotebook
        End Get
        Set(ByVal value As Boolean)
            Me.mIsFixedNotebook = value
            NotifyPropertyChanged("IsFixedNotebook")
        End Set
    End Property

    Private mIsDragOver As Boolean
    Public Property IsDragOver() As Boolean
        Get
            Return Me.mIsDragOver
        End Get
        Set(ByVal value As Boolean)
            Me.mIsDragOver = value
            NotifyPropertyChanged("IsDragOver")
        End Set
    End Property

End Class
