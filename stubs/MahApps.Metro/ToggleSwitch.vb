' Stand-in for MahApps.Metro's ToggleSwitch (the library is not served here): a two-state toggle
' with IsChecked and the Checked and Unchecked events, drawn as a check box.
Namespace MahApps.Metro.Controls

    Public Class ToggleSwitch
        Inherits System.Windows.Controls.CheckBox
    End Class

End Namespace
