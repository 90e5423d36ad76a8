Imports ExcelDna.Integration

Friend Class Toolbar

    Public Sub ToolbarSample()

        Dim myToolbar(,) As Object = {{1, "HiddenButton1Macro"}, {2, "VisibleButton2Macro"}}

        ' Deleting first lets each run rebuild the toolbar from scratch.
        XlCall.Excel(XlCall.xlfDeleteToolbar, "MELDANIAToolbar")
        XlCall.Excel(XlCall.xlfAddToolbar, "MELDANIAToolbar")
        XlCall.Excel(XlCall.xlcAddTool, "MELDANIAToolbar", 1, myToolbar)
        XlCall.Excel(XlCall.xlcShowToolbar, "MELDANIAToolbar", True, 2)
        ' Shown and then hidden at once, so the toolbar exists but is not left on screen.
        XlCall.Excel(XlCall.xlcShowToolbar, "MELDANIAToolbar", False) ' Hide

        ' Reads back the macro assigned to tool 1 as a check.
        MsgBox("Macro name: " & XlCall.Excel(XlCall.xlfGetTool, 2, "MELDANIAToolbar", 1))

    End Sub

    '-------------------------------------------
    'This routine is used to add a button to the toolbar at run-time. 
    '-------------------------------------------

    Public Sub AddButton(ByVal caption As String, ByVal tooltip As String, _
    ByVal faceId As Long, ByVal methodName As String)
        ' Get the control:

        Dim ctrl = XL.CommandBars("TOOLBARNAME").Controls.Add()
        ' The "TOOLBARNAME" bar must already exist; ShowToolbar creates it before calling this.
        With ctrl
            ' Style 1 shows only the FaceId icon, so the caption does not appear.
            .Style = 1
            .FaceId = faceId
            .OnAction = methodName
            .TooltipText = tooltip
        End With
    End Sub
    'Here is an example of calling the AddButtonroutine: 
    Public Sub ShowToolbar()

        ' CommandBars.Add raises an error if a bar of that name already exists, so
        ' DeleteCommandBar must run before showing it again.
        XL.CommandBars.Add("TOOLBARNAME")
        AddButton("Button caption", "This is a tooltip", 526, "NameOfASubInYourVBACode")

        With XL.CommandBars("TOOLBARNAME")
            .Visible = True
            .Position = 1
            'currently docked to the top of the window
        End With

    End Sub

    '------------------------------------------------------------

    Public Sub DeleteCommandBar()

        XL.CommandBars("TOOLBARNAME").Delete

    End Sub

End Class
