Imports ExcelDna.Integration

Module POPuPMenu

    Const Mname As String = "MyPopUpMenu"

    Public Sub DeletePopUpMenu()
        ' Ignores the error when the menu does not exist yet.
        On Error Resume Next
        InitModule.XL.CommandBars(Mname).Delete()
    End Sub
    '****************************************************************
    '*** CALLED ON MouseDown event in the cell
    '****************************************************************
    Public Sub CreateDisplayPopUpMenu()
        ' CONSTRUCT THE MENU
        DeletePopUpMenu()
        ' Deleted first because adding a command bar with an existing name fails.
        Custom_PopUpMenu_1()
        'SHOW (EVERY TIME)
        On Error Resume Next
        ' Resume Next is still active, so if building the menu failed, showing it fails silently.
        InitModule.XL.CommandBars(Mname).ShowPopup()
    End Sub
    Public Sub Custom_PopUpMenu_1()
        Dim SubMenu
        ' Passed as the control Type: 1 adds a button, 10 a submenu; as the bar Position, 5
        ' (BarPopupPos) makes the bar a popup.
        Dim msoControlPopup = 10
        Dim BarLeftPos = 0
        Dim BarTopPos = 1
        Dim BarRightPos = 2
        Dim BarBottomPos = 3
        Dim BarFloatingPos = 4
        Dim BarPopupPos = 5
        Dim BarMenuBarPos = 6

        'Add a new shortcut menu.
        Dim myBar = InitModule.XL.CommandBars.Add(Name:=Mname, Position:=BarPopupPos, MenuBar:=False, Temporary:=True)
        'Add button to the shortcut menu.
        With myBar.Controls.Add([Type]:=msoControlButton)
            .Caption = "Shift Left"
            .FaceId = 71
            ' OnAction names a macro Excel looks up when the button is clicked.
            .OnAction = "MELDANIA_ShiftLeft"
        End With
        'Create a new submenu.
        SubMenu = myBar.Controls.Add([Type]:=msoControlPopup)
        With SubMenu
            .Caption = "My Special Menu"
            'Add button to submenu.
            With .Controls.Add([Type]:=msoControlButton)
                .Caption = "Button 1 in menu"
                .FaceId = 71
                .OnAction = "TestMacro"
            End With
        End With

        With myBar.Controls.Add([Type]:=msoControlButton)
            .Caption = "Button 3"
            .FaceId = 73
            .OnAction = "TestMacro"
        End With

    End Sub

    ''' <summary>
    ''' Target of the OnAction settings on the popup's buttons.
    ''' </summary>
    Sub TestMacro()
        MsgBox("Hi There, greetings from the Netherlands")
    End Sub


End Module
