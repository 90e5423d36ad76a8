''' <summary>J13: read mode, full screen and the fitted view.</summary>
Public Class ViewTests
    Inherits AddInTests
    ''' <summary>
    ''' DisplayHeadings of the five sheets in a fixed order, for whole-view comparison.
    ''' </summary>
    Private Function Headings() As Boolean()
        Return {"Contact", "Resource", "Milestone", "Action", "Gantt"}.Select(Function(s) Sheet(s).DisplayHeadings).ToArray()
    End Function

    <Fact> Sub ReadModeAndFullScreenHideHeadingsAndBars()
        OpenPlan()
        SelectCell("Milestone", "A2")
        ' Read mode hides headings on all five sheets plus the formula bar, status bar and
        ' outline, and keeps Milestone active.
        Host.Run("MELDANIA_ReadMode")
        Assert.Equal({False, False, False, False, False}, Headings())
        Assert.False(XLApp.DisplayFormulaBar Or XLApp.DisplayStatusBar Or XLApp.ActiveWindow.DisplayOutline)
        Assert.Same(Sheet("Milestone"), XLApp.ActiveSheet)
        ' Without an argument the toggle flips the view back; "True" forces the hidden view.
        Host.Run("MELDANIA_ToggleFullScreen")
        Assert.Equal({True, True, True, True, True}, Headings())
        Assert.True(XLApp.DisplayFormulaBar And XLApp.DisplayStatusBar)
        Host.Run("MELDANIA_ToggleFullScreen", "True")
        Assert.Equal({False, False, False, False, False}, Headings())
        Answer("No")
        ' A value that is not a Boolean is reported as error 13, full screen stays on, and "False"
        ' then brings the status bar back.
        Host.Run("MELDANIA_ToggleFullScreen", "maybe")
        Assert.Contains(Said, Function(t) t.Contains("ERROR 13"))
        Assert.True(ViewFullScreen)
        Host.Run("MELDANIA_ToggleFullScreen", "False")
        Assert.True(XLApp.DisplayStatusBar)
    End Sub

    <Fact> Sub AutoFitSizesColumnsFromTextAndGanttChartColumnAndRows()
        OpenPlan()
        SelectCell("Gantt", "A2")
        ' Gantt column 8 becomes 130 and column 3 becomes 9, with row heights as Reset_GanttChart
        ' sets them.
        Host.Run("MELDANIA_AutoFitView")
        Assert.Equal(130.0, Sheet("Gantt").ColumnWidth(8))
        Assert.Equal(9.0, Sheet("Gantt").ColumnWidth(3))
        Assert.Equal({28.0, 14, 14}, {Sheet("Gantt").Row(1).Height, Sheet("Gantt").Row(2).Height, Sheet("Gantt").Row(6).Height})
        SelectCell("Contact", "A2")
        Host.Run("MELDANIA_AutoFitView")
        ' On Contact the zoom goes to 100 and column 2 to 28, given as 7 * 4.
        Assert.Equal(100, XLApp.ActiveWindow.Zoom)
        Assert.Equal(7 * 4.0, Sheet("Contact").ColumnWidth(2))
    End Sub

    <Fact> Sub AutoFitPastTheFreeLimitChangesNothing()
        OpenPlan()
        ' Grown past the limit, the view is left unchanged, so column A keeps its width of 8.43.
        Grow("Contact", 22)
        SelectCell("Contact", "A2")
        Answer("OK")
        Host.Run("MELDANIA_AutoFitView")
        Assert.Contains(Said, Function(t) t.Contains("limited to 20 objects"))
        Assert.Equal(8.43, Sheet("Contact").ColumnWidth(1))
    End Sub
End Class
