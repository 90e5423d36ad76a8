' STAND-IN for Excel-DNA's ExcelDna.Integration (no registry serves it): only the members that
' MELDANIA calls. XlCall.Excel and ExcelDnaUtil.Application hand on to the Excel stand-in
' (ExcelStandIn namespace, Excel.vb and Host.vb beside this file).
Namespace ExcelDna.Integration

    <AttributeUsage(AttributeTargets.Method)> Public Class ExcelFunctionAttribute
        Inherits Attribute
        Public IsHidden, IsMacroType, IsVolatile As Boolean
        Public Category, Description As String
    End Class

    <AttributeUsage(AttributeTargets.Parameter)> Public Class ExcelArgumentAttribute
        Inherits Attribute
        Public AllowReference As Boolean
    End Class

    <AttributeUsage(AttributeTargets.Method)> Public Class ExcelCommandAttribute
        Inherits Attribute
    End Class

    Public Enum ExcelError
        ExcelErrorNull = 0
        ExcelErrorDiv0 = 7
        ExcelErrorValue = 15
        ExcelErrorRef = 23
        ExcelErrorName = 29
        ExcelErrorNum = 36
        ExcelErrorNA = 42
    End Enum

    Public NotInheritable Class ExcelEmpty
        Public Shared ReadOnly Value As New ExcelEmpty
        Private Sub New()
        End Sub
    End Class

    ''' <summary>A block of cells, zero-based, on a sheet (the active one when none is given).</summary>
    Public Class ExcelReference
        Public ReadOnly RowFirst, RowLast, ColumnFirst, ColumnLast As Integer
        Public ReadOnly Sheet As ExcelStandIn.Worksheet

        Public Sub New(ByVal row As Integer, ByVal column As Integer)
            Me.New(row, row, column, column, ExcelStandIn.Host.Application.ActiveSheet)
        End Sub

        Public Sub New(ByVal rowFirst As Integer, ByVal rowLast As Integer, ByVal columnFirst As Integer, ByVal columnLast As Integer, ByVal sheet As ExcelStandIn.Worksheet)
            Me.RowFirst = rowFirst : Me.RowLast = rowLast : Me.ColumnFirst = columnFirst : Me.ColumnLast = columnLast : Me.Sheet = sheet
        End Sub

        Public Function ToRange() As ExcelStandIn.Range
            Return New ExcelStandIn.Range(Sheet, RowFirst + 1, ColumnFirst + 1, RowLast + 1, ColumnLast + 1)
        End Function

        Public Function SetValue(ByVal value As Object) As Boolean
            ToRange().Value = value
            ' This stub always returns True, while Excel-DNA returns whether Excel accepted the
            ' set.
            Return True
        End Function

        Public Function GetValue() As Object
            Return ToRange().Value
        End Function
    End Class

    Public Class XlCallException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Interface IExcelAddIn
        Sub AutoOpen()
        Sub AutoClose()
    End Interface

    Public Class ExcelDnaUtil
        Public Shared ReadOnly Property Application As Object
            Get
                Return ExcelStandIn.Host.Application
            End Get
        End Property
    End Class

    ''' <summary>C API entry. Commands (xlc, flag &amp;H8000) throw when they fail; functions return an ExcelError.</summary>
    Public Class XlCall
        Public Const xlCommand As Integer = &H8000
        Public Const xlGetName As Integer = &H4000 + 1
        ''' <summary>
        ''' These numbers are not the Excel C API's own; in the C API, for one, xlfCaller is 89.
        ''' </summary>
        Public Const xlfCaller As Integer = 1, xlfTextref As Integer = 2, xlfVolatile As Integer = 3, xlfGetCell As Integer = 4,
            xlfSubtotal As Integer = 5, xlfGetDocument As Integer = 6, xlfNow As Integer = 7, xlfAddToolbar As Integer = 8,
            xlfDeleteToolbar As Integer = 9, xlfGetTool As Integer = 10, xlfGetBar As Integer = 11, xlfAddBar As Integer = 12,
            xlfShowBar As Integer = 13, xlfAddMenu As Integer = 14, xlfAddCommand As Integer = 15, xlfEnableCommand As Integer = 16,
            xlfRenameCommand As Integer = 17, xlfCheckCommand As Integer = 18, xlfInput As Integer = 19, xlfCreateObject As Integer = 20
        Public Const xlcWorkbookActivate As Integer = xlCommand + 1, xlcOnSheet As Integer = xlCommand + 2, xlcOnWindow As Integer = xlCommand + 3,
            xlcOnTime As Integer = xlCommand + 4, xlcOnKey As Integer = xlCommand + 5, xlcMessage As Integer = xlCommand + 6,
            xlcAddTool As Integer = xlCommand + 7, xlcShowToolbar As Integer = xlCommand + 8, xlcDeleteTool As Integer = xlCommand + 9,
            xlcSelect As Integer = xlCommand + 10, xlcPatterns As Integer = xlCommand + 11

        Public Shared Function Excel(ByVal xlFunction As Integer, ParamArray ByVal parameters As Object()) As Object
            Try
                Return ExcelStandIn.CApi.Call(xlFunction, parameters)
            Catch ex As Exception When (xlFunction And xlCommand) = 0
                Return ExcelError.ExcelErrorValue
            Catch ex As Exception
                Throw New XlCallException("Excel refused command " & (xlFunction And Not xlCommand) & ": " & ex.Message)
            End Try
        End Function
    End Class

    Namespace CustomUI
        Public MustInherit Class ExcelRibbon
        End Class

        Public Interface IRibbonControl
            ReadOnly Property Id As String
            ReadOnly Property Tag As String
        End Interface
    End Namespace

End Namespace

Namespace ExcelDna.Logging
    Public Class LogDisplay
        Public Shared Sub WriteLine(ByVal format As String, ParamArray ByVal args As Object())
            ' This stub writes to the console, while Excel-DNA shows the line in its log window.
            Console.WriteLine("[log] " & String.Format(format, args))
        End Sub
    End Class
End Namespace
