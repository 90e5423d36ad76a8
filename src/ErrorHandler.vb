' Buffers diagnostic lines in memory and reports exceptions. WriteToTempLog appends lines to the
' buffer. ErrorDisplay appends the environment and error context to ErrorFile, then writes the
' context and the buffered lines to ErrorTempFile, empties the buffer, and offers to show the log.
' WriteToLog appends a timestamped line directly to ErrorFile, and GenerateException triggers the
' reporting path on purpose.
Imports System.IO

Module ErrorHandler

    Private TempLogMemoryStream As New MemoryStream
    ''' <summary>
    ''' The writer buffers its output, so the memory stream lags behind until Flush is called.
    ''' </summary>
    Private TempLogStreamWriter As New StreamWriter(TempLogMemoryStream)

    Public Sub ErrorDisplay(ByVal ErrorNumber As Integer, ByVal Ex As Exception)

        Dim ErrorMessage As String = Ex.Message
        ' This keeps the stack trace from the first "MELDANIA." frame onward. If no such frame exists,
        ' InStr returns 0 and Right$ keeps the whole trace.
        Dim ErrorStackTrace As String = Right$(Ex.StackTrace, Len(Ex.StackTrace) - InStr(Ex.StackTrace, "MELDANIA.") + 1)
        Dim ErrorEnvironment As String = ""
        Dim ErrorContext As String = ""

        Try

            ' Supress superflux description
            If StrComp(ErrorMessage, "See inner exception(s) for details.", vbTextCompare) = 0 Then
                ErrorMessage = Ex.InnerException.Message
            End If

            ' Build error context
            ErrorContext = " ERROR " & ErrorNumber & " : " & ErrorMessage & vbCr & _
                                "  AT : " & ErrorStackTrace & vbCr

            ' Log error
            ErrorEnvironment = "AddIn " & DLLversion & "/Excel " & XL.Version & "/Runtime " & Environment.Version.ToString & "/Windows " & My.Computer.Info.OSPlatform.ToString

            Using LogStreamWriter As StreamWriter = File.AppendText(ErrorFile)                 ' Log file for MELDANIA development
                LogStreamWriter.WriteLine(Now & " - " & ErrorEnvironment)
                LogStreamWriter.WriteLine(Now & " - " & ErrorContext)
            End Using

            Using LogStreamWriter As StreamWriter = File.AppendText(ErrorTempFile)             ' Logstream for user
                ' Without this flush, the most recent WriteToTempLog lines would still sit in the
                ' writer and be missing from the user log.
                TempLogStreamWriter.Flush()
                TempLogMemoryStream.Position = 0
                ' The reader is never disposed, because disposing it would also close the shared
                ' memory stream that later writes still use.
                Dim TempLogStreamReader As New StreamReader(TempLogMemoryStream)
                LogStreamWriter.WriteLine("/// ---------  ERROR CONTEXT  --------------- ///")
                LogStreamWriter.WriteLine(Now & " - " & ErrorContext)
                LogStreamWriter.WriteLine(TempLogStreamReader.ReadToEnd)
                ' Truncating to zero also moves the position back to 0, so the next report holds
                ' only lines written after this one.
                TempLogMemoryStream.SetLength(0)
            End Using


            ' Prompt message to user & load log file if required
            Dim UserResponse As MsgBoxResult
            UserResponse = MsgBox(ErrorContext & vbCr & vbCr & "Do you want to view log file ?", MsgBoxStyle.YesNo + MsgBoxStyle.Information, " MELDANIA")
            If UserResponse = MsgBoxResult.Yes Then MELDANIA_ViewLog()


        Catch ex_2 As Exception
            ' If logging or the prompt fails, the user sees only that secondary message.
            MsgBox(ex_2.Message)

        Finally

        End Try

    End Sub


    Public Sub WriteToLog(ByVal Message As String)
        ' Write failures, such as a locked file, are silently ignored.
        On Error Resume Next
        ' Documented Message in log file

        Using LogStreamWriter As StreamWriter = File.AppendText(ErrorFile)
            LogStreamWriter.WriteLine(Now & " -  " & Message)
        End Using

    End Sub


    Public Sub WriteToTempLog(ByVal Message As String)
        On Error Resume Next
        ' Documented Message in log file

        TempLogStreamWriter.WriteLine(Message)

    End Sub


    Public Sub GenerateException()

        Try
            Dim Number As Integer = 1
            Dim Denom As Integer = 0
            Dim Quot As Integer
            Dim Remainder As Integer

            ' An integer divisor of 0 makes DivRem throw DivideByZeroException, which flows into
            ' ErrorDisplay.
            Quot = Math.DivRem(Number, Denom, Remainder)
        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        End Try

    End Sub
End Module
