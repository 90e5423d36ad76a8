' Resets, applies and reports Excel AutoFilter and sort state on the active worksheet through the
' shared XL object. The table on each sheet is looked up by the sheet's own name, and its columns
' by structured references such as SheetName[Who]. ViewDefaultFilter clears any filter and
' reapplies a fixed sort per sheet. FilterElement filters on the active cell's value in the column
' that SelectedColumn reports, and keeps the criterion and column in module fields so a later call
' with UseOldFilter can repeat it. Errors go to ErrorHandler, and each Finally block writes a log
' line.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Module Filter

#Region "Constant"

    ''' <summary>
    ''' These are the numeric values of Excel's filter-operator, sort-order and sort-on
    ''' enumerations, passed as literal arguments to the Excel calls below.
    ''' </summary>
    Friend Const xlAnd = 1
    Private Const xlOr = 2
    Private Const xlAscending = 1
    Private Const xlDescending = 2
    Private Const xlSortOnValues = 0

#End Region

    ''' <summary>
    ''' Holds the last AutoFilter criterion, such as "=*abc*". It survives between calls so that
    ''' UseOldFilter can reapply it without reading the active cell.
    ''' </summary>
    Private TextToSearch As String
    ''' <summary>
    ''' Holds "Who", "Task" or "WBS" once a filter has been applied. Until then, a call with
    ''' UseOldFilter matches no case and filters nothing.
    ''' </summary>
    Private ColumnFiltered As String

#Region "AutoFilter Macro"
    Sub ReturnFilterState()

        Try

            ' Comparison operators share one precedence level and run left to right, so this reads
            ' (AutoFilter Is Nothing) = False, meaning the filter arrows exist.
            If XL.ActiveSheet.AutoFilter Is Nothing = False Then
                If XL.ActiveSheet.FilterMode = True Then
                    MsgBox("AutoFilter ON: Filter Applied Yes")
                Else
                    MsgBox("AutoFilter ON: Filter Applied No")
                End If
            Else
                MsgBox("Auto Filter OFF")
            End If

        Catch ex As Exception
            ErrorHandler.ErrorDisplay(Err.Number, ex)
        Finally
            ErrorHandler.WriteToTempLog("  Return Filter State ")
        End Try
    End Sub

    ''' <summary>
    ''' Calls AutoFilter with VisibleDropDown False for each field from the column of Resource[jan]
    ''' up to the table's column count, which hides the drop-down arrows on those columns.
    ''' </summary>
    Sub ResetFilterResource()
        Try
            Dim ResCol As Integer
            Dim ResTable As Object

            ResTable = XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).DataBodyRange
            ' The table name is fixed as Resource whatever sheet is active; in this module the
            ' method is only called when the active sheet is Resource.
            ResCol = XL.Range("Resource[jan]").Column

            For i = ResCol To ResTable.Columns.Count

                ' CurrentRegion grows from the PROJECT column to the contiguous block around it,
                ' so the whole table area is filtered.
                With XL.Range(XL.ActiveSheet.Name & "[PROJECT]").CurrentRegion
                    .AutoFilter(Field:=i, VisibleDropDown:=False)
                End With

            Next i


        Catch ex As Exception
            ErrorHandler.ErrorDisplay(Err.Number, ex)
        Finally
            ErrorHandler.WriteToTempLog("  Reset Resource Filter ")
        End Try


    End Sub

    Sub ViewDefaultFilter()
        Dim SheetName As String
        Dim objTable As Object
        SheetName = XL.ActiveSheet.Name

        Try
            objTable = XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).DataBodyRange

            XL.Application.ScreenUpdating = False
            XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).ListRows(1).Range.Select

            ' If the table has no AutoFilter, this call turns it on. On Resource the arrows are
            ' then hidden again on the month columns.
            If XL.ActiveSheet.AutoFilter Is Nothing = True Then
                objTable.AutoFilter()
                'reactivation of the Filter resource is not perfomed so this trick will reset the Filter
                If SheetName = "Resource" Then ResetFilterResource()
            End If
            ' ShowAllData raises an error when no rows are filtered, so it runs only when
            ' FilterMode is True.
            If XL.ActiveSheet.FilterMode = True Then
                XL.ActiveSheet.ShowAllData
            End If

            Select Case SheetName
                Case "Gantt"
                    With XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).Sort
                        .SortFields.Clear()
                        ' [[#All],[WBS]] takes in the header row, so Excel treats the key as the
                        ' whole WBS column.
                        .SortFields.Add(Key:=XL.Range(XL.ActiveSheet.Name & "[[#All],[WBS]]"), SortOn:=xlSortOnValues, Order:=xlAscending)
                        .Apply()
                    End With
                Case "Milestone", "Action"
                    With XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).Sort
                        .SortFields.Clear()
                        .SortFields.Add(XL.Range(XL.ActiveSheet.Name & "[[#All],[Date]]"), SortOn:=xlSortOnValues, Order:=xlAscending)
                        .Apply()
                    End With
                    'this is the seperate filter for milestone, as they are only for one element
                    XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).Range.AutoFilter(XL.Range(XL.ActiveSheet.Name & "[Status]").Column, _
                                                                                    "<>Cancelled", _
                                                                                    xlAnd, _
                                                                                    "<>Closed")
                Case "Resource"
                    With XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).Sort
                        .SortFields.Clear()
                        .SortFields.Add(Key:=XL.Range(XL.ActiveSheet.Name & "[Who]"), SortOn:=xlSortOnValues, Order:=xlAscending)
                        ' The sort keys run in the order they are added: Who first, then PROJECT
                        ' within each Who.
                        .SortFields.Add(Key:=XL.Range(XL.ActiveSheet.Name & "[PROJECT]"), SortOn:=xlSortOnValues, Order:=xlAscending)
                        .Apply()
                    End With
                Case "Contact"
                    With XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).Sort
                        .SortFields.Clear()
                        .SortFields.Add(Key:=XL.Range(XL.ActiveSheet.Name & "[Name]"), SortOn:=xlSortOnValues, Order:=xlAscending)
                        .Apply()
                    End With
                Case Else
                    ' Sheets that reach this branch still had their filter cleared above; only the
                    ' sort is skipped.
                    MsgBox("No default filter for this sheet", vbInformation, " MELDANIA")
            End Select

            ' Scrolls so that the table's first data row is at the top of the window.
            XL.ActiveWindow.ScrollRow = XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).ListRows(1).Range.Row

        Catch ex As Exception
            ErrorHandler.ErrorDisplay(Err.Number, ex)
        Finally
            ' ScreenUpdating is restored here so that it comes back on even after an exception.
            XL.Application.ScreenUpdating = True
            ErrorHandler.WriteToTempLog("  Apply Default Filter on " & SheetName)
        End Try

    End Sub

