''' <summary>J7: the Resource functions.</summary>
Public Class ResourceTests
    Inherits AddInTests
    <Fact> Sub MonthDateAndTaskStart()
        OpenPlan()
        SelectCell("Resource", "D3")
        ' ResourceA builds a date from an offset to the current year, a month and a day, with
        ' month 13 rolling into the next year as DateSerial does; a non-numeric month gives #N/A.
        Assert.Equal(DateSerial(Year(Now) - 1, 13, 15).ToOADate(), Host.Evaluate("ResourceA", -1, 13, 15))
        Assert.Equal(ExcelError.ExcelErrorNA, Host.Evaluate("ResourceA", 0, "x", 15))
        Assert.Equal(46027.0, Host.Evaluate("ResourceB", "Design", Ref("Gantt[Task]"), Ref("Gantt[Start]")))
        Grow("Resource", 21)
        SelectCell("Resource", "D22")
        ' Once Resource is past the free limit, ResourceB returns #VALUE! instead of the task's
        ' Start date.
        Assert.Equal(ExcelError.ExcelErrorValue, Host.Evaluate("ResourceB", "Design", Ref("Gantt[Task]"), Ref("Gantt[Start]")))
    End Sub
End Class
