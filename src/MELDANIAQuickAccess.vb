' Quick-access and ribbon commands for the workbook. Each one is a hidden Excel-DNA entry point
' that checks which sheet is active, and for some what is selected. It then hands off to
' ManageElement, Chart, Filter, the sheet activation routines, Registration, or Excel's own window
' and save settings. Every command has the same shape: the work sits in a Try, any exception goes
' to ErrorHandler.ErrorDisplay, and a Finally writes one temp-log line, so each call is logged
' whether or not it succeeded. Gantt zoom and shift are paired offsets of 31 passed to
' Chart.GanttChart_ChangeMinMax, with the signs choosing the movement, and the full-screen
' commands share the ViewFullScreen flag.
Imports ExcelDna.Integration

Module MELDANIAQuickAccess

    '* Create Element
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_PlusButton() As Boolean
        ' Only the Gantt sheet looks at the selection type. There, any selection other than
        ' ChartArea or Range does nothing, and so does any sheet not named in the cases below;
        ' only the log line is written.
        Try
            Dim SheetName As String, SelectionType As String
            SheetName = XL.ActiveSheet.Name
            SelectionType = TypeName(XL.Selection)
            Select Case SheetName   '* Collection only on sheets
                Case Is = "Gantt"
                    ' On a selected chart, + and - zoom like MELDANIA_ZoomIn and MELDANIA_ZoomOut. On a cell
                    ' range they create or delete an element instead.
                    If SelectionType = "ChartArea" Then Chart.GanttChart_ChangeMinMax(31, -31)
                    If SelectionType = "Range" Then ManageElement.CreateElement()
                Case Is = "Resource", "Milestone", "Action", "Contact"
                    ManageElement.CreateElement()
            End Select

        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: Hit + with " & XL.ActiveSheet.Name & "/" & TypeName(XL.Selection))
        End Try
    End Function
    '* Delete Element
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_MinusButton() As Boolean
        ' Mirrors MELDANIA_PlusButton. The chart offsets are negated to (-31, 31), and a cell
        ' range or a listed sheet deletes the current element instead of creating one.
        Try
            Dim SheetName As String, SelectionType As String
            SheetName = XL.ActiveSheet.Name
            SelectionType = TypeName(XL.Selection)
            Select Case SheetName   '* Collection only on sheets
                Case Is = "Gantt"
                    If SelectionType = "ChartArea" Then Chart.GanttChart_ChangeMinMax(-31, 31)
                    If SelectionType = "Range" Then ManageElement.DeleteElement()
                Case Is = "Resource", "Milestone", "Action", "Contact"
                    ManageElement.DeleteElement()
            End Select
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: Hit + with " & XL.ActiveSheet.Name & "/" & TypeName(XL.Selection))
        End Try
    End Function

    ''' <summary>
    ''' Zoom passes the two offsets with opposite signs, so the two ends of the chart range move in
    ''' opposite directions. The shift commands below pass equal signs, so both ends move the same
    ''' way by 31.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_ZoomIn() As Boolean
        Try
            If XL.ActiveSheet.Name = "Gantt" Then Chart.GanttChart_ChangeMinMax(31, -31)
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: RibbonZoomIn")
        End Try
    End Function

    ''' <summary>
    ''' Passes the negation of MELDANIA_ZoomIn's offsets.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_ZoomOut() As Boolean
        Try
            If XL.ActiveSheet.Name = "Gantt" Then Chart.GanttChart_ChangeMinMax(-31, 31)
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: RibbonZoomOut")
        End Try
    End Function
    ''' <summary>
    ''' Both offsets are +31, the exact negation of MELDANIA_ShiftRight's -31, -31.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_ShiftLeft() As Boolean
        Try
            If XL.ActiveSheet.Name = "Gantt" Then Chart.GanttChart_ChangeMinMax(31, 31)
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: Hit Left with " & XL.ActiveSheet.Name & "/" & TypeName(XL.Selection))
        End Try
    End Function
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_ShiftRight() As Boolean
        Try
            If XL.ActiveSheet.Name = "Gantt" Then Chart.GanttChart_ChangeMinMax(-31, -31)
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: Hit Right with " & XL.ActiveSheet.Name & "/" & TypeName(XL.Selection))
        End Try
    End Function

    ''' <summary>
    ''' Steps GanttAxeResolution down by one with a floor of 1, jumping over 5. From 6 it computes 5
    ''' and is then set to 4; from 1, Math.Max(0, 1) keeps it at 1. Repeated calls starting at 6
    ''' give 6, 4, 3, 2, 1.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_IncreaseAxe() As Boolean
        Try
            If XL.ActiveSheet.Name = "Gantt" Then
                XL.Range("GanttAxeResolution").Value = Math.Max(XL.Range("GanttAxeResolution").Value - 1, 1)
                If XL.Range("GanttAxeResolution").Value = 5 Then XL.Range("GanttAxeResolution").Value = 4  '* Avoid exactdividers of 60
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT:Increase Axe resol : ")
        End Try
    End Function
    ''' <summary>
    ''' Inverse step, capped at 6 by Math.Min. From 4 it computes 5 and is pushed on to 6, and from
    ''' 6 it stays at 6. Repeated calls starting at 1 give 1, 2, 3, 4, 6.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_DecreaseAxe() As Boolean
        Try
            If XL.ActiveSheet.Name = "Gantt" Then
                XL.Range("GanttAxeResolution").Value = Math.Min(XL.Range("GanttAxeResolution").Value + 1, 6)
                If XL.Range("GanttAxeResolution").Value = 5 Then XL.Range("GanttAxeResolution").Value = 6  '* Avoid exactdividers of 60
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT:Decrease Axe resol : ")
        End Try
    End Function

    ''' <summary>
    ''' The argument carries four characters before the sheet name, which Substring(4) drops: four
    ''' prefix characters followed by Action leave Action. An argument shorter than four characters
    ''' throws into the Catch, and the Finally then logs the argument unchanged. Nothing is created
    ''' unless that sheet is already active.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_CreateObject(ByVal SheetTarget As String) As Boolean
        Try
            SheetTarget = SheetTarget.Substring(4)
            If XL.ActiveSheet.Name = SheetTarget Then
                ManageElement.CreateElement()
            Else
                MsgBox("Select the " & SheetTarget & " sheet first")
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT:CreateObject : " & SheetTarget)
        End Try
    End Function

    ''' <summary>
    ''' Same prefix handling and sheet check as MELDANIA_CreateObject, but deletes the current
    ''' element.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_DeleteObject(ByVal SheetTarget As String) As Boolean
        Try
            SheetTarget = SheetTarget.Substring(4)
            If XL.ActiveSheet.Name = SheetTarget Then
                ManageElement.DeleteElement()
            Else
                MsgBox("Select the " & SheetTarget & " sheet first")
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT:DeleteObject : " & SheetTarget)
        End Try
    End Function

    ''' <summary>
    ''' On the Gantt sheet this reapplies the filter with True as the second argument. From any
    ''' other sheet it switches to Gantt and then runs its activation routine, so Gantt is already
    ''' the active sheet when that routine runs.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_SelectTask() As Boolean
        Try
            If XL.ActiveSheet.Name = "Gantt" Then
                Filter.FilterElement(XL.ActiveSheet.Name, True)
            Else
                XL.Worksheets("Gantt").Activate() '* Goto start
                Call GanttEventAPI.EventAPI_GanttActivation()
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: Select Task with " & XL.ActiveSheet.Name)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as MELDANIA_SelectTask, applied to the Action sheet and its activation routine.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_SelectAction() As Boolean
        Try
            If XL.ActiveSheet.Name = "Action" Then
                Filter.FilterElement(XL.ActiveSheet.Name, True)
            Else
                XL.Worksheets("Action").Activate() '* Goto start
                Call ActionEventAPI.EventAPI_ActionActivation()
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: Select Action with " & XL.ActiveSheet.Name)
        End Try
    End Function
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_SelectMilestone() As Boolean
        Try
            If XL.ActiveSheet.Name = "Milestone" Then
                Filter.FilterElement(XL.ActiveSheet.Name, True)
            Else
                XL.Worksheets("Milestone").Activate() '* Goto start
                Call MilestoneEventAPI.EventAPI_MilestoneActivation()
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: Select Milestone with " & XL.ActiveSheet.Name)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern again, for the Resource sheet.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_SelectRessource() As Boolean
        Try
            If XL.ActiveSheet.Name = "Resource" Then
                Filter.FilterElement(XL.ActiveSheet.Name, True)
            Else
                XL.Worksheets("Resource").Activate() '* Goto start
                Call ResourceEventAPI.EventAPI_ResourceActivation()
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: Select Resource with " & XL.ActiveSheet.Name)
        End Try
    End Function
    ''' <summary>
    ''' Shows only an information message; no sheet or setting is changed.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_SelectCost() As Boolean
        Try
            MsgBox("Cost Manager not available", vbInformation, " MELDANIA")
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: Select Cost with " & XL.ActiveSheet.Name)
        End Try
    End Function

    ''' <summary>
    ''' Resets to the default filter only on the five managed sheets; on any other sheet only the
    ''' log line is written.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_FilterClear() As Boolean
        ' The name is read before the Try so the Finally can log it.
        Dim SheetToFilter As String = XL.ActiveSheet.Name
        Try
            If SheetToFilter = "Gantt" Or SheetToFilter = "Milestone" Or SheetToFilter = "Resource" _
                            Or SheetToFilter = "Action" Or SheetToFilter = "Contact" Then
                Filter.ViewDefaultFilter()
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: Clear Filter on " & SheetToFilter)
        End Try
    End Function

    ''' <summary>
    ''' Passes False as the second argument where MELDANIA_ReapplyFilter passes True; which
    ''' behaviour that selects is decided inside Filter.FilterElement.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_Filter() As Boolean
        Dim SheetToFilter As String = XL.ActiveSheet.Name
        Try
            If SheetToFilter = "Gantt" Or SheetToFilter = "Milestone" Or SheetToFilter = "Resource" _
                            Or SheetToFilter = "Action" Or SheetToFilter = "Contact" Then
                Filter.FilterElement(XL.ActiveSheet.Name, False)
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: Filter on " & SheetToFilter)
        End Try
    End Function

    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_ReapplyFilter() As Boolean
        Dim SheetToFilter As String = XL.ActiveSheet.Name
        Try
            ' Contact is not in this list, so on the Contact sheet this command only logs.
            If SheetToFilter = "Gantt" Or SheetToFilter = "Milestone" Or SheetToFilter = "Resource" Or SheetToFilter = "Action" Then
                Filter.FilterElement(XL.ActiveSheet.Name, True)
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT: Filter on " & SheetToFilter)
        End Try
    End Function

    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_ReadMode() As Boolean
        Try
            XL.Application.ScreenUpdating = False
            ' The active sheet's name is read once, when the array is built, and placed last.
            ' After headings are hidden on each managed sheet, the loop therefore reactivates the
            ' sheet the user started on. A sheet name that does not exist throws and skips the
            ' rest, but the Finally still turns screen updating back on.
            For Each MySheet As String In New String() {"Contact", "Resource", "Milestone", "Action", "Gantt", XL.ActiveSheet.Name}
                XL.Worksheets(MySheet).Activate()
                XL.ActiveWindow.DisplayHeadings = False
            Next
            ' Unlike MELDANIA_ToggleFullScreen, this always sets the shared flag to True, so a
            ' later toggle without an argument turns full screen off.
            ViewFullScreen = True
            XL.DisplayFormulaBar = False
            XL.DisplayStatusBar = False
            XL.ActiveWindow.DisplayOutline = False
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            XL.Application.ScreenUpdating = True
            ErrorHandler.WriteToTempLog("  QAT: Toggle View mode with " & XL.ActiveSheet.Name)
        End Try
    End Function
    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_ToggleFullScreen(Optional ByVal ObjectToSelect As String = "") As Boolean
        Try
            ' An empty argument flips the shared ViewFullScreen flag. Any other value is converted
            ' with CBool, so True/False text or a number sets the flag directly. Text that CBool
            ' cannot convert throws into the Catch before anything on screen changes.
            If ObjectToSelect = "" Then
                ViewFullScreen = Not ViewFullScreen
            Else
                ViewFullScreen = CBool(ObjectToSelect)
            End If
            XL.Application.ScreenUpdating = False
            For Each MySheet As String In New String() {"Contact", "Resource", "Milestone", "Action", "Gantt", XL.ActiveSheet.Name}
                XL.Worksheets(MySheet).Activate()
                XL.ActiveWindow.DisplayHeadings = Not ViewFullScreen
            Next
            XL.DisplayFormulaBar = Not ViewFullScreen
            XL.DisplayStatusBar = Not ViewFullScreen
            ' The outline is hidden when entering full screen but left as it is when leaving.
            If ViewFullScreen = True Then XL.ActiveWindow.DisplayOutline = False
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            XL.Application.ScreenUpdating = True
            ErrorHandler.WriteToTempLog("  QAT: Toggle View mode with " & XL.ActiveSheet.Name)
        End Try
    End Function

    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_ViewHelp() As Boolean
        Try
            ' ShowDialog is modal, so this call returns only after the help form is closed.
            Dim HelpForm As New Help
            HelpForm.ShowDialog()
            HelpForm = Nothing
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT:Display Help")
        End Try
    End Function

    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_ViewLog() As Boolean
        Try
            If System.IO.File.Exists(ErrorFile) = True Then
                ' Process.Start opens the log file with its associated program; when the file does
                ' not exist, the user gets a message instead.
                Process.Start(ErrorFile)
            Else
                MsgBox(" No Errors in Log file", vbInformation, " MELDANIA")
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT:Display Log")
        End Try
    End Function

    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_CallRegisterMachine() As Boolean
        Try
            Registration.RegisterMachine()
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT:Register")
        End Try
    End Function

    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_EnableAutorecover() As Boolean
        Try
            ' The message is shown whether or not AutoRecover was already on, and it reports
            ' Excel's current AutoRecover interval.
            If Not XL.AutoRecover.Enabled Then XL.AutoRecover.Enabled = True
            MsgBox("Excel AutoRecover Feature Enable" & vbCr & " (Period : " & XL.AutoRecover.Time & " minutes)", vbInformation, "  MELDANIA")
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            ErrorHandler.WriteToTempLog("  QAT:AutoRecover")
        End Try
    End Function

    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_EnableAutoBackup() As Boolean
        ' The sixth SaveAs argument is CreateBackup: Yes saves with it True, No saves with it
        ' False. Both branches save over the workbook's own path and name, which is why
        ' DisplayAlerts stays off until the Finally.
        Dim FileFormatNum As Integer = 52
        Try
            XL.DisplayAlerts = False
            If MsgBox("Do You want to activate AutoBackup for : " & XL.ActiveWorkbook.name & " ?" & vbCr & vbCr &
                      "   A backup file (.xlk) is saved in same directory each time you save the workbook", vbQuestion Or vbYesNo, "  MELDANIA") = vbYes Then
                XL.ActiveWorkbook.SaveAs(XL.ActiveWorkbook.Path & "\" & XL.ActiveWorkbook.Name, FileFormatNum, , , , True)
            Else
                XL.ActiveWorkbook.SaveAs(XL.ActiveWorkbook.Path & "\" & XL.ActiveWorkbook.Name, FileFormatNum, , , , False)
            End If
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            XL.DisplayAlerts = True
            ErrorHandler.WriteToTempLog("  QAT:AutoBackup")
        End Try
    End Function

    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_MultiBackup() As Boolean
        Dim FileNameNoExt As String = ""
        Dim FileExt As String = ""
        Try
            ' Exit Function still runs the Finally, so DisplayAlerts is restored and a log line
            ' with empty names is written.
            If ActiveWorkbookName = "InvalidWorkbook" Then Exit Function
            XL.DisplayAlerts = False '* Allow overwrite oldfile
            ' Keeps the name up to the first dot, so Plan.v2.xlsm becomes Plan. A name with no dot
            ' makes InStr return 0 and Left receive -1, which throws into the Catch.
            FileNameNoExt = Left(XL.ActiveWorkbook.Name, InStr(XL.ActiveWorkbook.Name, ".") - 1)
            ' The suffix is an underscore, a ten-digit yyMMddHHmm timestamp and always .xlsm. Two
            ' copies made in the same minute get the same name, and the second overwrites the
            ' first because alerts are off.
            FileExt = "_" & Format(Now, "yyMMddHHmm") & ".xlsm"
            ' SaveCopyAs writes a copy to the same folder; the open workbook keeps its own name
            ' and path.
            XL.ActiveWorkbook.SaveCopyAs(XL.ActiveWorkbook.Path & "\" & FileNameNoExt & FileExt)
            MsgBox("Saved Copy As : " & vbCr & vbCr & FileNameNoExt & FileExt, vbInformation, "  MELDANIA")
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            XL.DisplayAlerts = True
            ErrorHandler.WriteToTempLog("Save Workbook Event : " & FileNameNoExt & FileExt)
        End Try
    End Function

    <ExcelFunction(IsHidden:=True)> _
    Public Function MELDANIA_AutoFitView() As Boolean
        Try
            ' The table on each sheet is named after the sheet, and limit is its count of data
            ' rows. An empty table has no DataBodyRange, so this line throws into the Catch.
            Dim limit As Integer = XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).DataBodyRange.Rows.Count
            ' Without a valid key (NbKeyOK = 0), the view is fitted only when the row count is at
            ' most MaxElementAllowed + 1. Larger tables get the message and return False before
            ' any column is touched.
            If Registration.NbKeyOK = 0 And limit > MaxElementAllowed + 1 Then
                MsgBox(MaxElementMessage, vbInformation, " MELDANIA")
                Return False
            End If

            XL.Application.ScreenUpdating = False
            ' Columns of width 1 or less are left alone, so collapsed columns stay collapsed.
            For Each MyHeader In XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).HeaderRowRange
                If MyHeader.ColumnWidth > 1 Then MyHeader.EntireColumn.AutoFit()
            Next
            If XL.ActiveSheet.Name = "Gantt" Then '* Column on Gantt
                ' After the autofit, Gantt gets a fixed Chart column width and fixed header and
                ' body row heights. The chart object is then activated and moved to the top of the
                ' sheet.
                XL.Range(XL.ActiveSheet.Name & "[Chart]").Columns.ColumnWidth = 130
                XL.ActiveWorkbook.Sheets("Gantt").ListObjects("Gantt").HeaderRowRange.Rowheight = 28 '* Adjust rowheigth

                XL.ActiveWorkbook.Sheets("Gantt").ListObjects("Gantt").DataBodyRange.Rowheight = 14
                XL.Worksheets("Gantt").ChartObjects("GanttChart").Activate()
                XL.Selection.Top = 0
            End If
            ' Selecting the header row and setting Zoom to True makes Excel zoom to fit that row,
            ' so the zoom it picks measures how much spare width the window has.
            XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).HeaderRowRange.Select()
            XL.ActiveWindow.Zoom = True
            ' rate is the fitted zoom above 100 percent, as a fraction. A fitted zoom of 125 gives
            ' 0.25, so every header column, including the fixed Chart column, is multiplied by
            ' 1.25; at 100 or below nothing is scaled. Resetting to 100 then shows the widened
            ' columns at normal size.
            Dim rate As Double = (XL.ActiveWindow.Zoom - 100) / 100
            If rate > 0 Then
                For Each MyHeader In XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).HeaderRowRange
                    MyHeader.ColumnWidth = MyHeader.ColumnWidth * (1 + rate)
                Next
            End If
            XL.ActiveWindow.Zoom = 100
        Catch myError As Exception
            ErrorHandler.ErrorDisplay(Err.Number, myError)
        Finally
            XL.Application.ScreenUpdating = True
            ErrorHandler.WriteToTempLog("  QAT:AutoFitView with Zoom")
        End Try
    End Function
End Module
