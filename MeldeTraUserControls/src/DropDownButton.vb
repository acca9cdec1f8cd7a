' Opens a ContextMenu below a toggle button when the button is clicked, and ties the button's
' checked state to whether that menu is open.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class DropDownButton
    Inherits System.Windows.Controls.Primitives.ToggleButton
    Public Shared ReadOnly DropDownProperty As DependencyProperty = DependencyProperty.Register("DropDown", GetType(ContextMenu), GetType(DropDownButton), New UIPropertyMetadata(Nothing))
    Public Sub New()

        MyBase.New()

        ' Binding IsChecked to DropDown.IsOpen keeps the button pressed while the menu is open and
        ' releases it whenever the menu closes.
        Dim binding As New Binding("DropDown.IsOpen")
        binding.Source = Me
        Me.SetBinding(DropDownButton.IsCheckedProperty, binding)

    End Sub
    Public Property DropDown() As ContextMenu
        Get
            Return GetValue(DropDownProperty)
        End Get
        Set(ByVal value As ContextMenu)
            SetValue(DropDownProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' The base OnClick is not called, so a click never toggles IsChecked itself; with no DropDown
    ''' set, a click does nothing.
    ''' </summary>
    Protected Overrides Sub OnClick()
        If Me.DropDown IsNot Nothing Then

            Me.DropDown.PlacementTarget = Me
            Me.DropDown.Placement = Primitives.PlacementMode.Bottom

            Me.DropDown.IsOpen = True

        End If
    End Sub
End Class
