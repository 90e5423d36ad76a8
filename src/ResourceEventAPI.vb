' Hidden handlers run when the Resource sheet is activated or deactivated. Activation reads the
' Resource table and shows MaxElementMessage if NbKeyOK is False and the table's last row exceeds
' MaxElementAllowed.
Imports ExcelDna.Integration

Public Module ResourceEventAPI

#Region "Workbook Event"

    <ExcelFunction(IsHidden:=True)> _
    Public Function EventAPI_ResourceActivation() As Boolean


        Try

            Dim r As ExcelReference = XlCall.Excel(XlCall.xlfTextref, "Resource!Resource[]", True)

            ' Check API License
            If NbKeyOK = False And r.RowLast > MaxElementAllowed Then
                MsgBox(MaxElementMessage, vbInformation, " MELDANIA")
                Exit Function
            End If

        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        Finally

            ' Runs in Finally, so the entry is logged after the warning or an error too.
            WriteToTempLog("  Activating Resource Sheet with API")
        End Try

    End Function

    <ExcelFunction(IsHidden:=True)> _
Public Function EventAPI_ResourceDeactivation() As Boolean


    End Function

#End Region

End Module
