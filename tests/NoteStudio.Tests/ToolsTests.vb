Imports MeldeTra.UserControls

''' <summary>
''' Tests the shared Tools helpers, ThemeHelper and FreezableStack against the store prepared by
''' StoreTest.
''' </summary>
Public Class ToolsTests
    Inherits StoreTest

    <Fact>
    Public Sub ThemesAreTheBuiltInOnesThenTheValidCustomFiles()
        ' Two invalid custom themes: one parses but has no AccentColor, one is not XML; neither
        ' may reach ThemeList.
        File.WriteAllText(Path.Combine(SavePath, "Themes", "Broken.xml"), "<Theme><Colour>#000000</Colour></Theme>")
        File.WriteAllText(Path.Combine(SavePath, "Themes", "NotXml.xml"), "not xml")
        Dim th As New ThemeHelper
        ' Built-in themes come first in a fixed order, and Red appears once though its file also
        ' exists on disk.
        Assert.Equal({"Default", "Office", "Purple", "Green", "Yellow", "Red"}, th.ThemeList.Select(Function(t) t.Name))
        Assert.Equal("#1E95CF", th.ThemeList(0).AccentColor)
        Assert.True(th.ThemeExists("Red"))
        Assert.False(th.ThemeExists("Broken"))
    End Sub

    <Fact>
    Public Sub CountDaysCountsCalendarDays()
        ' Days are counted by calendar date, not elapsed time: nearly 24 hours within one day
        ' gives 0, ten minutes across midnight gives 1.
        Assert.Equal(0, Tools.CountDays(#12/16/2026 0:05#, #12/16/2026 23:55#))
        Assert.Equal(1, Tools.CountDays(#12/15/2026 23:55#, #12/16/2026 0:05#))
        Assert.Equal(-1, Tools.CountDays(#12/16/2026#, #12/15/2026#))
    End Sub

    <Fact>
    Public Sub DateDifferenceSaysTodayAndYesterdayElseTheDate()
        Dim now = #12/16/2026 9:00#
        Dim format = "dd/MM/yyyy HH:mm"
        ' Same-day times get the Today prefix plus HH:mm; the final True drops the time.
        Assert.Equal("Today 08:30", Tools.DateDifference(#12/16/2026 8:30#, now, format, False))
        Assert.Equal("Today", Tools.DateDifference(#12/16/2026 8:30#, now, format, True))
        Assert.Equal("Yesterday 23:10", Tools.DateDifference(#12/15/2026 23:10#, now, format, False))
        ' Older dates fall back to the supplied format, and with the time dropped only dd/MM/yyyy
        ' remains.
        Assert.Equal(#12/1/2026 7:05#.ToString(format), Tools.DateDifference(#12/1/2026 7:05#, now, format, False))
        Assert.Equal(#12/1/2026#.ToString("dd/MM/yyyy"), Tools.DateDifference(#12/1/2026 7:05#, now, format, True))
    End Sub

    <Fact>
    Public Sub SanitizeFilenameReplacesWhatFileNamesCantHold()
        Assert.Equal("a_b", Tools.SanitizeFilename("a/b"))
        Assert.Equal("Plan 2", Tools.SanitizeFilename("Plan 2"))
    End Sub

    <Fact>
    Public Sub FreezableStackFreezesAndUnfreezesInOrder()
        Dim stack As New FreezableStack(Of Integer)
        stack.Push(1) : stack.Push(2) : stack.Push(3)
        ' Freeze hides the pushed items; Unfreeze discards the 9 pushed meanwhile and restores 3,
        ' 2, 1 top first.
        stack.Freeze()
        Assert.Empty(stack)
        stack.Push(9)
        stack.Unfreeze()
        Assert.Equal({3, 2, 1}, stack.ToArray())
    End Sub

End Class
