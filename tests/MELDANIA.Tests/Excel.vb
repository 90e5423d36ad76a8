Imports System.Windows.Forms

''' <summary>
''' Joins the add-in as the host does: loads MELDANIA.dna once (AutoOpen), opens a workbook written
''' for the test (ON.WINDOW), and answers the dialogs the add-in shows, keeping their texts.
''' </summary>
Public Module Excel
    Private Loaded As Boolean
    Private Answering As Timer
    Public ReadOnly Said As New List(Of String)

    Public ReadOnly Property XLApp As ExcelStandIn.Application
        Get
            Return Host.Application
        End Get
    End Property

    ''' <summary>Opens a workbook of the sample's sheets, with its lines replaced or added.</summary>
    Public Function Open(ByVal name As String, ParamArray ByVal lines As String()) As Workbook
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "meldania-tests")
        IO.Directory.CreateDirectory(folder)
        Dim path = IO.Path.Combine(folder, name)
        IO.File.WriteAllLines(path, lines.Select(Function(l) l.Replace("|", vbTab)))
        Return Host.Open(path)
    End Function

    ''' <summary>Loads MELDANIA.dna once, as the host does at start.</summary>
    Public Sub Load()
        If Loaded Then Return
        Host.Out = IO.TextWriter.Null
        Host.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MELDANIA.dna"))
        Loaded = True
    End Sub

    ''' <summary>A workbook like the sample: Gantt, Milestone, Action, Resource, Contact and Settings.</summary>
    Public Function OpenPlan(Optional ByVal name As String = "Plan.xlsm") As Workbook
        Return Open(name, PlanLines())
    End Function

    Public Function PlanLines() As String()
        Return IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plan.xlsm")).Select(Function(l) l.Replace(vbTab, "|")).ToArray()
    End Function

    Public Function Sheet(ByVal name As String) As Worksheet
        Return XLApp.ActiveWorkbook.Sheets(name)
    End Function

    ''' <summary>Adds copies of the table's first data row until it has that many data rows.</summary>
    Public Sub Grow(ByVal name As String, ByVal dataRows As Integer)
        Dim s = Sheet(name)
        While s.Table.DataRows < dataRows
            Dim copy As New Row
            copy.Cells.AddRange(s.Rows(1).Cells)
            s.Rows.Insert(s.Table.DataRows + 1, copy)
            s.Table.DataRows += 1
        End While
    End Sub

    ''' <summary>The first cells of the sheet's visible data rows.</summary>
    Public Function Visible(ByVal name As String) As String()
        Dim s = Sheet(name)
        Return Enumerable.Range(2, s.Table.DataRows).Where(Function(r) Not s.Row(r).Hidden).Select(Function(r) Host.Show(s.Cell(r, 1))).ToArray()
    End Function

    ''' <summary>Activates the sheet and selects a cell, as the user does before a command.</summary>
    Public Sub SelectCell(ByVal name As String, ByVal address As String)
        If XLApp.ActiveSheet IsNot Sheet(name) Then Sheet(name).Activate()
        Sheet(name).Range(address).Select()
    End Sub

    Public Function Ref(ByVal address As String) As ExcelReference
        Dim r = XLApp.Range(address)
        Return New ExcelReference(r.R1 - 1, r.R2 - 1, r.C1 - 1, r.C2 - 1, r.Sheet)
    End Function

    ''' <summary>Answers the next dialogs in order: a button's text, or text typed into an input box then OK.</summary>
    Public Sub Answer(ParamArray ByVal replies As String())
        Said.Clear()
        Dim queue As New Queue(Of String)(replies)
        Dim seen As New HashSet(Of Form)
        If Answering IsNot Nothing Then Answering.Dispose()
        Answering = New Timer With {.Interval = 50}
        AddHandler Answering.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso seen.Add(x)).ToList()
                                       Said.Add(Host.Describe(f))
                                       Dim reply = If(queue.Count > 0, queue.Dequeue(), "OK")
                                       Dim buttons = Controls(f).OfType(Of Button)()
                                       Dim button = buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = reply)
                                       If button Is Nothing Then
                                           Controls(f).OfType(Of TextBox)().First().Text = reply
                                           button = buttons.First(Function(b) b.Text.Replace("&", "") = "OK")
                                       End If
                                       f.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
                                   Next
                               End Sub
        Answering.Start()
    End Sub

    Private Function Controls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function
End Module

''' <summary>
''' The test classes' base: the add-in is loaded before a test method runs, as in Excel. Mono sets a
''' module's fields when it compiles a method that reads them, and InitModule's ask Excel for the
''' loaded add-in's path.
''' </summary>
Public MustInherit Class AddInTests
    Protected Sub New()
        Load()
    End Sub
End Class
