Imports System.Windows
Imports System.Windows.Threading

''' <summary>
''' An overlay with a title and a body. Shown with a number of seconds it hides itself after them;
''' shown without, it stays until Hide, ConditionalHide or a click on it.
''' </summary>
Public Class MetroNotification

    Private WithEvents mHideTimer As New DispatcherTimer()

    Public Sub Show(ByVal title As String, ByVal body As String)
        mHideTimer.Stop()
        TextBlockTitle.Text = title
        TextBlockBody.Text = body
        Visibility = Visibility.Visible
    End Sub

    Public Sub Show(ByVal title As String, ByVal body As String, ByVal seconds As Integer)
        Show(title, body)
        mHideTimer.Interval = TimeSpan.FromSeconds(seconds)
        mHideTimer.Start()
    End Sub

    Public Sub Hide()
        mHideTimer.Stop()
        Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Hides the notification only while it shows the given body.
    ''' </summary>
    Public Sub ConditionalHide(ByVal body As String)
        If Visibility = Visibility.Visible AndAlso TextBlockBody.Text = body Then Hide()
    End Sub

    Private Sub mHideTimer_Tick(sender As Object, e As EventArgs) Handles mHideTimer.Tick
        Hide()
    End Sub

    Private Sub Border_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs)
        Hide()
    End Sub

End Class
