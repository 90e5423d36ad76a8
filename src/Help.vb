''' <summary>
''' Shows an about/help dialog for an Excel add-in: the constructor fills a text box with the
''' description, version, build, license and environment details (Windows platform, Excel version
''' and platform, .NET runtime). The four action handlers each run one action (registering the
''' machine, viewing the log, installing the add-in into Excel, or opening the vendor site) and then
''' close the form in a Finally block, so the dialog closes whether the action succeeded or failed.
''' Errors on every path go to ErrorDisplay with the VB Err.Number and the exception.
''' </summary>
Friend Class Help

    Public Sub Help_ClosingEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub

    Public Sub New()

        Try

            ' InitializeComponent creates textBox1, so it must run before the text is assigned.
            Me.InitializeComponent()

            textBox1.Text = "About" & vbTab & ":  " & My.Application.Info.Description.ToString & vbCrLf &
                            "Version" & vbTab & ":  " & DLLversion & "  Build " & VersionRevision & vbCrLf &
                            "License" & vbTab & ":  " & ProductKeyLicence & vbCrLf &
                            "Mail" & vbTab & ":  support@addin-vendor.example" & vbCrLf &
                            "Website" & vbTab & ":  http://www.addin-vendor.example/" & vbCrLf & vbCrLf &
                            "Windows" & vbTab & vbTab & ":  " & My.Computer.Info.OSPlatform.ToString & vbCrLf &
                            "Excel Version" & vbTab & ":  " & XL.Version & " (" & GetSystemInfo.ExcelPlateform(XL) & ")" & vbCrLf &
                            ".NET Runtime" & vbTab & ":  " & Environment.Version.ToString & vbCrLf & vbCrLf
        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        Finally
            ' Being in Finally, the log entry is written even when building the text failed.
            WriteToTempLog("Display Help Form")
        End Try

    End Sub

    Public Sub ButtonRegisterClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            MELDANIAQuickAccess.MELDANIA_CallRegisterMachine()
        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        Finally
            Me.Close()
        End Try
    End Sub

    Public Sub ButtonShowLogClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            MELDANIAQuickAccess.MELDANIA_ViewLog()
        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        Finally
            Me.Close()
        End Try
    End Sub

    Public Sub TextBox1TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Public Sub InstallClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim Result As MsgBoxResult

            Result = MsgBox(" Do you want to load MELDANIA Add-In when Excel Start ?", MsgBoxStyle.YesNo)
            ' Only a Yes answer installs; No simply falls through to closing the form.
            If Result = MsgBoxResult.Yes Then
                MsgBox(AddInFullFileName)
                ' AddIns.Add registers the file with Excel, and setting Installed to True makes
                ' Excel load it at every startup.
                XL.AddIns.Add(AddInFullFileName).Installed = True
                MsgBox("Installation Done. Restart Excel and load only .xlsm file")
            End If
        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        Finally
            Me.Close()
        End Try
    End Sub

    Public Sub LinkToHomeLinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            ' Process.Start with a URL hands it to the shell, which opens the default browser.
            System.Diagnostics.Process.Start("http://www.addin-vendor.example/")
        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        Finally
            Me.Close()
        End Try
    End Sub

End Class
