Imports System.IO
Imports System.IO.Pipes
Imports System.Threading

''' <summary>
''' Lets a later launch hand its arguments to the first instance through a named pipe named after
''' the program. The first instance acts on them on its UI thread.
''' </summary>
Public Module InterCom

    ''' <summary>
    ''' Sends the two arguments to the running instance. A launch that finds none in time gives up.
    ''' </summary>
    Public Sub InterComClient(ByVal arg1 As String, ByVal arg2 As String)
        Try
            Using pipe As New NamedPipeClientStream(".", constAppName, PipeDirection.Out)
                pipe.Connect(3000)
                Using writer As New StreamWriter(pipe)
                    writer.WriteLine(arg1)
                    writer.WriteLine(arg2)
                End Using
            End Using
        Catch ex As TimeoutException
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>
    ''' Listens on a background thread for the arguments of later launches.
    ''' </summary>
    Public Sub InterComServer()
        Dim listener As New Thread(AddressOf Listen) With {.IsBackground = True}
        listener.Start()
    End Sub

    Private Sub Listen()
        Do
            ' A launch that breaks off while sending is dropped; the next one is listened for.
            Try
                Using pipe As New NamedPipeServerStream(constAppName, PipeDirection.In)
                    pipe.WaitForConnection()
                    Using reader As New StreamReader(pipe)
                        Dim arg1 As String = reader.ReadLine()
                        Dim arg2 As String = reader.ReadLine()
                        Application.Current.Dispatcher.BeginInvoke(New Action(Sub() Act(arg1, arg2)))
                    End Using
                End Using
            Catch ex As IOException
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' "/open" opens the note titled arg2, "/new" makes a new note, "/show" brings the main window
    ''' up with the search box focused.
    ''' </summary>
    Private Sub Act(ByVal arg1 As String, ByVal arg2 As String)
        Dim mainWindow = TryCast(Application.Current.MainWindow, MainWindow)
        If mainWindow Is Nothing Then Exit Sub
        Select Case arg1
            Case "/open" : mainWindow.OpenNote(arg2)
            Case "/new" : CType(mainWindow.DataContext, MainWindowViewModel).NewNote.Execute(Nothing)
            Case "/show" : mainWindow.ActivateSearch()
        End Select
    End Sub

End Module
