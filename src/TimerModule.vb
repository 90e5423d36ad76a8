Module TimerModule

#Region "Timer"

    ''' <summary>
    ''' Tick count in milliseconds at the last Start call; Stop reads it without resetting it.
    ''' </summary>
    Private StartTickCount As Long

    Public Sub TimerExecution(ByVal Type As String)

        Try
            ' Type values other than "Start" and "Stop" do nothing.
            If Type = "Start" Then
                StartTickCount = Environment.TickCount
            End If
            If Type = "Stop" Then
                ' Milliseconds divided by 1000, so 2500 ticks shows 2.5 seconds.
                MsgBox("Executed in : " & ((Environment.TickCount - StartTickCount) / 1000) & " seconds")
            End If

        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        End Try
    End Sub

#End Region

#Region "Check Names"

    '-----------------------------------------------------------------------------
    ' Hide the add-in's names in the active workbook
    '-----------------------------------------------------------------------------

    Public Sub MELDANIA_CheckNames()

        Try

            Dim i As Integer

            ' The visibility of GanttLinkDate acts as the flag for all tagged names; once it is
            ' hidden the loop is skipped. A workbook without that name ends in the Catch.
            If XL.ActiveWorkbook.Names("GanttLinkDate").Visible And CheckNameAreHidden Then
                For i = 1 To XL.ActiveWorkbook.Names.Count
                    ' Only names whose comment is "MELDANIA" are hidden; the Names collection is
                    ' indexed from 1.
                    If XL.ActiveWorkbook.Names(i).Comment = "MELDANIA" Then
                        XL.ActiveWorkbook.Names(i).Visible = False
                    End If

                Next
            End If

        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        Finally

            WriteToTempLog("  Check Step2 Done")
        End Try


    End Sub

#End Region

End Module
