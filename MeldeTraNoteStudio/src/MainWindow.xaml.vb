' Restores the main window's size, position and state from saved settings, carries out a jump-list
' request to open or create a note, and saves the geometry again on closing. A note can be dragged
' by its Id from the notes list onto a notebook, which files it there and refreshes both the list
' and any open window of that note. Every handler reaches the view model by casting DataContext to
' MainWindowViewModel. Most option controls only raise OptionsChanged, and some also RefreshLists,
' on that view model; Loaded clears both flags. SetTopmost and a one-second timer keep the window
' in front only briefly.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation


''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Partial Public Class MainWindow : Inherits MahApps.Metro.Controls.MetroWindow


    ''' <summary>
    ''' Used only in Loaded, which rebuilds the jump list and then applies it.
    ''' </summary>
    Private mJumplistHelper As New JumpListHelper

#Region " Constructor "

    Public Sub New()
        InitializeComponent()

        ' Changes the default frame rate for every Timeline type in the application, so every
        ' animation is affected, not just those in this window.
        Timeline.DesiredFrameRateProperty.OverrideMetadata(GetType(Timeline), New FrameworkPropertyMetadata() With {.DefaultValue = Constants.constAppFrameRate})

        MetroNotification.Hide()

        ' And evaluates both sides, and one small value resets both dimensions: a saved width of
        ' 30 with a height of 600 gives the default width and the default height.
        Dim lDimensionCorrect = My.MySettings.Default.Width > 50 And My.MySettings.Default.Height > 50

        If lDimensionCorrect Then
            Width = My.MySettings.Default.Width
            Height = My.MySettings.Default.Height
        Else
            Width = Constants.constDefaultMainWindowWidth
            Height = Constants.constDefaultMainWindowHeight
        End If

        ' Position is restored without any range check, unlike the size above.
        Top = My.MySettings.Default.Top
        Left = My.MySettings.Default.Left

        If My.MySettings.Default.Maximized Then
            WindowState = Windows.WindowState.Maximized
        Else
            WindowState = Windows.WindowState.Normal
        End If

        ' A jump-list start opens the named note and minimizes the main window. Clearing the
        ' setting afterwards means the request is carried out only once.
        If Not My.MySettings.Default.OpenFromJumpList.Equals("") Then
            OpenNote(My.MySettings.Default.OpenFromJumpList)
            WindowState = WindowState.Minimized
            My.MySettings.Default.OpenFromJumpList = ""
        End If

        If My.MySettings.Default.NewFromJumpList Then
            ' DataContext may still be Nothing this early in construction, so the command runs
            ' only when a view model is already attached.
            If DataContext IsNot Nothing Then CType(DataContext, MainWindowViewModel).NewNote.Execute(Nothing)
            WindowState = WindowState.Minimized
            My.MySettings.Default.NewFromJumpList = False
        End If

        ' Interval is in milliseconds, so one second becomes 1000. The mTopmostSeconds initializer
        ' runs before this line.
        mTopmostTimer.Interval = TimeSpan.FromSeconds(mTopmostSeconds).TotalMilliseconds
        AddHandler mTopmostTimer.Elapsed, AddressOf TopmostTimerHandler


    End Sub

#End Region

    Public Sub OpenNote()
        OpenNote("")

    End Sub
    ''' <summary>
    ''' An empty title lets the view model open its current selection. Otherwise the selection is
    ''' replaced by a new NoteViewModel that carries only the title, and then the same command runs.
    ''' </summary>
    Public Sub OpenNote(iNoteTitle As String)
        If iNoteTitle.Equals("") Then

            If DataContext IsNot Nothing Then CType(DataContext, MainWindowViewModel).OpenNote.Execute(Nothing)
        Else
            Dim mainViewModel = CType(DataContext, MainWindowViewModel)

            mainViewModel.SelectedNote = New NoteViewModel() With {.Title = iNoteTitle}
            mainViewModel.OpenNote.Execute(Nothing)
        End If


    End Sub
#Region " ListboxNotes "
    ''' <summary>
    ''' A double click opens the note only when it lands inside a list item, not on empty list space
    ''' or the scroll bar.
    ''' </summary>
    Private Sub ListboxNotes_DoubleClick(sender As Object, e As MouseButtonEventArgs)
        Dim lListBoxItem = Tools.FindAncestor(Of ListBoxItem)(CType(e.OriginalSource, DependencyObject))

        If lListBoxItem Is Nothing Then
            Exit Sub
        End If

        OpenNote()
    End Sub

    Private Sub ListBoxItem_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
    End Sub

    ''' <summary>
    ''' Drag state shared by the press, move and drag-over handlers. mDragStart is measured relative
    ''' to RootGrid, the same element the adorner is drawn over.
    ''' </summary>
    Private mDragStart As Point
    Private mDragNote As NoteViewModel
    Private mDragAdorner As DragAdorner

    ''' <summary>
    ''' Remembers the note under the pointer, which a move of the pressed mouse then drags.
    ''' </summary>
    Private Sub ListboxNotes_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        mDragStart = e.GetPosition(RootGrid)
        Dim lListBoxItem = Tools.FindAncestor(Of ListBoxItem)(CType(e.OriginalSource, DependencyObject))
        ' Nothing when the press is not on a note item, which stops the move handler from starting
        ' a drag.
        mDragNote = If(lListBoxItem Is Nothing, Nothing, TryCast(lListBoxItem.DataContext, NoteViewModel))
    End Sub

    ''' <summary>
    ''' Drags the note's Id, with the note drawn under the pointer, onto a notebook.
    ''' </summary>
    Private Sub ListboxNotes_PreviewMouseMove(sender As Object, e As MouseEventArgs)
        If mDragNote Is Nothing OrElse e.LeftButton <> MouseButtonState.Pressed Then Exit Sub
        Dim lMove As Vector = e.GetPosition(RootGrid) - mDragStart
        ' The drag waits until the pointer passes the system threshold on at least one axis. A
        ' move of 5 across and 1 down starts it when the horizontal threshold is 4.
        If Math.Abs(lMove.X) < SystemParameters.MinimumHorizontalDragDistance AndAlso Math.Abs(lMove.Y) < SystemParameters.MinimumVerticalDragDistance Then Exit Sub
        Dim lNote As NoteViewModel = mDragNote
        ' Clearing the note first means one press starts at most one drag; a new press is needed
        ' for the next one.
        mDragNote = Nothing
        mDragAdorner = New DragAdorner(lNote, CType(FindResource("NoteDragTemplate"), DataTemplate), RootGrid, Documents.AdornerLayer.GetAdornerLayer(RootGrid))
        mDragAdorner.UpdatePosition(mDragStart.X, mDragStart.Y)
        ' DoDragDrop blocks until the drop or cancel, so the adorner cleanup and highlight reset
        ' below run after the drag ends. Only the Id travels; the notebook handlers accept only
        ' string data and read it back with CStr.
        DragDrop.DoDragDrop(ListboxNotes, lNote.Id, DragDropEffects.Move)
        mDragAdorner.Destroy()
        mDragAdorner = Nothing
        ClearDragOver()
    End Sub

    Private Sub RootGrid_PreviewDragOver(sender As Object, e As DragEventArgs)
        ' The preview event tunnels through RootGrid before the notebooks list's own DragOver.
        ' No-drop is therefore the default everywhere, and only that handler can turn it into
        ' Move.
        e.Effects = DragDropEffects.None
        If mDragAdorner IsNot Nothing Then
            Dim lPosition As Point = e.GetPosition(RootGrid)
            ' The dragged picture follows the pointer 10 units right and below it. At the start it
            ' is placed at the press point with no offset.
            mDragAdorner.UpdatePosition(lPosition.X + 10, lPosition.Y + 10)
        End If
    End Sub

    ''' <summary>
    ''' Nothing when the pointer is not over a list item, or when the item's data is not a notebook.
    ''' </summary>
    Private Function NotebookUnderPointer(e As DragEventArgs) As NotebookViewModel
        Dim lListBoxItem = Tools.FindAncestor(Of ListBoxItem)(CType(e.OriginalSource, DependencyObject))
        Return If(lListBoxItem Is Nothing, Nothing, TryCast(lListBoxItem.DataContext, NotebookViewModel))
    End Function

    ''' <summary>
    ''' Resetting every notebook before one is marked keeps at most one notebook highlighted.
    ''' </summary>
    Private Sub ClearDragOver()
        For Each lNotebook In CType(DataContext, MainWindowViewModel).Notebooks
            lNotebook.IsDragOver = False
        Next
    End Sub

    Private Sub ListBoxNotebooks_DragOver(sender As Object, e As DragEventArgs)
        Dim lNotebook = NotebookUnderPointer(e)
        ClearDragOver()
        If lNotebook IsNot Nothing AndAlso e.Data.GetDataPresent(GetType(String)) Then
            lNotebook.IsDragOver = True
            e.Effects = DragDropEffects.Move
        End If
        ' Marked handled so the chosen effect, Move or None, is kept.
        e.Handled = True
    End Sub

    Private Sub ListBoxNotebooks_DragLeave(sender As Object, e As DragEventArgs)
        ClearDragOver()
    End Sub

    ''' <summary>
    ''' Files the dropped note in the notebook under the pointer; the fixed notebooks unfile it.
    ''' </summary>
    Private Sub ListBoxNotebooks_Drop(sender As Object, e As DragEventArgs)
        Dim lNotebook = NotebookUnderPointer(e)
        ClearDragOver()
        If lNotebook Is Nothing OrElse Not e.Data.GetDataPresent(GetType(String)) Then Exit Sub
        Dim lNoteId = CStr(e.Data.GetData(GetType(String)))
        Call New NoteHelper().UpdateNotebookByDragDrop(lNoteId, lNotebook.Id)
        ' The notes list is reloaded so the moved note shows under its new notebook.
        CType(DataContext, MainWindowViewModel).RefreshNotes()
        ' Any open window of the same note shows the newly stored notebook.
        For Each lWindow In Application.Current.Windows.OfType(Of NoteWindow)().Where(Function(w) w.NoteId = lNoteId)
            lWindow.ShowStoredNotebook()
        Next
    End Sub


