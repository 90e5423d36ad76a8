Imports ExcelDna.Integration


Module OnEvent

    ' MELDANIA  - GanttSheet cells (define here addresses for further uses)
    Friend StartRange, EndRange, DayRange As Object
    Friend TaskRange, WBSRange, ProgressRange As Object
    Friend ResourceTaskRange, ResourceJanuaryRange As Object
    Friend ColumnStartRange, ColumnEndRange As Integer

    ' ---------
    ' API Object ranges
    Friend TaskName, StartDate, EndDate, Day, WBS, Progress As Object
    Friend SubTaskXY, SummaryXY, ProgressXY As Object

    Friend ResourceTaskName As Object


    ''' <summary>
    ''' ON.SHEET binds each sheet's activation to the named macro. The names must match the
    ''' registered macros exactly. ActiveWorkbookName must already hold the "[name]" prefix.
    ''' </summary>
    Public Sub DefineAPIEvent()

        ' Creation of API Event
        Try

            ' ---------------------------------------------------------------------
            ' For DOT Gantt sheet (Unchangeable) - ===============================
            ' Trigger GanttEventAPI Change event if a range is modified on the Gantt Simple event API
            XlCall.Excel(XlCall.xlcOnSheet, ActiveWorkbookName & "Gantt", "EventAPI_GanttActivation")
            ' Gantt was activated during workbook checking, before this binding. Its handler is
            ' called directly because no activation event will fire until the sheet is re-entered.
            GanttEventAPI.EventAPI_GanttActivation()


            ' ---------------------------------------------------------------------
            ' For DOT Milestone sheet (Unchangeable) - ===========================
            ' Trigger MilestoneEventAPI Change event if a range is modified on the Milestone Simple event API
            XlCall.Excel(XlCall.xlcOnSheet, ActiveWorkbookName & "Milestone", "EventAPI_MilestoneActivation")


            ' ---------------------------------------------------------------------
            ' For DOT Action sheet (Unchangeable) - ===========================
            ' Trigger ActionEventAPI Change event if a range is modified on the Action Simple event API
            XlCall.Excel(XlCall.xlcOnSheet, ActiveWorkbookName & "Action", "EventAPI_ActionActivation")


            ' ---------------------------------------------------------------------
            ' For DOT Resource sheet (Unchangeable) - ===========================
            ' Trigger ResourceEventAPI Change event if a range is modified on the Resource Simple event API
            XlCall.Excel(XlCall.xlcOnSheet, ActiveWorkbookName & "Resource", "EventAPI_ResourceActivation")


            ' ---------------------------------------------------------------------

        Catch ex As Exception
            ' All bindings share one Try, so a failure stops the remaining registrations.
            ErrorDisplay(Err.Number, ex)
        Finally
            ' This message is logged whether or not registration succeeded.
            WriteToTempLog("API Event configured")
        End Try


    End Sub

    Public Sub DefineNetOfficeEvent()
        ' Creation of NETOffice Event

        Try

        Catch ex As Exception
            If Err.Number = -2147467259 Then            ' One DOT Sheet is missing in the checked workbook
                MsgBox(" a pre-defined sheet is missing", MsgBoxStyle.Information, " MELDANIA")
            Else
                ErrorDisplay(Err.Number, ex)
            End If

        Finally
            ' This message is logged whether or not an error occurred.
            WriteToTempLog("COM Event configured")
        End Try


    End Sub

End Module
