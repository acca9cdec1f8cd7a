' Provides a search box whose single image switches between a magnifier and a cancel picture,
' depending on whether the inner text box is empty, with bindable Text and CustomText properties.
' On every TextChanged event it builds a pack URI into this assembly's Resources folder and loads
' the matching image. Clicking the button clears the text, which raises TextChanged and so swaps
' the picture back.
Imports System.Windows
Imports System.Windows.Media


Public Class Windows8SearchBox

#Region "Search Box Text Dependency Property"

    ''' <summary>
    ''' Gets/sets the search text.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(Windows8SearchBox), New PropertyMetadata(Nothing))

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
#Region "CustomText Dependency Property"

    Public Shared ReadOnly CustomTextProperty As DependencyProperty = DependencyProperty.Register("CustomText", GetType(String), GetType(Windows8SearchBox), New PropertyMetadata(Nothing))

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
    Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
    End Sub

    Private Sub SearchTextBox_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)
        Dim URI As String
        If (Not SearchTextBox.Text Is Nothing AndAlso Not SearchTextBox.Text.Equals("")) Then
            URI = "pack://application:,,,/" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & ";component/Resources/CancelSearch.png"
        Else
            URI = "pack://application:,,,/" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & ";component/Resources/SearchGlass.png"

        End If

        ' ImageSourceConverter turns the URI string into an image source, and a new one is loaded
        ' on every text change.
        ImageSearch.Source = New ImageSourceConverter().ConvertFromString(URI)

    End Sub

    Private Sub Button_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Emptying the text raises TextChanged, which reloads the magnifier image.
        SearchTextBox.Text = ""
    End Sub


End Class
