''' <summary>J9 and J10: zoom and shift of GanttChart's date axis, and the axis resolution.</summary>
Public Class ChartTests
    Inherits AddInTests
    Private Function Axis() As Double()
        ' Gives the bounds of the chart's axis 1 as {minimum, maximum}.
        Dim a = Sheet("Gantt").ChartObjects("GanttChart").Chart.Axes(1)
        Return {a.MinimumScale, a.MaximumScale}
    End Function

    <Fact> Sub ZoomAndShiftMoveTheDateAxisOnGanttOnly()
        OpenPlan()
        SelectCell("Gantt", "A2")
        Host.Run("MELDANIA_ZoomIn")
        ' ZoomIn narrows the axis by 31 on each side, so 46023..46142 becomes 46054..46111.
        Assert.Equal({46023.0 + 31, 46142.0 - 31}, Axis())
        Host.Run("MELDANIA_ZoomOut")
        Host.Run("MELDANIA_ShiftLeft")
        ' ZoomOut restores the bounds, then ShiftLeft adds 31 to both ends, giving 46054..46173;
        ' ShiftRight takes the 31 back.
        Assert.Equal({46023.0 + 31, 46142.0 + 31}, Axis())
        Host.Run("MELDANIA_ShiftRight")
        Assert.Equal({46023.0, 46142.0}, Axis())
        Sheet("Gantt").ChartObjects("GanttChart").Activate()
        Host.Run("MELDANIA_PlusButton")
        ' With the chart itself active, PlusButton and MinusButton move the axis exactly as ZoomIn
        ' and ZoomOut do.
        Assert.Equal({46023.0 + 31, 46142.0 - 31}, Axis())
        Host.Run("MELDANIA_MinusButton")
        Assert.Equal({46023.0, 46142.0}, Axis())
        SelectCell("Milestone", "A2")
        Host.Run("MELDANIA_ZoomIn")
        Host.Run("MELDANIA_ShiftLeft")
        ' On Milestone both macros leave GanttChart's axis untouched.
        Assert.Equal({46023.0, 46142.0}, Axis())
    End Sub

    <Fact> Sub AxisResolutionStepsThroughOneToSixSkippingFive()
        OpenPlan()
        SelectCell("Gantt", "A2")
        Dim steps As New List(Of Double)
        For Each direction In {"Decrease", "Decrease", "Decrease", "Decrease", "Increase", "Increase", "Increase", "Increase", "Increase", "Increase"}
            Host.Run("MELDANIA_" & direction & "Axe")
            steps.Add(Sheet("Settings").Cell(2, 2))
        Next
        ' Decrease goes 3, 4, 6 and then stays at 6, never taking 5; Increase goes 4, 3, 2, 1 and
        ' then stays at 1.
        Assert.Equal({3.0, 4, 6, 6, 4, 3, 2, 1, 1, 1}, steps)
    End Sub
End Class
