''' <summary>
''' Interaction logic for InputWindow.xaml
''' </summary>
Public Class InputWindow
    ''' <summary>
    ''' Only the OK handler writes this field, so callers should read it after ShowDialog returns
    ''' True.
    ''' </summary>
    Private mResponseText As String
    Public Property ResponseText() As String
        Get
            Return mResponseText
        End Get
        Set(ByVal value As String)
            mResponseText = value
        End Set
    End Property

	Private mButtonOKText As String
	Private mButtonCancelText As String
    Private mTextChanged As Boolean
    Private mHasDefaultResponse As Boolean

    Public Sub New(Title As String, Prompt As String, Defaultresponse As String, ButtonOKText As String, ButtonCancelText As String)
		InitializeComponent()
		Me.Title = Title
		LabelTitle.Content = Title
		TextBlockPrompt.Text = Prompt
        TextBoxResponse.Text = Defaultresponse
		ButtonOK.Content = ButtonOKText
		ButtonCancel.Content = ButtonCancelText
        ' Records whether the box started with text. With an empty default, an untouched box still
        ' counts as a valid empty answer.
        If Defaultresponse.Equals("") Then
            mHasDefaultResponse = False
        Else
            mHasDefaultResponse = True
        End If

        ' Reset after the default is filled in, because assigning the default text can raise
        ' TextChanged and would otherwise count as an edit.
        mTextChanged = False
	End Sub

	Private Sub ButtonOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonOK.Click
        ' Edited text is returned with True. An untouched empty box returns "" with True. An
        ' untouched non-empty default returns False, the same as Cancel.
        If mTextChanged Then
            ResponseText = TextBoxResponse.Text
            Me.DialogResult = True
        Else
            If Not mHasDefaultResponse Then
                'The field was left empty
                ResponseText = ""
                Me.DialogResult = True
            Else
                Me.DialogResult = False
            End If
        End If
	End Sub

	Private Sub ButtonCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
    End Sub

	Private Sub MetroWindow_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
		'Prevents a click sound from being generated when the user clicks on the window caption.
		e.Handled = True
	End Sub

	Private Sub TextBoxResponse_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs) Handles TextBoxResponse.TextChanged
		' Any edit sets this flag, even one that restores the original text.
		mTextChanged = True
	End Sub

    Private Sub LabelGrip_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        Me.DragMove()
    End Sub
End Class
