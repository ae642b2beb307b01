Imports System.Windows.Forms
Imports MailToFile365
Imports Microsoft.Win32

' Maintenance asks for the maintenance password before it offers to switch debug mode; the
' add-in knows no password, so every entry is refused and debug mode stays as it is.
Public Class MaintenanceTests
    Inherits FromTheRibbon

    ' The password prompt (an InputBox) given that entry.
    Private Shared Function EnterPassword(Pw As String) As Func(Of Form, Boolean)
        Return Function(Window)
                   Dim Box As TextBox = Window.Controls.OfType(Of TextBox).FirstOrDefault()
                   If Box Is Nothing Then Return False
                   Box.Text = Pw
                   Return Answer("OK")(Window)
               End Function
    End Function

    <Fact>
    Public Sub AWrongPasswordIsRefusedAndDebugModeStaysOff()
        Click("M2F_Maint", EnterPassword("letmein"), Answer("OK"), Answer("Cancel"))
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.False(LanReg.REG().DebugMode)
        Using Key = Registry.CurrentUser.OpenSubKey("Software\MailToFile\USER_SETTINGS")
            Assert.Null(Key?.GetValue("LogPw"))
        End Using
    End Sub
End Class
