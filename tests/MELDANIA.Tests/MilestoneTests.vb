''' <summary>J5: the Milestone functions feeding the chart.</summary>
Public Class MilestoneTests
    Inherits AddInTests
    <Fact> Sub FinishedMilestonesPlotTodayOthersTheirTaskEnd()
        OpenPlan()
        SelectCell("Milestone", "F3")
        Dim tasks = Ref("Gantt[Task]")
        For Each finished In {"Closed", "Cancelled", "Completed"}
            ' Each finished status returns the current date and time; the tolerance of 0.01 day is
            ' 14.4 minutes.
            Assert.InRange(CDbl(Host.Evaluate("MilestoneA", finished, "Build", tasks, Ref("Gantt[End]"))), Now.ToOADate() - 0.01, Now.ToOADate() + 0.01)
        Next
        ' An open or empty status returns the End of the matching task, 46094 for Build, and an
        ' unknown task gives #N/A either way.
        Assert.Equal(46094.0, Host.Evaluate("MilestoneA", "Open", "Build", tasks, Ref("Gantt[End]")))
        Assert.Equal(46094.0, Host.Evaluate("MilestoneA", Nothing, "Build", tasks, Ref("Gantt[End]")))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("MilestoneA", "Open", "Nowhere", tasks, Ref("Gantt[End]")))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("MilestoneA", Nothing, "Nowhere", tasks, Ref("Gantt[End]")))
        ' MilestoneB matches the task the same way but returns its WBS, "1.2" for Build.
        Assert.Equal("1.2", Host.Evaluate("MilestoneB", "Build", tasks, Ref("Gantt[WBS]")))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("MilestoneB", "Nowhere", tasks, Ref("Gantt[WBS]")))
    End Sub

    <Fact> Sub SymbolDateIsHiddenWhenFinishedOrWithoutDueDate()
        OpenPlan()
        SelectCell("Milestone", "F3")
        ' MilestoneE returns the date in E3 for an open status, but #N/A when the status is
        ' finished or the referenced cell (F3) has no due date.
        Assert.Equal(46094.0, Host.Evaluate("MilestoneE", "Open", Ref("Milestone!E3")))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("MilestoneE", "Closed", Ref("Milestone!E3")))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("MilestoneE", "Open", Ref("Milestone!F3")))
    End Sub

    <Fact> Sub SymbolLabelsSitAroundTheTaskPositionByTheirDots()
        OpenPlan()
        SelectCell("Milestone", "F3")
        ' A label ending in a dot is placed by MilestoneG and any other label by MilestoneF, each
        ' giving #N/A for the other kind; with 7 passed, Build gives 35 and 45, ten apart.
        Dim tasks = Ref("Gantt[Task]"), positions = Ref("Gantt[SubTaskSerie]")
        Assert.Equal(35.0, Host.Evaluate("MilestoneG", "Beta.", "Build", tasks, positions, 7))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("MilestoneF", "Beta.", "Build", tasks, positions, 7))
        Assert.Equal(45.0, Host.Evaluate("MilestoneF", "Beta", "Build", tasks, positions, 7))
        ' A leading dot, an empty label or an unknown task all give #N/A.
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("MilestoneG", ".Gate", "Build", tasks, positions, 7))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("MilestoneG", "", "Build", tasks, positions, 7))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("MilestoneG", "Beta", "Nowhere", tasks, positions, 7))
        ' Once Milestone is grown past the free limit, row 22 gets #N/A from both functions.
        Grow("Milestone", 21)
        SelectCell("Milestone", "F22")
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("MilestoneF", "Beta", "Build", tasks, positions, 7))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("MilestoneG", "Beta", "Build", tasks, positions, 7))
    End Sub
End Class
