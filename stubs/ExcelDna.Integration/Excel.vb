' STAND-IN for the Excel object model that MELDANIA reaches late bound through XL: an in-memory
' workbook of sheets, tables, names, the GanttChart, command bars and window settings. Each
' change is printed as it happens (Host.Say). Failures raise Excel's COMException 0x800A03EC.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace ExcelStandIn

    Public Class Application
        Public ReadOnly Workbooks As New List(Of Workbook)
        Public ActiveWorkbook As Workbook
        Public ActiveChart As Chart
        Public ReadOnly ActiveWindow As New Window
        Public ReadOnly CommandBars As New CommandBars
        Public ReadOnly AddIns As New AddIns
        Public ReadOnly AutoRecover As New AutoRecover
        Public ReadOnly ErrorCheckingOptions As New ErrorCheckingOptions
        ''' <summary>
        ''' Fixed at 16.0 here; Excel reports the version of the running application.
        ''' </summary>
        Public ReadOnly Version As String = "16.0"
        Private Flags As New Dictionary(Of String, Boolean) From {{"ScreenUpdating", True}, {"DisplayAlerts", True}, {"DisplayFormulaBar", True}, {"DisplayStatusBar", True}}

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                If ActiveWorkbook Is Nothing Then Return Nothing
                Return ActiveWorkbook.ActiveSheet
            End Get
        End Property

        ''' <summary>Each sheet keeps its own selection, the active cell until something else is selected.</summary>
        Public Property Selection As Object
            Get
                Return If(ActiveSheet.Selected, ActiveCell)
            End Get
            Set(ByVal value As Object)
                ActiveSheet.Selected = value
            End Set
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Dim s = ActiveSheet
                Return New Range(s, s.ActiveRow, s.ActiveColumn, s.ActiveRow, s.ActiveColumn)
            End Get
        End Property

        Private Property Flag(ByVal name As String) As Boolean
            Get
                Return Flags(name)
            End Get
            Set(ByVal value As Boolean)
                If Flags(name) <> value Then Host.Say(name & " = " & value)
                Flags(name) = value
            End Set
        End Property

        Public Property ScreenUpdating As Boolean
            Get
                Return Flag("ScreenUpdating")
            End Get
            Set(ByVal value As Boolean)
                Flags("ScreenUpdating") = value
            End Set
        End Property
        Public Property DisplayAlerts As Boolean
            Get
                Return Flag("DisplayAlerts")
            End Get
            Set(ByVal value As Boolean)
                Flags("DisplayAlerts") = value
            End Set
        End Property
        Public Property DisplayFormulaBar As Boolean
            Get
                Return Flag("DisplayFormulaBar")
            End Get
            Set(ByVal value As Boolean)
                Flag("DisplayFormulaBar") = value
            End Set
        End Property
        Public Property DisplayStatusBar As Boolean
            Get
                Return Flag("DisplayStatusBar")
            End Get
            Set(ByVal value As Boolean)
                Flag("DisplayStatusBar") = value
            End Set
        End Property

        Public Function Range(ByVal address As String) As Range
            Return ActiveSheet.Range(address)
        End Function

        ''' <summary>
        ''' Returns the plain range, so its Count is cells, not rows: Rows("2:5").Count gives 4 ×
        ''' 16384 here, whereas Excel's Rows collection counts 4.
        ''' </summary>
        Public Function Rows(ByVal address As String) As Range
            Return ActiveSheet.Range(address)
        End Function

        Public Function Worksheets(ByVal name As String) As Worksheet
            Return ActiveWorkbook.Sheets(name)
        End Function

        Public Function Run(ByVal macro As String, ParamArray ByVal args As Object()) As Object
            If Not Host.Registered(macro) Then Throw Fail("Cannot run the macro '" & macro & "'")
            Return Host.Run(macro, args)
        End Function

        ''' <summary>
        ''' Only prints; nothing is recalculated, unlike Excel, which recalculates every formula in
        ''' all open workbooks.
        ''' </summary>
        Public Sub CalculateFull()
            Host.Say("full calculation")
        End Sub

        ''' <summary>What Excel raises when the object model refuses a call: VB reads it as Err 1004.</summary>
        Friend Shared Function Fail(ByVal message As String) As Exception
            Return New COMException(message, &H800A03EC)
        End Function
    End Class

    Public Class Window
        Private Outline As Boolean = True
        Private Scroll As Integer = 1
        Private ZoomValue As Double = 100

        Public Property DisplayOutline As Boolean
            Get
                Return Outline
            End Get
            Set(ByVal value As Boolean)
                Outline = value
                Host.Say("DisplayOutline = " & value)
            End Set
        End Property

        Public Property ScrollRow As Integer
            Get
                Return Scroll
            End Get
            Set(ByVal value As Integer)
                Scroll = value
                Host.Say("ScrollRow = " & value)
            End Set
        End Property

        Public Property DisplayHeadings As Boolean
            Get
                Return Host.Application.ActiveSheet.DisplayHeadings
            End Get
            Set(ByVal value As Boolean)
                Host.Application.ActiveSheet.DisplayHeadings = value
                Host.Say(Host.Application.ActiveSheet.Name & " DisplayHeadings = " & value)
            End Set
        End Property

        ''' <summary>True fits the selection's width into the window, 150 standard characters wide at 100.</summary>
        Public Property Zoom As Object
            Get
                Return ZoomValue
            End Get
            Set(ByVal value As Object)
                ' Only the summed widths of the selected columns count here, against a fixed 150
                ' characters; Excel fits both the rows and the columns of the selection to the
                ' actual window size.
                If TypeOf value Is Boolean AndAlso CBool(value) Then
                    Dim sel As Range = Host.Application.Selection
                    Dim width As Double = 0
                    For c = sel.C1 To sel.C2
                        width += sel.Sheet.ColumnWidth(c)
                    Next
                    ZoomValue = Math.Max(10, Math.Min(400, Math.Floor(100 * 150 / Math.Max(width, 1))))
                Else
                    ZoomValue = CDbl(value)
                End If
                Host.Say("Zoom = " & ZoomValue)
            End Set
        End Property
    End Class

    Public Class Workbook
        Public Name, Path As String
        Public ReadOnly SheetList As New List(Of Worksheet)
        Public ReadOnly Names As New Names
        Public ActiveSheet As Worksheet

        Public Function Sheets(ByVal name As String) As Worksheet
            Dim s = SheetList.Find(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
            If s Is Nothing Then Throw Application.Fail("Subscript out of range: no sheet " & name)
            Return s
        End Function

        Public Function Worksheets(ByVal name As String) As Worksheet
            Return Sheets(name)
        End Function

        Public Sub SaveAs(ByVal fileName As String, Optional ByVal fileFormat As Object = Nothing, Optional ByVal password As Object = Nothing,
                          Optional ByVal writeResPassword As Object = Nothing, Optional ByVal readOnlyRecommended As Object = Nothing,
                          Optional ByVal createBackup As Object = False)
            ' Only createBackup is acted on; the file format and both passwords are ignored, where
            ' Excel would write that format and protect the file.
            If CBool(createBackup) AndAlso IO.File.Exists(fileName) Then
                Dim backup = IO.Path.Combine(IO.Path.GetDirectoryName(fileName), "Backup of " & IO.Path.GetFileNameWithoutExtension(fileName) & ".xlk")
                IO.File.Copy(fileName, backup, True)
                Host.Say("backup written: " & backup)
            End If
            WorkbookFile.Write(Me, fileName)
            Name = IO.Path.GetFileName(fileName.Replace("\", "/"))
            Path = IO.Path.GetDirectoryName(fileName.Replace("\", "/"))
        End Sub

        Public Sub SaveCopyAs(ByVal fileName As String)
            WorkbookFile.Write(Me, fileName)
        End Sub

        Public Function Table(ByVal name As String) As ListObject
            For Each s In SheetList
                If s.Table IsNot Nothing AndAlso String.Equals(s.Table.Name, name, StringComparison.OrdinalIgnoreCase) Then Return s.Table
            Next
            Throw Application.Fail("No table " & name)
        End Function
    End Class

    Public Class Name
        Public Name, Comment As String
        Private RefersTo As String
        Private Shown As Boolean = True

        Public Sub New(ByVal name As String, ByVal refersTo As String, ByVal comment As String, ByVal visible As Boolean)
            Me.Name = name : Me.RefersTo = refersTo : Me.Comment = comment : Shown = visible
        End Sub

        Public Property Value As Object
            Get
                Return RefersTo
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is String AndAlso CStr(value).StartsWith("=") Then
                    RefersTo = value
                ElseIf TypeOf value Is Boolean Then
                    RefersTo = "=" & CStr(value).ToUpperInvariant()
                Else
                    RefersTo = "=" & Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
                End If
                Host.Say("name " & Name & " refers to " & RefersTo)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Shown
            End Get
            Set(ByVal value As Boolean)
                Shown = value
                Host.Say("name " & Name & " visible = " & value)
            End Set
        End Property
    End Class

    Public Class Names
        Public ReadOnly List As New List(Of Name)

        Default Public ReadOnly Property Item(ByVal key As Object) As Name
            Get
                If TypeOf key Is String Then
                    Dim n = List.Find(Function(x) String.Equals(x.Name, CStr(key), StringComparison.OrdinalIgnoreCase))
                    If n IsNot Nothing Then Return n
                ElseIf CInt(key) >= 1 AndAlso CInt(key) <= List.Count Then
                    Return List(CInt(key) - 1)
                End If
                Throw Application.Fail("No name " & CStr(key))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
    End Class

    Public Class Row
        Public ReadOnly Cells As New List(Of Object)
        Public Height As Double = 15
        Public Hidden As Boolean
    End Class

    Public Class Worksheet
        Public Name As String
        Public ReadOnly Book As Workbook
        Public ReadOnly Rows As New List(Of Row)
        Public Table As ListObject
        Public ReadOnly Charts As New List(Of ChartObject)
        Public ReadOnly Widths As New Dictionary(Of Integer, Double)
        Public ReadOnly Patterns As New Dictionary(Of String, Object())
        Public ReadOnly Drawings As New List(Of DrawingObject)
        Public DisplayHeadings As Boolean = True
        Public ActiveRow As Integer = 1, ActiveColumn As Integer = 1
        Public Selected As Object
        Private Visibility As Integer = -1

        Public Sub New(ByVal book As Workbook, ByVal name As String)
            Me.Book = book : Me.Name = name
        End Sub

        Public Function Row(ByVal r As Integer) As Row
            While Rows.Count < r
                Rows.Add(New Row)
            End While
            Return Rows(r - 1)
        End Function

        Public Function Cell(ByVal r As Integer, ByVal c As Integer) As Object
            If r > Rows.Count OrElse c > Rows(r - 1).Cells.Count Then Return Nothing
            Return Rows(r - 1).Cells(c - 1)
        End Function

        Public Sub SetCell(ByVal r As Integer, ByVal c As Integer, ByVal value As Object)
            Dim cells = Row(r).Cells
            While cells.Count < c
                cells.Add(Nothing)
            End While
            cells(c - 1) = value
            Host.Say(Name & "!" & Address(r, c) & " = " & Host.Show(value))
        End Sub

        Public Shared Function Address(ByVal r As Integer, ByVal c As Integer) As String
            Dim letters = ""
            While c > 0
                letters = Chr(65 + (c - 1) Mod 26) & letters
                c = (c - 1) \ 26
            End While
            Return letters & r
        End Function

        Public Function ColumnWidth(ByVal c As Integer) As Double
            Return If(Widths.ContainsKey(c), Widths(c), 8.43)
        End Function

        Public Sub InsertRows(ByVal at As Integer, ByVal count As Integer)
            Row(at - 1)
            For i = 1 To count
                Rows.Insert(at - 1, New Row)
            Next
            If Table IsNot Nothing AndAlso at >= 2 AndAlso at <= Table.DataRows + 1 Then Table.DataRows += count
            Host.Say(Name & ": " & count & " row(s) inserted at row " & at)
        End Sub

        Public Sub DeleteRows(ByVal at As Integer, ByVal count As Integer)
            count = Math.Max(0, Math.Min(count, Rows.Count - at + 1))
            Rows.RemoveRange(at - 1, count)
            If Table IsNot Nothing AndAlso at >= 2 Then
                Table.DataRows -= Math.Max(0, Math.Min(at + count - 1, Table.DataRows + 1) - at + 1)
            End If
            Host.Say(Name & ": " & count & " row(s) deleted at row " & at)
        End Sub

        Public Sub Activate()
            Book.ActiveSheet = Me
            Host.Say("sheet " & Name & " active")
            Host.SheetActivated(Me)
        End Sub

        Public Sub [Select]()
            Activate()
        End Sub

        Public Property Visible As Integer
            Get
                Return Visibility
            End Get
            Set(ByVal value As Integer)
                Visibility = value
                Host.Say("sheet " & Name & " visible = " & value)
            End Set
        End Property

        Public ReadOnly Property FilterMode As Boolean
            Get
                Return Table IsNot Nothing AndAlso Table.Criteria.Count > 0
            End Get
        End Property

        Public ReadOnly Property AutoFilter As Object
            Get
                If Table Is Nothing OrElse Not Table.FilterOn Then Return Nothing
                Return Table
            End Get
        End Property

        Public Sub ShowAllData()
            If Not FilterMode Then Throw Application.Fail("ShowAllData method of Worksheet class failed")
            Table.Criteria.Clear()
            Table.ApplyFilter()
        End Sub

        ''' <summary>
        ''' A sheet holds at most one table here, and ListObject's constructor names it after its
        ''' sheet; Excel allows several tables on a sheet, each with its own name.
        ''' </summary>
        Public Function ListObjects(ByVal name As String) As ListObject
            If Table Is Nothing OrElse Not String.Equals(Table.Name, name, StringComparison.OrdinalIgnoreCase) Then Throw Application.Fail("No table " & name & " on " & Me.Name)
            Return Table
        End Function

        Public Function ChartObjects(ByVal name As String) As ChartObject
            Dim c = Charts.Find(Function(x) x.Name = name)
            If c Is Nothing Then Throw Application.Fail("No chart object " & name)
            Return c
        End Function

        ''' <summary>A1, A1:B2, 2:250, names, Sheet!A1, Table[], Table[Col] and Table[[#All],[Col]].</summary>
        Public Function Range(ByVal address As String) As Range
            ' Whole-column references such as A:A and comma-separated unions are not parsed and
            ' raise 1004 here, though Excel accepts both.
            Dim text = address.TrimStart("="c).Replace("$", "")
            Dim sheet = Me
            Dim bang = text.LastIndexOf("!"c)
            If bang > 0 AndAlso Not text.Substring(0, bang).Contains("[[") Then
                sheet = Book.Sheets(Regex.Replace(text.Substring(0, bang), "^'?(\[[^\]]*\])?|'$", ""))
                text = text.Substring(bang + 1)
            End If
            Dim m = Regex.Match(text, "^(\w+)\[(.*)\]$")
            If m.Success Then
                Dim table = Book.Table(m.Groups(1).Value)
                Dim spec = m.Groups(2).Value
                Dim all = spec.Contains("#All")
                Dim col = Regex.Match(spec, "([^\[\],#]+)\]?$")
                Dim top = If(all, 1, 2), bottom = table.DataRows + 1
                If Not col.Success OrElse spec.EndsWith("[#All]") Then Return New Range(table.Sheet, top, 1, bottom, table.Columns)
                Dim c = table.ColumnOf(col.Groups(1).Value)
                Return New Range(table.Sheet, top, c, bottom, c)
            End If
            Dim rows = Regex.Match(text, "^(\d+):(\d+)$")
            If rows.Success Then Return New Range(sheet, CInt(rows.Groups(1).Value), 1, CInt(rows.Groups(2).Value), Range.MaxColumn)
            Dim cells = Regex.Match(text, "^([A-Za-z]+)(\d+)(?::([A-Za-z]+)(\d+))?$")
            If cells.Success Then
                Dim c1 = ColumnNumber(cells.Groups(1).Value), r1 = CInt(cells.Groups(2).Value)
                If Not cells.Groups(3).Success Then Return New Range(sheet, r1, c1, r1, c1)
                Return New Range(sheet, r1, c1, CInt(cells.Groups(4).Value), ColumnNumber(cells.Groups(3).Value))
            End If
            For Each n In Book.Names.List
                If String.Equals(n.Name, text, StringComparison.OrdinalIgnoreCase) Then Return Range(CStr(n.Value))
            Next
            Throw Application.Fail("Method 'Range' of object '_Global' failed: " & address)
        End Function

        Private Shared Function ColumnNumber(ByVal letters As String) As Integer
            Dim n = 0
            For Each ch In letters.ToUpperInvariant()
                n = n * 26 + Asc(ch) - 64
            Next
            Return n
        End Function
    End Class

    Public Class Range
        Implements Collections.IEnumerable
        Public Const MaxColumn As Integer = 16384, MaxRow As Integer = 1048576
        Public ReadOnly Sheet As Worksheet
        Public ReadOnly R1, C1, R2, C2 As Integer
        Private ReadOnly CountMode As Integer   ' 0 cells, 1 rows, 2 columns

        Public Sub New(ByVal sheet As Worksheet, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer, Optional ByVal countMode As Integer = 0)
            Me.Sheet = sheet : Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2 : Me.CountMode = countMode
        End Sub

        Public Overrides Function ToString() As String
            Return Sheet.Name & "!" & Worksheet.Address(R1, C1) & If(R1 = R2 AndAlso C1 = C2, "", ":" & Worksheet.Address(R2, Math.Min(C2, 702)))
        End Function

        Public ReadOnly Property Row As Integer
            Get
                Return R1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return C1
            End Get
        End Property

        Public Property Value As Object
            Get
                ' Only the top-left cell is read; Excel returns a two-dimensional array for a
                ' range of several cells.
                Return Sheet.Cell(R1, C1)
            End Get
            Set(ByVal value As Object)
                For r = R1 To R2
                    For c = C1 To C2
                        Sheet.SetCell(r, c, value)
                    Next
                Next
            End Set
        End Property

        Public Function Offset(ByVal rows As Integer, ByVal columns As Integer) As Range
            Return New Range(Sheet, R1 + rows, C1 + columns, R2 + rows, C2 + columns)
        End Function

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(Sheet, R1, 1, R2, MaxColumn)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, 1, C1, MaxRow, C2)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, 1)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, 2)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Select Case CountMode
                    Case 1 : Return R2 - R1 + 1
                    Case 2 : Return C2 - C1 + 1
                    Case Else : Return (R2 - R1 + 1) * (C2 - C1 + 1)
                End Select
            End Get
        End Property

        Public Sub Insert()
            ' Always inserts whole rows R1 to R2, even for a range of a few cells; Excel shifts
            ' only that range's cells unless the range spans entire rows.
            Sheet.InsertRows(R1, R2 - R1 + 1)
        End Sub

        Public Sub Delete()
            ' Likewise deletes whole rows, where Excel removes only the cells of a partial range
            ' and shifts the rest up or left.
            Sheet.DeleteRows(R1, R2 - R1 + 1)
        End Sub

        ''' <summary>Width to the longest text in the column, in characters.</summary>
        Public Sub AutoFit()
            For c = C1 To C2
                Dim longest = 0
                ' Every row of the sheet is scanned, not only the range's rows; Excel's AutoFit on
                ' a partial range fits the column to that range's cells alone.
                For r = 1 To Sheet.Rows.Count
                    longest = Math.Max(longest, Host.Show(Sheet.Cell(r, c)).Length)
                Next
                ColumnWidthOf(c) = Math.Max(2, longest + 1)
            Next
        End Sub

        Private WriteOnly Property ColumnWidthOf(ByVal c As Integer) As Double
            Set(ByVal value As Double)
                Sheet.Widths(c) = value
                Host.Say(Sheet.Name & " column " & Worksheet.Address(1, c).TrimEnd("1"c) & " width = " & value)
            End Set
        End Property

        Public Property ColumnWidth As Double
            Get
                Return Sheet.ColumnWidth(C1)
            End Get
            Set(ByVal value As Double)
                For c = C1 To C2
                    ColumnWidthOf(c) = value
                Next
            End Set
        End Property

        Public Property RowHeight As Double
            Get
                Return Sheet.Row(R1).Height
            End Get
            Set(ByVal value As Double)
                For r = R1 To R2
                    Sheet.Row(r).Height = value
                Next
                Host.Say(Sheet.Name & " rows " & R1 & ":" & R2 & " height = " & value)
            End Set
        End Property

        Public ReadOnly Property ListObject As ListObject
            Get
                Dim t = Sheet.Table
                If t IsNot Nothing AndAlso R1 <= t.DataRows + 1 AndAlso C1 <= t.Columns Then Return t
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property CurrentRegion As Range
            Get
                ' Without a table this spans from A1 to the last stored row and the widest row's
                ' last column. It is not Excel's region bounded by blank rows and columns around
                ' the cell.
                If ListObject IsNot Nothing Then Return ListObject.Range
                Return New Range(Sheet, 1, 1, Math.Max(1, Sheet.Rows.Count), Math.Max(1, Sheet.Rows.Max(Function(x) x.Cells.Count)))
            End Get
        End Property

        Public Sub [Select]()
            If Sheet IsNot Host.Application.ActiveSheet Then Throw Application.Fail("Select method of Range class failed")
            Sheet.ActiveRow = R1 : Sheet.ActiveColumn = C1
            Host.Application.Selection = Me
            Host.Say("selected " & ToString())
        End Sub

        Public Function GetEnumerator() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Dim cells As New List(Of Range)
            For r = R1 To R2
                For c = C1 To C2
                    cells.Add(New Range(Sheet, r, c, r, c))
                Next
            Next
            Return cells.GetEnumerator()
        End Function

        ''' <summary>No argument switches the arrows; a field without criteria clears it.</summary>
        Public Sub AutoFilter(Optional ByVal Field As Object = Nothing, Optional ByVal Criteria1 As Object = Nothing, Optional ByVal [Operator] As Object = 1,
                              Optional ByVal Criteria2 As Object = Nothing, Optional ByVal VisibleDropDown As Object = True)
            Dim t = If(ListObject, Sheet.Table)
            If t Is Nothing Then Throw Application.Fail("AutoFilter method of Range class failed")
            If Field Is Nothing Then
                t.FilterOn = Not t.FilterOn
                t.Criteria.Clear()
                Host.Say(Sheet.Name & " filter arrows " & If(t.FilterOn, "on", "off"))
            Else
                t.FilterOn = True
                If Criteria1 Is Nothing Then
                    t.Criteria.Remove(CInt(Field))
                Else
                    ' Operators other than 2 (xlOr) all combine as And in ApplyFilter, so Excel's
                    ' top-ten, value-list and other operators are not reproduced.
                    t.Criteria(CInt(Field)) = {CStr(Criteria1), CStr(If(Criteria2, "")), CStr([Operator])}
                End If
                If Not CBool(VisibleDropDown) Then t.HiddenDropDowns.Add(CInt(Field))
                Host.Say(Sheet.Name & " filter field " & Field & ": " & If(Criteria1 Is Nothing, "cleared", Criteria1 & If(Criteria2 Is Nothing, "", If(CInt([Operator]) = 1, " and ", " or ") & Criteria2)) & If(CBool(VisibleDropDown), "", ", arrow hidden"))
            End If
            t.ApplyFilter()
        End Sub
    End Class

    Public Class ListObject
        Public ReadOnly Name As String
        Public ReadOnly Sheet As Worksheet
        Public Columns, DataRows As Integer
        Public FilterOn As Boolean = True
        Public ReadOnly Criteria As New Dictionary(Of Integer, String())
        Public ReadOnly HiddenDropDowns As New HashSet(Of Integer)
        Public ReadOnly ListRows As ListRows
        Public ReadOnly Sort As Sort

        Public Sub New(ByVal sheet As Worksheet, ByVal columns As Integer, ByVal dataRows As Integer)
            Me.Sheet = sheet : Name = sheet.Name : Me.Columns = columns : Me.DataRows = dataRows
            ListRows = New ListRows(Me) : Sort = New Sort(Me)
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range(Sheet, 1, 1, DataRows + 1, Columns)
            End Get
        End Property

        Public ReadOnly Property DataBodyRange As Range
            Get
                Return New Range(Sheet, 2, 1, DataRows + 1, Columns)
            End Get
        End Property

        Public ReadOnly Property HeaderRowRange As Range
            Get
                Return New Range(Sheet, 1, 1, 1, Columns)
            End Get
        End Property

        Public Function ColumnOf(ByVal header As String) As Integer
            For c = 1 To Columns
                If String.Equals(Host.Show(Sheet.Cell(1, c)), header, StringComparison.OrdinalIgnoreCase) Then Return c
            Next
            Throw Application.Fail("No column " & header & " in table " & Name)
        End Function

        ''' <summary>Hides each data row that fails a field's criteria: =text, wildcards * and ?, &lt;&gt;text.</summary>
        Public Sub ApplyFilter()
            Dim hidden = 0
            For r = 2 To DataRows + 1
                Dim shown = True
                For Each kv In Criteria
                    Dim cell = Host.Show(Sheet.Cell(r, kv.Key))
                    Dim one = Matches(cell, kv.Value(0))
                    If kv.Value(1) <> "" Then one = If(kv.Value(2) = "2", one Or Matches(cell, kv.Value(1)), one And Matches(cell, kv.Value(1)))
                    shown = shown And one
                Next
                Sheet.Row(r).Hidden = Not shown
                If Not shown Then hidden += 1
            Next
            If Criteria.Count > 0 Then Host.Say(Sheet.Name & ": " & hidden & " row(s) hidden by the filter")
        End Sub

        Private Shared Function Matches(ByVal cell As String, ByVal criteria As String) As Boolean
            Dim negate = criteria.StartsWith("<>")
            ' Criteria starting with >, <, >= or <= are matched as literal text here, while Excel
            ' compares them with the cell's value.
            Dim pattern = If(negate, criteria.Substring(2), criteria.TrimStart("="c))
            Dim likePattern = Regex.Replace(pattern, "[\[\]#]", "[$0]")
            Dim found = cell.ToUpperInvariant() Like likePattern.ToUpperInvariant()
            Return found <> negate
        End Function
    End Class

    Public Class ListRows
        Private ReadOnly Table As ListObject

        Public Sub New(ByVal table As ListObject)
            Me.Table = table
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As ListRow
            Get
                If index < 1 OrElse index > Table.DataRows Then Throw Application.Fail("No list row " & index)
                Return New ListRow With {.Range = New Range(Table.Sheet, index + 1, 1, index + 1, Table.Columns)}
            End Get
        End Property

        Public Function Add(Optional ByVal Position As Object = Nothing, Optional ByVal AlwaysInsert As Object = Nothing) As ListRow
            Dim p = If(Position Is Nothing, Table.DataRows + 1, CInt(Position))
            If p < 1 OrElse p > Table.DataRows + 1 Then Throw Application.Fail("Add method of ListRows class failed")
            Table.Sheet.Row(p)
            Table.Sheet.Rows.Insert(p, New Row)
            Table.DataRows += 1
            Host.Say(Table.Name & ": table row added at position " & p)
            Return Item(p)
        End Function
    End Class

    Public Class ListRow
        Public Range As Range
    End Class

    Public Class Sort
        Private ReadOnly Table As ListObject
        Public ReadOnly SortFields As New SortFields

        Public Sub New(ByVal table As ListObject)
            Me.Table = table
        End Sub

        ''' <summary>Reorders the data rows, numbers before text before blanks, by each key in turn.</summary>
        Public Sub Apply()
            ' Whole sheet rows move, so cells to the right of the table travel with them; Excel's
            ' table sort moves only the table's columns.
            Dim body = Table.Sheet.Rows.GetRange(1, Table.DataRows)
            Dim order = body.OrderBy(Function(r) 0)
            For Each key In SortFields.Keys
                Dim k = key
                Dim rank = Function(r As Row) As String
                               Dim v = If(k.Item1 <= r.Cells.Count, r.Cells(k.Item1 - 1), Nothing)
                               ' Booleans rank as numbers here because CDbl gives -1 or 0, and in
                               ' descending order blanks come first. Excel ranks logical values
                               ' after text and keeps blanks last in either order.
                               Return If(v Is Nothing, "2", If(TypeOf v Is String, "1" & CStr(v).ToUpperInvariant(), "0" & CDbl(v).ToString("000000000000.000000", Globalization.CultureInfo.InvariantCulture)))
                           End Function
                order = If(k.Item2 = 2, order.ThenByDescending(rank, StringComparer.Ordinal), order.ThenBy(rank, StringComparer.Ordinal))
            Next
            Dim sorted = order.ToList()
            Table.Sheet.Rows.RemoveRange(1, Table.DataRows)
            Table.Sheet.Rows.InsertRange(1, sorted)
            Table.ApplyFilter()
            Host.Say(Table.Name & " sorted by " & String.Join(", ", SortFields.Keys.Select(Function(k) Host.Show(Table.Sheet.Cell(1, k.Item1)))))
        End Sub
    End Class

    Public Class SortFields
        Public ReadOnly Keys As New List(Of Tuple(Of Integer, Integer))

        Public Sub Clear()
            Keys.Clear()
        End Sub

        Public Sub Add(ByVal Key As Range, Optional ByVal SortOn As Object = 0, Optional ByVal Order As Object = 1)
            ' SortOn is stored nowhere, so a sort by cell colour, font colour or icon behaves as a
            ' sort on values.
            Keys.Add(Tuple.Create(Key.Column, CInt(Order)))
        End Sub
    End Class

    Public Class ChartObject
        Public ReadOnly Name As String
        Public ReadOnly Sheet As Worksheet
        Public ReadOnly Chart As Chart
        Private TopValue As Double

        Public Sub New(ByVal sheet As Worksheet, ByVal name As String)
            Me.Sheet = sheet : Me.Name = name : Chart = New Chart(Me)
        End Sub

        Public Property Top As Double
            Get
                Return TopValue
            End Get
            Set(ByVal value As Double)
                TopValue = value
                Host.Say(Name & " top = " & value)
            End Set
        End Property

        Public Sub Activate()
            Host.Application.Selection = New ChartArea(Me)
            Host.Application.ActiveChart = Chart
            Host.Say(Name & " activated")
        End Sub
    End Class

    ''' <summary>The selection while a chart is active.</summary>
    Public Class ChartArea
        Public ReadOnly Owner As ChartObject

        Public Sub New(ByVal owner As ChartObject)
            Me.Owner = owner
        End Sub

        Public Property Top As Double
            Get
                Return Owner.Top
            End Get
            Set(ByVal value As Double)
                Owner.Top = value
            End Set
        End Property
    End Class

    Public Class Chart
        Public ReadOnly Owner As ChartObject
        Public ReadOnly DateAxis As New Axis
        Public ReadOnly PlotArea As New PlotArea
        Public ReadOnly Series As New List(Of Series)
        Private Protect As Boolean

        Public Sub New(ByVal owner As ChartObject)
            Me.Owner = owner
        End Sub

        Public Function Axes(ByVal type As Integer) As Axis
            ' Only axis type 1 (xlCategory) exists here; type 2, Excel's value axis, raises 1004.
            If type <> 1 Then Throw Application.Fail("Only the date axis (1) is held")
            Return DateAxis
        End Function

        Public Function SeriesCollection(ByVal name As String) As Series
            Dim s = Series.Find(Function(x) x.Name = name)
            If s Is Nothing Then Throw Application.Fail("No series " & name)
            Return s
        End Function

        Public Property ProtectSelection As Boolean
            Get
                Return Protect
            End Get
            Set(ByVal value As Boolean)
                Protect = value
                Host.Say(Owner.Name & " ProtectSelection = " & value)
            End Set
        End Property
    End Class

    Public Class Axis
        ''' <summary>
        ''' Both scales start at 0 and never follow the data; Excel computes automatic minimum and
        ''' maximum values from the plotted dates until they are set.
        ''' </summary>
        Friend MinValue, MaxValue As Double

        Public Property MinimumScale As Double
            Get
                Return MinValue
            End Get
            Set(ByVal value As Double)
                MinValue = value
                Host.Say("date axis minimum = " & Host.Show(value))
            End Set
        End Property

        Public Property MaximumScale As Double
            Get
                Return MaxValue
            End Get
            Set(ByVal value As Double)
                MaxValue = value
                Host.Say("date axis maximum = " & Host.Show(value))
            End Set
        End Property
    End Class

    Public Class PlotArea
        Private TopValue As Double

        Public Sub [Select]()
            Host.Application.Selection = Me
        End Sub

        Public Property Top As Double
            Get
                Return TopValue
            End Get
            Set(ByVal value As Double)
                TopValue = value
                Host.Say("plot area top = " & value)
            End Set
        End Property
    End Class

    Public Class Series
        Public ReadOnly Name As String
        Public ReadOnly Labels As New List(Of DataLabel)
        Public ErrorBars As String

        Public Sub New(ByVal name As String, ByVal points As Integer)
            Me.Name = name
            For i = 1 To points
                Labels.Add(New DataLabel With {.Owner = Me, .Index = i})
            Next
        End Sub

        Public Sub ErrorBar(ByVal Direction As Integer, ByVal Include As Integer, ByVal Type As Integer, Optional ByVal Amount As Object = Nothing, Optional ByVal MinusValues As Object = Nothing)
            ErrorBars = String.Format("direction {0}, include {1}, type {2}, plus {3}, minus {4}", Direction, Include, Type, Amount, MinusValues)
            Host.Say("series " & Name & " error bars: " & ErrorBars)
        End Sub

        Public Function Points(ByVal index As Integer) As Point
            If index < 1 OrElse index > Labels.Count Then Throw Application.Fail("No point " & index & " in series " & Name)
            Return New Point With {.DataLabel = Labels(index - 1)}
        End Function
    End Class

    Public Class Point
        Public DataLabel As DataLabel
    End Class

    Public Class DataLabel
        Public Owner As Series
        Public Index As Integer
        Private Formula As String = ""

        Public Property Text As String
            Get
                Return Formula
            End Get
            Set(ByVal value As String)
                Formula = value
                Host.Say("series " & Owner.Name & " point " & Index & " label = " & value)
            End Set
        End Property
    End Class

    Public Class DrawingObject
        Public Type As Integer
        Public Anchor1, Anchor2 As String
        Public Text As String
        Public Patterns As Object()

        Public Overrides Function ToString() As String
            Return "drawing object of type " & Type & " at " & Anchor1
        End Function
    End Class

    Public Class CommandBars
        Public ReadOnly Bars As New List(Of CommandBar)

        Public Sub New()
            ' Only three built-in bars exist here, each with four controls; Excel has many more
            ' built-in bars, so other built-in names fail here.
            For Each name In {"Cell", "Row", "Column"}
                Dim bar As New CommandBar With {.Name = name, .BuiltIn = True}
                bar.Fill()
                Bars.Add(bar)
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As CommandBar
            Get
                Dim b = Bars.Find(Function(x) x.Name = name)
                If b Is Nothing Then Throw Application.Fail("No command bar " & name)
                Return b
            End Get
        End Property

        Public Function Add(Optional ByVal Name As Object = Nothing, Optional ByVal Position As Object = 1, Optional ByVal MenuBar As Object = False, Optional ByVal Temporary As Object = False) As CommandBar
            If Bars.Exists(Function(x) x.Name = CStr(Name)) Then Throw Application.Fail("A command bar named " & Name & " exists")
            Dim bar As New CommandBar With {.Name = CStr(Name), .Position = CInt(Position)}
            Bars.Add(bar)
            Host.Say("command bar " & bar.Name & " added")
            Return bar
        End Function
    End Class

    Public Class CommandBar
        Public Name As String
        Public BuiltIn As Boolean
        Public Position As Integer
        Public ReadOnly Controls As New CommandBarControls With {.Owner = Me}
        Private Shown As Boolean

        ''' <summary>Gives a built-in bar back its built-in controls (Row holds Row Height, ID 541).</summary>
        Public Sub Reset()
            Fill()
            Host.Say("command bar " & Name & " reset")
        End Sub

        Friend Sub Fill()
            Controls.List.Clear()
            If BuiltIn Then
                For Each c In {"Cut:21", "Copy:19", "Paste:22", If(Name = "Row", "Row Height...:541", "Format Cells...:855")}
                    Controls.List.Add(New CommandBarControl With {.Caption = c.Split(":"c)(0), .ID = CInt(c.Split(":"c)(1))})
                Next
            End If
        End Sub

        Public Sub Delete()
            Host.Application.CommandBars.Bars.Remove(Me)
            Host.Say("command bar " & Name & " deleted")
        End Sub

        Public Function FindControl(Optional ByVal Type As Object = Nothing, Optional ByVal ID As Object = Nothing) As CommandBarControl
            ' Type is ignored here, and only this bar's top-level controls are searched by ID;
            ' Excel also filters by control type when one is given.
            Return Controls.List.Find(Function(c) c.ID = CInt(ID))
        End Function

        Public Sub ShowPopup()
            Host.Say("popup " & Name & " shown:" & Controls.Describe("  "))
        End Sub

        Public Property Visible As Boolean
            Get
                Return Shown
            End Get
            Set(ByVal value As Boolean)
                Shown = value
                Host.Say("command bar " & Name & " visible = " & value)
            End Set
        End Property
    End Class

    Public Class CommandBarControls
        Public Owner As Object
        Public ReadOnly List As New List(Of CommandBarControl)

        Default Public ReadOnly Property Item(ByVal index As Integer) As CommandBarControl
            Get
                Return List(index - 1)
            End Get
        End Property

        Public Function Add(Optional ByVal Type As Object = 1, Optional ByVal Id As Object = 1, Optional ByVal Parameter As Object = Nothing,
                            Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = False) As CommandBarControl
            ' The Id argument is ignored, so the new control has ID 0 and no caption; in Excel,
            ' the Id of a built-in control adds that built-in control.
            Dim c As New CommandBarControl With {.Type = CInt(Type)}
            List.Insert(If(Before Is Nothing, List.Count, CInt(Before) - 1), c)
            Host.Say("control added to " & Owner.Name & If(Before Is Nothing, "", " before " & Before))
            Return c
        End Function

        Public Function Describe(ByVal indent As String) As String
            Dim text = ""
            For Each c In List
                text &= vbLf & indent & If(c.BeginGroup, "---- ", "") & c.Caption & If(c.Enabled, "", " (disabled)") &
                    If(c.OnAction = "", "", " -> " & c.OnAction) & If(c.Controls.List.Count > 0, c.Controls.Describe(indent & "  "), "")
            Next
            Return text
        End Function
    End Class

    Public Class CommandBarControl
        Public Type As Integer = 1
        Public ID, FaceId, Style As Integer
        Public Caption As String = ""
        Public OnAction As String = ""
        Public TooltipText As String = ""
        Public BeginGroup As Boolean
        Public ReadOnly Controls As New CommandBarControls With {.Owner = Me}
        Private Active As Boolean = True

        Public ReadOnly Property Name As String
            Get
                Return Caption
            End Get
        End Property

        Public Property Enabled As Boolean
            Get
                Return Active
            End Get
            Set(ByVal value As Boolean)
                Active = value
                Host.Say("control " & Caption & " enabled = " & value)
            End Set
        End Property
    End Class

    Public Class AddIns
        Public ReadOnly List As New List(Of AddIn)

        Public Function Add(ByVal fileName As String) As AddIn
            Dim a As New AddIn With {.FullName = fileName}
            List.Add(a)
            Host.Say("add-in listed: " & fileName)
            Return a
        End Function
    End Class

    Public Class AddIn
        Public FullName As String
        Private IsInstalled As Boolean

        Public Property Installed As Boolean
            Get
                Return IsInstalled
            End Get
            Set(ByVal value As Boolean)
                IsInstalled = value
                Host.Say("add-in " & FullName & " installed = " & value)
            End Set
        End Property
    End Class

    Public Class AutoRecover
        Public Time As Integer = 10
        Private IsEnabled As Boolean

        Public Property Enabled As Boolean
            Get
                Return IsEnabled
            End Get
            Set(ByVal value As Boolean)
                IsEnabled = value
                Host.Say("AutoRecover enabled = " & value)
            End Set
        End Property
    End Class

    Public Class ErrorCheckingOptions
        Private Checking As Boolean = True

        Public Property BackgroundChecking As Boolean
            Get
                Return Checking
            End Get
            Set(ByVal value As Boolean)
                Checking = value
                Host.Say("background error checking = " & value)
            End Set
        End Property
    End Class

End Namespace