#End Region

#Region " MainWindow "

    Private Sub MetroWindow_Closing_1(ByVal sender As Object, ByVal e As CancelEventArgs)


        ' Nothing is saved while minimized. When maximized, only the flag is stored, so the size
        ' and position of the normal window from an earlier session are kept.
        If Not WindowState = WindowState.Minimized Then

            If WindowState = Windows.WindowState.Maximized Then
                My.MySettings.Default.Maximized = True
            Else
                My.MySettings.Default.Maximized = False


                If ActualWidth > 50 And ActualHeight > 50 Then
                    My.MySettings.Default.Width = ActualWidth
                    My.MySettings.Default.Height = ActualHeight
                Else
                    My.MySettings.Default.Width = Constants.constDefaultMainWindowWidth
                    My.MySettings.Default.Height = Constants.constDefaultMainWindowHeight
                End If

                My.MySettings.Default.Top = Top
                My.MySettings.Default.Left = Left

            End If

            My.MySettings.Default.Save()
        End If
        ' Every other window is closed before the attention check. If that check then cancels, the
        ' main window stays open alone and shows the notification.
        For Each lWindow As Window In Application.Current.Windows
            If Not lWindow.Equals(Application.Current.MainWindow) Then
                lWindow.Close()
            End If
        Next

        If Tools.IsNotesRequireAttention Then
            e.Cancel = True
            MetroNotification.Show(Constants.constAttentionRequiredErrorTitle, Constants.constAttentionRequiredErrorBody)
        End If


    End Sub
    Private Sub MetroWindow_MouseDoubleClick_1(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' Marking the double click handled stops it from going on to any other handler.
        e.Handled = True
    End Sub

#End Region

#Region " TextBoxSavePath "

    Private Sub TextBoxSavePath_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        ' OptionsChanged marks the options as changed; RefreshLists also asks for the lists to be
        ' rebuilt, because the save path changes which notes are found.
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
        CType(DataContext, MainWindowViewModel).RefreshLists = True
    End Sub


#End Region

#Region " ComboBoxFontSizeCorrection "

    Private Sub ComboBoxFontSizeCorrection_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' The preview size is the default font size plus the chosen correction, so a correction of
        ' 2 gives two points above the default.
        CType(DataContext, MainWindowViewModel).PreviewFontSize = Constants.constDefaultFontSize + CType(ComboBoxFontSizeCorrection.SelectedItem, FontSizeCorrection).Correction
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
    End Sub

#End Region

    Private Sub MetroWindow_Loaded_1(ByVal sender As Object, ByVal e As RoutedEventArgs)
        mJumplistHelper.RefreshJumpList()
        mJumplistHelper.ApplyJumpList()
        ' Clears the flags that the change handlers may have raised while bindings filled the
        ' option controls during loading.
        CType(DataContext, MainWindowViewModel).OptionsChanged = False
        CType(DataContext, MainWindowViewModel).RefreshLists = False
    End Sub

    Private Sub TextBoxRecentNotesInJumpList_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
        CType(DataContext, MainWindowViewModel).RefreshLists = True
    End Sub
    Private Sub CheckBoxSort_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
        CType(DataContext, MainWindowViewModel).RefreshLists = True
    End Sub
    Private Sub CheckBoxSort_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
        CType(DataContext, MainWindowViewModel).RefreshLists = True
    End Sub


    Private Sub CheckBoxEscape_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
    End Sub
    Private Sub CheckBoxEscape_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
    End Sub
    Private Sub MetroWindow_MouseDown(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True

        ' Any click in the main window removes Topmost from every window of the application, note
        ' windows included.
        For Each lWindow As Window In Application.Current.Windows
            lWindow.Topmost = False

        Next

    End Sub

    Private Sub ListboxNotes_KeyUp(sender As Object, e As KeyEventArgs)
        ' Delete runs the view model's delete command on the current selection. The notebooks list
        ' below does the same for notebooks.
        If e.Key = Key.Delete Then CType(Me.DataContext, MainWindowViewModel).DeleteNote.Execute(Nothing)
    End Sub

    Private Sub ListBoxNotebooks_KeyUp(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Delete Then CType(Me.DataContext, MainWindowViewModel).DeleteNotebook.Execute(Nothing)
    End Sub

    Private Sub CheckBoxEnableSSL_Unchecked(sender As Object, e As RoutedEventArgs)
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
    End Sub

    Private Sub CheckBoxEnableSSL_Checked(sender As Object, e As RoutedEventArgs)
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
    End Sub

    Private Sub CheckBoxWikiWords_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
    End Sub

    Private Sub CheckBoxWikiWords_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
    End Sub

    Private Sub WindowTitle_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles WindowTitle.MouseLeftButtonDown
        ' A double click toggles between Normal and Maximized, and a maximized window returns to
        ' Normal. A single press drags the window by its title.
        If e.ClickCount = 2 Then
            If WindowState = WindowState.Normal Then
                WindowState = WindowState.Maximized
            Else
                WindowState = WindowState.Normal

            End If
        Else
            DragMove()

        End If
    End Sub

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a worker thread, so the handler below must marshal
    ''' back to the UI thread.
    ''' </summary>
    Private mTopmostTimer As New System.Timers.Timer()
    Private mTopmostSeconds As Double = 1

    ''' <summary>
    ''' Show and Topmost bring the window in front of other applications, and the timer drops
    ''' Topmost again after mTopmostSeconds so the window does not stay above them.
    ''' </summary>
    Public Sub SetTopmost()

        Show()
        Topmost = True
        mTopmostTimer.Start()

    End Sub
    Public Sub TopmostTimerHandler(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' Stopping first makes the timer fire once for each SetTopmost call.
        mTopmostTimer.Stop()
        ' Topmost is a WPF property owned by the UI thread, so it is changed through
        ' Dispatcher.Invoke.
        Dispatcher.Invoke(New Action(AddressOf DisableTopMost))
    End Sub
    Private Sub DisableTopMost()
        Topmost = False

        Debug.WriteLine("Topmost false")
    End Sub
    Public Sub ActivateSearch()
        ' Selects the menu entries that show the search page before the window is brought forward.
        CType(DataContext, MainWindowViewModel).MainMenu1Selected = True
        CType(DataContext, MainWindowViewModel).SubMenu11Selected = True

        If WindowState = Windows.WindowState.Minimized Then
            WindowState = Windows.WindowState.Normal

        End If
        SetTopmost()
        Activate()

        ' Focus is requested last, after Activate, so it can go to the search box of a window that
        ' is already active.
        CType(DataContext, MainWindowViewModel).SearchHasKeyboardFocus = True

    End Sub

    Private Sub CheckBoxAeroColor_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
    End Sub

    Private Sub CheckBoxAeroColor_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        CType(DataContext, MainWindowViewModel).OptionsChanged = True
    End Sub
End Class
