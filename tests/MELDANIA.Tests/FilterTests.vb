''' <summary>J12: filters on the selected cell, the default filters and the filter state.</summary>
Public Class FilterTests
    Inherits AddInTests
    ''' <summary>
    ''' Selects the cell, runs the filter on its value and returns the first cell of each data row
    ''' left visible.
    ''' </summary>
    Private Function Filter(ByVal sheetName As String, ByVal cell As String) As String()
        SelectCell(sheetName, cell)
        Host.Run("MELDANIA_Filter")
        Return Visible(sheetName)
    End Function

    <Fact> Sub WhoContainsTaskExactWbsPrefix()
        OpenPlan()
        ' Column C is matched by containment, so both rows whose resource text contains C3's value
        ' stay.
        Assert.Equal({"Design", "Build"}, Filter("Gantt", "C3"))
        ' Column A, the task, must match exactly, so only Build stays.
        Assert.Equal({"Build"}, Filter("Gantt", "A4"))
        ' Column B, the WBS, matches as a prefix, so B2's WBS keeps itself and every row numbered
        ' under it, and only Launch is hidden.
        Assert.Equal({"Project", "Design", "Build", "Test"}, Filter("Gantt", "B2"))
        Assert.Equal({"Build"}, Filter("Milestone", "C3"))
        Assert.Empty(Filter("Milestone", "C2"))
        Sheet("Milestone").ShowAllData()
        ' After ShowAllData, ReapplyFilter restores the last filter, whose Milestone C2 value
        ' matched no row.
        Host.Run("MELDANIA_ReapplyFilter")
        Assert.Empty(Visible("Milestone"))
    End Sub

    <Fact> Sub NumbersAndEmptyCellsAreRefused()
        OpenPlan()
        For Each cell In {"D3", "H3"}
            Answer("OK")
            ' A number (D3) and an empty cell (H3) each leave all five Gantt rows visible and
            ' raise the same message.
            Assert.Equal(5, Filter("Gantt", cell).Length)
            Assert.Contains(Said, Function(t) t.Contains("Select a Task, a Resource name or a WBS"))
        Next
    End Sub

    <Fact> Sub ClearGivesEachSheetItsDefaultOrderAndFilter()
        OpenPlan()
        Filter("Gantt", "C3")
        ' Reversing the five data rows makes the clear restore the default order as well as the
        ' filter.
        Sheet("Gantt").Rows.Reverse(1, 5)
        Host.Run("MELDANIA_FilterClear")
        Assert.Equal({"Project", "Design", "Build", "Test", "Launch"}, Visible("Gantt"))
        Sheet("Milestone").Rows.Reverse(1, 4)
        SelectCell("Milestone", "A2")
        Host.Run("MELDANIA_FilterClear")
        Assert.Equal({"Build", "Launch"}, Visible("Milestone"))
        ' The default order puts Design back in row 2, but Milestone's default filter hides it.
        Assert.Equal("Design", Sheet("Milestone").Cell(2, 1))
        SelectCell("Resource", "A2")
        Host.Run("MELDANIA_FilterClear")
        ' Resource gets its default order, by name and then by the second column.
        Assert.Equal({"Ann:MELDANIA", "Ann:Other", "Bob:MELDANIA", "Carl:MELDANIA"}, Enumerable.Range(2, 4).Select(Function(r) Sheet("Resource").Cell(r, 1) & ":" & Sheet("Resource").Cell(r, 2)))
        SelectCell("Contact", "A2")
        Host.Run("MELDANIA_FilterClear")
        Assert.Equal({"Ann", "Bob", "Dora"}, Visible("Contact"))
        SelectCell("Settings", "A2")
        Answer("OK")
        ' Settings has no default filter, so the macro only reports that.
        Host.Run("ViewDefaultFilter")
        Assert.Contains(Said, Function(t) t.Contains("No default filter for this sheet"))
    End Sub

    <Fact> Sub FilterStateHasThreeAnswersAndResourceMonthsLoseTheirArrows()
        OpenPlan()
        Dim states As New List(Of String)
        For Each setup In {"off", "on", "applied"}
            ' AutoFilter with no criteria acts as a toggle here: the first call must leave the
            ' filter off and the second must turn it back on.
            If setup = "off" Then Sheet("Gantt").Range("A2").AutoFilter()
            If setup = "on" Then Sheet("Gantt").Range("A2").AutoFilter()
            If setup = "applied" Then Sheet("Gantt").Range("A2").AutoFilter(1, "=Design")
            Answer("OK")
            Host.Run("ReturnFilterState")
            states.Add(Said.Single())
        Next
        Assert.Contains("Auto Filter OFF", states(0))
        Assert.Contains("AutoFilter ON: Filter Applied No", states(1))
        Assert.Contains("AutoFilter ON: Filter Applied Yes", states(2))
        SelectCell("Resource", "A2")
        Host.Run("ResetFilterResource")
        ' Enumerable.Range(4, 12) is columns 4 to 15, whose arrows the reset must hide.
        Assert.Equal(Enumerable.Range(4, 12), Sheet("Resource").Table.HiddenDropDowns.OrderBy(Function(i) i))
    End Sub
End Class
