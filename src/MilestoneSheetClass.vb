' Worksheet functions that feed a milestone chart by finding a milestone's task in a task-name
' column and reading the same row of a parallel column. MilestoneA gives the end date to plot,
' MilestoneB the WBS value, MilestoneG and MilestoneF the label positions on either side of the
' task's position, and MilestoneE the symbol's due date. A value that should not be plotted is
' returned as #N/A.
Imports ExcelDna.Integration

Public Class MilestoneSheetClass
#Region "PSM CHARTING"

    '------------------------------------------------------------
    ' Return End date for milestone value for chart
    '------------------------------------------------------------

    <ExcelFunction(IsHidden:=True, IsMacroType:=True, Category:="MELDANIA", _
   Description:="Private Function Milestone A")> _
    Public Shared Function MilestoneA(ByVal MilestoneStatus As Object, ByVal MilestoneTask As String, ByVal TaskName As Object(), ByVal EndDate As Object()) As Object

        ' Stays #N/A for an open milestone whose task is not in TaskName.
        MilestoneA = ExcelError.ExcelErrorNA
        ' Array.IndexOf returns the first cell equal to the task text, or -1 if there is none;
        ' EndDate is read at that index, so it must line up row for row with TaskName.
        Dim idx As Integer = Array.IndexOf(TaskName, MilestoneTask)

        ' A status that is not text, such as an empty cell or a number, is handled like an open
        ' milestone.
        If TypeOf (MilestoneStatus) Is String Then
            If MilestoneStatus = "Closed" Or MilestoneStatus = "Cancelled" Or MilestoneStatus = "Completed" Then
                ' A finished milestone plots at the moment of calculation rather than at its
                ' planned end.
                MilestoneA = Now()
            Else
                If idx <> -1 Then MilestoneA = EndDate(idx)
            End If
        Else
            If idx <> -1 Then MilestoneA = EndDate(idx)
        End If

    End Function

    '------------------------------------------------------------
    ' Return WBS for milestone value for chart
    '------------------------------------------------------------

    <ExcelFunction(IsHidden:=True, IsMacroType:=True, Category:="MELDANIA", _
   Description:="Private Function Milestone B")> _
    Public Shared Function MilestoneB(ByVal MilestoneTask As String, ByVal TaskName As Object(), ByVal WBS As Object()) As Object
        Dim idx As Integer = Array.IndexOf(TaskName, MilestoneTask)
        If idx = -1 Then Return ExcelError.ExcelErrorNA
        Return WBS(idx)
    End Function

    '------------------------------------------------------------
    ' Place symbol name in X position on chart
    '------------------------------------------------------------

    <ExcelFunction(IsMacroType:=False, IsHidden:=True, _
    Description:="Symbol Name position")> _
    Public Shared Function MilestoneG(ByVal Symbol As String, ByVal MilestoneTask As String, ByVal TaskName As Object(), ByVal TaskPos As Object(), ByVal NbTaskVisible As Integer)

        ' Stays #N/A when NbKeyOK is False and the caller's first row is past MaxElementAllowed,
        ' when the symbol is empty or starts with ".", or when the task or its position is
        ' missing.
        MilestoneG = ExcelError.ExcelErrorNA

        ' Check API License
        If NbKeyOK = False And XlCall.Excel(XlCall.xlfCaller).RowFirst > MaxElementAllowed Then

        Else

            If Left(Symbol, 1) = "." Or Symbol = "" Then Exit Function

            Dim idx As Integer = Array.IndexOf(TaskName, MilestoneTask)
            If idx <> -1 Then
                If TaskPos(idx) <> ExcelError.ExcelErrorNA Then
                    ' Offset left by 50 / (3 + NbTaskVisible): with 7 visible tasks that is 5, so
                    ' position 100 gives 95.
                    MilestoneG = TaskPos(idx) - 50 / (3 + NbTaskVisible)
                End If
            End If

        End If

    End Function

    '------------------------------------------------------------
    ' Place symbol date in Y position on chart
    '------------------------------------------------------------

    <ExcelFunction(IsMacroType:=False, IsHidden:=True, _
    Description:="Symbol Date position")> _
    Public Shared Function MilestoneF(ByVal Symbol As String, ByVal MilestoneTask As String, ByVal TaskName As Object(), ByVal TaskPos As Object(), ByVal NbTaskVisible As Integer)

        MilestoneF = ExcelError.ExcelErrorNA

        ' Check API License
        If NbKeyOK = False And XlCall.Excel(XlCall.xlfCaller).RowFirst > MaxElementAllowed Then

        Else
            ' A trailing "." hides only the date label, while a leading "." hides both labels.
            If Right(Symbol, 1) = "." Or Left(Symbol, 1) = "." Or Symbol = "" Then Exit Function
            Dim idx As Integer = Array.IndexOf(TaskName, MilestoneTask)
            If idx <> -1 Then
                If TaskPos(idx) <> ExcelError.ExcelErrorNA Then
                    MilestoneF = TaskPos(idx) + 50 / (3 + NbTaskVisible)
                End If
            End If
        End If


    End Function

    '------------------------------------------------------------
    ' Return symbol date for chart
    '------------------------------------------------------------

    <ExcelFunction(IsMacroType:=False, IsHidden:=True, _
   Description:="Symbol Date for chart")> _
    Public Shared Function MilestoneE(ByVal MilestoneStatus, ByVal MileStoneDueDate)

        If TypeOf (MileStoneDueDate) Is ExcelEmpty Then
            MilestoneE = ExcelError.ExcelErrorNA
        Else
            MilestoneE = MileStoneDueDate
        End If


        ' Checked after the due date so that a closed, cancelled or completed milestone returns
        ' #N/A even when a due date is set.
        If TypeOf (MilestoneStatus) Is String Then
            If MilestoneStatus = "Closed" Or MilestoneStatus = "Cancelled" Or MilestoneStatus = "Completed" Then
                MilestoneE = ExcelError.ExcelErrorNA
            End If
        End If

    End Function

#End Region

End Class