#End Region
#Region "Filter Element according to user selection"

    ''' <summary>
    ''' Compares the active cell's column with the Who, Task and WBS columns in that order and
    ''' returns the first match, or "" when none matches. With On Error Resume Next, a lookup that
    ''' fails on a sheet without that column is not raised to the caller.
    ''' </summary>
    Function SelectedColumn() As String
        On Error Resume Next
        Dim ColOptions As String
        Dim WhoCol As Object
        Dim TaskCol As Object
        Dim WBSCol As Object
        ColOptions = ""

        'Resource Table Filter
        WhoCol = XL.Range(XL.ActiveSheet.Name & "[Who]").Column
        If XL.ActiveCell.Column = WhoCol Then
            ColOptions = "Who"
            Return ColOptions
        End If
        'Gantt Table Filter
        TaskCol = XL.Range(XL.ActiveSheet.Name & "[Task]").Column
        If XL.ActiveCell.Column = TaskCol Then
            ColOptions = "Task"
            Return ColOptions
        End If
        'Gantt Table Filter
        WBSCol = XL.Range(XL.ActiveSheet.Name & "[WBS]").Column
        If XL.ActiveCell.Column = WBSCol Then
            ColOptions = "WBS"
        Else : ColOptions = ""
        End If
        Return ColOptions
    End Function

    Sub FilterElement(ByVal SheetToFilter As String, ByVal UseOldFilter As Boolean)
        Dim DataBodyRange As Object

        Try
            XL.Application.ScreenUpdating = False

            If XL.ActiveSheet.Name <> SheetToFilter Then
                XL.Worksheets(SheetToFilter).Activate()
            End If

            DataBodyRange = XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).DataBodyRange


            ' Only continues when the active cell holds text or an old filter is being reused.
            ' Numbers, dates and empty cells show a message and leave; Finally still runs.
            If TypeOf (XL.ActiveCell.Value) Is String Or UseOldFilter = True Then

            Else
                MsgBox("Select a Task, a Resource name or a WBS", vbInformation, " MELDANIA")
                Exit Sub
            End If


            ' When reusing a filter, A2 is selected so that Selection.AutoFilter works on the
            ' table region rather than on wherever the cursor was.
            If UseOldFilter = True Then XL.ActiveSheet.Range("A2").Select

            ' Select Case True runs the first case whose condition is True. SelectedColumn is
            ' evaluated again in each case that is tested.
            Select Case True

                Case (UseOldFilter = False And SelectedColumn() = "Who") Or (UseOldFilter = True And ColumnFiltered = "Who")
                    ColumnFiltered = "Who"
                    ' Who uses a contains match: a cell holding "abc" gives "=*abc*", which keeps
                    ' every Who that includes abc.
                    If UseOldFilter = False Then TextToSearch = "=*" & XL.ActiveCell.Value & "*"

                    If XL.ActiveSheet.FilterMode = True Then XL.ActiveSheet.ShowAllData
                    XL.Selection.AutoFilter( _
                    Field:=XL.Range(XL.ActiveSheet.Name & "[Who]").Column, _
                    Criteria1:=TextToSearch)

                    If XL.ActiveSheet.Name = "Milestone" Or XL.ActiveSheet.Name = "Action" Then
                        XL.Selection.AutoFilter(Field:=XL.Range(XL.ActiveSheet.Name & "[Status]").Column, _
                                                Criteria1:="<>Cancelled", _
                                                Operator:=xlAnd, _
                                                Criteria2:="<>Closed")
                    End If
                    Exit Sub

                ' And binds tighter than Or, so without parentheses this groups the same way as
                ' the Who case.
                Case UseOldFilter = False And SelectedColumn() = "Task" Or UseOldFilter = True And ColumnFiltered = "Task"
                    ColumnFiltered = "Task"
                    ' Task uses an exact match: "Design" gives "=Design".
                    If UseOldFilter = False Then TextToSearch = "=" & XL.ActiveCell.Value
                    'Preserve the Task name for later Manage Element 
                    LastSearchTaskName = Replace(TextToSearch, "=", "")

                    If XL.ActiveSheet.FilterMode = True Then XL.ActiveSheet.ShowAllData
                    XL.Selection.AutoFilter( _
                    Field:=XL.Range(XL.ActiveSheet.Name & "[Task]").Column, _
                    Criteria1:=TextToSearch)
                    If XL.ActiveSheet.Name = "Milestone" Or XL.ActiveSheet.Name = "Action" Then
                        XL.Selection.AutoFilter(Field:=XL.Range(XL.ActiveSheet.Name & "[Status]").Column, _
                                                Criteria1:="<>Cancelled", _
                                                Operator:=xlAnd, _
                                                Criteria2:="<>Closed")
                    End If
                    Exit Sub

                Case UseOldFilter = False And SelectedColumn() = "WBS" Or UseOldFilter = True And ColumnFiltered = "WBS"
                    ColumnFiltered = "WBS"
                    ' WBS uses a prefix match: "1.2" gives "=1.2*", which keeps 1.2, 1.2.1 and
                    ' also 1.20.
                    If UseOldFilter = False Then TextToSearch = "=" & XL.ActiveCell.Value & "*"

                    If XL.ActiveSheet.FilterMode = True Then XL.ActiveSheet.ShowAllData
                    XL.Selection.AutoFilter( _
                    Field:=XL.Range(XL.ActiveSheet.Name & "[WBS]").Column, _
                    Criteria1:=TextToSearch)
                    If XL.ActiveSheet.Name = "Milestone" Or XL.ActiveSheet.Name = "Action" Then
                        XL.Selection.AutoFilter(Field:=XL.Range(XL.ActiveSheet.Name & "[Status]").Column, _
                                                Criteria1:="<>Cancelled", _
                                                Operator:=xlAnd, _
                                                Criteria2:="<>Closed")
                    End If
                    Exit Sub

            End Select


        Catch ex As Exception
            ' Err.Number is passed along with the exception so ErrorHandler receives both forms of
            ' the failure.
            ErrorHandler.ErrorDisplay(Err.Number, ex)
        Finally
            XL.Application.ScreenUpdating = True
            ' The log line records the sheet and the column last filtered. After an early exit it
            ' still shows the previous ColumnFiltered.
            ErrorHandler.WriteToTempLog("  Apply Filter :" & SheetToFilter & "/" & ColumnFiltered)
        End Try
    End Sub

#End Region

End Module
