Imports ExcelDna.Integration

Module Chart

    ''' <summary>
    ''' Moves the date axis (Axes(1)) of GanttChart on the Gantt sheet: DeltaMin days are added to
    ''' its minimum and DeltaMax days to its maximum.
    ''' </summary>
    Public Sub GanttChart_ChangeMinMax(ByVal DeltaMin As Integer, ByVal DeltaMax As Integer)
        Try
            With XL.Worksheets("Gantt").ChartObjects("GanttChart").Chart.Axes(1)
                .MinimumScale = .MinimumScale + DeltaMin
                .MaximumScale = .MaximumScale + DeltaMax
            End With
        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        Finally
            WriteToTempLog("  Gantt Chart date axis moved : " & DeltaMin & " / " & DeltaMax)
        End Try
    End Sub

End Module
