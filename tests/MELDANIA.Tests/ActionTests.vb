''' <summary>
''' ActionA gives the current time for a Closed status and Build's end date, 46094, for Open or no
''' status, and ActionB gives Build's WBS, 1.2.
''' </summary>
Public Class ActionTests
    Inherits AddInTests
    <Fact> Sub ActionAStampsFinishedStatusesAndOtherwiseTakesTheTaskEndDate()
        OpenPlan()
        Dim tasks = Ref("Gantt[Task]"), endDates = Ref("Gantt[End]")
        Dim stamped As Double = Host.Evaluate("ActionA", "Closed", "Build", tasks, endDates)
        Assert.InRange(stamped, Now.ToOADate() - 0.01, Now.ToOADate() + 0.01)
        Assert.Equal(46094.0, Host.Evaluate("ActionA", "Open", "Build", tasks, endDates))
        Assert.Equal(46094.0, Host.Evaluate("ActionA", Nothing, "Build", tasks, endDates))
        Assert.Equal("1.2", Host.Evaluate("ActionB", "Build", tasks, Ref("Gantt[WBS]")))
    End Sub

End Class
