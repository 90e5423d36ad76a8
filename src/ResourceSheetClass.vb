' Hidden chart helpers: ResourceA returns a date serial relative to the current year, and
' ResourceB returns a task's start date.
Imports ExcelDna.Integration

Public Class ResourceSheetClass

#Region "PSM CHARTING"

    '------------------------------------------------------------
    ' Milestone Graph
    '------------------------------------------------------------

    <ExcelFunction(IsMacroType:=False, IsHidden:=True, _
    Description:="Return Date for color")> _
    Public Shared Function ResourceA(ByVal YearShift, ByVal Month, ByVal Day)

        Try
            ResourceA = ExcelError.ExcelErrorNA
            ' DateSerial rolls over, so Month 13 with YearShift 0 gives January of next year;
            ' arguments that cannot be converted throw and return #N/A.
            ResourceA = DateSerial(Year(Now()) + YearShift, Month, Day).ToOADate
        Catch ex As Exception
            ResourceA = ExcelError.ExcelErrorNA
        Finally
        End Try

    End Function


    '------------------------------------------------------------
    ' Return Start date for resource value for chart
    '------------------------------------------------------------

    <ExcelFunction(IsHidden:=True, Category:="MELDANIA", _
                       Description:="Private Function Resource B")> _
   Public Shared Function ResourceB(ByVal ResourceTask As String, ByVal TaskName As Object(), ByVal Start As Object())

        ' Marks the function non-volatile so it recalculates only when its arguments change.
        XlCall.Excel(XlCall.xlfVolatile, False)
        ResourceB = ExcelError.ExcelErrorValue

        ' Check API License
        If NbKeyOK = False And XlCall.Excel(XlCall.xlfCaller).RowFirst > MaxElementAllowed Then

        Else
            ' TaskName and Start are parallel arrays; a task that is not found gives index -1,
            ' which throws, and Excel-DNA reports that as #VALUE!.
            ResourceB = Start(Array.IndexOf(TaskName, ResourceTask))
        End If
    End Function

#End Region


End Class
