''' <summary>
''' One entry of the font size list: the name shown and the points added to the default font size.
''' </summary>
Public Class FontSizeCorrection

    Public Property Name As String

    Public Property Correction As Integer

    ''' <summary>
    ''' List controls call ToString, so the list shows the Name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
