' STAND-IN for Excel as a program: loads the add-in through its .dna, opens a workbook file, then
' takes typed commands, one a line, until the end of input, and closes the add-in (AutoClose).
' The commands run on the Windows Forms thread, whose message loop keeps the add-in's forms alive.
Imports System.Collections.Concurrent
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Forms = System.Windows.Forms
Imports ExcelDna.Integration
Imports ExcelStandIn

Module Program
    Private ReadOnly Lines As New BlockingCollection(Of String)
    Private ReadOnly Seen As New HashSet(Of Form)
    Private WithEvents Pump As New Timer With {.Interval = 50}
    Private WithEvents Watch As New Timer With {.Interval = 100}

    ''' <summary>The add-in runs in a domain of its own, as under Excel-DNA, where no program is the entry assembly.</summary>
    <STAThread> Sub Main(ByVal args As String())
        If args.Length < 2 Then
            Console.WriteLine("usage: ExcelHost.exe MELDANIA.dna WORKBOOK < commands")
            Return
        End If
        Dim domain = AppDomain.CreateDomain("MELDANIA", Nothing, AppDomain.CurrentDomain.SetupInformation)
        domain.SetData("args", args)
        domain.DoCallBack(AddressOf Start)
    End Sub

    Private Sub Start()
        Dim args As String() = AppDomain.CurrentDomain.GetData("args")
        Watch.Start()
        Host.Load(args(0))
        Host.Open(args(1))
        Dim reader As New Threading.Thread(Sub()
                                               Dim line = Console.ReadLine()
                                               While line IsNot Nothing
                                                   Lines.Add(line)
                                                   line = Console.ReadLine()
                                               End While
                                               Lines.CompleteAdding()
                                           End Sub) With {.IsBackground = True}
        reader.Start()
        Pump.Start()
        Forms.Application.Run()
    End Sub

    ''' <summary>Prints each new window the add-in opens, dialogs included.</summary>
    Private Sub Watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watch.Tick
        For Each f In Forms.Application.OpenForms.Cast(Of Form).Where(Function(x) Seen.Add(x)).ToList()
            Console.WriteLine("  [window] " & Host.Describe(f))
        Next
    End Sub

    ''' <summary>Runs the next typed command; at the end of input, closes the add-in.</summary>
    Private Sub Pump_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Pump.Tick
        Dim line As String = Nothing
        If Lines.IsCompleted Then
            Pump.Stop()
            Host.Close()
            Forms.Application.ExitThread()
        ElseIf Lines.TryTake(line) Then
            Pump.Stop()
            Console.WriteLine("> " & line)
            Try
                Execute(line)
            Catch ex As Exception
                Console.WriteLine("  error: " & ex.Message)
            End Try
            Pump.Start()
        Else
            Host.RunDue()
        End If
    End Sub

    Private Sub Execute(ByVal line As String)
        Dim raw = Regex.Matches(line, """[^""]*""|\S+").Cast(Of Match).Select(Function(m) m.Value).ToList()
        If raw.Count = 0 OrElse raw(0).StartsWith("#") Then Return
        Dim words = raw.Select(Function(w) w.Trim(""""c)).ToList()
        Dim rest = words.Skip(2).ToArray()
        Dim app = Host.Application
        Select Case words(0).ToLowerInvariant()
            Case "open" : Host.Open(words(1))
            Case "sheet" : app.ActiveWorkbook.Sheets(words(1)).Activate()
            Case "select"
                If words(1) = "chart" Then app.ActiveSheet.Charts(0).Activate() Else app.Range(words(1)).Select()
            Case "run" : Host.Run(words(1), rest)
            Case "eval" : Console.WriteLine("  = " & Host.Show(Host.Evaluate(words(1), raw.Skip(2).Select(AddressOf Argument).ToArray())))
            Case "ribbon" : Host.PressRibbon(words(1))
            Case "control"
                Dim control = app.CommandBars(words(1)).Controls.List.First(Function(c) c.Caption = words(2))
                For Each caption In words.Skip(3)
                    control = control.Controls.List.First(Function(c) c.Caption = caption)
                Next
                If control.Enabled AndAlso control.OnAction <> "" Then Host.Run(control.OnAction)
            Case "menu"
                Dim menu = CApi.MenuBars(CInt(words(1))).First(Function(m) m.Name = words(2))
                Dim command = menu.Items.First(Function(c) c.Name = words(3))
                If menu.Enabled AndAlso command.Enabled AndAlso command.Macro <> "" Then Host.Run(command.Macro)
            Case "key" : Host.PressKey(words(1))
            Case "wait" : Host.Wait(CDbl(words(1)))
            Case "print" : Print(words(1))
            Case Else : Console.WriteLine("  commands: open FILE | sheet NAME | select A1|A1:B2|chart | run MACRO [ARG...] | eval FUNCTION [ARG...] | ribbon ID | control BAR CAPTION... | menu BAR MENU COMMAND | key KEY | wait SECONDS | print SHEET|names|toolbars|menus|bars|chart|status")
        End Select
    End Sub

    ''' <summary>"text", numbers, TRUE/FALSE, or a reference: A1, Sheet!A1, A1:B2, Table[Column].</summary>
    Private Function Argument(ByVal word As String) As Object
        Dim number As Double
        If word.StartsWith("""") Then Return word.Trim(""""c)
        ' Only upper-case TRUE and FALSE become Booleans here, while Excel reads them in any case;
        ' this stub takes other spellings as references.
        If word = "TRUE" OrElse word = "FALSE" Then Return word = "TRUE"
        ' Numbers are read with the invariant culture, so "1,5" is not a number here whatever the
        ' locale, while Excel's formula bar uses the local decimal separator.
        If Double.TryParse(word, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then Return number
        Dim r = Host.Application.Range(word)
        Return New ExcelReference(r.R1 - 1, r.R2 - 1, r.C1 - 1, r.C2 - 1, r.Sheet)
    End Function

    Private Sub Print(ByVal what As String)
        Dim app = Host.Application
        Select Case what.ToLowerInvariant()
            Case "names"
                For Each n In app.ActiveWorkbook.Names.List
                    Console.WriteLine("  " & n.Name & " " & CStr(n.Value) & If(n.Comment = "", "", " '" & n.Comment & "'") & If(n.Visible, "", " (hidden)"))
                Next
            Case "toolbars"
                For Each bar In CApi.Toolbars
                    Console.WriteLine("  " & bar.Key & ": " & String.Join(", ", bar.Value.Select(Function(t) Host.Show(t(0)) & "=" & Host.Show(t(1)))))
                Next
            Case "menus"
                For Each bar In CApi.MenuBars
                    Console.WriteLine("  bar " & bar.Key & If(bar.Key = CApi.ActiveBar, " (active)", ""))
                    For Each m In bar.Value
                        Console.WriteLine("    " & m.Name & If(m.Enabled, "", " (disabled)") & ": " & String.Join(", ", m.Items.Select(Function(c) c.Name & If(c.Enabled, "", " (disabled)") & If(c.Checked, " (checked)", "") & If(c.Macro = "", "", " -> " & c.Macro))))
                    Next
                Next
            Case "bars"
                For Each bar In app.CommandBars.Bars
                    Console.WriteLine("  " & bar.Name & ":" & bar.Controls.Describe("    "))
                Next
            Case "chart"
                For Each c In app.ActiveWorkbook.SheetList.SelectMany(Function(s) s.Charts)
                    Console.WriteLine("  " & c.Name & " on " & c.Sheet.Name & ": date axis " & Host.Show(c.Chart.DateAxis.MinimumScale) & " to " & Host.Show(c.Chart.DateAxis.MaximumScale) & ", top " & c.Top & If(c.Chart.ProtectSelection, ", protected", ""))
                    For Each s In c.Chart.Series
                        Console.WriteLine("    " & s.Name & " (" & s.Labels.Count & " points) error bars: " & s.ErrorBars & " labels: " & String.Join(" ", s.Labels.Select(Function(l) l.Text)))
                    Next
                Next
            Case "status" : Console.WriteLine("  status bar: " & CApi.StatusText)
            Case Else
                Dim sheet = app.ActiveWorkbook.Sheets(what)
                For r = 1 To sheet.Rows.Count
                    If Not sheet.Rows(r - 1).Hidden Then Console.WriteLine("  " & r & ": " & String.Join(" | ", sheet.Rows(r - 1).Cells.Select(AddressOf Host.Show)))
                Next
        End Select
    End Sub
End Module
