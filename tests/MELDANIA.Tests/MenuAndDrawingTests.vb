''' <summary>J25 to J28: the menu bar sample, the popup menu, the row context menu and drawing objects.</summary>
Public Class MenuAndDrawingTests
    Inherits AddInTests
    ''' <summary>
    ''' MenuBarSamples puts two menus on the active bar, the second disabled, and fills the first
    ''' with five entries, one of them the separator "-".
    ''' </summary>
    <Fact> Sub MenuBarSampleBuildsItsMenusAndItsCommandShowsTheActiveBar()
        OpenPlan()
        Answer("OK")
        Host.Run("MenuBarSamples")
        Dim bar = CApi.MenuBars(CApi.ActiveBar)
        Assert.Equal({"MELDANIAMenu1", "NewMenuName"}, bar.Select(Function(m) m.Name))
        Assert.False(bar(1).Enabled)
        Assert.Equal({"MELDANIACommand1", "-", "MELDANIACommand2", "NewCommandName", "MELDANIACommand6"}, bar(0).Items.Select(Function(c) c.Name))
        ' The first command is checked and the third, MELDANIACommand2, is disabled.
        Assert.True(bar(0).Items(0).Checked)
        Assert.False(bar(0).Items(2).Enabled)
        ' Every entry of menu bar 7 after the first three holds exactly MELDANIACommand5 and
        ' MELDANIACommand6.
        For Each shortcut In CApi.MenuBars(7).Skip(3)
            Assert.Equal({"MELDANIACommand5", "MELDANIACommand6"}, shortcut.Items.Select(Function(c) c.Name))
        Next
        Answer("OK")
        ' The first command's macro reports the ID of the currently active menu bar.
        Host.Run(bar(0).Items(0).Macro)
        Assert.Contains("Active MenuBar ID : " & CApi.ActiveBar, Said.Single())
    End Sub

    <Fact> Sub PopupButtonsRunTheirMacros()
        OpenPlan()
        SelectCell("Gantt", "A2")
        ' Running the creation twice must still leave one MyPopUpMenu that can be found by name.
        Host.Run("CreateDisplayPopUpMenu")
        Host.Run("CreateDisplayPopUpMenu")
        Dim controls = XLApp.CommandBars("MyPopUpMenu").Controls
        ' The first button moves the date axis minimum to 46023 + 31, the same result the
        ' MELDANIA_ZoomIn ribbon button gives in RibbonAndDialogTests.
        Host.Run(controls(1).OnAction)
        Assert.Equal(46023.0 + 31, Sheet("Gantt").ChartObjects("GanttChart").Chart.Axes(1).MinimumScale)
        ' The nested button under control 2 and control 3 both show the same greeting.
        For Each action In {controls(2).Controls(1).OnAction, controls(3).OnAction}
            Answer("OK")
            Host.Run(action)
            Assert.Contains("Hi There, greetings from the Netherlands", Said.Single())
        Next
    End Sub

    <Fact> Sub RowContextMenuGetsTwoButtonsAboveTheBuiltInOnesUntilReset()
        OpenPlan()
        Host.Run("CreateCellContextMenu_Gantt")
        Dim row = XLApp.CommandBars("Row")
        ' The two custom buttons sit above the built-in Cut, whose BeginGroup separates them, and
        ' control 541 is disabled while they are present.
        Assert.Equal({"View dendant tasks ", "Synchronize Now", "Cut"}, row.Controls.List.Take(3).Select(Function(c) c.Caption))
        Assert.True(row.Controls(3).BeginGroup)
        Assert.False(row.FindControl(ID:=541).Enabled)
        ' ResetMenu brings the Row bar back to four controls and enables control 541 again.
        Host.Run("ResetMenu")
        Assert.Equal(4, row.Controls.List.Count)
        Assert.True(row.FindControl(ID:=541).Enabled)
    End Sub

    <Fact> Sub DrawingObjectsTakeTheirPatternsFromColumnA()
        ' Each "row|" value lands in column A under a "Setting" header: eleven values for
        ' Rectangle, seven for Line, none for Other.
        Open("Drawing.xlsm", {"sheet|Rectangle", "row|Setting", "row|3", "row|5", "row|1", "row|4", "row|TRUE", "row|2", "row|1", "row|1", "row|6", "row|FALSE", "row|TRUE",
                              "sheet|Line", "row|Setting", "row|1", "row|3", "row|2", "row|1", "row|4", "row|5", "row|6", "sheet|Other", "row|Setting"})
        Host.Run("DisplayPattern")
        ' DisplayPattern writes 1 to 18 across row 2, from column 2 (B) to column 19 (S).
        Assert.Equal(Enumerable.Range(1, 18).Select(Function(i) CStr(i)), Enumerable.Range(2, 18).Select(Function(c) Host.Show(Sheet("Rectangle").Cell(2, c))))
        Assert.Equal({4, 35, 0, True}, Sheet("Rectangle").Patterns("Rectangle!E2"))
        Host.Run("CreateGraphicObject")
        ' F4 repeats CreateGraphicObject, which is why Rectangle ends with two drawings.
        Host.PressKey("{F4}")
        Dim rectangles = Sheet("Rectangle").Drawings
        Assert.Equal(2, rectangles.Count)
        ' The first drawing is type 6 anchored from B17 to C19, and the second carries the eleven
        ' column A values in their column order.
        Assert.Equal({6, "Rectangle!B17", "Rectangle!C19"}, {rectangles(0).Type, rectangles(0).Anchor1, rectangles(0).Anchor2})
        Assert.Equal({3, 5, 1, 4, True, 2, 1, 1, 6, False, True}, rectangles(1).Patterns)
        Sheet("Line").Activate()
        Host.Run("CreateGraphicObject")
        ' Line's pattern list holds its seven column A values, but not in column order.
        Assert.Equal({1, 5, 4, 6, 2, 1, 3}, Sheet("Line").Drawings.Single().Patterns)
        ' Other has no setting values, so the object type comes from the "3" typed at a prompt.
        Sheet("Other").Activate()
        Answer("3")
        Host.Run("CreateGraphicObject")
        Assert.Equal(3, Sheet("Other").Drawings.Single().Type)
    End Sub
End Class
