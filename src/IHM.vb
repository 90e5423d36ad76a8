' Shows messages to the user: a warning form gated by a per-message workbook name, and status-bar
' text that can clear itself. DisplayStatusMessage writes the text and schedules the ExcelCommand
' MELDANIA_ResetStatusMessage through Excel's ON.TIME. DisplayAddInStatus uses it for a two-second
' ready notice.
Imports ExcelDna.Integration

Module IHM
    '****************************************************************
    '*** Warning Message Display
    '****************************************************************
    Public Sub DisplayWarningMessage(ByVal MessageID As String)
        Try
            ' Stored in shared module state before the name check, so the value is set even when
            ' no form opens.
            WarningMessageId = MessageID

            ' Each message ID has its own flag name; for example, ID 3 checks
            ' MELDANIA_WarningDisplay3 and shows the form only when it refers to =1. A missing
            ' name raises and lands in the Catch.
            If XL.ActiveWorkbook.Names("MELDANIA_WarningDisplay" & MessageID).Value = "=1" Then
                Dim WarningForm As New Form1
                WarningForm.Show()
            End If

        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        End Try
    End Sub

    '****************************************************************
    '*** Reset Status Message
    '****************************************************************

    <ExcelCommand()> _
    Public Sub MELDANIA_ResetStatusMessage()
        ' False hands the status bar back to Excel's own text.
        XlCall.Excel(XlCall.xlcMessage, False, "")
    End Sub
    '****************************************************************
    '*** DISPLAY STATUS MESSAGE
    ' Delay in second
    '****************************************************************
    Public Sub DisplayStatusMessage(ByVal Message As String, ByVal DurationInSeconds As Integer)
        ' Excel times count days, so seconds are divided by 86400; a 2-second duration adds about
        ' 0.0000231 day to NOW.
        Dim DelayDurationToReset As Object = XlCall.Excel(XlCall.xlfNow) + DurationInSeconds / (24 * 3600)
        XlCall.Excel(XlCall.xlcMessage, True, Message)
        ' A duration of 0 is False, so no reset is scheduled and the message stays until replaced.
        If DurationInSeconds Then
            XlCall.Excel(XlCall.xlcOnTime, DelayDurationToReset, "MELDANIA_ResetStatusMessage")
        End If
    End Sub
    '****************************************************************
    '*** DISPLAY ADDIN STATUS
    '****************************************************************
    Public Sub DisplayAddInStatus()
        On Error GoTo ErrHandl
        DisplayStatusMessage("MELDANIA AddIn Ready / WorkBook : " & ActiveWorkbookName, 2)
        Exit Sub
ErrHandl:
        DisplayStatusMessage("Error : DisplayAddInStatus Not Completed", 0)
    End Sub


End Module
