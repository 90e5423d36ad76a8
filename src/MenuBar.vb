' Builds a custom menu bar through Excel's XLM menu functions. MenuBarSamples gets a bar ID, shows
' that bar and adds two menus from arrays of caption and macro. It then disables, renames, checks
' and extends commands by name. Each call after the ID is read uses MenuBarId, so all changes land
' on the same bar. DisplayInfoMenuBar reports the active bar's ID.
Imports ExcelDna.Integration

Module MenuBar

    '****************************************************************
    '*** Test MenuBar
    '****************************************************************
    ' CREATE A NEW MENUBAR AND DISPLAY IT 
    '****************************************************************
    Private MenuBarId As Integer
    Sub DisplayInfoMenuBar()
        MsgBox("Active MenuBar ID : " & XlCall.Excel(XlCall.xlfGetBar))
    End Sub
    Sub MenuBarSamples()
        ' First row names the menu and the rows after it are commands, each with a caption then a
        ' macro name; "-" draws a separator.
        Dim MenuArray(,) As Object = New Object(,) {{"MELDANIAMenu1", ""}, {"MELDANIACommand1", "DisplayInfoMenuBar"}, {"-", ""}, {"MELDANIACommand2", ""}}

        Dim MainMenuArray(,) As Object = New Object(,) {{"MELDANIAMenu2", ""}, {"MELDANIACommand3", "DisplayInfoMenuBar"}, {"-", ""}, {"MELDANIACommand4", ""}}
        Dim MenuCmdArray(,) As Object = New Object(,) {{"MELDANIACommand5", ""}, {"MELDANIACommand6", "DisplayInfoMenuBar"}}
        ' ADD.BAR runs first and its new ID becomes the INPUT default. Type 1 makes INPUT return a
        ' number, so the user can accept the new bar or give another ID.
        MenuBarId = XlCall.Excel(XlCall.xlfInput, "Enter ID Num", 1, " MELDANIA", XlCall.Excel(XlCall.xlfAddBar))
        XlCall.Excel(XlCall.xlfShowBar, MenuBarId)
        XlCall.Excel(XlCall.xlfAddMenu, MenuBarId, MenuArray)
        XlCall.Excel(XlCall.xlfAddMenu, MenuBarId, MainMenuArray)
        ' A command position of 0 targets the menu itself rather than a command within it.
        XlCall.Excel(XlCall.xlfEnableCommand, MenuBarId, "MELDANIAMenu2", 0, False)
        XlCall.Excel(XlCall.xlfRenameCommand, MenuBarId, "MELDANIAMenu2", 0, "NewMenuName")
        XlCall.Excel(XlCall.xlfAddCommand, MenuBarId, "MELDANIAMenu1", MenuCmdArray)
        XlCall.Excel(XlCall.xlfCheckCommand, MenuBarId, "MELDANIAMenu1", "MELDANIACommand1", True)
        XlCall.Excel(XlCall.xlfEnableCommand, MenuBarId, "MELDANIAMenu1", "MELDANIACommand2", False)
        ' Works only because MELDANIACommand5 was added to MELDANIAMenu1 just before.
        XlCall.Excel(XlCall.xlfRenameCommand, MenuBarId, "MELDANIAMenu1", "MELDANIACommand5", "NewCommandName")

        ' Here the bar and menus are given by number instead of name, adding the same two commands
        ' to three menus of bar 7.
        XlCall.Excel(XlCall.xlfAddCommand, 7, 4, MenuCmdArray)
        XlCall.Excel(XlCall.xlfAddCommand, 7, 5, MenuCmdArray)
        XlCall.Excel(XlCall.xlfAddCommand, 7, 6, MenuCmdArray)
    End Sub

End Module
