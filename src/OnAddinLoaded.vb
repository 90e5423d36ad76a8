Imports ExcelDna.Integration


Public Module OnAddinLoaded

    ''' <summary>
    ''' This holds Excel's BackgroundChecking value from before the add-in switched it off.
    ''' </summary>
    Friend ExcelErrorCheckingStatus As Boolean


    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_WorkbookOpenEvent() As Boolean

        ' Opening and closing a writer on ErrorTempFile empties it, so each workbook open starts a
        ' fresh user log.
        Try
            ' Detect worbook name and initialize events
            Using New IO.StreamWriter(ErrorTempFile)
            End Using

            '======================================================================================================
            WriteToTempLog("Init " & "AddIn " & DLLversion & "/Excel " & XL.Version & "/Runtime " & Environment.Version.ToString & "/Windows " & My.Computer.Info.OSPlatform.ToString)

            WriteToTempLog("Checking new workbook")

            ActiveWorkbookName = "InvalidWorkbook"        ' Same as declaration in initmodule cause it's called in autoexec thus before the declaration in initmodule
            ' This fails when no sheet is named Gantt. The catch treats Err 5 as that case and
            ' only logs it.
            XlCall.Excel(XlCall.xlcWorkbookActivate, "Gantt")
            ' The bracketed name becomes the workbook prefix of external references, such as
            ' "[Plan.xlsx]Gantt".
            ActiveWorkbookName = "[" & XlCall.Excel(XlCall.xlfGetDocument, 88) & "]"
            If TypeOf XlCall.Excel(XlCall.xlfTextref, ActiveWorkbookName & "Gantt!A1", True) Is ExcelError Then
                MsgBox("Invalid Workbook Name (Blank/Exotic caracters)" & vbCr & _
                "Rename your workbook", MsgBoxStyle.Information, " MELDANIA")

                WriteToTempLog("Invalid workbook name - Invalid caracters : " & ActiveWorkbookName)
                ActiveWorkbookName = "InvalidWorkbook"
                ' This skips event setup and the error-check change, but Finally still logs the
                ' name.
                Exit Try
            End If

            DefineAPIEvent()

            ' Save the setting before switching it off. Reversing the order would store False. A
            ' later open finds it already off, so a saved True is kept.
            ExcelErrorCheckingStatus = ExcelErrorCheckingStatus Or XL.ErrorCheckingOptions.BackgroundChecking           ' Current Excel Error Checking Status
            XL.ErrorCheckingOptions.BackgroundChecking = False                              ' Switch off error checking to prevent the canning sub of MELDANIA errors

        Catch ex As Exception
            If Err.Number = 5 Then      ' Missing sheet 
                WriteToTempLog("Invalid workbook - No Gantt Sheet :" & ActiveWorkbookName)
            Else
                ErrorDisplay(Err.Number, ex)
            End If
        Finally
            WriteToTempLog("Event configured with Workbook : " & ActiveWorkbookName)
        End Try

    End Function

End Module
