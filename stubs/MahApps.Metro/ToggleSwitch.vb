' Stand-in for MahApps.Metro's ToggleSwitch (the library is not served here): a two-state toggle
' with IsChecked and the Checked and Unchecked events of WPF's ToggleButton.
Namespace MahApps.Metro.Controls

    Public Class ToggleSwitch
        Inherits System.Windows.Controls.Primitives.ToggleButton

        Shared Sub New()
            DefaultStyleKeyProperty.OverrideMetadata(GetType(ToggleSwitch), New System.Windows.FrameworkPropertyMetadata(GetType(System.Windows.Controls.CheckBox)))
        End Sub

    End Class

End Namespace
