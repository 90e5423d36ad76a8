' Adds and removes rows in the table on the active worksheet, where the table has the same name as
' its sheet. CreateElement inserts a row under the active cell and marks it with a placeholder.
' DeleteElement removes the selected rows after the user confirms. Both turn screen updating off
' during the change and, in Finally, turn it back on and write a line to the temp log.
Imports ExcelDna.Integration
Imports System.Runtime.InteropServices

Module ManageElement

    Friend LastSearchTaskName As String

    Public Sub CreateElement()
        Try
            Dim Sheet = XL.ActiveSheet.Name 'Get Sheet name
            Dim RowData As Integer = XL.ActiveCell.Row 'Get Data Row (Line)

            ' This resolves the structured reference Sheet[] to the table's data range, so RowLast
            ' is the last data row of the table.
            Dim XlRefLastRowTable As ExcelReference = XlCall.Excel(XlCall.xlfTextref, Sheet & "!" & Sheet & "[]", True)
            If RowData > XlRefLastRowTable.RowLast + 1 Then
                MsgBox("Select a cell in table", MsgBoxStyle.Information, " MELDANIA")
                Exit Sub
            End If
            If RowData <= 1 Then
                MsgBox("Select a line after Row 1", MsgBoxStyle.Information, " MELDANIA")
                Exit Sub
            Else
                XL.Application.ScreenUpdating = False

                ' With a filter on, or on the Resource sheet, a whole sheet row is inserted.
                ' Otherwise a table row is added through the ListObject.
                If XL.ActiveSheet.FilterMode Or Sheet = "Resource" Then
                    XL.ActiveCell.Offset(1, 0).EntireRow.Insert()
                Else
                    ' ListRows.Add takes a position in the table, not a sheet row. With the header
                    ' on row 1 and an active row of 5, the new table row 5 lands on sheet row 6,
                    ' just below the active cell.
                    XL.Selection.ListObject.ListRows.Add(XL.ActiveCell.Row)
                End If
            End If

            If XL.ActiveSheet.Name <> "Gantt" Then
                Dim ColTask = XL.Range(XL.ActiveSheet.Name & "[Task]").Column
                ' ExcelReference indexes are zero-based, so the 1-based active row 5 points at
                ' sheet row 6 (the new row), and ColTask - 1 is the Task column itself.
                Dim RngElement As New ExcelReference(CInt(XL.ActiveCell.Row), CInt(ColTask - 1))
                RngElement.SetValue("???")
            End If
        Catch ex As Exception
            ErrorHandler.ErrorDisplay(Err.Number, ex)
        Finally
            XL.Application.ScreenUpdating = True
            ErrorHandler.WriteToTempLog("  Create element in " & XL.ActiveSheet.Name)
        End Try
    End Sub

    Public Sub DeleteElement()
        Try
            Dim ActiveRow As Integer = XL.ActiveCell.Row
            Dim Sheet As String = XL.ActiveSheet.Name
            Dim Msg As String
            Dim SelType As String = TypeName(XL.Selection)

            If SelType = "ChartArea" Then Exit Sub

            If ActiveRow <= 2 Then
                MsgBox("Select a line after Row 2", MsgBoxStyle.Information, " MELDANIA")
                Exit Sub
            End If

            Msg = "Do you really want to delete selected lines ?" & vbCr _
               & vbCr & "Warning: Undo is possible only if you delete manually"

            If MsgBox(Msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, " MELDANIA") = MsgBoxResult.Yes Then
                XL.DisplayAlerts = False
                XL.Application.ScreenUpdating = False

                If Sheet = "Milestone" Or XL.ActiveSheet.Name = "Action" Then
                    XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).Range.AutoFilter(Field:=XL.Range(XL.ActiveSheet.Name & "[Status]").Column)
                End If

                If XL.ActiveSheet.FilterMode Then
                    If XL.selection.rows.count > 1 Then MsgBox("Only 1 line will be deleted (Filter mode active)", MsgBoxStyle.Information, " MELDANIA")
                    Dim ListObj As Object
                    ListObj = XL.ActiveSheet.ListObjects(Sheet)
                    ' The table row index is the sheet row minus one. For row 5 this deletes table
                    ' row 4, which is sheet row 5 when the header sits on row 1.
                    ListObj.ListRows(ActiveRow - 1).Range.Delete()
                Else
                    XL.Selection.EntireRow.Delete()
                End If

                If Sheet = "Milestone" Or XL.ActiveSheet.Name = "Action" Then
                    XL.ActiveSheet.ListObjects(XL.ActiveSheet.Name).Range.AutoFilter(XL.Range(XL.ActiveSheet.Name & "[Status]").Column, _
                         "<>Cancelled", xlAnd, "<>Closed")
                End If

            End If

        Catch ex As Exception
            ErrorHandler.ErrorDisplay(Err.Number, ex)
        Finally
            XL.Application.ScreenUpdating = True
            XL.DisplayAlerts = True
            ErrorHandler.WriteToTempLog("  Delete element in " & XL.ActiveSheet.Name)
        End Try
    End Sub

End Module
