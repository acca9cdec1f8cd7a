''' <summary>
''' Credit entry for a third-party component, holding a display name and its URL. Both values are
''' stored exactly as set, without any checks.
''' </summary>
Public Class Component

    ' ##################
    ' # PRIVATE FIELDS #
    ' ##################

    Private mName As String
    Private mLink As String


    ' #########################
    ' # PUBLIC PROPERTIES API #
    ' #########################

    ''' <summary>
    ''' Name of the third party component
    ''' </summary>
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    ''' <summary>
    ''' Link (URL) to the third party component
    ''' </summary>
    Public Property Link() As String
        Get
            Return mLink
        End Get
        Set(ByVal value As String)
            mLink = value
        End Set
    End Property

End Class
