' Hidden worksheet functions for maintaining and diagnosing the add-in's workbook. Most of them
' ask a Yes/No question and then change state through XL: sheet visibility, workbook names, the
' Gantt chart's error bars, data labels, layout and protection, or a toolbar through the Excel C
' API. The three product key resets follow one pattern: an optional deletion, then
' MELDANIA_CheckLicence, then a box showing NbKeyOK and ProductKeyLicence, so the check runs
' whichever answer is given. DisplaySystemInfo only reads environment, machine and assembly
' details and shows them in four message boxes.
#Region "Imports"
Imports System.Management
Imports Microsoft.VisualBasic.Interaction
Imports ExcelDna.Integration
#End Region

''' <summary>
''' Every function carries IsHidden, which keeps it out of Excel's function wizard. Each is declared
''' As Boolean, and those without a Return give back the default False.
''' </summary>
Module Debug
#Region "Debug Function"
    '------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Display system information for debug only
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '''  02/26/2009
    <ExcelFunction(IsHidden:=True)> _
    Function DisplaySystemInfo() As Boolean

        ' Each piece ends with vbCr, so when the pieces are joined for MsgBox every label and
        ' value pair sits on its own line.
        Dim Info_1 As String = "User Domain Name : " & System.Environment.UserDomainName.ToString & vbCr
        Dim Info_2 As String = "User Name : " & System.Environment.UserName.ToString & vbCr
        Dim Info_3 As String = "User Name : " & My.User.Name.ToString & vbCr


        Dim Info_4 As String = "Machine Name : " & System.Environment.MachineName.ToString & vbCr

        Dim Info_6 As String = "Temp Path : " & System.IO.Path.GetTempPath & vbCr

        Dim Info_7 As String = "Screen Size : " & My.Computer.Screen.Bounds.Size.ToString & vbCr

        Dim Info_15 As String = "OS Version : " & System.Environment.OSVersion.ToString & vbCr
        Dim Info_16 As String = "OS .NET Runtime Version : " & System.Environment.Version.ToString & vbCr

        ' The .NET assembly version here and the XL platform below come from GetSystemInfo helpers
        ' rather than from the framework.
        Dim Info_17 As String = "OS .NET Assembly Version : " & GetSystemInfo.GetNETassemblyVersion() & vbCr
        Dim Info_18 As String = "OS FullName : " & My.Computer.Info.OSFullName.ToString & vbCr
        Dim Info_19 As String = "OS Platform : " & My.Computer.Info.OSPlatform.ToString & vbCr
        Dim Info_20 As String = "OS Version : " & My.Computer.Info.OSVersion.ToString & vbCr

        Dim Info_16b As String = "Excel Version : " & XL.Version.ToString & vbCr
        Dim Info_16c As String = "Excel Plateform : " & GetSystemInfo.ExcelPlateform(XL) & vbCr

        Dim Info_21 As String = "Computer Language : " & My.Computer.Info.InstalledUICulture.ToString & vbCr
        Dim Info_22 As String = "Current Directory : " & System.Environment.CurrentDirectory.ToString & vbCr
        Dim Info_23 As String = "Project Directory : " & System.Environment.CommandLine.ToString & vbCr
        Dim Info_24 As String = "System Directory : " & System.Environment.SystemDirectory.ToString & vbCr


        ' Memory figures are raw byte counts from My.Computer.Info, shown as plain integers with
        ' no unit conversion.
        Dim Info_25 As String = "TotalPhysicalMemory : " & My.Computer.Info.TotalPhysicalMemory.ToString & vbCr
        Dim Info_26 As String = "TotalVirtualMemory : " & My.Computer.Info.TotalVirtualMemory.ToString & vbCr
        Dim Info_27 As String = "AvailablePhysicalMemory : " & My.Computer.Info.AvailablePhysicalMemory.ToString & vbCr
        Dim Info_28 As String = "AvailableVirtualMemory : " & My.Computer.Info.AvailableVirtualMemory.ToString & vbCr

        ' These four folder paths are shown on their own in the second message box.
        Dim Info_29 As String = "Folder User Data : " & System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & vbCr
        Dim Info_30 As String = "Folder Roaming User Data : " & System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & vbCr
        Dim Info_31 As String = "Folder All User Data Folder : " & System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & vbCr
        Dim Info_31b As String = "Folder User My Documents : " & System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) & vbCr

        Dim Info_32 As String = " Version Major: " & Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major & vbCr
        Dim Info_33 As String = " Version Minor: " & Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor & vbCr
        Dim Info_34 As String = " Version Build: " & Reflection.Assembly.GetExecutingAssembly.GetName.Version.Build & vbCr
        Dim Info_35 As String = " Version Revision: " & Reflection.Assembly.GetExecutingAssembly.GetName.Version.Revision & vbCr

        ' The first box gathers identity, OS, runtime, XL and memory details. Info_29 to Info_35
        ' are held back for later boxes.
        MsgBox(Info_1 & Info_2 & Info_3 & Info_4 & _
               Info_6 & Info_7 & _
                Info_15 & Info_16 & _
                Info_17 & Info_18 & Info_19 & Info_20 & _
                Info_16b & Info_16c & _
                Info_21 & Info_22 & Info_23 & Info_24 & _
               Info_25 & Info_26 & Info_27 & Info_28)

        MsgBox(Info_29 & Info_30 & Info_31 & Info_31b)


        ' The third box is built inline from assembly metadata exposed by My.Application.Info,
        ' plus the current culture.
        MsgBox("CompanyName : " & My.Application.Info.CompanyName.ToString & vbCr & _
               "ProductName : " & My.Application.Info.ProductName.ToString & vbCr & _
               "Title : " & My.Application.Info.Title.ToString & vbCr & _
               "AssemblyName : " & My.Application.Info.AssemblyName.ToString & vbCr & _
               "Version Major/Minor/Build/Revision: " & My.Application.Info.Version.ToString & vbCr & _
               "Description : " & My.Application.Info.Description.ToString & vbCr & _
               "Copyright : " & My.Application.Info.Copyright.ToString & vbCr & _
               "Trademark : " & My.Application.Info.Trademark.ToString & vbCr & _
               "DirectoryPath : " & My.Application.Info.DirectoryPath.ToString & vbCr & _
               "Culture : " & My.Application.Culture.ToString & vbCr)

        MsgBox(Info_32 & Info_33 & Info_34 & Info_35)

        ' The result carries no information; the function is used only for its message boxes.
        Return False
    End Function
    '------------------------------------------------------------------------------------------------------
    ''' <summary>
    '''  Super hide
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Attention :        Excel remains stable when dealing with VBA, even in a state 'super-hide' sheets 
    ''' - xlSheetHidden     -   0
    ''' - xlSheetVisible    -   -1
    ''' - xlSheetVeryHidden -   2
    ''' Sheet cannot be viewed, and cannot be viewed through the user interface. 
    ''' The sheet can be displayed using Microsoft Visual Basic for Applications (VBA) or by setting the Visible property to TRUE 
    ''' (in which case the Hidden property of the Worksheet objects is set to FALSE). 
    ''' </remarks>
    <ExcelFunction(IsHidden:=True)> _
    Function SuperHideSheet() As Boolean
        ' These are literal values of Excel's sheet visibility enumeration. Very hidden, unlike
        ' plain hidden, cannot be undone from Excel's Unhide command.
        Const xlSheetVisible As Integer = -1
        Const xlSheetVeryHidden As Integer = 2

        ' Either answer writes the visibility of the Settings sheet, so No brings the sheet back
        ' rather than cancelling.
        If MsgBox("RESET : Do you want to SuperHide Sheet ?", vbYesNo, " MELDANIA") = vbYes Then

            XL.Worksheets("Settings").Visible = xlSheetVeryHidden

            '0 = xlSheetHidden
            '-1 = xlSheetVisible
            '2 = xlSheetVeryHidden
        Else
            XL.Worksheets("Settings").Visible = xlSheetVisible
        End If

    End Function
    '------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Reset all warning variable in Excel names
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 04/15/2009
    <ExcelFunction(IsHidden:=True)> _
    Function ResetNames() As Boolean

        ' Only Yes acts, overwriting the name's value with 1, while No leaves it unchanged. The
        ' name must already exist in the active workbook for the lookup to succeed.
        If MsgBox("RESET : Do you want to reset warning message", vbYesNo, " MELDANIA") = vbYes Then

            XL.ActiveWorkbook.Names("MELDANIA_WarningDisplayA").Value = 1

        End If

    End Function
    '------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Hide or display all name ranges 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 10/08/2010
    <ExcelFunction(IsHidden:=True)> _
    Function HideAllNames() As Boolean

        Dim input As MsgBoxResult
        ' The question is asked once, before the loop, so the single answer applies to every
        ' matching name.
        input = (MsgBox("RESET : Do you want to Hide name range", vbYesNo, " MELDANIA"))

        Dim IndexName As Integer
        ' Names are 1-based. Only names whose Comment is exactly "MELDANIA" are touched.
        For IndexName = 1 To XL.ActiveWorkbook.Names.Count
            If XL.ActiveWorkbook.Names(IndexName).Comment = "MELDANIA" Then
                If input = vbYes Then
                    XL.ActiveWorkbook.Names(IndexName).Visible = False
                Else
                    XL.ActiveWorkbook.Names(IndexName).Visible = True
                    ' Only the No branch writes CheckNameAreHidden, setting it to False. Yes hides
                    ' the names but leaves that flag untouched.
                    CheckNameAreHidden = False
                End If
            End If

        Next

    End Function
    '------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Define custom error bars of the Gantt chart series 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    <ExcelFunction(IsHidden:=True)> _
    Function DefineErrorBar() As Boolean
        ' These are literal values of Excel's error bar enumerations: X direction, both sides and
        ' custom amounts.
        Const xlX As Integer = -4168
        Const xlErrorBarIncludeBoth As Integer = 1
        Const xlErrorBarTypeCustom As Integer = -4114

        ' Activation is needed because every following call goes through ActiveChart. Without it
        ' the bars would land on whatever chart happened to be active.
        XL.Worksheets("Gantt").ChartObjects("GanttChart").Activate()

        ' This positional call and the named-argument call below set identical bars on SubTask, so
        ' the second simply overwrites the first.
        XL.ActiveChart.SeriesCollection("SubTask").ErrorBar(xlX, xlErrorBarIncludeBoth, _
           xlErrorBarTypeCustom, "='Gantt'!Gantt[SubTaskSerie]", 0)

        XL.ActiveChart.SeriesCollection("SubTask").ErrorBar( _
           Direction:=xlX, Include:=xlErrorBarIncludeBoth, _
           Type:=xlErrorBarTypeCustom, Amount:="='Gantt'!Gantt[SubTaskSerie]", MinusValues:=0)

        ' SummaryTask mirrors the others: its plus amount is 0 and its minus values come from the
        ' SummarySerie column, so its bars extend toward lower X instead of higher.
        XL.ActiveChart.SeriesCollection("SummaryTask").ErrorBar( _
           Direction:=xlX, Include:=xlErrorBarIncludeBoth, _
           Type:=xlErrorBarTypeCustom, Amount:=0, MinusValues:="='Gantt'!Gantt[SummarySerie]")

        ' Progress, like SubTask, takes its plus lengths from its own Gantt table column and has
        ' no minus part. No prompt guards this function, so each call rewrites all three series.
        XL.ActiveChart.SeriesCollection("Progress").ErrorBar( _
           Direction:=xlX, Include:=xlErrorBarIncludeBoth, _
           Type:=xlErrorBarTypeCustom, Amount:="='Gantt'!Gantt[ProgressSerie]", MinusValues:=0)


    End Function
    '------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Reset formula 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    <ExcelFunction(IsHidden:=True)> _
    Function ResetFormula() As Boolean
        Dim input As MsgBoxResult
        input = (MsgBox("RESET : Do you want to reset formula used in Gantt Chart", vbYesNo, " MELDANIA"))

        Dim i As Integer
        If input = vbYes Then
            ' The sheet is selected and the chart activated first because the label edits below go
            ' through ActiveSheet and ActiveChart.
            XL.Worksheets("Gantt").Select()

            XL.ActiveSheet.ChartObjects("GanttChart").Activate()
            ' Selection protection is lifted so the labels can be rewritten. This function does
            ' not set it back; Protect_GanttChart turns it on again.
            XL.ActiveSheet.ChartObjects("GanttChart").Chart.ProtectSelection = False

            ' 500 is a fixed upper bound on points per series. For example, i = 1 links point 1 to
            ' =Settings!$F$2 and =Settings!$G$2, so point i reads row i + 1 and row 1 is never
            ' used.
            For i = 1 To 500

                ' Errors are ignored from here to the end of the function, so points past the end
                ' of a series, or points without a data label, are skipped silently instead of
                ' stopping the loop.
                On Error Resume Next
                XL.ActiveChart.SeriesCollection("Progress").Points(i).DataLabel.Text = _
                            "=Settings!$F$" & i + 1

                XL.ActiveChart.SeriesCollection("Milestone-Label").Points(i).DataLabel.Text = _
                            "=Settings!$G$" & i + 1
            Next
        End If

    End Function
    '------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Reset Gantt Chart (height/Position)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 03/22/2009
    <ExcelFunction(IsHidden:=True)> _
    Function Reset_GanttChart() As Boolean
        Dim input As MsgBoxResult
        input = (MsgBox("RESET : Do you want to reset Gantt Chart ? (height/Position)", vbYesNo, " MELDANIA"))
        If input = vbYes Then
            ' The steps below act through ActiveSheet, ActiveChart and Selection, so Gantt has to
            ' be the active sheet first.
            XL.Worksheets("Gantt").Activate()
            ' Row 1 gets 28 points, double the 14 given to rows 2 to 250; rows below 250 keep
            ' their current height.
            XL.Rows("1:1").RowHeight = 28
            XL.Rows("2:250").RowHeight = 14

            ' Order matters here: Selection first refers to what chart activation selects, which
            ' is moved to top 0, and then to the plot area, which is moved to top -4.
            XL.ActiveSheet.ChartObjects("GanttChart").Activate()
            XL.Selection.Top = 0
            XL.ActiveChart.PlotArea.Select()
            XL.Selection.Top = -4
            ' Selecting A3 returns focus to the cells and leaves the chart deactivated.
            XL.Range("A3").Select()

        End If
    End Function
    '-------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Protect Gantt Chart
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 03/22/2009
    <ExcelFunction(IsHidden:=True)> _
    Function Protect_GanttChart() As Boolean
        Dim input As MsgBoxResult
        input = (MsgBox("RESET : Do you want to Protect Gantt Chart against change ?", vbYesNo, " MELDANIA"))

        ' Either answer writes ProtectSelection, so No is the way to unprotect. While it is True,
        ' chart elements cannot be selected.
        If input = vbYes Then
            ' This works on the Gantt sheet's chart whatever sheet is active.
            XL.Worksheets("Gantt").ChartObjects("GanttChart").Chart.ProtectSelection = True
        Else
            XL.Worksheets("Gantt").ChartObjects("GanttChart").Chart.ProtectSelection = False
        End If

    End Function
