' Provides a minimal search box with a bindable Text property. Its inner text box toggles between
' a magnifier and a cancel element as text appears or disappears, and its button clears the text.
' The constructor hides the cancel element so that the empty box starts out with the magnifier.
Imports System.Windows


Public Class SimpleMetroSearchBoxControl
#Region "Search Box Text Dependency Property"

    ''' <summary>
    ''' Gets/sets the search text.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(SimpleMetroSearchBoxControl), New PropertyMetadata(Nothing))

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


    Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        SearchCancel.Visibility = Visibility.Hidden
    End Sub
    Private Sub SearchButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Clears the text only when something is typed, and the TextChanged event that follows
        ' restores the magnifier.
        If Not SearchTextBox.Text.Equals("") Then
            SearchTextBox.Text = ""
        End If
    End Sub

    Private Sub SearchTextBox_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)

        ' Any non-empty text shows the cancel element, and empty text shows the magnifier.
        If (Not SearchTextBox.Text Is Nothing AndAlso Not SearchTextBox.Text.Equals("")) Then
            SearchCancel.Visibility = Visibility.Visible
            SearchGlass.Visibility = Visibility.Hidden
        Else
            SearchCancel.Visibility = Visibility.Hidden
            SearchGlass.Visibility = Visibility.Visible

        End If

    End Sub
End Class
