Option Explicit On

Imports ExcelDna.Integration

''' <summary>
''' Gantt worksheet functions. Each sets #N/A first, so a skipped case and a caught exception give
''' the same result.
''' </summary>
Public Class GanttSheetClass

    '#####################################################
    'Excel Worksheet Functions
    '#####################################################

    '--------------------------------------------------------------------------------------------
    <ExcelFunction(Description:="SubTaskChart", IsMacroType:=True, IsVolatile:=False, IsHidden:=True, Category:="MELDANIA")> Public Shared Function GanttA(ByVal StartDateIsFormula As Boolean, ByVal StartDate As Object, ByVal EndDate As Object) 'Sub Task chart value
        'StartDateIsFormula = True if Start date cell is a Task name
        Try

            ' Span counts both end days: start 10, end 14 gives 5. GanttB uses the opposite
            ' StartDateIsFormula test, so for the same inputs at most one of the two returns a
            ' number.
            GanttA = ExcelError.ExcelErrorNA
            'Start value of bar index during display option 1 => Start date must be a numeric value and the end date can not be 0
            If (StartDateIsFormula = False) And (StartDate <> 0) And (EndDate <> 0) Then GanttA = EndDate - StartDate + 1

        Catch ex As Exception
            ' Use our VBA ErrorHandler routine
            ' the difference is that the message parameters need to be passed to the error handler
            ' if required - as well as any other counters or variables which need to be set by the error state.
            GanttA = ExcelError.ExcelErrorNA
        Finally
            ' Runs on every recalculation, including when the result is #N/A.
            WriteToTempLog("SheetFunction SubTaskChart on Line :" & XlCall.Excel(XlCall.xlfCaller).RowFirst)
        End Try

    End Function
    '--------------------------------------------------------------------------------------------
    <ExcelFunction(Description:="SummarySerie Value", IsMacroType:=True, IsVolatile:=False, IsHidden:=True, Category:="MELDANIA")> Public Shared Function GanttB(ByVal StartDateIsFormula As Boolean, ByVal StartDate As Object, ByVal EndDate As Object) 'Total task value
        'StartDateIsFormula = True if Start date cell is a Task name
        Try

            GanttB = ExcelError.ExcelErrorNA
            'Start value of bar index during display option 2 => Start date must be a task cell reference and the end date can not be 0
            If (StartDateIsFormula = True) And (StartDate <> 0) And (EndDate <> 0) Then GanttB = EndDate - StartDate + 1

        Catch ex As Exception
            ' Use our VBA ErrorHandler routine
            ' the difference is that the message parameters need to be passed to the error handler
            ' if required - as well as any other counters or variables which need to be set by the error state.
            GanttB = ExcelError.ExcelErrorNA
        Finally
            WriteToTempLog("SheetFunction SummarySerie on Line :" & XlCall.Excel(XlCall.xlfCaller).RowFirst)
        End Try

    End Function
    '--------------------------------------------------------------------------------------------
    <ExcelFunction(Description:="ProgressSerie Value", IsMacroType:=True, IsVolatile:=False, IsHidden:=True, Category:="MELDANIA")> Public Shared Function GanttC(ByVal StartDateIsFormula As Boolean, ByVal StartDate As Object, ByVal EndDate As Object, ByVal Progress As Double) 'ProgressSerie
        'StartDateIsFormula = True if Start date cell is a Task name 
        Try
            'Start value of bar index during display option 1 => Start date must be a numeric value (not resulf from another thas start date) and the end date can not be 0

            GanttC = ExcelError.ExcelErrorNA
            ' The span is scaled by Progress: span 10 with Progress 0.4 gives 4.
            If (StartDateIsFormula = False) And (StartDate <> 0) And (EndDate <> 0) Then GanttC = (EndDate - StartDate + 1) * Progress

        Catch ex As Exception
            ' Use our VBA ErrorHandler routine
            ' the difference is that the message parameters need to be passed to the error handler
            ' if required - as well as any other counters or variables which need to be set by the error state.
            GanttC = ExcelError.ExcelErrorNA
        Finally
            WriteToTempLog("SheetFunction ProgressSerie on Line :" & XlCall.Excel(XlCall.xlfCaller).RowFirst)
        End Try

    End Function

    '--------------------------------------------------------------------------------------------
    <ExcelFunction(Description:="Autolink", IsMacroType:=True, IsVolatile:=True, IsHidden:=True, Category:="MELDANIA")> Public Shared Function GanttE(ByVal Link As String, ByVal WBS() As Object, ByVal EndDate() As Object)
        'Gantt!E(GanttLine, 3) => Old formulqe : =IF((AND(StartDate_IsFormula,(LinkID<>"")),EndDate(MATCH($E(GanttLine, 1),TaskName(),0)),0)
        Try
            ' "No Link" is the result both for an empty Link and for a row past the limit.
            GanttE = "No Link"

            'If current line is >MaxElementAllowed... get out of here
            If NbKeyOK = 0 And XlCall.Excel(XlCall.xlfCaller).RowFirst > MaxElementAllowed Then Exit Function

            ' WBS and EndDate must be parallel and in the same order. WBS cells are compared as
            ' text, so a Link also matches a numeric WBS cell. A miss gives -1, the index throws,
            ' and Catch returns #N/A.
            If Link <> "" Then GanttE = EndDate(Array.FindIndex(WBS, Function(w) Convert.ToString(w) = Link))

        Catch ex As Exception
            ' Use our VBA ErrorHandler routine
            ' the difference is that the message parameters need to be passed to the error handler
            ' if required - as well as any other counters or variables which need to be set by the error state.
            GanttE = ExcelError.ExcelErrorNA
        Finally
            WriteToTempLog("SheetFunction Autolink on Line :" & XlCall.Excel(XlCall.xlfCaller).RowFirst)
        End Try

    End Function
    '--------------------------------------------------------------------------------------------
    <ExcelFunction(Description:="Task position", IsMacroType:=True, IsVolatile:=False, IsHidden:=True, Category:="MELDANIA")> Public Shared Function GanttD(ByVal InputLine As Integer, <ExcelArgument(AllowReference:=True)> ByVal RangeToSum As Object, <ExcelArgument(AllowReference:=True)> ByVal RangeToSumAll As Object)
        Dim i, i2 As Integer

        Dim CallerCell As ExcelReference
        Dim RowHeight As Integer

        ' Excel treats a macro type function that takes reference arguments as volatile. This call
        ' clears that, so the cell recalculates only when its inputs change.
        XlCall.Excel(XlCall.xlfVolatile, False)

        Try
            GanttD = ExcelError.ExcelErrorNA

            'If current line is >MaxElementAllowed... get out of here
            If NbKeyOK = 0 And XlCall.Excel(XlCall.xlfCaller).RowFirst > MaxElementAllowed Then Exit Function

            'Presence of the result....
            CallerCell = XlCall.Excel(XlCall.xlfCaller)
            ' GET.CELL type 17 is the row height in points. A hidden or collapsed row has height 0
            ' and gets #N/A.
            RowHeight = XlCall.Excel(XlCall.xlfGetCell, 17, CallerCell)

            ' SUBTOTAL 3 counts non-blank cells including hidden rows, and 103 counts only visible
            ' ones.
            i = XlCall.Excel(XlCall.xlfSubtotal, 3, RangeToSumAll) - 1

            If RowHeight <> 0 Then
                i2 = XlCall.Excel(XlCall.xlfSubtotal, 103, RangeToSum) - 1
                ' 10 cells in RangeToSumAll gives i = 9. With 4 visible cells in RangeToSum, i2 =
                ' 3, so the result is 100 * 4.5 / 12 = 37.5. The denominator is count + 2, at
                ' least 2, so it is never zero.
                GanttD = 100 * (i2 + 1.5) / (3 + i)
            Else
                GanttD = ExcelError.ExcelErrorNA
            End If


        Catch ex As Exception
            GanttD = ExcelError.ExcelErrorNA
        Finally
            WriteToTempLog("SheetFunction Task position on Line :" & XlCall.Excel(XlCall.xlfCaller).RowFirst)
        End Try

    End Function

End Class

Public Module GanttEventAPI

    <ExcelFunction(IsHidden:=True)> Public Function EventAPI_GanttActivation() As Boolean


        Try
            Dim SheetRange As ExcelReference = XlCall.Excel(XlCall.xlfTextref, "Gantt!Gantt[]", True)

            ' The Gantt table allows two rows more than the Milestone and Action tables before
            ' warning.
            If NbKeyOK = 0 And SheetRange.RowLast > MaxElementAllowed + 2 Then MsgBox(MaxElementMessage, MsgBoxStyle.Information, " MELDANIA")

        Catch ex As Exception
            ' Use our VBA ErrorHandler routine
            ' the difference is that the message parameters need to be passed to the error handler
            ' if required - as well as any other counters or variables which need to be set by the error state.
            ErrorHandler.ErrorDisplay(Err.Number, ex)
        Finally
            ErrorHandler.WriteToTempLog("  Activating Gantt Sheet with API")
        End Try

    End Function ' End Function _Worksheet_Activate

End Module
