' Adds temporary buttons to Excel's Row right-click menu, and restores the Cell, Row and Column
' menus to their defaults. The Gantt routine resets the Row menu first, so repeated calls do not
' stack duplicate buttons. It then inserts two buttons at the top. Failures go to ErrorDisplay,
' and a log line is written either way.
Imports ExcelDna.Integration

Module CellMenu


    Friend Const msoControlButton = 1
    Public Sub ResetMenu()
        InitModule.XL.CommandBars("Cell").Reset()
        InitModule.XL.CommandBars("Row").Reset()
        InitModule.XL.CommandBars("Column").Reset()
    End Sub

    Public Sub CreateCellContextMenu_Gantt()
        Try
            '**** Row CONTEXT MENU ******
            XL.CommandBars("Row").Reset()
            Dim MyCommandBar = XL.CommandBars("Row")
            MyCommandBar.FindControl(ID:=541).Enabled = False
            ' Temporary controls are dropped when Excel closes, so the buttons must be added again
            ' in each session.
            With MyCommandBar.Controls.Add([Type]:=msoControlButton, before:=1, Temporary:=True)
                .Caption = "View dendant tasks "
                .OnAction = "MacroName"
                .FaceId = 451
            End With
            With MyCommandBar.Controls.Add([Type]:=msoControlButton, before:=2, Temporary:=True)
                .Caption = "Synchronize Now"
                .FaceId = 98
            End With

            ' After the two inserts, Controls(3) is the first built-in item, so the separator
            ' falls between the new buttons and Excel's own items.
            MyCommandBar.Controls(3).BeginGroup = True

        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        Finally
            WriteToTempLog("  Set contextual menu ")
        End Try
    End Sub
End Module
