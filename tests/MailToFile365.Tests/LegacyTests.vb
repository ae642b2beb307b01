Imports System.IO
Imports MailToFile365
Imports Microsoft.Office.Interop.Outlook

' Legacy takes in mail filed earlier (.msg files in a Windows folder, subfolders included) and
' gives each the name filing gives it: received mail after its sender, sent mail after its recipient.
Public Class LegacyTests
    Inherits FromTheRibbon

    Private ReadOnly Filed As String = Path.Combine(Path.GetTempPath(), "m2f-legacy-" & Guid.NewGuid.ToString("N"))

    Public Overrides Sub Dispose()
        Directory.Delete(Filed, True)
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub EarlierFiledMailGetsTheNameFilingGives()
        Directory.CreateDirectory(Path.Combine(Filed, "Klant"))
        Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox).Items(1).SaveAs(Path.Combine(Filed, "Klant", "Offer 12.msg"), OlSaveAsType.olMSG)
        Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Items(1).SaveAs(Path.Combine(Filed, "old-2.msg"), OlSaveAsType.olMSG)

        ' A new status screen: one older than a second brings itself to the front through user32,
        ' which isn't there under Mono, and Legacy then leaves the folder (see README).
        PublicValues.DestroyStScr()
        ' The add-in warns that the stand-in is online, and goes on.
        Click("M2F_Leg", Answer("OK"),
              Use(Of clsLecagy)(Sub(Form)
                                    Form.txtWindowsFolder.Text = Filed
                                    Form.chkSubdirs.Checked = True
                                    Form.btnOK.PerformClick()
                                End Sub))
        Assert.Equal("", String.Join(" | ", Unexpected))
        ' Received mail is named after its sender, sent mail after its recipient.
        Assert.Equal({"Offer 12 [«piet@klant.nl][2024-05-01 10.00.00].msg"},
                     Directory.GetFiles(Path.Combine(Filed, "Klant")).Select(Function(F) Path.GetFileName(F)))
        Assert.Equal({"old-2 [»Piet Jansen][2024-05-01 10.00.00].msg"}, Directory.GetFiles(Filed).Select(Function(F) Path.GetFileName(F)))
    End Sub
    ' A start folder (LegacyDirFrom) two levels below the chosen folder is reached and its mail named.
    <Fact>
    Public Sub AStartFolderTwoLevelsDownIsReached()
        Directory.CreateDirectory(Path.Combine(Filed, "Klant", "2024"))
        Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox).Items(1).SaveAs(Path.Combine(Filed, "Klant", "2024", "Offer 12.msg"), OlSaveAsType.olMSG)
        INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "LegacyDirFrom", "/Klant\/2024")
        PublicValues.DestroyStScr()
        Click("M2F_Leg", Answer("OK"),
              Use(Of clsLecagy)(Sub(Form)
                                    Form.txtWindowsFolder.Text = Filed
                                    Form.chkSubdirs.Checked = True
                                    Form.btnOK.PerformClick()
                                End Sub),
              Answer("Yes"))
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.Equal({"Offer 12 [«piet@klant.nl][2024-05-01 10.00.00].msg"},
                     Directory.GetFiles(Path.Combine(Filed, "Klant", "2024")).Select(Function(F) Path.GetFileName(F)))
    End Sub
End Class
