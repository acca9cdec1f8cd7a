' Starts the program as a single instance. A named mutex decides whether this process is the first
' one. If it is not, its command-line arguments are passed to the running instance through
' InterCom and this process shuts down. Otherwise it shows a splash screen, starts the InterCom
' server and stores an /open path or a /new flag in settings. Unhandled dispatcher exceptions show
' a notification in each main or note window and are then marked handled.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Shell

Class Application

    ' Variable to check if instanced
    Private instanceMutex As Mutex = Nothing

    Protected Overrides Sub OnStartup(ByVal e As StartupEventArgs)

        ' Upgrade settings
        If My.Settings.UpgradeRequired Then
            My.Settings.Upgrade()
            ' Clearing the flag and saving means the settings upgrade runs only once, not on every
            ' start.
            My.Settings.UpgradeRequired = False
            My.Settings.Save()
        End If

        ' Reset 'Open' and 'New' jump list state
        My.Settings.OpenFromJumpList = ""
        ' Both values are cleared so that values left from a previous run cannot trigger actions;
        ' they are set again below only from this run's arguments.
        My.Settings.NewFromJumpList = False

        ' Empty jump list
        Dim appJumpList As New JumpList()
        ' Setting a new, empty JumpList removes any entries that were registered earlier.
        JumpList.SetJumpList(System.Windows.Application.Current, appJumpList)

        ' Application is an instance
        Dim isAnInstance As Boolean = False

        ' Intanced catching
        instanceMutex = New Mutex(True, Constants.constAppName, isAnInstance)

        ' If isn't the first instance
        If Not isAnInstance Then

            ' Exit
            instanceMutex = Nothing

            ' Send arguments to main instance
            If e.Args.Count > 1 Then
                ' The first two arguments are sent as a command and its parameter, for example
                ' "/open" followed by a file path.
                InterCom.InterComClient(e.Args(0), e.Args(1))
            ElseIf e.Args.Count > 0 Then
                InterCom.InterComClient(e.Args(0), "")
            Else
                ' With no arguments, "/show" is sent to the running instance.
                InterCom.InterComClient("/show", "")
            End If

            ' Kill application
            System.Windows.Application.Current.Shutdown()

        Else

            ' Splash Screen
            Dim splash As New SplashScreen("Resources/Splash.png")
            splash.Show(True)

            ' Run application
            MyBase.OnStartup(e)

            ' Make outer intercom
            InterCom.InterComServer()

            ' Parse arguments
            If e.Args.Count > 0 Then
                ' Only the first argument selects the action, and any other value is ignored.
                Select Case e.Args(0)
                    Case "/open"
                        My.Settings.OpenFromJumpList = e.Args(1)
                    Case "/new"
                        My.Settings.NewFromJumpList = True
                End Select
            End If

        End If

    End Sub

    Private Sub App_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)

        ' Show dialog
        For Each item As Window In Windows
            If TypeOf item Is MainWindow Then
                ' Every open MainWindow and NoteWindow gets the same notification.
                DirectCast(item, MainWindow).MetroNotification.Show(Constants.constUnexpectedErrorTitle, Constants.constUnexpectedErrorBody, Constants.constShowNotificationSeconds)
            ElseIf TypeOf item Is NoteWindow Then
                DirectCast(item, NoteWindow).MetroNotification.Show(Constants.constUnexpectedErrorTitle, Constants.constUnexpectedErrorBody, Constants.constShowNotificationSeconds)
            End If
        Next

        ' Catch
        e.Handled = True

    End Sub

End Class
