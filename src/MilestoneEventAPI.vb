Option Explicit On

Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports System.Reflection
Imports Microsoft.Office
Imports Excel = Microsoft.Office.Interop.Excel
Imports System
Imports ExcelDna.Integration

''' <summary>
''' Each activation check only shows a message; the sheet still opens and nothing is blocked.
''' </summary>
Public Module MilestoneEventAPI


    <ExcelFunction(IsHidden:=True)> Public Function EventAPI_MilestoneActivation() As Boolean


        Try
            Dim SheetRange As ExcelReference = XlCall.Excel(XlCall.xlfTextref, "Milestone!Milestone[]", True)

            ' RowLast is the zero-based sheet row of the table's last row, not a count of table
            ' rows, so header rows above the table add to it.
            If NbKeyOK = 0 And SheetRange.RowLast > MaxElementAllowed Then MsgBox(MaxElementMessage, MsgBoxStyle.Information, " MELDANIA")

        Catch ex As Exception
            ' Use our VBA ErrorHandler routine
            ' the difference is that the message parameters need to be passed to the error handler
            ' if required - as well as any other counters or variables which need to be set by the error state.
            ErrorHandler.ErrorDisplay(Err.Number, ex)
        Finally
            ErrorHandler.WriteToTempLog("  Activating Milestone Sheet with API")
        End Try
    End Function ' End Function _Worksheet_Activate

    ''' <summary>
    ''' Has no body, so it always returns False.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> Public Function EventAPI_MilestoneDeactivation() As Boolean
        'called from Milestonesheet_Deactivate () but was done with VBA editor in MELDANIA.xlam
    End Function ' End Function _Worksheet_Deactivate


End Module
