' STAND-IN for Excel's own part as Excel-DNA's host: loads an add-in through its .dna, registers
' its public Shared methods by name, runs macros and worksheet functions, fires ON.WINDOW,
' ON.SHEET, ON.TIME and ON.KEY, presses ribbon buttons, and serves the C API (CApi).
Imports System.Reflection
Imports System.Xml.Linq
Imports ExcelDna.Integration

Namespace ExcelStandIn

    ''' <summary>
    ''' Plays Excel's host role for an add-in: Load reads each ExternalLibrary of a .dna file,
    ''' registers by name, in a case-insensitive table, the public Shared methods whose parameters
    ''' are all of a few plain types, creates its IExcelAddIn and ExcelRibbon classes and calls
    ''' AutoOpen. Run, Evaluate, ribbon presses and the ON.* events all pass through Top, which
    ''' counts nesting depth so that event macros fired during an action are queued and run only
    ''' after the outermost action ends. Evaluate sets Caller to the active cell for the length of
    ''' the call. WorkbookFile reads and writes workbooks as tab-separated text lines.
    ''' </summary>
    Public Module Host
        Public Out As IO.TextWriter = Console.Out
        Public ReadOnly Application As New Application
        Public AddInPath As String
        Public Caller As ExcelReference
        Public OnWindow As String
        Public ReadOnly OnSheet As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly OnTime As New List(Of Tuple(Of Double, String))
        Public ReadOnly OnKey As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Buttons As New List(Of XElement)
        Private ReadOnly Macros As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly AddIns As New List(Of IExcelAddIn)
        Private ReadOnly Ribbons As New List(Of Object)
        Private ReadOnly Pending As New Queue(Of String)
        Private Depth As Integer

        Public Sub Say(ByVal text As String)
            Out.WriteLine("  | " & text)
        End Sub

        Public Function Show(ByVal value As Object) As String
            If value Is Nothing OrElse TypeOf value Is ExcelEmpty Then Return ""
            If TypeOf value Is ExcelError Then Return If(CType(value, ExcelError) = ExcelError.ExcelErrorNA, "#N/A", "#" & value.ToString().Substring(10).ToUpperInvariant() & If(CType(value, ExcelError) = ExcelError.ExcelErrorNull, "!", If(CType(value, ExcelError) = ExcelError.ExcelErrorDiv0, "/0!", "!")))
            If TypeOf value Is Boolean Then Return CStr(value).ToUpperInvariant()
            If TypeOf value Is Array Then Return "{" & String.Join(", ", CType(value, Array).Cast(Of Object).Select(AddressOf Show)) & "}"
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A window's title and texts; a message box keeps its text in a private field.</summary>
        Public Function Describe(ByVal window As Windows.Forms.Form) As String
            Dim field = window.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Return window.Text & ": " & String.Join(" / ", If(field Is Nothing, "", CStr(field.GetValue(window))).Split(vbCr(0), vbLf(0)).Concat(Texts(window)).Where(Function(t) t <> ""))
        End Function

        Private Function Texts(ByVal c As Windows.Forms.Control) As IEnumerable(Of String)
            Return c.Controls.Cast(Of Windows.Forms.Control).SelectMany(Function(x) {x.Text}.Concat(Texts(x)))
        End Function

        ''' <summary>Loads the ExternalLibrary of the .dna, registers it and calls AutoOpen.</summary>
        Public Sub Load(ByVal dnaPath As String)
            Dim dna = XDocument.Load(dnaPath).Root
            For Each library In dna.Elements("ExternalLibrary")
                AddInPath = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(IO.Path.GetFullPath(dnaPath)), library.Attribute("Path").Value))
                Dim types = Assembly.LoadFrom(AddInPath).GetTypes()
                For Each t In types
                    For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                        ' Each public Shared method whose parameters all pass Passable is
                        ' registered under its own method name, and the first method with a given
                        ' name wins; Excel-DNA instead uses the Name of an ExcelFunction or
                        ' ExcelCommand attribute when one is given, and with ExplicitExports it
                        ' registers only attributed methods, neither of which this stub reads.
                        If Not Macros.ContainsKey(m.Name) AndAlso m.GetParameters().All(Function(p) Passable(p.ParameterType)) Then Macros(m.Name) = m
                    Next
                Next
                For Each t In types.Where(Function(x) Not x.IsAbstract)
                    If GetType(IExcelAddIn).IsAssignableFrom(t) Then AddIns.Add(Activator.CreateInstance(t, True))
                    If GetType(CustomUI.ExcelRibbon).IsAssignableFrom(t) Then Ribbons.Add(Activator.CreateInstance(t, True))
                Next
            Next
            Buttons.AddRange(dna.Descendants().Where(Function(e) e.Name.LocalName = "button"))
            Say("loaded " & AddInPath & ": " & Macros.Count & " names registered, " & Buttons.Count & " ribbon buttons")
            For Each a In AddIns
                Top(AddressOf a.AutoOpen)
            Next
        End Sub

        Public Sub Close()
            For Each a In AddIns
                Top(AddressOf a.AutoClose)
            Next
        End Sub

        Private Function Passable(ByVal t As Type) As Boolean
            Return {GetType(String), GetType(Double), GetType(Integer), GetType(Boolean), GetType(Date), GetType(Object), GetType(Object())}.Contains(t)
        End Function

        Public Function Registered(ByVal name As String) As Boolean
            Return Macros.ContainsKey(name)
        End Function

        ''' <summary>Runs a registered name as a macro: what escapes it ends it and is printed.</summary>
        Public Function Run(ByVal name As String, ParamArray ByVal args As Object()) As Object
            Dim result As Object = Nothing
            Top(Sub() result = Invoke(name, args, False))
            Return result
        End Function

        ''' <summary>Calls a registered worksheet function for the active cell: what escapes it gives #VALUE!.</summary>
        Public Function Evaluate(ByVal name As String, ParamArray ByVal args As Object()) As Object
            Dim s = Application.ActiveSheet
            Caller = New ExcelReference(s.ActiveRow - 1, s.ActiveRow - 1, s.ActiveColumn - 1, s.ActiveColumn - 1, s)
            Dim result As Object = Nothing
            Top(Sub() result = Invoke(name, args, True))
            Caller = Nothing
            Return result
        End Function

        Private Function Invoke(ByVal name As String, ByVal args As Object(), ByVal asFunction As Boolean) As Object
            If Not Macros.ContainsKey(name) Then Throw Application.Fail("Cannot run the macro '" & name & "'")
            Dim m = Macros(name)
            Dim ps = m.GetParameters()
            Dim values(ps.Length - 1) As Object
            Try
                For i = 0 To ps.Length - 1
                    values(i) = Coerce(If(i < args.Length, args(i), Nothing), ps(i))
                Next
                Dim result = m.Invoke(Nothing, values)
                Return If(asFunction AndAlso TypeOf result Is Date, CDate(result).ToOADate(), result)
            Catch ex As Exception When asFunction
                Return ExcelError.ExcelErrorValue
            Catch ex As TargetInvocationException
                Say("macro " & name & " ended: " & ex.InnerException.GetType().Name & ": " & ex.InnerException.Message)
                Return Nothing
            End Try
        End Function

        Private Function Coerce(ByVal value As Object, ByVal p As ParameterInfo) As Object
            Dim t = p.ParameterType
            If TypeOf value Is ExcelReference AndAlso Not p.GetCustomAttributes(GetType(ExcelArgumentAttribute), False).Cast(Of ExcelArgumentAttribute).Any(Function(a) a.AllowReference) Then
                Dim ref As ExcelReference = value
                Dim cells = ref.ToRange().Cast(Of Range).Select(Function(c) If(c.Value, CObj(ExcelEmpty.Value))).ToArray()
                value = If(t Is GetType(Object()), cells, cells(0))
            End If
            If value Is Nothing Then
                If p.IsOptional Then Return p.DefaultValue
                ' An omitted argument without a default arrives here as ExcelEmpty, whereas
                ' Excel-DNA passes ExcelMissing to an Object parameter whose argument was omitted.
                value = ExcelEmpty.Value
            End If
            If t Is GetType(Object) Then Return value
            If t Is GetType(Object()) Then Return If(TypeOf value Is Object(), value, New Object() {value})
            If TypeOf value Is ExcelEmpty Then Return If(t Is GetType(String), "", Activator.CreateInstance(t))
            Return CompilerServices.Conversions.ChangeType(value, t)
        End Function

        ''' <summary>One top-level action; event macros raised meanwhile run once it is over, as in Excel.</summary>
        Private Sub Top(ByVal action As Action)
            Depth += 1
            Try
                action()
            Catch ex As Exception
                Say("ended: " & ex.GetType().Name & ": " & ex.Message)
            Finally
                Depth -= 1
            End Try
            While Depth = 0 AndAlso Pending.Count > 0
                Run(Pending.Dequeue())
            End While
        End Sub

        Public Sub Fire(ByVal macro As String)
            If macro Is Nothing Then Return
            Say("event runs " & macro)
            If Depth > 0 Then Pending.Enqueue(macro) Else Run(macro)
        End Sub

        Friend Sub SheetActivated(ByVal sheet As Worksheet)
            Dim key = "[" & sheet.Book.Name & "]" & sheet.Name
            If OnSheet.ContainsKey(key) Then Fire(OnSheet(key))
        End Sub

        ''' <summary>Opens a workbook file and activates its window (ON.WINDOW).</summary>
        Public Function Open(ByVal path As String) As Workbook
            Dim book = WorkbookFile.Read(path)
            Application.Workbooks.Add(book)
            Application.ActiveWorkbook = book
            Say("opened " & book.Name & " (" & book.SheetList.Count & " sheets), " & book.ActiveSheet.Name & " active")
            Fire(OnWindow)
            Return book
        End Function

        Public Sub PressRibbon(ByVal id As String)
            Dim button = Buttons.Find(Function(b) CStr(b.Attribute("id")) = id)
            If button Is Nothing Then Throw New ArgumentException("no ribbon button " & id)
            Dim control As New RibbonControl With {.ControlId = id, .ControlTag = If(CStr(button.Attribute("tag")), "")}
            For Each ribbon In Ribbons
                Dim callback = ribbon.GetType().GetMethod(CStr(button.Attribute("onAction")))
                If callback IsNot Nothing Then Top(Sub() callback.Invoke(ribbon, {control}))
            Next
        End Sub

        Public Sub PressKey(ByVal key As String)
            If OnKey.ContainsKey(key) Then Fire(OnKey(key)) Else Say("key " & key & " has no macro")
        End Sub

        ''' <summary>Waits, then runs the ON.TIME macros whose time has come.</summary>
        Public Sub Wait(ByVal seconds As Double)
            Dim deadline = Now.AddSeconds(seconds)
            While Now < deadline
                Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            RunDue()
        End Sub

        ''' <summary>
        ''' ON.TIME macros run here only when Wait or RunDue is called, while Excel runs them by
        ''' itself once their time comes.
        ''' </summary>
        Public Sub RunDue()
            For Each due In OnTime.Where(Function(x) x.Item1 <= Now.ToOADate()).ToList()
                OnTime.Remove(due)
                Fire(due.Item2)
            Next
        End Sub

        Private Class RibbonControl
            Implements CustomUI.IRibbonControl
            Public ControlId, ControlTag As String

            Public ReadOnly Property Id As String Implements CustomUI.IRibbonControl.Id
                Get
                    Return ControlId
                End Get
            End Property

            Public ReadOnly Property Tag As String Implements CustomUI.IRibbonControl.Tag
                Get
                    Return ControlTag
                End Get
            End Property
        End Class
    End Module

    ''' <summary>The workbook's text form: tab-separated lines sheet, table, row, name, chart, series.</summary>
    Public Module WorkbookFile
        Private ReadOnly Invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

        Public Function Read(ByVal path As String) As Workbook
            Dim book As New Workbook With {.Name = IO.Path.GetFileName(path), .Path = IO.Path.GetDirectoryName(IO.Path.GetFullPath(path))}
            Dim sheet As Worksheet = Nothing
            Dim tableSize As String() = Nothing
            For Each line In IO.File.ReadAllLines(path)
                Dim f = line.Split(ControlChars.Tab)
                Select Case f(0)
                    Case "sheet"
                        CloseTable(sheet, tableSize)
                        sheet = New Worksheet(book, f(1))
                        If f.Length > 2 Then sheet.Visible = CInt(f(2))
                        book.SheetList.Add(sheet)
                    Case "table" : tableSize = f
                    Case "row" : sheet.Rows.Add(New Row)
                        sheet.Rows.Last().Cells.AddRange(f.Skip(1).Select(AddressOf Parse))
                    Case "name" : book.Names.List.Add(New Name(f(1), f(2), If(f.Length > 3, f(3), ""), f.Length <= 4 OrElse CBool(f(4))))
                    Case "chart"
                        Dim chart As New ChartObject(sheet, f(1))
                        chart.Chart.DateAxis.MinValue = CDbl(Parse(f(2)))
                        chart.Chart.DateAxis.MaxValue = CDbl(Parse(f(3)))
                        sheet.Charts.Add(chart)
                    Case "series" : sheet.Charts.Last().Chart.Series.Add(New Series(f(1), CInt(f(2))))
                End Select
            Next
            CloseTable(sheet, tableSize)
            book.ActiveSheet = book.SheetList(0)
            Return book
        End Function

        ''' <summary>A table line without sizes takes the header row's filled cells and the rows below it.</summary>
        Private Sub CloseTable(ByVal sheet As Worksheet, ByRef size As String())
            If size Is Nothing Then Return
            If size.Length > 2 Then
                sheet.Table = New ListObject(sheet, CInt(size(1)), CInt(size(2)))
            Else
                sheet.Table = New ListObject(sheet, sheet.Rows(0).Cells.TakeWhile(Function(c) c IsNot Nothing).Count(), sheet.Rows.Count - 1)
            End If
            size = Nothing
        End Sub

        Private Function Parse(ByVal text As String) As Object
            Dim number As Double, day As Date
            If text = "" Then Return Nothing
            If text.StartsWith("'") Then Return text.Substring(1)
            If text = "TRUE" OrElse text = "FALSE" Then Return text = "TRUE"
            If Double.TryParse(text, Globalization.NumberStyles.Float, Invariant, number) Then Return number
            If Date.TryParseExact(text, "yyyy-MM-dd", Invariant, Globalization.DateTimeStyles.None, day) Then Return day.ToOADate()
            Return text
        End Function

        Public Sub Write(ByVal book As Workbook, ByVal path As String)
            Dim lines As New List(Of String)
            For Each sheet In book.SheetList
                lines.Add("sheet" & vbTab & sheet.Name & vbTab & sheet.Visible)
                If sheet.Table IsNot Nothing Then lines.Add("table" & vbTab & sheet.Table.Columns & vbTab & sheet.Table.DataRows)
                For Each r In sheet.Rows
                    lines.Add("row" & String.Concat(r.Cells.Select(Function(c) vbTab & If(TypeOf c Is String AndAlso Not TypeOf Parse(c) Is String, "'", "") & Host.Show(c))))
                Next
                For Each c In sheet.Charts
                    lines.Add(String.Join(vbTab, "chart", c.Name, Host.Show(c.Chart.DateAxis.MinimumScale), Host.Show(c.Chart.DateAxis.MaximumScale)))
                    lines.AddRange(c.Chart.Series.Select(Function(s) "series" & vbTab & s.Name & vbTab & s.Labels.Count))
                Next
            Next
            lines.AddRange(book.Names.List.Select(Function(n) String.Join(vbTab, "name", n.Name, n.Value, n.Comment, n.Visible)))
            IO.File.WriteAllLines(path, lines)
            Host.Say("file written: " & path)
        End Sub
    End Module

End Namespace
