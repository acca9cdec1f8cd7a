''' <summary>
''' Interaction logic for ConfirmWindow.xaml
''' </summary>
Public Class ConfirmWindow

	Private mButtonOKText As String
	Private mButtonCancelText As String

	''' <summary>
	''' Title fills both the window caption and the title label. The button captions come from the
	''' caller, so one dialog can pose any two-choice question.
	''' </summary>
	Public Sub New(Title As String, Prompt As String, ButtonOKText As String, ButtonCancelText As String)
		InitializeComponent()
		Me.Title = Title
		LabelTitle.Content = Title
		TextBlockPrompt.Text = Prompt
		ButtonOK.Content = ButtonOKText
		ButtonCancel.Content = ButtonCancelText
	End Sub

	Private Sub ButtonOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonOK.Click
        ' Setting DialogResult on a window opened with ShowDialog closes it, and ShowDialog
        ' returns True.
        Me.DialogResult = True
	End Sub

	Private Sub ButtonCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        ' False closes the dialog the same way, so the caller reads it as a refusal.
        Me.DialogResult = False
    End Sub

	Private Sub MetroWindow_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
		'Prevents a click sound from being generated when the user clicks on the window caption.
		e.Handled = True
	End Sub

    Private Sub LabelGrip_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Lets the user move the window by dragging the grip label.
        Me.DragMove()
    End Sub

End Class
