''' <summary>J8: creating and deleting rows with the + and - buttons and the ribbon's create and delete.</summary>
Public Class RowTests
    Inherits AddInTests
    <Fact> Sub PlusAddsARowBelowTheActiveOneMarkedButOnGantt()
        OpenPlan()
        SelectCell("Milestone", "B3")
        Host.Run("MELDANIA_PlusButton")
        ' B3 is Build's row, so the new "???" row lands between Build and Test.
        Assert.Equal({"Design", "Build", "???", "Test", "Launch"}, Visible("Milestone"))
        SelectCell("Gantt", "B3")
        Host.Run("MELDANIA_PlusButton")
        ' On Gantt the new row after Design stays blank instead of getting "???".
        Assert.Equal({"Project", "Design", "", "Build", "Test", "Launch"}, Visible("Gantt"))
        SelectCell("Resource", "A2")
        ' Add_Resource adds a table row, taking DataRows to 5, and marks column C of row 3 with
        ' "???".
        Host.Run("MELDANIA_CreateObject", "Add_Resource")
        Assert.Equal(5, Sheet("Resource").Table.DataRows)
        Assert.Equal("???", Sheet("Resource").Cell(3, 3))
    End Sub

    <Fact> Sub PlusRefusesRowOneCellsOutsideTheTableAndAnotherSheet()
        OpenPlan()
        ' A1 and A8, outside the table, each give their own message; Add_Gantt from the Action
        ' sheet is refused, and the table keeps four data rows.
        For Each cell In {"A1", "A8"}
            SelectCell("Action", cell)
            Answer("OK")
            Host.Run("MELDANIA_PlusButton")
            Assert.Contains(Said, Function(t) t.Contains(If(cell = "A1", "Select a line after Row 1", "Select a cell in table")))
        Next
        Answer("OK")
        Host.Run("MELDANIA_CreateObject", "Add_Gantt")
        Assert.Contains(Said, Function(t) t.Contains("Select the Gantt sheet first"))
        Assert.Equal(4, Sheet("Action").Table.DataRows)
    End Sub

    <Fact> Sub MinusDeletesAfterConfirmationAndPutsTheStatusFilterBack()
        OpenPlan()
        SelectCell("Action", "A3")
        ' "No" leaves all four rows; after "Yes" through Del_Action, only the visible rows 2 to 4
        ' are checked, showing the status filter was put back.
        Answer("No")
        Host.Run("MELDANIA_MinusButton")
        Assert.Equal(4, Sheet("Action").Table.DataRows)
        Answer("Yes")
        Host.Run("MELDANIA_DeleteObject", "Del_Action")
        Assert.Equal({"Sign the specification", "Write test cases"}, Enumerable.Range(2, 3).Where(Function(r) Not Sheet("Action").Row(r).Hidden).Select(Function(r) Sheet("Action").Cell(r, 2)))
        ' Row 2 is refused as well, the message asking for a line after Row 2.
        SelectCell("Action", "A2")
        Answer("OK")
        Host.Run("MELDANIA_MinusButton")
        Assert.Contains(Said, Function(t) t.Contains("Select a line after Row 2"))
    End Sub

    <Fact> Sub InFilterModeOnlyTheActiveRowIsDeleted()
        OpenPlan()
        ' With Gantt filtered on column C for "Ann" and A2:A4 selected, only the active row 4 is
        ' deleted after a notice, which removes Build.
        Sheet("Gantt").Range("A2").AutoFilter(3, "=*Ann*")
        Sheet("Gantt").Activate()
        Sheet("Gantt").Range("A2:A4").Select()
        Sheet("Gantt").ActiveRow = 4
        Answer("Yes", "OK")
        Host.Run("MELDANIA_MinusButton")
        Assert.Contains(Said, Function(t) t.Contains("Only 1 line will be deleted"))
        Assert.Equal({"Project", "Design", "Test", "Launch"}, Enumerable.Range(2, 4).Select(Function(r) Sheet("Gantt").Cell(r, 1)))
    End Sub
End Class
