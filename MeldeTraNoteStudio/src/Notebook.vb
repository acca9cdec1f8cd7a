''' <summary>
''' Stores a notebook's Id, Title and CreationDate, and displays it by its Title. Equals and
''' GetHashCode use only Title, with an ordinal, case-sensitive comparison, so two notebooks with
''' the same Title but different Ids count as equal. Instances of different runtime types are never
''' equal. Title must be set before hashing or comparing, because both calls dereference the title.
''' </summary>
Public Class Notebook
    Private mId As String
    ''' <summary>
    ''' A unique generated guid
    ''' </summary>
    Public Property Id As String
        Get
            Return mId
        End Get
        Set(value As String)
            mId = value
        End Set
    End Property

    Private mTitle As String
    ''' <summary>
    ''' A unique title
    ''' </summary>
    Public Property Title As String
        Get
            Return mTitle
        End Get
        Set(value As String)
            mTitle = value
        End Set
    End Property

    Private mCreationDate As Date
    ''' <summary>
    ''' The date the notebook was created
    ''' </summary>
    Public Property CreationDate As Date
        Get
            Return mCreationDate
        End Get
        Set(value As Date)
            mCreationDate = value
        End Set
    End Property

    ''' <summary>
    ''' Override default method
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Title
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Not Me.GetType() Is obj.GetType() Then
            Return False
        End If

        Return mTitle.Equals(CType(obj, Notebook).Title)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return mTitle.GetHashCode
    End Function

End Class
