Option Explicit On

Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports System.Reflection
Imports Microsoft.Office
Imports Excel = Microsoft.Office.Interop.Excel
Imports System
Imports ExcelDna.Integration

Public Module ActionEventAPI


    <ExcelFunction(IsHidden:=True)> Public Function EventAPI_ActionActivation() As Boolean


        Try
            Dim SheetRange As ExcelReference = XlCall.Excel(XlCall.xlfTextref, "Action!Action[]", True)

            ' Same check as the Milestone sheet, with the same limit.
            If NbKeyOK = 0 And SheetRange.RowLast > MaxElementAllowed Then MsgBox(MaxElementMessage, MsgBoxStyle.Information, " MELDANIA")

        Catch ex As Exception
            ' Use our VBA ErrorHandler routine
            ' the difference is that the message parameters need to be passed to the error handler
            ' if required - as well as any other counters or variables which need to be set by the error state.
            ErrorHandler.ErrorDisplay(Err.Number, ex)
        Finally
            ErrorHandler.WriteToTempLog("  Activating Action Sheet with API")
        End Try
    End Function ' End Function _Worksheet_Activate

    ''' <summary>
    ''' Has no body, so it always returns False.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> Public Function EventAPI_ActionDeactivation() As Boolean

    End Function ' End Function _Worksheet_Deactivate


End Module
