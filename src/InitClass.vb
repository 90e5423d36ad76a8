Imports ExcelDna.Integration

''' <summary>
''' Implements the Excel AddIn lifetime interface
''' </summary>
Class InitClass
    Implements IExcelAddIn

    ''' <summary>
    ''' Called once when the AddIn is loaded
    ''' </summary>
    ''' <remarks></remarks>
    Sub AutoOpen() Implements IExcelAddIn.AutoOpen
        ' Failures go to ErrorDisplay, so the window-activation hook is not registered if an
        ' earlier step throws.
        Try
            ' Runs before any form is created so later windows such as Form1 use themed controls.
            Application.EnableVisualStyles()

            ' The licence check runs only when querying MELDANIAToolbar gives a value rather than
            ' an ExcelError.
            If TypeOf XlCall.Excel(XlCall.xlfGetTool, 2, "MELDANIAToolbar", 2) Is ExcelError Then
            Else
                Call MELDANIA_CheckLicence()
            End If

            ' With no window name given, Excel runs MELDANIA_WorkbookOpenEvent whenever any window
            ' is activated.
            XlCall.Excel(XlCall.xlcOnWindow, Nothing, "MELDANIA_WorkbookOpenEvent")
        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Special AutoClose method, will be called once when the Domain is unloaded.
    ''' In general for Excel this will happen when all workbooks are closed and Excel shuts down.
    ''' </summary>
    ''' <remarks></remarks>
    Sub AutoClose() Implements IExcelAddIn.AutoClose

        Try
            MsgBox("MELDANIA AddIn Uninstall successfully", vbInformation, " MELDANIA")
        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        Finally
            ' Runs in Finally, so the log line is written even if the message box fails.
            WriteToTempLog("Addin uninstalled")
        End Try
    End Sub

End Class
