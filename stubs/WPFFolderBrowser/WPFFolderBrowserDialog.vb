' Stand-in for the WPF folder browser library (not served here): lets the user choose a real
' folder through Windows Forms' FolderBrowserDialog.
Namespace WPFFolderBrowser

    Public Class WPFFolderBrowserDialog

        ''' <summary>
        ''' The folder chosen by the last ShowDialog that returned True.
        ''' </summary>
        Public Property FileName As String

        Public Function ShowDialog() As Boolean?
            Using dialog As New System.Windows.Forms.FolderBrowserDialog()
                If dialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False
                FileName = dialog.SelectedPath
                Return True
            End Using
        End Function

    End Class

End Namespace
