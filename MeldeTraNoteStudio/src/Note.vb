''' <summary>
''' Holds one note's data as plain fields with no validation or logic. The fields fall into three
''' groups: identification (Id and NotebookId), content (title, text and three dates) and display
''' (size, position, Maximized and Flagged). Every property reads or writes its backing field
''' directly, so each value stays as last set. An unset field keeps its type's default: Nothing for
''' strings, Date.MinValue for dates, 0 for integers and False for booleans. Note does not override
''' Equals or GetHashCode, so two Note objects compare by reference, not by content.
''' </summary>
Public Class Note
#Region "Note Identification Attributes"
    Private mId As String
    Private mNotebookId As String
#End Region

#Region "Note Content Attributes"
    Private mTitle As String
    Private mText As String
    Private mCreationDate As Date
    Private mOpenDate As Date
    Private mModificationDate As Date
#End Region

#Region "Note Display Attributes"
    Private mWidth As Integer
    Private mHeight As Integer
    Private mTop As Integer
    Private mLeft As Integer
    Private mMaximized As Boolean
    Private mFlagged As Boolean
#End Region

#Region "Note Identification Properties"

    Public Property Id As String
        Get
            Return mId
        End Get
        Set(value As String)
            mId = value
        End Set
    End Property

    Public Property NotebookId As String
        Get
            Return mNotebookId
        End Get
        Set(value As String)
            mNotebookId = value
        End Set
    End Property

#End Region

#Region "Note Content Properties"

    Public Property Title As String
        Get
            Return mTitle
        End Get
        Set(value As String)
            mTitle = value
        End Set
    End Property

    Public Property Text As String
        Get
            Return mText
        End Get
        Set(value As String)
            mText = value
        End Set
    End Property

    Public Property CreationDate As Date
        Get
            Return mCreationDate
        End Get
        Set(value As Date)
            mCreationDate = value
        End Set
    End Property

    Public Property OpenDate As Date
        Get
            Return mOpenDate
        End Get
        Set(value As Date)
            mOpenDate = value
        End Set
    End Property

    Public Property ModificationDate As Date
        Get
            Return mModificationDate
        End Get
        Set(value As Date)
            mModificationDate = value
        End Set
    End Property

#End Region

#Region "Note Display Properties"

    Public Property Width As Integer
        Get
            Return mWidth
        End Get
        Set(value As Integer)
            mWidth = value
        End Set
    End Property

    Public Property Height As Integer
        Get
            Return mHeight
        End Get
        Set(value As Integer)
            mHeight = value
        End Set
    End Property

    Public Property Top As Integer
        Get
            Return mTop
        End Get
        Set(value As Integer)
            mTop = value
        End Set
    End Property

    Public Property Left As Integer
        Get
            Return mLeft
        End Get
        Set(value As Integer)
            mLeft = value
        End Set
    End Property

    Public Property Maximized As Boolean
        Get
            Return mMaximized
        End Get
        Set(value As Boolean)
            mMaximized = value
        End Set
    End Property

    Public Property Flagged As Boolean
        Get
            Return mFlagged
        End Get
        Set(value As Boolean)
            mFlagged = value
        End Set
    End Property

#End Region

End Class
