Imports System.IO
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The add-in keeps its settings in the registry (HKCU\Software\MailToFile, ...\FileOpen) and its
' log and shortcuts in MailToFile_App under My Documents. The tests run with a home folder of
' their own (the project file sets HOME, where Mono keeps HKEY_CURRENT_USER and My Documents), so
' no one's settings are touched; each test starts with no settings and a fresh REG, and ends the
' same way.
Public MustInherit Class AddInState
    Implements IDisposable

    ' My Documents; the add-in adds its parts with backslashes (MONO_IOMAP maps them).
    Protected Shared ReadOnly MyDocuments As String = WatchHome()

    Private Shared Function WatchHome() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    End Function

    ' A window the add-in opens modally (a message box on an error path) would wait for a user;
    ' after 20 seconds it is closed and the test fails.
    Private ReadOnly Watchdog As New Windows.Forms.Timer With {.Interval = 20000}
    Private HungOn As String = ""

    Protected Sub New()
        ClearSettings()
        AddHandler Watchdog.Tick, Sub()
                                      For Each Open As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
                                          HungOn &= "[" & Open.Text & "]"
                                          Open.Close()
                                      Next
                                  End Sub
        Watchdog.Start()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Watchdog.Dispose()
        ClearSettings()
        Assert.Equal("", HungOn)
    End Sub

    Private Sub ClearSettings()
        MailToFile365.PublicValues.DestroyLogger()
        MailToFile365.LanReg.DestroyREG()
        Registry.CurrentUser.DeleteSubKeyTree("Software\MailToFile", False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\FileOpen", False)
    End Sub

    ' A setting as the add-in keeps it (HKCU\Software\MailToFile\SETTINGS).
    Protected Function StoredSetting(Name As String) As Object
        Using Key = Registry.CurrentUser.OpenSubKey("Software\MailToFile\SETTINGS")
            Return If(Key Is Nothing, Nothing, Key.GetValue(Name))
        End Using
    End Function
End Class
