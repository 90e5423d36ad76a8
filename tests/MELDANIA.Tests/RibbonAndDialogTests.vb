Imports System.Windows.Forms

''' <summary>J18 to J20: ribbon buttons, the warning window and the status bar.</summary>
Public Class RibbonAndDialogTests
    Inherits AddInTests
    <Fact> Sub RibbonButtonsRunTheCommandByIdOrByTag()
        OpenPlan()
        SelectCell("Gantt", "A2")
        Host.PressRibbon("MELDANIA_ZoomIn")
        ' Gives the same axis minimum as the first popup button in MenuAndDrawingTests.
        Assert.Equal(46023.0 + 31, Sheet("Gantt").ChartObjects("GanttChart").Chart.Axes(1).MinimumScale)
        SelectCell("Milestone", "A3")
        ' With A3 active, Add_Milestone inserts the new row 4 marked "???".
        Host.PressRibbon("Add_Milestone")
        Assert.Equal("???", Sheet("Milestone").Cell(4, 1))
        Answer("OK")
        Host.PressRibbon("MELDANIAButton")
        Assert.Contains("My Button Pressed on ribbon :  MELDANIAButton", Said.Single())
    End Sub

    <Fact> Sub RibbonRefusesAnInvalidWorkbookAndNamesExcelError1004()
        Answer("OK")
        ' A blank in the workbook name makes the workbook invalid, so the ribbon later refuses
        ' with a message instead of running.
        OpenPlan(name:="Bad Name.xlsm")
        Answer("OK")
        Host.PressRibbon("MELDANIA_ZoomIn")
        Assert.Contains("Open a valid MELDANIA workbook", Said.Single())
        ' Without the GanttAxeResolution lines, ZoomIn fails and the Excel error 1004 is reported
        ' as a probably invalid selection.
        Open("NoAxe.xlsm", PlanLines().Where(Function(l) Not l.Contains("GanttAxeResolution")).ToArray())
        Answer("OK")
        Host.PressRibbon("MELDANIA_ZoomIn")
        Assert.Contains("Invalid object is probably selected", Said.Single())
    End Sub

    <Fact> Sub WarningWindowOpensUntilDoNotRememberMeIsTicked()
        OpenPlan()
        Host.Run("DisplayWarningMessage", "A")
        Dim window = Application.OpenForms.OfType(Of Form1)().Single()
        Assert.Contains("Sorting by WBS use hidden filter", Host.Describe(window))
        ' Ticking the box writes FALSE into the workbook name at once, before OK is clicked.
        window.Controls.OfType(Of CheckBox)().Single().Checked = True
        Assert.Equal("=FALSE", XLApp.ActiveWorkbook.Names("MELDANIA_WarningDisplayA").Value)
        window.OKClick(Nothing, EventArgs.Empty)
        Assert.Empty(Application.OpenForms.OfType(Of Form1)())
        ' With that name at FALSE the window is not opened again; ResetNames after "Yes" sets it
        ' back to 1.
        Host.Run("DisplayWarningMessage", "A")
        Assert.Empty(Application.OpenForms.OfType(Of Form1)())
        Answer("Yes")
        Host.Run("ResetNames")
        Assert.Equal("=1", XLApp.ActiveWorkbook.Names("MELDANIA_WarningDisplayA").Value)
    End Sub

    <Fact> Sub StatusMessageIsClearedOnceItsDelayIsOverUnlessZero()
        OpenPlan()
        ' A delay of 1 clears the text after about a second, and Wait gives the timer time to
        ' fire; a delay of 0 keeps the text.
        Host.Run("DisplayStatusMessage", "Working", 1)
        Host.Wait(0.1)
        Assert.Equal("Working", CApi.StatusText)
        Host.Wait(1)
        Assert.Equal("", CApi.StatusText)
        Host.Run("DisplayStatusMessage", "Stays", 0)
        Host.Wait(1.1)
        Assert.Equal("Stays", CApi.StatusText)
        ' The ready message names the active workbook in brackets.
        Host.Run("DisplayAddInStatus")
        Assert.Equal("MELDANIA AddIn Ready / WorkBook : [Plan.xlsm]", CApi.StatusText)
    End Sub
End Class
