Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

''' <summary>
''' A radio-style button for the sub menus: one of the buttons in a panel is checked at a time, and
''' it is drawn as a toggle button. IsChecked binds both ways by default.
''' </summary>
Public Class OptionButton
    Inherits RadioButton

    Shared Sub New()
        DefaultStyleKeyProperty.OverrideMetadata(GetType(OptionButton), New FrameworkPropertyMetadata(GetType(ToggleButton)))
    End Sub

End Class
