' Hidden worksheet functions find an action's task by name in TaskName and return the value at the
' same position in EndDate or WBS, so those arrays must share row order.
Option Explicit On


Imports System
Imports ExcelDna.Integration

Public Class ActionSheetClass


    '#####################################################
    'Excel Worksheet Functions
    '#####################################################

    '--------------------------------------------------------------------------------------------

    <ExcelFunction(IsHidden:=True, Category:="MELDANIA", Description:="Private Function Action A", IsMacroType:=True)> Public Shared Function ActionA(ByVal ActionStatus As Object, ByVal ActionTask As String, ByVal TaskName As Object(), ByVal EndDate As Object()) 'Action time stamp.
        'Lastcolumn value
        ActionA = ExcelError.ExcelErrorValue
        ' A non-text status always takes the end-date lookup.
        If TypeOf ActionStatus Is String Then
            ' Finished statuses return the current date and time; otherwise IndexOf needs an exact
            ' name match, and a miss gives -1 so the index throws.
            If (ActionStatus = "Closed") Or (ActionStatus = "Cancelled") Or (ActionStatus = "Completed") Then ActionA = Now Else ActionA = EndDate(Array.IndexOf(TaskName, ActionTask))
        Else
            ActionA = EndDate(Array.IndexOf(TaskName, ActionTask))
        End If

    End Function

    '--------------------------------------------------------------------------------------------

    <ExcelFunction(IsHidden:=True, Category:="MELDANIA", Description:="Private Function Action B", IsMacroType:=True)> Public Shared Function ActionB(ByVal ActionTask As String, ByVal TaskName As Object(), ByVal WBS As Object()) 'Action columns TaskWBS match

        ' Same lookup as ActionA: a task third in TaskName returns the third WBS entry.
        ActionB = WBS(Array.IndexOf(TaskName, ActionTask))
    End Function

    '--------------------------------------------------------------------------------------------


End Class
