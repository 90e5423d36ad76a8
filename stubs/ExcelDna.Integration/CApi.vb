' STAND-IN for the Excel C API functions that MELDANIA calls through XlCall.Excel: references,
' events, the status bar, toolbars of tools, menu bars of menus, input, patterns and drawings.
' A failure throws; XlCall.Excel turns it into an ExcelError for functions.
Imports System.Text.RegularExpressions
Imports ExcelDna.Integration
Imports X = ExcelDna.Integration.XlCall

Namespace ExcelStandIn

    Public Class MenuItem
        Public Name, Macro As String
        Public Enabled As Boolean = True
        Public Checked As Boolean
        Public ReadOnly Items As New List(Of MenuItem)
    End Class

    Public Module CApi
        Public StatusText As String = ""
        Public ReadOnly Toolbars As New Dictionary(Of String, List(Of Object()))(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Menu bars by number; bar 7 is Excel's built-in bar of shortcut menus (4 to 6: cells, columns, rows).</summary>
        Public ReadOnly MenuBars As New Dictionary(Of Integer, List(Of MenuItem)) From {
            {7, {"Toolbar", "Toolbar Button", "Workbook Tabs", "Cell", "Column", "Row"}.Select(Function(n) New MenuItem With {.Name = n}).ToList()}}
        Public ActiveBar As Integer = 10

        Public Function [Call](ByVal fn As Integer, ByVal a As Object()) As Object
            Dim app = Host.Application
            Select Case fn
                Case X.xlGetName : Return Host.AddInPath
                Case X.xlfCaller : Return Host.Caller
                ' The second TEXTREF argument is never read, so text is always taken as A1 style
                ' here; in Excel an omitted or FALSE second argument means R1C1 style.
                Case X.xlfTextref : Return TextRef(CStr(a(0)))
                ' Only returns True in this stub; in Excel, VOLATILE marks the calling function to
                ' be recalculated at every recalculation.
                Case X.xlfVolatile : Return True
                ' The type number in the first argument is ignored here: the result is always the
                ' height of the reference's first row, or 0 when that row is hidden. Excel's
                ' GET.CELL returns whichever cell property that number selects.
                Case X.xlfGetCell
                    Dim ref As ExcelReference = a(1)
                    Dim row = ref.Sheet.Row(ref.RowFirst + 1)
                    Return If(row.Hidden, 0, row.Height)
                ' Whatever the function number, this counts the non-empty cells, skipping hidden
                ' rows above 100. Excel's SUBTOTAL computes the sum, average or other function
                ' that number selects.
                Case X.xlfSubtotal
                    Dim ref As ExcelReference = a(1)
                    Dim count = 0
                    For r = ref.RowFirst + 1 To ref.RowLast + 1
                        For c = ref.ColumnFirst + 1 To ref.ColumnLast + 1
                            If ref.Sheet.Cell(r, c) IsNot Nothing AndAlso Not (CInt(a(0)) > 100 AndAlso ref.Sheet.Row(r).Hidden) Then count += 1
                        Next
                    Next
                    Return CDbl(count)
                Case X.xlcWorkbookActivate : app.ActiveWorkbook.Sheets(CStr(a(0))).Activate()
                ' The type number is ignored and the active workbook's name always comes back;
                ' Excel's GET.DOCUMENT returns the property the number selects.
                Case X.xlfGetDocument : Return app.ActiveWorkbook.Name
                Case X.xlcOnSheet To X.xlcOnKey
                    If fn = X.xlcOnSheet Then Host.OnSheet(CStr(a(0))) = CStr(a(1))
                    If fn = X.xlcOnWindow Then Host.OnWindow = CStr(a(1))
                    If fn = X.xlcOnTime Then Host.OnTime.Add(Tuple.Create(CDbl(a(0)), CStr(a(1))))
                    If fn = X.xlcOnKey Then Host.OnKey(CStr(a(0))) = CStr(a(1))
                    Host.Say({"ON.SHEET", "ON.WINDOW", "ON.TIME", "ON.KEY"}(fn - X.xlcOnSheet) & " " & Host.Show(a(0)) & " -> " & CStr(a(1)))
                Case X.xlfNow : Return Now.ToOADate()
                Case X.xlcMessage
                    StatusText = If(CBool(a(0)), CStr(a(1)), "")
                    Host.Say("status bar: " & If(CBool(a(0)), StatusText, "(Excel's)"))
                Case X.xlfAddToolbar
                    If Toolbars.ContainsKey(CStr(a(0))) Then Throw New ArgumentException("toolbar exists")
                    Toolbars(CStr(a(0))) = New List(Of Object())
                    Host.Say("toolbar " & a(0) & " added")
                Case X.xlfDeleteToolbar
                    If Not Toolbars.Remove(CStr(a(0))) Then Return ExcelError.ExcelErrorValue
                    Host.Say("toolbar " & a(0) & " deleted")
                Case X.xlcAddTool
                    Dim tools(,) As Object = a(2)
                    For r = tools.GetUpperBound(0) To 0 Step -1
                        Toolbar(a(0)).Insert(CInt(a(1)) - 1, {tools(r, 0), tools(r, 1)})
                    Next
                    Host.Say(tools.GetLength(0) & " tool(s) added to " & a(0))
                Case X.xlcShowToolbar
                    Call Toolbar(a(0))
                    Host.Say("toolbar " & a(0) & " visible = " & a(1))
                Case X.xlcDeleteTool
                    Toolbar(a(0)).RemoveAt(CInt(a(1)) - 1)
                    Host.Say("tool " & a(1) & " deleted from " & a(0))
                Case X.xlfGetTool
                    Dim bar As List(Of Object()) = Nothing
                    If CInt(a(0)) <> 2 OrElse Not Toolbars.TryGetValue(CStr(a(1)), bar) OrElse CInt(a(2)) > bar.Count Then Return ExcelError.ExcelErrorValue
                    Return bar(CInt(a(2)) - 1)(1)
                Case X.xlfGetBar : Return CDbl(ActiveBar)
                Case X.xlfAddBar
                    Dim id = 30 + MenuBars.Count
                    MenuBars(id) = New List(Of MenuItem)
                    Host.Say("menu bar " & id & " added")
                    Return CDbl(id)
                Case X.xlfShowBar
                    If Not MenuBars.ContainsKey(CInt(a(0))) Then Throw New ArgumentException("no menu bar " & CStr(a(0)))
                    ActiveBar = CInt(a(0))
                    Host.Say("menu bar " & ActiveBar & " shown")
                Case X.xlfAddMenu
                    Dim rows = Items(a(1))
                    Dim menu As New MenuItem With {.Name = rows(0).Name}
                    menu.Items.AddRange(rows.Skip(1))
                    MenuBars(CInt(a(0))).Add(menu)
                    Host.Say("menu " & menu.Name & " added to bar " & a(0))
                    Return CDbl(MenuBars(CInt(a(0))).Count)
                Case X.xlfAddCommand
                    Dim menu = Find(MenuBars(CInt(a(0))), a(1))
                    menu.Items.AddRange(Items(a(2)))
                    Host.Say("commands added to " & menu.Name)
                    Return CDbl(menu.Items.Count)
                Case X.xlfEnableCommand, X.xlfRenameCommand, X.xlfCheckCommand
                    Dim menu = Find(MenuBars(CInt(a(0))), a(1))
                    Dim item = If(TypeOf a(2) Is String, Find(menu.Items, a(2)), If(CInt(a(2)) = 0, menu, menu.Items(CInt(a(2)) - 1)))
                    If fn = X.xlfEnableCommand Then item.Enabled = CBool(a(3))
                    If fn = X.xlfRenameCommand Then item.Name = CStr(a(3))
                    If fn = X.xlfCheckCommand Then item.Checked = CBool(a(3))
                    Host.Say("menu item " & item.Name & If(item.Enabled, "", " disabled") & If(item.Checked, " checked", ""))
                Case X.xlfInput
                    Dim answer = InputBox(CStr(a(0)), If(a.Length > 2, CStr(a(2)), "Input"), If(a.Length > 3, Host.Show(a(3)), ""))
                    If answer = "" Then Return False
                    Return If(CInt(a(1)) = 1, CObj(CDbl(answer)), answer)
                Case X.xlcSelect : CType(a(0), ExcelReference).ToRange().Select()
                Case X.xlcPatterns
                    If TypeOf app.Selection Is DrawingObject Then
                        CType(app.Selection, DrawingObject).Patterns = a
                    Else
                        Dim cell As Range = app.Selection
                        cell.Sheet.Patterns(cell.ToString()) = a
                    End If
                    Host.Say("patterns " & Host.Show(a) & " on " & app.Selection.ToString())
                Case X.xlfCreateObject
                    Dim drawing As New DrawingObject With {.Type = CInt(a(0)), .Anchor1 = CType(a(1), ExcelReference).ToRange().ToString(), .Anchor2 = CType(a(4), ExcelReference).ToRange().ToString(), .Text = CStr(a(7))}
                    app.ActiveSheet.Drawings.Add(drawing)
                    app.Selection = drawing
                    Host.Say("drawing object of type " & drawing.Type & " from " & drawing.Anchor1 & " to " & drawing.Anchor2)
                    Return "Drawing " & app.ActiveSheet.Drawings.Count
                Case Else : Throw New NotSupportedException("C API function " & fn)
            End Select
            Return True
        End Function

        Private Function Toolbar(ByVal name As Object) As List(Of Object())
            If Not Toolbars.ContainsKey(CStr(name)) Then Throw New ArgumentException("no toolbar " & CStr(name))
            Return Toolbars(CStr(name))
        End Function

        ''' <summary>[Book]Sheet!A1 or Sheet!Table[]; a name that needs quotes and has none is #REF!.</summary>
        Private Function TextRef(ByVal text As String) As Object
            Dim m = Regex.Match(text, "^(?:\[([^\]]*)\])?([^!\[]+)!(.+)$")
            If Not m.Success OrElse Not Regex.IsMatch(m.Groups(1).Value & m.Groups(2).Value, "^[\w.]*$") Then Return ExcelError.ExcelErrorRef
            Dim book = Host.Application.ActiveWorkbook
            If m.Groups(1).Success Then book = Host.Application.Workbooks.Find(Function(b) String.Equals(b.Name, m.Groups(1).Value, StringComparison.OrdinalIgnoreCase))
            If book Is Nothing OrElse Not book.SheetList.Exists(Function(s) String.Equals(s.Name, m.Groups(2).Value, StringComparison.OrdinalIgnoreCase)) Then Return ExcelError.ExcelErrorRef
            Dim r = book.Sheets(m.Groups(2).Value).Range(m.Groups(3).Value)
            Return New ExcelReference(r.R1 - 1, r.R2 - 1, r.C1 - 1, r.C2 - 1, r.Sheet)
        End Function

        Private Function Items(ByVal array As Object(,)) As List(Of MenuItem)
            Dim list As New List(Of MenuItem)
            For r = 0 To array.GetUpperBound(0)
                list.Add(New MenuItem With {.Name = CStr(array(r, 0)), .Macro = CStr(array(r, 1))})
            Next
            Return list
        End Function

        Private Function Find(ByVal list As List(Of MenuItem), ByVal key As Object) As MenuItem
            If TypeOf key Is String Then Return list.First(Function(x) x.Name = CStr(key))
            Return list(CInt(key) - 1)
        End Function
    End Module

End Namespace