#End Region

    '------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Hide Product Key
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 05/22/2010
    <ExcelFunction(IsHidden:=True)> _
    Function HideProductKey() As Boolean
        Dim input As MsgBoxResult
        input = (MsgBox("RESET : Do you want to hide product Key ?", vbYesNo, " MELDANIA"))

        If input = vbYes Then
            ' Yes hides the toolbar and No shows it again, using the Excel C API command instead
            ' of XL.
            XlCall.Excel(XlCall.xlcShowToolbar, "MELDANIAToolbar", False)
        Else
            XlCall.Excel(XlCall.xlcShowToolbar, "MELDANIAToolbar", True)
        End If

    End Function
    '------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Reset user product Key 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 04/07/2009
    <ExcelFunction(IsHidden:=True)> _
    Function ResetUserProductKey() As Boolean
        Dim input As MsgBoxResult
        input = (MsgBox("RESET : Do you want to reset user product Key ?", vbYesNo, " MELDANIA"))

        If input = vbYes Then
            ' Yes removes the tool at position 4 of the toolbar. The licence check and status box
            ' below run on either answer, so No acts as a plain status display.
            XlCall.Excel(XlCall.xlcDeleteTool, "MELDANIAToolbar", 4)
        End If

        ' The check runs after any deletion, so NbKeyOK and ProductKeyLicence are read only once
        ' it has finished.
        MELDANIA_CheckLicence()

        MsgBox("NbKey:" & NbKeyOK & vbCr & _
               "Licence : " & ProductKeyLicence)

    End Function
    '------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Reset Software product Key 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 04/07/2009
    <ExcelFunction(IsHidden:=True)> _
    Function ResetSoftwareProductKey() As Boolean
        Dim input As MsgBoxResult
        input = (MsgBox("RESET : Do you want to reset Software product Key ?", vbYesNo, " MELDANIA"))

        If input = vbYes Then
            ' This follows the same pattern as the user key reset, but deletes the tool at
            ' position 3.
            XlCall.Excel(XlCall.xlcDeleteTool, "MELDANIAToolbar", 3)
        End If
        MELDANIA_CheckLicence()

        MsgBox("NbKey:" & NbKeyOK & vbCr & _
               "Licence : " & ProductKeyLicence)

    End Function
    '------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Reset All product Key 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 04/07/2009
    <ExcelFunction(IsHidden:=True)> _
    Function ResetAllProductKey() As Boolean
        Dim input As MsgBoxResult
        input = (MsgBox("RESET : Do you want to Reset all product Key ?", vbYesNo, " MELDANIA"))

        If input = vbYes Then
            ' This deletes the whole toolbar rather than a single tool, so it covers both
            ' positions the two resets above remove.
            XlCall.Excel(XlCall.xlfDeleteToolbar, "MELDANIAToolbar")
        End If
        MELDANIA_CheckLicence()

        MsgBox("NbKey:" & NbKeyOK & vbCr & _
               "Licence : " & ProductKeyLicence)
    End Function

End Module
