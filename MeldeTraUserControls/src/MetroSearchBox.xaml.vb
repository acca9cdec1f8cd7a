' A search box control that swaps a magnifying-glass icon for a cancel button once text is typed,
' and swaps the search button's colours between two looks. Focused, or unfocused with non-blank
' text, gives a ButtonBackground fill with white foreground. Unfocused and blank gives a white
' fill with ButtonBackground foreground. The Loaded, focus and clear handlers each set one of
' these looks, so ButtonBackground should be set before the control loads or gains focus. Text,
' CustomText, HasKeyboardFocus and ButtonBackground are dependency properties so the hosting view
' can bind to them.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
''' <summary>
''' Logique d'interaction pour MetroSearchBox.xaml
''' </summary>
Partial Public Class MetroSearchBox
    Inherits UserControl
    ''' <summary>
    ''' The cancel button starts hidden so only the glass shows until TextChanged reports text.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        SearchCancel.Visibility = Visibility.Hidden
    End Sub

    Public Shared ReadOnly TextProperty As DependencyProperty =
        DependencyProperty.Register("Text", GetType(System.String), GetType(MetroSearchBox), New PropertyMetadata(Nothing))
    Public Property Text() As String
        Get
            Return GetValue(TextProperty)
        End Get
        Set(ByVal value As String)
            SetValue(TextProperty, value)
            Debug.WriteLine(value)
        End Set
    End Property

    Public Shared ReadOnly HasKeyboardFocusProperty As DependencyProperty =
        DependencyProperty.Register("HasKeyboardFocus", GetType(System.Boolean), GetType(MetroSearchBox), New PropertyMetadata(Nothing))
    Public Property HasKeyboardFocus() As Boolean
        Get
            Return GetValue(HasKeyboardFocusProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(HasKeyboardFocusProperty, value)
            Debug.WriteLine(value)
        End Set
    End Property


    Public Shared ReadOnly CustomTextProperty As DependencyProperty =
        DependencyProperty.Register("CustomText", GetType(System.String), GetType(MetroSearchBox), New PropertyMetadata(Nothing))
    Public Property CustomText() As String
        Get
            Return GetValue(CustomTextProperty)
        End Get
        Set(ByVal value As String)
            SetValue(CustomTextProperty, value)
            Debug.WriteLine(value)
        End Set
    End Property

    ''' <summary>
    ''' Brush that the focus and load handlers swap between the search button's background and
    ''' foreground; while it is Nothing, that side of the button gets no brush.
    ''' </summary>
    Public Shared ReadOnly ButtonBackgroundProperty As DependencyProperty =
        DependencyProperty.Register("ButtonBackground", GetType(Brush), GetType(MetroSearchBox), New PropertyMetadata(Nothing))
    Public Property ButtonBackground() As Brush
        Get
            Return GetValue(ButtonBackgroundProperty)
        End Get
        Set(ByVal value As Brush)
            SetValue(ButtonBackgroundProperty, value)
            Debug.WriteLine(value)
        End Set
    End Property


    ''' <summary>
    ''' Only an empty string counts as empty here, so a single space already shows the cancel
    ''' button, unlike the trimmed checks in the focus and Loaded handlers.
    ''' </summary>
    Private Sub SearchTextBox_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        If SearchTextBox.Text Is Nothing OrElse SearchTextBox.Text.Equals("") Then
            SearchCancel.Visibility = Visibility.Hidden
            SearchGlass.Visibility = Visibility.Visible
        Else
            SearchCancel.Visibility = Visibility.Visible
            SearchGlass.Visibility = Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Clearing the text raises TextChanged, which brings the glass back; the colours are then
    ''' reset to the unfocused blank look.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        SearchTextBox.Text = ""
        SearchButton.Background = New SolidColorBrush(Colors.White)
        SearchButton.Foreground = ButtonBackground
    End Sub

    ''' <summary>
    ''' Pushes logical and keyboard focus into the text box whenever the enabled state flips, then
    ''' writes False to HasKeyboardFocus.
    ''' </summary>
    Private Sub DummyBorder_IsEnabledChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
        Try
            SearchTextBox.Focusable = True
            FocusManager.SetFocusedElement(Me, SearchTextBox)
            Keyboard.Focus(SearchTextBox)
            SearchTextBox.Focus()
            HasKeyboardFocus = False
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Gaining focus always gives the filled look, whatever the text.
    ''' </summary>
    Private Sub SearchTextBox_GotKeyboardFocus(ByVal sender As Object, ByVal e As KeyboardFocusChangedEventArgs) Handles SearchTextBox.GotKeyboardFocus
        SearchButton.Background = ButtonBackground
        SearchButton.Foreground = New SolidColorBrush(Colors.White)
    End Sub

    ''' <summary>
    ''' Whitespace-only text counts as blank here, so only a box holding a real query keeps the
    ''' filled look after losing focus.
    ''' </summary>
    Private Sub SearchTextBox_LostKeyboardFocus(ByVal sender As Object, ByVal e As KeyboardFocusChangedEventArgs) Handles SearchTextBox.LostKeyboardFocus
        If SearchTextBox.Text.Trim.Equals("") Then
            SearchButton.Background = New SolidColorBrush(Colors.White)
            SearchButton.Foreground = ButtonBackground
        End If
    End Sub

    ''' <summary>
    ''' The first look matches the existing text, using the same trimmed test as LostKeyboardFocus,
    ''' so a preset query starts filled.
    ''' </summary>
    Private Sub UserControlMetroSearchBox_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles UserControlMetroSearchBox.Loaded
        If SearchTextBox.Text.Trim.Equals("") Then
            SearchButton.Background = New SolidColorBrush(Colors.White)
            SearchButton.Foreground = ButtonBackground
        Else
            SearchButton.Background = ButtonBackground
            SearchButton.Foreground = New SolidColorBrush(Colors.White)
        End If
    End Sub
End Class
