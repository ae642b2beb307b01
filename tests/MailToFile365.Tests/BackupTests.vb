' These tests check that the add-in's settings survive a backup to a .reg file and a restore from
' it. One test uses the ribbon button, scripting each dialog in the order the screen opens it. The
' other calls clsBackup's MakeBackup, IsBackupFile and RestoreBackup directly. Each test instance
' has its own file in the temp folder, which Dispose deletes.
Imports System.IO
Imports MailToFile365
Imports Microsoft.Win32

' The add-in's settings saved to a .reg file and put back from it (clsBackup).
Public Class BackupTests
    Inherits FromTheRibbon

    ''' <summary>
    ''' The Guid keeps test runs from sharing a backup file.
    ''' </summary>
    Private ReadOnly BackupFile As String = Path.Combine(Path.GetTempPath(), "m2f-backup-" & Guid.NewGuid.ToString("N") & ".reg")

    Public Overrides Sub Dispose()
        ' File.Delete does not throw when the file was never made, so a test that failed before
        ' the backup still cleans up.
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

        ' The value is changed after the backup, so only a restore can bring back
        ' "/srv/Correspondence".
        Registry.CurrentUser.CreateSubKey("Software\MailToFile\SETTINGS").SetValue("DefaultDirectory2", "/srv/Other")
        Click("M2F_BckRst",
              Use(Of clsBackup)(Sub(Form) Form.btnRestore.PerformClick()),
              ChooseFile(BackupFile), Answer("Yes"), Answer("OK"),
              Use(Of clsBackup)(Sub(Form) Form.btnExit.PerformClick()))
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.Equal("/srv/Correspondence", StoredSetting("DefaultDirectory2"))
    End Sub

    ' Every kind of value comes back as it was, names with quotes and backslashes, subkeys
    ' included; a file that names a key outside MailToFile's is no backup.
    <Fact>
    Public Sub EveryKindOfValueComesBackFromTheBackupFile()
        Using Key = Registry.CurrentUser.CreateSubKey("Software\MailToFile\EMAIL_INFO\24.17")
            ' The values cover string, expandable string, DWORD, QWORD, multi-string and binary,
            ' with quotes, backslashes and line breaks in names and data.
            Key.SetValue("Body", "line 1" & vbCrLf & "line ""2"" \ end", RegistryValueKind.String)
            Key.SetValue("Path ""x"" \y", "%TEMP%\m2f", RegistryValueKind.ExpandString)
            Key.SetValue("Count", 10, RegistryValueKind.DWord)
            Key.SetValue("Big", 1L << 40, RegistryValueKind.QWord)
            Key.SetValue("List", {"a", "b c"}, RegistryValueKind.MultiString)
            Key.SetValue("Raw", New Byte() {0, 1, 254}, RegistryValueKind.Binary)
        End Using
        Dim Form As New clsBackup
        Form.MakeBackup(BackupFile)
        ' The whole tree is deleted, so every value read afterwards must come from the file.
        Registry.CurrentUser.DeleteSubKeyTree("Software\MailToFile")

        Assert.True(Form.IsBackupFile(BackupFile))
        Form.RestoreBackup(BackupFile)
        Using Key = Registry.CurrentUser.OpenSubKey("Software\MailToFile\EMAIL_INFO\24.17")
            Assert.Equal("line 1" & vbCrLf & "line ""2"" \ end", Key.GetValue("Body"))
            ' DoNotExpandEnvironmentNames returns the raw %TEMP% text, so the check does not
            ' depend on the machine's temp path.
            Assert.Equal("%TEMP%\m2f", Key.GetValue("Path ""x"" \y", Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames))
            Assert.Equal(RegistryValueKind.ExpandString, Key.GetValueKind("Path ""x"" \y"))
            Assert.Equal(10, Key.GetValue("Count"))
            Assert.Equal(1L << 40, Key.GetValue("Big"))
            Assert.Equal({"a", "b c"}, Key.GetValue("List"))
            Assert.Equal(New Byte() {0, 1, 254}, Key.GetValue("Raw"))
        End Using

        ' One key outside Software\MailToFile is appended with Unicode encoding, and that alone
        ' must make the file fail the check.
        File.AppendAllText(BackupFile, vbCrLf & "[HKEY_CURRENT_USER\Software\Other]" & vbCrLf, Text.Encoding.Unicode)
        Assert.False(Form.IsBackupFile(BackupFile))
        Form.Dispose()
    End Sub
End Class
