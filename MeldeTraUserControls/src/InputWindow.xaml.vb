' A modal prompt window that shows a message, a prefilled text box and two buttons labelled by the
' caller, and hands back the typed text through ResponseText when confirmed.
Imports System.Windows

Public Class InputWindow
    Private mResponseText As String
    Private mButtonOKText As String
    Private mButtonCancelText As String

    Public Property ResponseText() As String
        Get
            Return Me.mResponseText
        End Get
        Set(value As String)
            Me.mResponseText = value
        End Set
    End Property
    Public Sub New(ByVal Title As String, ByVal Prompt As String, ByVal Defaultresponse As String, ByVal ButtonOKText As String, ByVal ButtonCancelText As String)

        MyBase.New()
        ' InitializeComponent must run first because it creates the named controls used below.
        Me.InitializeComponent()

        Me.Title = Title
        LabelPrompt.Content = Prompt
        TextBoxResponse.Text = Defaultresponse
        ButtonOK.Content = ButtonOKText
        ButtonCancel.Content = ButtonCancelText

    End Sub


    Private Sub ButtonOK_Click(sender As Object, e As RoutedEventArgs) Handles ButtonOK.Click

        ' The text is copied before DialogResult is set, because setting DialogResult closes a
        ' window shown with ShowDialog; after Cancel, ResponseText keeps its earlier value.
        Me.mResponseText = TextBoxResponse.Text
        Me.DialogResult = True

    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False
    End Sub

End Class
