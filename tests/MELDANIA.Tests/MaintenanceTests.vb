''' <summary>J21 to J24: name hiding, the execution timer, Gantt chart maintenance, system and key maintenance.</summary>
Public Class MaintenanceTests
    Inherits AddInTests
    ''' <summary>
    ''' Collects the Visible flag of each workbook name in list order, so a whole hiding pattern can
    ''' be compared in one assert.
    ''' </summary>
    Private Function Shown() As Boolean()
        Return XLApp.ActiveWorkbook.Names.List.Select(Function(n) n.Visible).ToArray()
    End Function

    <Fact> Sub AddInNamesAreHiddenWhileGanttLinkDateIsVisible()
        OpenPlan()
        Host.Run("MELDANIA_CheckNames")
        ' After the check, the first two names are hidden and only the third stays visible.
        Assert.Equal({False, False, True}, Shown())
        ' HideAllNames follows the reply: "No" shows every name, the check then leaves them shown,
        ' and "Yes" hides the first two again.
        Answer("No")
        Host.Run("HideAllNames")
        Assert.Equal({True, True, True}, Shown())
        Host.Run("MELDANIA_CheckNames")
        Assert.Equal({True, True, True}, Shown())
        Answer("Yes")
        Host.Run("HideAllNames")
        Assert.Equal({False, False, True}, Shown())
        ' Leaves the shared CheckNameAreHidden flag set to True when the test ends.
        CheckNameAreHidden = True
    End Sub

    <Fact> Sub TimerShowsTheSecondsBetweenStartAndStop()
        OpenPlan()
        Host.Run("TimerExecution", "Start")
        ' Sleeping 1.2 seconds between Start and Stop gives a lower bound, and the range 1.1 to 3
        ' leaves room for rounding and scheduling delay.
        Threading.Thread.Sleep(1200)
        Answer("OK")
        Host.Run("TimerExecution", "Stop")
        ' Takes the text after the second colon and cuts it before "seconds", so a message ending
        ' ": 1.2 seconds" parses to 1.2; the invariant culture keeps the dot as decimal separator.
        Dim seconds = Double.Parse(Said.Single().Split(":"c)(2).Split({"seconds"}, StringSplitOptions.None)(0), Globalization.CultureInfo.InvariantCulture)
        Assert.InRange(seconds, 1.1, 3)
    End Sub

    <Fact> Sub ChartMaintenanceSetsErrorBarsLabelsPlacementAndProtection()
        OpenPlan()
        Dim chart = Sheet("Gantt").ChartObjects("GanttChart")
        ' Sub-task bars get only a plus error bar and summary bars only a minus one, each fed by
        ' its column of the Gantt table.
        Host.Run("DefineErrorBar")
        Assert.Contains("plus ='Gantt'!Gantt[SubTaskSerie], minus 0", chart.Chart.SeriesCollection("SubTask").ErrorBars)
        Assert.Contains("plus 0, minus ='Gantt'!Gantt[SummarySerie]", chart.Chart.SeriesCollection("SummaryTask").ErrorBars)
        Assert.Contains("plus ='Gantt'!Gantt[ProgressSerie]", chart.Chart.SeriesCollection("Progress").ErrorBars)
        ' A Milestone cell is selected and "Yes" queued before each reset, because the command
        ' waits for a confirmation.
        SelectCell("Milestone", "A2")
        Answer("Yes")
        Host.Run("ResetFormula")
        ' Series 2 and 3 labels are linked to Settings cells, for example label 0 of series 2 to
        ' F2 and label 4 to F6.
        Assert.Equal({"=Settings!$F$2", "=Settings!$F$6"}, {chart.Chart.Series(2).Labels(0).Text, chart.Chart.Series(2).Labels(4).Text})
        Assert.Equal("=Settings!$G$5", chart.Chart.Series(3).Labels(3).Text)
        ' Moving the chart to Top 50 lets the reset be seen putting it back to 0.
        chart.Top = 50
        SelectCell("Milestone", "A2")
        Answer("Yes")
        Host.Run("Reset_GanttChart")
        ' The reset sets the header row to 28 and data rows, as far as row 250, to 14, puts the
        ' plot area at -4 and selects Gantt!A3.
        Assert.Equal({28.0, 14, 14}, {Sheet("Gantt").Row(1).Height, Sheet("Gantt").Row(2).Height, Sheet("Gantt").Row(250).Height})
        Assert.Equal({0.0, -4}, {chart.Top, chart.Chart.PlotArea.Top})
        Assert.Equal("Gantt!A3", XLApp.Selection.ToString())
        ' ProtectSelection follows the reply: on for "Yes", off for "No".
        For Each reply In {"Yes", "No"}
            Answer(reply)
            Host.Run("Protect_GanttChart")
            Assert.Equal(reply = "Yes", chart.Chart.ProtectSelection)
        Next
    End Sub

    <Fact> Sub SystemInfoSettingsVisibilityAndKeyStateWithoutRegistration()
        OpenPlan()
        ' Four "OK" answers are queued because DisplaySystemInfo shows four messages in turn:
        ' platform, documents folder, assembly name and version.
        Answer("OK", "OK", "OK", "OK")
        Host.Run("DisplaySystemInfo")
        Assert.Equal(4, Said.Count)
        Assert.Contains("Excel Plateform : 64Bits", Said(0))
        Assert.Contains("Folder User My Documents", Said(1))
        Assert.Contains("AssemblyName : MELDANIA", Said(2))
        Assert.Contains("Version Major: 1", Said(3))
        ' The Settings sheet's Visible value follows the reply: 2 after "Yes", -1 after "No".
        For Each reply In {"Yes", "No"}
            Answer(reply)
            Host.Run("SuperHideSheet")
            Assert.Equal(If(reply = "Yes", 2, -1), Sheet("Settings").Visible)
        Next
        ' For each key reset, "Yes" ends after one message, while "No" leads to a second message
        ' reporting no keys and the FREE licence.
        For Each keyReset In {"ResetUserProductKey", "ResetSoftwareProductKey"}
            Answer("Yes")
            Host.Run(keyReset)
            Assert.Single(Said)
            Answer("No", "OK")
            Host.Run(keyReset)
            Assert.Contains("NbKey:0 / Licence : FREE", Said(1))
        Next
        ' Resetting all keys after "Yes" shows the same key state in its second message.
        Answer("Yes", "OK")
        Host.Run("ResetAllProductKey")
        Assert.Contains("NbKey:0 / Licence : FREE", Said(1))
    End Sub
End Class
