''' <summary>J14: AutoRecover, saving over itself with or without a backup, time-stamped copies.</summary>
Public Class BackupTests
    Inherits AddInTests
    ''' <summary>
    ''' This is the same temp folder that Excel.Open writes workbooks to, so the saves and copies
    ''' checked here land beside the opened file.
    ''' </summary>
    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "meldania-tests")

    <Fact> Sub AutoRecoverIsSwitchedOnAndItsPeriodShown()
        OpenPlan()
        ' OK answers the one dialog the macro shows, and Said keeps its text for the period check.
        Answer("OK")
        Host.Run("MELDANIA_EnableAutorecover")
        Assert.True(XLApp.AutoRecover.Enabled)
        Assert.Contains(Said, Function(t) t.Contains("Period : 10 minutes"))
    End Sub

    <Fact> Sub AutoBackupSavesOverItselfWithTheBackupOnlyOnYes()
        Dim backup = IO.Path.Combine(Folder, "Backup of Saved.xlk")
        ' The folder outlives each run, so an old backup is deleted first; otherwise the False
        ' check could not prove that No wrote nothing.
        IO.File.Delete(backup)
        OpenPlan(name:="Saved.xlsm")
        Sheet("Gantt").SetCell(2, 1, "Renamed")
        ' No still saves the workbook over itself, which the renamed cell in the file proves, but
        ' it writes no .xlk backup.
        Answer("No")
        Host.Run("MELDANIA_EnableAutoBackup")
        Assert.False(IO.File.Exists(backup))
        Assert.Contains("Renamed", IO.File.ReadAllText(IO.Path.Combine(Folder, "Saved.xlsm")))
        Answer("Yes")
        Host.Run("MELDANIA_EnableAutoBackup")
        Assert.Contains("Renamed", IO.File.ReadAllText(backup))
        ' After its save, the macro must leave alerts switched back on.
        Assert.True(XLApp.DisplayAlerts)
    End Sub

    <Fact> Sub MultiBackupWritesATimeStampedCopyButNotForANameWithoutDotOrAnInvalidWorkbook()
        OpenPlan(name:="Copied.xlsm")
        Answer("OK")
        Host.Run("MELDANIA_MultiBackup")
        ' The name is the trimmed piece before the last slash of the only dialog's text; the
        ' pattern then wants ten digits between the name and .xlsm.
        Dim copy = Said.Single().Split("/"c).Reverse().Skip(1).First().Trim()
        Assert.Matches("^Copied_\d{10}\.xlsm$", copy)
        Assert.True(IO.File.Exists(IO.Path.Combine(Folder, copy)))
        OpenPlan(name:="NoDot")
        Answer("No")
        Host.Run("MELDANIA_MultiBackup")
        Assert.Contains(Said, Function(t) t.Contains("ERROR 5"))
        Answer("OK")
        OpenPlan(name:="Not Valid.xlsm")
        Dim before = IO.Directory.GetFiles(Folder).Length
        ' With no replies, any dialog would still be answered OK and recorded, so an empty Said
        ' means none appeared, and the unchanged file count means no copy was written.
        Answer()
        Host.Run("MELDANIA_MultiBackup")
        Assert.Empty(Said)
        Assert.Equal(before, IO.Directory.GetFiles(Folder).Length)
    End Sub
End Class
