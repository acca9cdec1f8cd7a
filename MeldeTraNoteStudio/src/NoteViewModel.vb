Imports MeldeTra.WPFTools

''' <summary>
''' View model for one note in the main window's notes list.
''' </summary>
Public Class NoteViewModel
    Inherits BaseViewModel

    ''' <summary>
    ''' Backing field for Id. Every property below follows one pattern: a private field, and a
    ''' setter that stores the value and then calls NotifyPropertyChanged with the property's name.
    ''' </summary>
    Private mId As String
    Public Property Id() As String
        Get
            Return Me.mId
        End Get
        Set(ByVal value As String)
            Me.mId = value
            ' The name is passed as a string literal, so renaming the property means changing this
            ' string too, or anything listening for the change by name misses it. There is no
            ' equality check, so assigning the same value still notifies.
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

    ''' <summary>
    ''' Held as a String, like Id, and stored as given; no check is made here that it names an
    ''' existing notebook.
    ''' </summary>
    Private mNotebookId As String
    Public Property NotebookId() As String
        Get
            Return Me.mNotebookId
        End Get
        Set(ByVal value As String)
            Me.mNotebookId = value
            NotifyPropertyChanged("NotebookId")
        End Set
    End Property

    ''' <summary>
    ''' OpenDate and OpenDateText are independent. Setting the date does not change the text, so a
    ''' caller must set both to keep them in step.
    ''' </summary>
    Private mOpenDate As DateTime
    Public Property OpenDate() As DateTime
        Get
            Return Me.mOpenDate
        End Get
        Set(ByVal value As DateTime)
            Me.mOpenDate = value
            NotifyPropertyChanged("OpenDate")
        End Set
    End Property

    Private mOpenDateText As String
    Public Property OpenDateText() As String
        Get
            Return Me.mOpenDateText
        End Get
        Set(ByVal value As String)
            Me.mOpenDateText = value
            NotifyPropertyChanged("OpenDateText")
        End Set
    End Property

    ''' <summary>
    ''' The same holds here: ModificationDate and its two text forms are each set separately, and
    ''' none is derived from another.
    ''' </summary>
    Private mModificationDate As DateTime
    Public Property ModificationDate() As DateTime
        Get
            Return Me.mModificationDate
        End Get
        Set(ByVal value As DateTime)
            Me.mModificationDate = value
            NotifyPropertyChanged("ModificationDate")
        End Set
    End Property

    Private mModificationDateText As String
    Public Property ModificationDateText() As String
        Get
            Return Me.mModificationDateText
        End Get
        Set(ByVal value As String)
            Me.mModificationDateText = value
            NotifyPropertyChanged("ModificationDateText")
        End Set
    End Property

    Private mModificationDateTextSimple As String
    Public Property ModificationDateTextSimple() As String
        Get
            Return Me.mModificationDateTextSimple
        End Get
        Set(ByVal value As String)
            Me.mModificationDateTextSimple = value
            NotifyPropertyChanged("ModificationDateTextSimple")
        End Set
    End Property

    Private mFlagged As Boolean
    Public Property Flagged() As Boolean
        Get
            Return Me.mFlagged
        End Get
        Set(ByVal value As Boolean)
            Me.mFlagged = value
            NotifyPropertyChanged("Flagged")
        End Set
    End Property

End Class
