' Ribbon callbacks check ActiveWorkbookName, write the GanttAxeResolution cell back onto itself,
' then pass the control's Id and Tag to XL.Run in an order that differs per callback. Errors go to
' a message box, and every press of the two run callbacks is logged.
Option Explicit On

Imports ExcelDna.Integration.CustomUI

Imports ExcelDna
Imports System.Runtime.InteropServices

<ComVisible(True)> Public Class MyRibbon
    Inherits ExcelRibbon


    ' Callbacks specified in MELDANIA.dna with custom functions
    Public Sub OnRibbonButtonPressed(Control As IRibbonControl)
        MsgBox("My Button Pressed on ribbon :  " & Control.Id)
    End Sub


    ''' <summary>
    ''' Id goes to XL.Run first; Tag follows only when it is not empty, so a button without a Tag
    ''' passes just its Id.
    ''' </summary>
    Public Sub RunMacroID(Control As IRibbonControl)
        Try
            If ActiveWorkbookName <> "InvalidWorkbook" Then
                ' If this assignment fails, Catch takes over and XL.Run is never reached.
                XL.Range("GanttAxeResolution").Value = XL.Range("GanttAxeResolution").Value

                If Control.Tag <> "" Then XL.Run(Control.Id, Control.Tag) Else XL.Run(Control.Id)

            Else
                MsgBox("Open a valid MELDANIA workbook", MsgBoxStyle.Information, " MELDANIA")
                Exit Sub
            End If

            ' Exit Sub inside Try still runs Finally, so the press is logged on success, refusal
            ' or error.
            Exit Sub
        Catch ex As Exception  ' VBA Err handler 
            If Err.Number = 1004 Then
                MsgBox("Error : Invalid object is probably selected" + Chr(13) + " (Formula bar ? ...)", MsgBoxStyle.Information, " MELDANIA")
            Else
                ErrorHandler.ErrorDisplay(Err.Number, ex)
            End If
        Finally
            WriteToTempLog("  Ribbon RunMacroID:" & Control.Id & " " & Control.Tag)
        End Try
    End Sub
    ''' <summary>
    ''' Order is reversed from RunMacroID: Tag goes first and Id second, and Tag is passed even when
    ''' empty.
    ''' </summary>
    Public Sub RunTAGwithID(Control As IRibbonControl)
        Try
            If ActiveWorkbookName <> "InvalidWorkbook" Then
                XL.Range("GanttAxeResolution").Value = XL.Range("GanttAxeResolution").Value
                XL.Run(Control.Tag, Control.Id)
            Else
                MsgBox("Open a valid MELDANIA workbook", MsgBoxStyle.Information, " MELDANIA")
                Exit Sub
            End If

            Exit Sub
        Catch ex As Exception  ' VBA Err handler 
            If Err.Number = 1004 Then
                MsgBox("Error : Invalid object is probably selected" + Chr(13) + " (Formula bar ? ...)", MsgBoxStyle.Information, " MELDANIA")
            Else
                ErrorHandler.ErrorDisplay(Err.Number, ex)
            End If
        Finally
            WriteToTempLog("  Ribbon RunTAGwithID:" & Control.Id & " " & Control.Tag)
        End Try
    End Sub
End Class
