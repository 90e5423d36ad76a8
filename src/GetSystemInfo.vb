Imports System.Environment
Imports System.Reflection
''' <summary>
''' Reports runtime details: the assembly full name of an object's type, and a 32- or 64-bit reading
''' for an Excel application object. Failures yield fixed text rather than an error.
''' </summary>
Module GetSystemInfo
    Public Function GetAssemblyPath(ByVal type As Object) As String
        Try
            'Return Assembly full name
            Return type.GetType().Assembly.FullName
        Catch ex As Exception
            Return "Not Available"
        End Try
    End Function

    Public Function GetNETassemblyVersion() As String
        Try
            Dim InfoA As String = "Unknow"
            GetNETassemblyVersion = Left(InfoA(1), 7)
            Return GetNETassemblyVersion
        Catch ex As Exception
            Return "Not Available"
        End Try
    End Function

    Public Function ExcelPlateform(ByVal ExcelApp) As String
        Dim hinstance As Long = -1
        On Error Resume Next
        ' A failed hInstance read is skipped and leaves -1, which gives 64Bits; any value that can
        ' be read gives 32Bits.
        hinstance = ExcelApp.hInstance
        On Error GoTo 0

        If hinstance = -1 Then
            Return ("64Bits")
        Else
            Return ("32Bits")
        End If
    End Function


End Module
