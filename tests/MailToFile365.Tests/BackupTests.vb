Imports System.IO
Imports MailToFile365
Imports Microsoft.Win32

' M14: the add-in's settings saved to a .reg file and put back from it (clsBackup).
Public Class BackupTests
    Inherits FromTheRibbon

    Private ReadOnly BackupFile As String = Path.Combine(Path.GetTempPath(), "m2f-backup-" & Guid.NewGuid.ToString("N") & ".reg")

    Public Overrides Sub Dispose()
        File.Delete(BackupFile)
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub SettingsChangedAfterABackupComeBackFromIt()
        Registry.CurrentUser.CreateSubKey("Software\MailToFile\SETTINGS").SetValue("DefaultDirectory2", "/srv/Correspondence")
        Click("M2F_BckRst",
              Use(Of clsBackup)(Sub(Form) Form.btnMake.PerformClick()),
              Answer("Yes"), ChooseFile(BackupFile), Answer("OK"),
              Use(Of clsBackup)(Sub(Form) Form.btnExit.PerformClick()))
        Assert.True(File.Exists(BackupFile))

        Registry.CurrentUser.CreateSubKey("Software\MailToFile\SETTINGS").SetValue("DefaultDirectory2", "/srv/Other")
        Click("M2F_BckRst",
              Use(Of clsBackup)(Sub(Form) Form.btnRestore.PerformClick()),
              ChooseFile(BackupFile), Answer("Yes"), Answer("OK"),
              Use(Of clsBackup)(Sub(Form) Form.btnExit.PerformClick()))
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.Equal("/srv/Correspondence", StoredSetting("DefaultDirectory2"))
    End Sub
End Class
