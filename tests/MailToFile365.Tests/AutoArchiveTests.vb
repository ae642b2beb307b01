Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports MailToFile365
Imports Microsoft.Office.Interop.Outlook

' Auto-archive rules. A rule names an Outlook folder, a rule document (a Word table: under a
' header row one line per archive rule, with the words the subject, recipients, sender and
' attachments must hold, the folder to file into and whether to delete) and a schedule. The
' button shows only for the Auto Archive edition (131072); these tests start behind that check.
Public Class AutoArchiveTests
    Inherits FromTheRibbon

    Private ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "m2f-archive-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Target As String = Path.Combine(Work, "Archive")

    Public Sub New()
        Directory.CreateDirectory(Target)
    End Sub

    Public Overrides Sub Dispose()
        ' The screen reads the rules once, when it is made.
        InteropForms.frmAutoArchive?.Dispose()
        InteropForms.frmAutoArchive = Nothing
        Directory.Delete(Work, True)
        MyBase.Dispose()
    End Sub

    ' Auto-archive on, its timer ticking every 0.02 minutes.
    Protected Overrides Sub Prepare()
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\MailToFile\SETTINGS").SetValue("AutoArchive", "true")
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\MailToFile\SETTINGS").SetValue("AA_Interval", "0.02")
    End Sub

    ' A rule document with one archive rule: mail whose subject holds Subject goes to Folder.
    Private Sub WriteRuleDoc(FileName As String, Subject As String, Folder As String)
        Dim Cells = Function(Texts As String()) New TableRow(Texts.Select(Function(T) New TableCell(New Paragraph(New Run(New Text(T))))))
        Using Doc = WordprocessingDocument.Create(FileName, WordprocessingDocumentType.Document)
            Doc.AddMainDocumentPart().Document = New Document(New Body(New Table(
                Cells({"Nr", "Name", "Subject", "Recipients", "Sender", "Attachments", "Folder", "Delete"}),
                Cells({"1", "Offers", Subject, "", "", "", Folder, "no"}))))
        End Using
    End Sub

    ' The rule screen filled in for Folder, the document Rules.docx in Work, daily at 07:30, and
    ' saved.
    Private Function RuleOn(Folder As String) As Func(Of Windows.Forms.Form, Boolean)
        Return Use(Of clsArchiveRule)(Sub(Form)
                                          Form.OutlookFolder = Folder
                                          Form.RuleDocFolder = Work
                                          Form.RuleDocName = "Rules.docx"
                                          Form.ScheduledDayTime = "Daily@07:30"
                                          Form.btnSave.PerformClick()
                                      End Sub)
    End Function

    <Fact>
    Public Sub ARuleAddedAndRunNowFilesTheMailItsDocumentNames()
        Dim RuleDoc As String = Path.Combine(Work, "Rules.docx")
        WriteRuleDoc(RuleDoc, "Offer", Target)
        Dim Inbox As String = Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox).FolderPath
        Dim WordsRunning As Integer = Microsoft.Office.Interop.Word.ApplicationClass.Running.Count

        Click("M2F_AutoArchive",
              Use(Of clsAutoArchive)(Sub(Form) Form.btnRulesAdd.PerformClick()),
              RuleOn(Inbox),
              Use(Of clsAutoArchive)(Sub(Form)
                                         Form.dgvRules.Rows(0).Selected = True
                                         Form.btnArchiveSelected.PerformClick()
                                     End Sub))
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.Equal(Inbox & "*False*" & Work & "*Rules.docx*Daily@07:30", StoredSetting("AA_Rules"))
        Assert.Single(Directory.GetFiles(Target, "*.msg", SearchOption.AllDirectories))
        ' The Word that read the rule document is quit.
        Assert.Equal(WordsRunning, Microsoft.Office.Interop.Word.ApplicationClass.Running.Count)
    End Sub

    ' A rule may name a folder below the store's top folders.
    <Fact>
    Public Sub ARuleOnASubfolderIsSaved()
        WriteRuleDoc(Path.Combine(Work, "Rules.docx"), "Offer", Target)
        Dim Clients As String = Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox).Folders.Add("Clients").FolderPath

        Click("M2F_AutoArchive",
              Use(Of clsAutoArchive)(Sub(Form) Form.btnRulesAdd.PerformClick()),
              RuleOn(Clients),
              Use(Of clsAutoArchive)(Sub(Form) Form.btnSaveClose.PerformClick()))
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.Equal(Clients & "*False*" & Work & "*Rules.docx*Daily@07:30", StoredSetting("AA_Rules"))
    End Sub

    ' Started from the screen, the timer runs each rule whose day and time have come, once a day.
    <Fact>
    Public Sub TheTimerRunsADueRuleOnce()
        WriteRuleDoc(Path.Combine(Work, "Rules.docx"), "Offer", Target)
        Dim Sent As String = Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).FolderPath
        INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Rules", Sent & "*False*" & Work & "*Rules.docx*Daily@00:01")

        Click("M2F_AutoArchive", Use(Of clsAutoArchive)(Sub(Form) Form.btnArchiveStart.PerformClick()))
        Dim Waited As Integer = 0
        Do While Waited < 6000
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(50) : Waited += 50
        Loop
        Click("M2F_AutoArchive", Use(Of clsAutoArchive)(Sub(Form) Form.btnArchiveStop.PerformClick()))
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.Equal({"Re Offer 12"}, Directory.GetFiles(Target, "*.msg", SearchOption.AllDirectories).Select(Function(F) Path.GetFileName(F).Substring(0, 11)))
    End Sub

    <Fact>
    Public Sub RulesEditedAndRemovedAreKeptInTheSettings()
        WriteRuleDoc(Path.Combine(Work, "Rules.docx"), "Offer", Target)
        Dim Inbox As String = Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox).FolderPath
        Dim Sent As String = Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).FolderPath
        INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Rules",
            Inbox & "*False*" & Work & "*Rules.docx*Daily@07:30|" & Sent & "*False*" & Work & "*Rules.docx*Friday@17:00")

        Click("M2F_AutoArchive",
              Use(Of clsAutoArchive)(Sub(Form)
                                         Form.dgvRules.Rows(0).Selected = True
                                         Form.btnRulesEdit.PerformClick()
                                     End Sub),
              Use(Of clsArchiveRule)(Sub(Form)
                                         Form.ScheduledDayTime = "Monday@08:00"
                                         Form.btnSave.PerformClick()
                                     End Sub),
              Use(Of clsAutoArchive)(Sub(Form)
                                         Form.dgvRules.ClearSelection()
                                         Form.dgvRules.Rows(1).Selected = True
                                         Form.btnRulesRemove.PerformClick()
                                     End Sub),
              Answer("Yes"),
              Use(Of clsAutoArchive)(Sub(Form) Form.btnSaveClose.PerformClick()))
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.Equal(Inbox & "*False*" & Work & "*Rules.docx*Monday@08:00", StoredSetting("AA_Rules"))
    End Sub
End Class
