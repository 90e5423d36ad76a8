' Creates Excel drawing objects through Excel-DNA C API macro calls and styles them from values
' typed in column A of a sheet. CreateGraphicObject picks the object type from the active sheet's
' name, anchors the object from B17 to C19 on that sheet, and stores the type in the shared
' TypeObject field. ChangeObjectPattern reads that field to choose which column A cells feed a
' Patterns call. DisplayPattern writes 1 to 18 along row 2 and shades each cell with the pattern
' of that number.
Imports ExcelDna.Integration

Module Graphic

    ''' <summary>
    ''' Set by CreateGraphicObject and read by ChangeObjectPattern; while it is 0, or any value
    ''' other than 6 or 1, ChangeObjectPattern does nothing.
    ''' </summary>
    Public TypeObject As Integer

    Public Sub DisplayPattern()
        Dim i As Integer
        For i = 1 To 18
            ' Indexes are zero-based, so row 1 is sheet row 2 and i = 1 to 18 covers columns B to
            ' S.
            Dim c As New ExcelReference(1, i)
            c.SetValue(i)
            ' Patterns formats the current selection, so each cell is selected before it is
            ' shaded.
            XlCall.Excel(XlCall.xlcSelect, c)
            XlCall.Excel(XlCall.xlcPatterns, i, 35, 0, True)
        Next i
    End Sub

    Public Sub CreateGraphicObject()
        ' Binds F4 to this macro, so pressing F4 later runs it again for the active sheet.
        XlCall.Excel(XlCall.xlcOnKey, "{F4}", "CreateGraphicObject")

        ' These stay 0, so the object's corners sit exactly on the anchor cells.
        Dim top As Integer
        Dim left As Integer
        Dim height As Integer
        Dim width As Integer
        Dim printable As Boolean
        printable = True

        Dim TopLeftCell As Object
        Dim BottomRightCell As Object
        
        If InitModule.XL.ActiveSheet.Name = "Rectangle" Then
            ' The Line and Other branches use ActiveWorkbookName without assigning it here, so
            ' they depend on its existing value.
            ActiveWorkbookName = "[" & XlCall.Excel(XlCall.xlfGetDocument, 88) & "]"
            ' With the second argument True, the text is read as an A1-style reference.
            TopLeftCell = XlCall.Excel(XlCall.xlfTextref, ActiveWorkbookName & "Rectangle!B17", True)
            BottomRightCell = XlCall.Excel(XlCall.xlfTextref, ActiveWorkbookName & "Rectangle!C19", True)
            TypeObject = 6
            XlCall.Excel(XlCall.xlfCreateObject, TypeObject, TopLeftCell, left, top, BottomRightCell, height, width, "Coucou", printable, Nothing)
            ChangeObjectPattern()
        End If

        If InitModule.XL.ActiveSheet.Name = "Line" Then
            TopLeftCell = XlCall.Excel(XlCall.xlfTextref, ActiveWorkbookName & "Line!B17", True)
            BottomRightCell = XlCall.Excel(XlCall.xlfTextref, ActiveWorkbookName & "Line!C19", True)
            TypeObject = 1
            XlCall.Excel(XlCall.xlfCreateObject, TypeObject, TopLeftCell, left, top, BottomRightCell, height, width, "Coucou", printable, Nothing)
            ChangeObjectPattern()
        End If

        If InitModule.XL.ActiveSheet.Name = "Other" Then
            TopLeftCell = XlCall.Excel(XlCall.xlfTextref, ActiveWorkbookName & "Other!B17", True)
            BottomRightCell = XlCall.Excel(XlCall.xlfTextref, ActiveWorkbookName & "Other!C19", True)
            ' The user types the object type as a number, and that value is stored in TypeObject.
            ' ChangeObjectPattern is not called for this sheet.
            TypeObject = XlCall.Excel(XlCall.xlfInput, "Enter Type Num", 1)
            XlCall.Excel(XlCall.xlfCreateObject, TypeObject, TopLeftCell, left, top, BottomRightCell, height, width, "Coucou", printable, Nothing)
        End If
    End Sub

    Public Sub ChangeObjectPattern()
        Dim Pattern As Integer
        Dim PatternColor As Integer
        Dim PatternBGColor As Integer
        Dim Weight As Integer
        Dim Style As Integer
        Dim Gradient As Integer
        Dim GradientColor1 As Integer
        Dim GradientColor2 As Integer
        Dim GradientColor3 As Integer
        Dim Shadow As Boolean
        Dim Transparent As Boolean
        Dim Rounded As Boolean
        
        If TypeObject = 6 Then
            ' Activates "Rectangle" before reading, so the A2 to A12 cell reads come from that
            ' sheet.
            XlCall.Excel(XlCall.xlcWorkbookActivate, "Rectangle")
            PatternColor = InitModule.XL.Range("A2").Value
            PatternBGColor = InitModule.XL.Range("A3").Value
            Gradient = InitModule.XL.Range("A4").Value
            GradientColor1 = InitModule.XL.Range("A5").Value
            Shadow = InitModule.XL.Range("A6").Value
            Pattern = InitModule.XL.Range("A7").Value
            Weight = InitModule.XL.Range("A8").Value
            Style = InitModule.XL.Range("A9").Value
            GradientColor2 = InitModule.XL.Range("A10").Value
            Transparent = InitModule.XL.Range("A11").Value
            Rounded = InitModule.XL.Range("A12").Value
            XlCall.Excel(XlCall.xlcPatterns, PatternColor, PatternBGColor, Gradient, GradientColor1, Shadow, Pattern, Weight, Style, GradientColor2, Transparent, Rounded)
        End If

        If TypeObject = 1 Then
            XlCall.Excel(XlCall.xlcWorkbookActivate, "Line")
            Pattern = InitModule.XL.Range("A2").Value
            PatternColor = InitModule.XL.Range("A3").Value
            Weight = InitModule.XL.Range("A4").Value
            Style = InitModule.XL.Range("A5").Value
            GradientColor1 = InitModule.XL.Range("A6").Value
            GradientColor2 = InitModule.XL.Range("A7").Value
            GradientColor3 = InitModule.XL.Range("A8").Value
            ' The values are passed out of read order: A5, A7, A6, A8, A4, A2, A3.
            XlCall.Excel(XlCall.xlcPatterns, Style, GradientColor2, GradientColor1, GradientColor3, Weight, Pattern, PatternColor)
        End If
    End Sub
End Module
