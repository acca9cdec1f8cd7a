' Stand-in for MahApps.Metro's MetroWindow (the library is not served here): a plain WPF Window,
' so the project's windows derive from it as they are written.
Namespace MahApps.Metro.Controls

    Public Class MetroWindow
        Inherits System.Windows.Window
    End Class

End Namespace
