''' <summary>J4: the Gantt chart functions, as Excel calls them from a cell of the Gantt table.</summary>
Public Class GanttTests
    Inherits AddInTests
    <Fact> Sub SpansComeFromStartEndAndProgressByTheFormulaFlag()
        OpenPlan()
        SelectCell("Gantt", "I4")
        Dim start = Ref("Gantt!D4"), finish = Ref("Gantt!E4")
        ' D4 to E4 spans 40; GanttA returns it only when the flag is False, and GanttB only when
        ' it is True.
        Assert.Equal(40.0, Host.Evaluate("GanttA", False, start, finish))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("GanttA", True, start, finish))
        Assert.Equal(40.0, Host.Evaluate("GanttB", True, start, finish))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("GanttB", False, start, finish))
        ' GanttC scales the span by the progress, so 40 × 0.4 = 16.
        Assert.Equal(16.0, Host.Evaluate("GanttC", False, start, finish, 0.4))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("GanttC", True, start, finish, 0.4))
        ' A start of 0 gives #N/A.
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("GanttA", False, 0.0, finish))
    End Sub

    <Fact> Sub TaskPositionCountsVisibleRowsAndHiddenRowGetsNA()
        OpenPlan()
        SelectCell("Gantt", "A4")
        ' Build's position is 100 × 5.5 / 7 ≈ 78.571429, compared to six decimal places.
        Assert.Equal(100 * 5.5 / 7, CDbl(Host.Evaluate("GanttD", 4, Ref("Gantt[Task]"), Ref("Gantt[Task]"))), 6)
        Sheet("Gantt").Range("A2").AutoFilter(2, "=1.*")
        ' The WBS filter "=1.*" hides rows above Build, so its position drops to 100 × 3.5 / 7 =
        ' 50.
        Assert.Equal(100 * 3.5 / 7, CDbl(Host.Evaluate("GanttD", 4, Ref("Gantt[Task]"), Ref("Gantt[Task]"))), 6)
        SelectCell("Gantt", "A6")
        ' Row 6 is hidden by that filter, so it gets #N/A.
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("GanttD", 6, Ref("Gantt[Task]"), Ref("Gantt[Task]")))
    End Sub

    <Fact> Sub AutolinkGivesLinkedEndDateNoLinkOrNA()
        OpenPlan()
        SelectCell("Gantt", "E5")
        ' GanttE finds WBS 1.2 and returns its End, 46094; an empty link gives "No Link", and an
        ' unknown WBS gives #N/A.
        Assert.Equal(46094.0, Host.Evaluate("GanttE", "1.2", Ref("Gantt[WBS]"), Ref("Gantt[End]")))
        Assert.Equal("No Link", Host.Evaluate("GanttE", "", Ref("Gantt[WBS]"), Ref("Gantt[End]")))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("GanttE", "9.9", Ref("Gantt[WBS]"), Ref("Gantt[End]")))
        ' A WBS stored as the number 2 must still match the text "2".
        Sheet("Gantt").SetCell(6, 2, 2.0)
        Assert.Equal(46115.0, Host.Evaluate("GanttE", "2", Ref("Gantt[WBS]"), Ref("Gantt[End]")))
    End Sub

    <Fact> Sub RowsPastTheFreeLimitGetNoResult()
        OpenPlan()
        Grow("Gantt", 22)
        SelectCell("Gantt", "E23")
        ' Grow makes 22 data rows, sheet rows 2 to 23; row 23 is past the limit, so valid input
        ' still gives "No Link" and #N/A, while row 21 still resolves.
        Assert.Equal("No Link", Host.Evaluate("GanttE", "1.2", Ref("Gantt[WBS]"), Ref("Gantt[End]")))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("GanttD", 23, Ref("Gantt[Task]"), Ref("Gantt[Task]")))
        SelectCell("Gantt", "E21")
        Assert.Equal(46094.0, Host.Evaluate("GanttE", "1.2", Ref("Gantt[WBS]"), Ref("Gantt[End]")))
    End Sub
End Class
