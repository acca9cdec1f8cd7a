' Provides a search text box with a magnifier icon that is swapped for a cancel button while text
' is present, plus bindable Text, CustomText, ButtonBackground and HasKeyboardFocus properties.
' The constructor starts with the cancel element hidden. Each TextChanged event then decides which
' of the two is visible, and clearing the text through the button's click raises TextChanged
' again, which restores the magnifier. A further handler reacts to an enabled-state change of a
' border by pushing logical and keyboard focus into the inner text box.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects


Public Class RoundedSearchBox
#Region "Search Box Text Dependency Property"

    ''' <summary>
    ''' Gets/sets the text for the search box.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(RoundedSearchBox), New PropertyMetadata(Nothing))

    ''' <summary>
    ''' Bindings and styles read and write TextProperty directly, so the debug write in this setter
    ''' runs only when code assigns Text through the wrapper.
    ''' </summary>
    Public Property Text() As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(ByVal value As String)
            SetValue(TextProperty, value)
            Debug.WriteLine(value)
        End Set
    End Property

#End Region

#Region "HasKeyboardFocus"

    Public Shared ReadOnly HasKeyboardFocusProperty As DependencyProperty = DependencyProperty.Register("HasKeyboardFocus", GetType(Boolean), GetType(RoundedSearchBox), New PropertyMetadata(Nothing))

    ''' <summary>
    ''' The border handler below sets this back to False after it has moved focus into the text box.
    ''' </summary>
    Public Property HasKeyboardFocus() As Boolean
        Get
            Return CBool(GetValue(HasKeyboardFocusProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(HasKeyboardFocusProperty, value)
            Debug.WriteLine(value)
        End Set
    End Property

#End Region

#Region "CustomText Dependency Property"

    Public Shared ReadOnly CustomTextProperty As DependencyProperty = DependencyProperty.Register("CustomText", GetType(String), GetType(RoundedSearchBox), New PropertyMetadata(Nothing))

    Public Property CustomText() As String
        Get
            Return CStr(GetValue(CustomTextProperty))
        End Get
        Set(ByVal value As String)
            SetValue(CustomTextProperty, value)
            Debug.WriteLine(value)
        End Set
    End Property

#End Region
#Region "ButtonBackground Dependency Property"
    'http://msdn.microsoft.com/en-us/library/windows/desktop/cc295238.aspx
    Public Shared ReadOnly ButtonBackgroundProperty As DependencyProperty = DependencyProperty.Register("ButtonBackground", GetType(Brush), GetType(RoundedSearchBox), New PropertyMetadata(Nothing))


    ''' <summary>
    ''' A dependency property, so it can be bound or styled; it stays Nothing until it is set.
    ''' </summary>
    Public Property ButtonBackground() As Brush
        Get
            Return DirectCast(GetValue(ButtonBackgroundProperty), Brush)
        End Get
        Set(ByVal value As Brush)
            SetValue(ButtonBackgroundProperty, value)
            Debug.WriteLine(value)
        End Set
    End Property
#End Region


    Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        SearchCancel.Visibility = Visibility.Hidden
    End Sub
    ''' <summary>
    ''' Shows the cancel element only when the box holds at least one character, and null or empty
    ''' text brings the magnifier back. Hidden rather than Collapsed keeps each element's layout
    ''' space, so swapping them does not shift the surrounding content.
    ''' </summary>
    Private Sub SearchTextBox_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)

        If (Not SearchTextBox.Text Is Nothing AndAlso Not SearchTextBox.Text.Equals("")) Then
            SearchCancel.Visibility = Visibility.Visible
            SearchGlass.Visibility = Visibility.Hidden
        Else
            SearchCancel.Visibility = Visibility.Hidden
            SearchGlass.Visibility = Visibility.Visible

        End If

    End Sub

    Private Sub Button_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Emptying the text raises TextChanged, which hides the cancel element and shows the
        ' magnifier again.
        SearchTextBox.Text = ""
    End Sub

    Private Sub DummyBorder_IsEnabledChanged(sender As System.Object, e As System.Windows.DependencyPropertyChangedEventArgs)
        Try
            ' Focusable is set first because keyboard focus cannot land on a non-focusable
            ' element. SetFocusedElement then sets logical focus within this control's scope, and
            ' Keyboard.Focus and Focus request real keyboard focus. Any exception is swallowed,
            ' and if one is thrown, HasKeyboardFocus is not reset.
            SearchTextBox.Focusable = True
            FocusManager.SetFocusedElement(Me, SearchTextBox)
            System.Windows.Input.Keyboard.Focus(SearchTextBox)
            SearchTextBox.Focus()
            HasKeyboardFocus = False
        Catch ex As Exception
        End Try
    End Sub

End Class
