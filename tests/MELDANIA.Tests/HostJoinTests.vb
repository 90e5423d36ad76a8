''' <summary>J1 to J3: load and unload, the workbook check on window activation, sheet activation notices.</summary>
Public Class HostJoinTests
    Inherits AddInTests
    ''' <summary>
    ''' Loading registers the workbook-open handler for window activation without any licence check
    ''' running, so the licence stays FREE with zero valid keys; the queued "OK" answers the message
    ''' shown on close.
    ''' </summary>
    <Fact> Sub LoadHooksWindowActivationWithoutLicenceCheckAndUnloadSaysSo()
        OpenPlan()
        Assert.Equal("MELDANIA_WorkbookOpenEvent", Host.OnWindow)
        Assert.Equal("FREE", ProductKeyLicence)
        Assert.Equal(0, NbKeyOK)
        Answer("OK")
        Host.Close()
        Assert.Contains(Said, Function(t) t.Contains("MELDANIA AddIn Uninstall successfully"))
    End Sub

    <Fact> Sub ValidWorkbookGetsSheetBindingsAndErrorCheckingOff()
        ' Background checking is switched on first so that the False seen later can only come from
        ' the add-in turning it off and recording ExcelErrorCheckingStatus.
        XLApp.ErrorCheckingOptions.BackgroundChecking = True
        OpenPlan(name:="Checked.xlsm")
        Assert.Equal("[Checked.xlsm]", ActiveWorkbookName)
        ' Each of the four plan sheets gets its own activation handler, keyed by the bracketed
        ' workbook name followed by the sheet name.
        For Each s In {"Gantt", "Milestone", "Action", "Resource"}
            Assert.Equal("EventAPI_" & s & "Activation", Host.OnSheet("[Checked.xlsm]" & s))
        Next
        Assert.False(XLApp.ErrorCheckingOptions.BackgroundChecking)
        Assert.True(OnAddinLoaded.ExcelErrorCheckingStatus)
    End Sub

    <Fact> Sub BlankInWorkbookNameIsRefusedAndMissingGanttOnlyLogged()
        Answer("OK")
        OpenPlan(name:="My Plan.xlsm")
        Assert.Contains(Said, Function(t) t.Contains("Invalid Workbook Name"))
        Assert.Equal("InvalidWorkbook", ActiveWorkbookName)
        Assert.False(Host.OnSheet.ContainsKey("[My Plan.xlsm]Gantt"))

        ' No answer is queued, so an empty Said shows that a workbook without a Gantt sheet is
        ' refused without any message box.
        Answer()
        Open("NoGantt.xlsm", "sheet|Milestone", "table", "row|Task|Who|Status|Date")
        Assert.Empty(Said)
        Assert.Equal("InvalidWorkbook", ActiveWorkbookName)
    End Sub

    ''' <summary>
    ''' Milestone, Action and Resource stay quiet at Grow 20 and warn at 21, while Gantt stays quiet
    ''' at 22 and warns at 23, two rows later.
    ''' </summary>
    <Fact> Sub ActivatingALongSheetShowsTheFreeLimitGanttTwoRowsLater()
        OpenPlan()
        For Each s In {"Milestone", "Action", "Resource"}
            Grow(s, 20)
            Answer()
            Sheet(s).Activate()
            Assert.Empty(Said)
            Grow(s, 21)
            Answer("OK")
            Sheet(s).Activate()
            Assert.Contains(Said, Function(t) t.Contains("limited to 20 objects"))
        Next
        Grow("Gantt", 22)
        Answer()
        Sheet("Gantt").Activate()
        Assert.Empty(Said)
        Grow("Gantt", 23)
        Answer("OK")
        Sheet("Gantt").Activate()
        Assert.Contains(Said, Function(t) t.Contains("limited to 20 objects"))
    End Sub
End Class
