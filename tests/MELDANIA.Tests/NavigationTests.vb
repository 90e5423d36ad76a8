''' <summary>J11: the sheet navigation commands.</summary>
Public Class NavigationTests
    Inherits AddInTests
    <Fact> Sub SelectCommandsGoToTheirSheetWithItsCheckOrReapplyTheLastFilter()
        OpenPlan()
        ' Each pair maps a command suffix to its sheet; the suffix "Ressource" selects the
        ' Resource sheet.
        For Each pair In {"Task:Gantt", "Action:Action", "Milestone:Milestone", "Ressource:Resource"}
            SelectCell("Contact", "A2")
            Host.Run("MELDANIA_Select" & pair.Split(":"c)(0))
            Assert.Same(Sheet(pair.Split(":"c)(1)), XLApp.ActiveSheet)
        Next
        ' Action grown past the limit still shows the free-limit message when selected; two "OK"
        ' answers cover the messages.
        Grow("Action", 21)
        SelectCell("Gantt", "A2")
        Answer("OK", "OK")
        Host.Run("MELDANIA_SelectAction")
        Assert.Contains(Said, Function(t) t.Contains("limited to 20 objects"))

        ' Filtering on C3 and then clearing with ShowAllData proves that MELDANIA_SelectTask
        ' applies the last filter again, leaving Design and Build visible.
        SelectCell("Gantt", "C3")
        Host.Run("MELDANIA_Filter")
        Sheet("Gantt").ShowAllData()
        Host.Run("MELDANIA_SelectTask")
        Assert.Equal({"Design", "Build"}, Visible("Gantt"))
        Answer("OK")
        Host.Run("MELDANIA_SelectCost")
        Assert.Contains(Said, Function(t) t.Contains("Cost Manager not available"))
    End Sub
End Class
