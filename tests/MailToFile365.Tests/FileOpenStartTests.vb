Imports System.IO
Imports MailToFile365
Imports Microsoft.Win32

' The Open button starts FileOpenXL from the path the setting FileOpenXL names. Here that is
' a small program of the test's own that leaves a mark when it runs.
Public Class FileOpenStartTests
    Inherits FromTheRibbon

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "m2f-fileopen-" & Guid.NewGuid.ToString("N"))

    Public Overrides Sub Dispose()
        Directory.Delete(Folder, True)
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub OpenStartsTheProgramTheSettingNames()
        Directory.CreateDirectory(Folder)
        Dim Program As String = Path.Combine(Folder, "FileOpenXL.sh")
        Dim Mark As String = Path.Combine(Folder, "started")
        File.WriteAllText(Program, "#!/bin/sh" & vbLf & "echo started > '" & Mark & "'" & vbLf)
        Process.Start("chmod", "+x '" & Program & "'").WaitForExit()
        Registry.CurrentUser.CreateSubKey("Software\MailToFile\USER_SETTINGS").SetValue("FileOpenXL", Program)

        Click("M2F_Open")
        Dim Waited As Integer = 0
        Do Until File.Exists(Mark) OrElse Waited > 5000
            Threading.Thread.Sleep(100) : Waited += 100
        Loop
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.True(File.Exists(Mark))
    End Sub
End Class
