Imports System.Windows.Shell

''' <summary>
''' Builds the taskbar jump list: a task for a new note, then the recently opened and the flagged
''' notes, each starting the program with "/open" and the note's title. RefreshJumpList may run on
''' any thread; ApplyJumpList runs on the UI thread.
''' </summary>
Public Class JumpListHelper

    Private mJumpList As JumpList

    Public Sub RefreshJumpList()
        Dim nh As New NoteHelper
        Dim programPath As String = Reflection.Assembly.GetEntryAssembly().Location
        mJumpList = New JumpList()
        mJumpList.JumpItems.Add(New JumpTask With {.Title = "New note", .Arguments = "/new", .ApplicationPath = programPath, .IconResourcePath = programPath})
        For Each n As Note In nh.GetRecentlyOpenedNotes(My.Settings.NumberOfNotesInJumpList)
            mJumpList.JumpItems.Add(New JumpTask With {.Title = n.Title, .Arguments = "/open """ & n.Title & """", .ApplicationPath = programPath, .IconResourcePath = programPath, .CustomCategory = "Recent notes"})
        Next
        For Each n As Note In nh.GetFlaggedNotes()
            mJumpList.JumpItems.Add(New JumpTask With {.Title = n.Title, .Arguments = "/open """ & n.Title & """", .ApplicationPath = programPath, .IconResourcePath = programPath, .CustomCategory = "Flagged notes"})
        Next
    End Sub

    Public Sub ApplyJumpList()
        JumpList.SetJumpList(Application.Current, mJumpList)
        mJumpList.Apply()
    End Sub

End Class
