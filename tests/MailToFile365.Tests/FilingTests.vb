Imports System.IO
Imports System.Windows.Forms
Imports DSOFile
Imports MailToFile365
Imports Microsoft.Office.Interop.Outlook

' The add-in started in the Outlook stand-in as at logon, with an explorer on the Inbox; mail is
' filed into a fresh folder. The trial end (Demo) blocks the buttons, so the jobs start at the
' call right behind that check. The add-in's own windows are answered while a job runs.
Public MustInherit Class Filing
    Inherits WithOutlook

    Protected ReadOnly Target As String = Path.Combine(Path.GetTempPath(), "m2f-filed-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly TempSave As String = Target & "-tmp"
    Private ReadOnly TempDirBefore As String = PublicValues.pLocalTempDir
    Protected ReadOnly Inbox As MAPIFolder
    Protected ReadOnly Explorer As Explorer
    ' The captions of the other windows that came up (message boxes), closed unanswered.
    Protected ReadOnly Shown As New List(Of String)

    Protected Sub New()
        ' The add-in writes each .msg first in its temp save folder, by default in %temp%, which
        ' Windows always has and which is no variable here (TMPDIR): the setting names one.
        INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "TempSaveFolder", TempSave)
        Directory.CreateDirectory(Target)
        Outlook.Session.Logon()
        Inbox = Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox)
        Explorer = Outlook.Explorers.Add(Inbox)
        ' As the start sets it when an explorer is open at logon (AddInCode.RunStartup).
        PublicValues.pLocalTempDir = M2FMetaCollect.GetTmpSavedir()
    End Sub

    ' A mail with a text attachment delivered to the Inbox.
    Protected Function Deliver(Subject As String, Optional AttachmentName As String = "", Optional From As String = "Piet Jansen", Optional [Date] As String = "Thu, 2 May 2024 09:30:00") As Object
        Dim Eml As String = Path.Combine(Target, "new.eml")
        Dim Text As String = "From: " & From & " <piet@klant.nl>" & vbCrLf & "To: Me <me@firma.nl>" & vbCrLf &
            "Subject: " & Subject & vbCrLf & "Date: " & [Date] & " +0000" & vbCrLf
        If AttachmentName = "" Then
            Text &= "Content-Type: text/plain" & vbCrLf & vbCrLf & "Hello" & vbCrLf
        Else
            Text &= "MIME-Version: 1.0" & vbCrLf & "Content-Type: multipart/mixed; boundary=""b""" & vbCrLf & vbCrLf &
                "--b" & vbCrLf & "Content-Type: text/plain" & vbCrLf & vbCrLf & "See attached" & vbCrLf &
                "--b" & vbCrLf & "Content-Type: text/plain; name=""" & AttachmentName & """" & vbCrLf &
                "Content-Disposition: attachment; filename=""" & AttachmentName & """" & vbCrLf & vbCrLf & "Prices" & vbCrLf & "--b--" & vbCrLf
        End If
        File.WriteAllText(Eml, Text)
        Try
            Return Outlook.DeliverMail(Eml)
        Finally
            File.Delete(Eml)
        End Try
    End Function

    ' Runs Job while the add-in's windows are answered: the nag screen is closed, the save dialog
    ' (clsInteractor) is worked by Answer the first time it shows and cancelled if it shows again,
    ' a message box is answered with the button MessageButton ("" closes it), and the caption of
    ' each other window is noted in Shown.
    Protected Sub Answering(Answer As Action(Of clsInteractor), Job As Action, Optional MessageButton As String = "")
        Dim Act As New Timer With {.Interval = 200}
        Dim Answered As Boolean = False
        AddHandler Act.Tick, Sub()
                                 Dim Others As Boolean = False
                                 For Each Open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
                                     ' The dialog, the pad, the status screen and the host's own windows (a mail open or written) stay.
                                     If Not Open.Visible OrElse TypeOf Open Is clsInteractor OrElse TypeOf Open Is frmDragDrop OrElse TypeOf Open Is clsStatusScreen OrElse
                                         TypeOf Open Is OutlookHost.ComposeWindow OrElse Outlook.Inspectors.Cast(Of InspectorClass).Any(Function(I) I.Form Is Open) Then Continue For
                                     Others = True
                                     If TypeOf Open Is clsInfoScreen Then Open.Close() : Continue For
                                     Shown.Add(Open.Text)
                                     ' Mono's own file dialog: the file typed into its name box, then Save.
                                     Dim NameBox As ComboBox = AllControls(Open).OfType(Of ComboBox).FirstOrDefault(Function(C) C.DropDownStyle = ComboBoxStyle.DropDown)
                                     Dim Save As Button = AllControls(Open).OfType(Of Button).FirstOrDefault(Function(B) B.Text.Replace("&", "") = "Save")
                                     If FileChoice <> "" AndAlso NameBox IsNot Nothing AndAlso Save IsNot Nothing Then
                                         NameBox.Text = FileChoice
                                         Open.BeginInvoke(New Action(AddressOf Save.PerformClick))
                                         Continue For
                                     End If
                                     Dim Button = Open.Controls.OfType(Of Button).FirstOrDefault(Function(B) B.Text.Replace("&", "") = MessageButton)
                                     If Button Is Nothing Then Open.Close() Else Button.PerformClick()
                                 Next
                                 If Others OrElse InteropForms.frmInteractor Is Nothing OrElse Not InteropForms.frmInteractor.Visible Then Return
                                 If Answered Then
                                     Shown.Add("(dialog again)")
                                     InteropForms.frmInteractor.btnCancel.PerformClick()
                                 Else
                                     Answered = True
                                     Answer(InteropForms.frmInteractor)
                                 End If
                             End Sub
        Act.Start()
        Try
            Job()
        Finally
            Act.Dispose()
        End Try
    End Sub

    ' The file the simple save's file dialog is answered with.
    Protected FileChoice As String = ""

    Private Shared Iterator Function AllControls(Parent As Control) As IEnumerable(Of Control)
        For Each C As Control In Parent.Controls
            Yield C
            For Each Inner In AllControls(C)
                Yield Inner
            Next
        Next
    End Function

    ' The save dialog's answer: save in Folder, with or without the attachments, kept in Outlook or not.
    Protected Shared Function SaveIn(Folder As String, Optional Attachments As Boolean = False, Optional KeepInOutlook As Boolean = True) As Action(Of clsInteractor)
        Return Sub(Dialog)
                   Dialog.chkSaveAtt.Checked = Attachments
                   Dialog.chkSaveInOL.Checked = KeepInOutlook
                   Dialog.cboSaveIn.Text = Folder
                   ' Clicked once this tick is over: a message box the click opens is answered by the next ones.
                   Dialog.BeginInvoke(New Action(AddressOf Dialog.btnSave.PerformClick))
               End Sub
    End Function

    ' The explorer button as iExplorer.OLMainScreenSaveAsFile_Click calls it behind the trial check.
    Protected Sub FileSelection(Answer As Action(Of clsInteractor), ParamArray Items As Object())
        FileSelectionAnswering(Answer, "", Items)
    End Sub

    Protected Sub FileSelectionAnswering(Answer As Action(Of clsInteractor), MessageButton As String, ParamArray Items As Object())
        Explorer.ClearSelection()
        For Each Item In Items
            Explorer.AddToSelection(Item)
        Next
        Answering(Answer, Sub() AddInCode.M2FClick(), MessageButton)
    End Sub

    Protected Function FiledFiles(Optional Pattern As String = "*") As String()
        Return Directory.GetFiles(Target, Pattern).Select(Function(F) Path.GetFileName(F)).OrderBy(Function(F) F).ToArray()
    End Function

    Protected Shared Function Properties(FileName As String) As OleDocumentProperties
        Dim Props As New OleDocumentProperties
        Props.Open(FileName, True)
        Return Props
    End Function

    Public Overrides Sub Dispose()
        For Each Window As _Inspector In Outlook.Inspectors.Cast(Of _Inspector).ToList()
            Window.Close(OlInspectorClose.olDiscard)
        Next
        For Each F In Directory.GetFiles(Target, "*", SearchOption.AllDirectories)
            File.SetAttributes(F, FileAttributes.Normal)
        Next
        Directory.Delete(Target, True)
        Dim Shortcuts As String = Path.Combine(MyDocuments, "MailToFile_App", "SavedFiles")
        If Directory.Exists(Shortcuts) Then Directory.Delete(Shortcuts, True)
        If Directory.Exists(TempSave) Then Directory.Delete(TempSave, True)
        PublicValues.pLocalTempDir = TempDirBefore
        MyBase.Dispose()
    End Sub
End Class

Public Class FilingTests
    Inherits Filing

    ' M2F: the explorer's selected mail goes where the dialog says, named after subject, sender
    ' and date, with the document properties FileOpenXL shows, and stamped in Outlook.
    <Fact>
    Public Sub TheSelectedMailIsFiledWhereTheDialogSays()
        Dim Mail As Object = Deliver("Order 7")
        ' A folder connection of an earlier version, its list ending in the separator.
        INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "EmailFolderConnection", "piet@klant.nl*:*" & Target & "*|*", Microsoft.Win32.RegistryValueKind.String)
        FileSelection(SaveIn(Target), Mail)

        Assert.Equal("", String.Join(";", Shown))
        Dim Name As String = "Order 7 [«piet@klant.nl][2024-05-02 09.30.00].msg"
        Assert.Equal({Name}, FiledFiles())
        Dim Filed As String = Path.Combine(Target, Name)
        Assert.True(File.GetAttributes(Filed).HasFlag(FileAttributes.ReadOnly))
        Assert.Equal(New Date(2024, 5, 2, 9, 30, 0), File.GetLastWriteTimeUtc(Filed))
        With Properties(Filed)
            Assert.Equal("Order 7", .SummaryProperties.Title)
            Assert.Contains("piet@klant.nl", CStr(.CustomProperties("From").Value))
            Assert.Equal("In", .CustomProperties("In/Out").Value)
        End With
        ' Kept in the Inbox, its "Arch. OK" user property points at the folder it went to.
        Assert.Equal(2, Inbox.Items.Count)
        Assert.Equal(">]", Mail.UserProperties(UserPropsModule.UserProp_ArchOK()).Value)
        Assert.True(Mail.UserProperties(UserPropsModule.UserProp_ArchNr()).Value > 0)
        Assert.StartsWith("piet@klant.nl*", CStr(INIRegistryLib.GetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "EmailFolder", "")))
    End Sub

    ' A file whose properties could not be written stands once on the recovery list, however often
    ' it is filed again; filed names hold "[" and "]".
    <Fact>
    Public Sub AFiledNameStandsOnceOnTheRecoveryList()
        Dim Filed As String = Path.Combine(Target, "Order 7 [«piet@klant.nl][2024-05-02 09.30.00].msg")
        LanReg.REG().RecoveryList = ""
        SaveProcedures.Add2RecoveryList(Filed, Filed & ".1")
        SaveProcedures.Add2RecoveryList(Filed, Filed & ".2")
        Assert.Equal(Filed & "*?*" & Filed & ".2", LanReg.REG().RecoveryList)
        LanReg.REG().RecoveryList = ""
    End Sub

    <Fact>
    Public Sub AttachmentsAreFiledBesideTheMailAndAMailNotKeptGoesToDeletedItems()
        Dim Mail As Object = Deliver("Prices", "prices.txt")
        FileSelection(SaveIn(Target, Attachments:=True, KeepInOutlook:=False), Mail)

        Assert.Equal("", String.Join(";", Shown))
        Assert.Equal({"prices [«piet@klant.nl][2024-05-02 09.30.00].txt", "Prices [A][«piet@klant.nl][2024-05-02 09.30.00].msg"}, FiledFiles())
        Assert.Equal("Prices", File.ReadAllText(Path.Combine(Target, FiledFiles()(0))).Trim())
        Assert.Equal(1, Inbox.Items.Count)
        Dim Deleted As MAPIFolder = Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderDeletedItems)
        Assert.Equal("Prices", Deleted.Items(1).Subject)
    End Sub

    ' Several selected mails are filed in one go, but the Demo edition refuses more than 3.
    <Fact>
    Public Sub UpToThreeSelectedMailsAreFiledInOneGo()
        Dim Mails As Object() = {Deliver("Order 8"), Deliver("Prices"), Deliver("Quote"), Deliver("Terms")}
        FileSelection(SaveIn(Target), Mails)
        Assert.Equal({"MailToFileXL"}, Shown)
        Assert.Empty(FiledFiles())
        FileSelection(SaveIn(Target), Mails.Take(3).ToArray())
        Assert.Equal({"MailToFileXL"}, Shown)
        Assert.Equal({"Order 8 [«piet@klant.nl][2024-05-02 09.30.00].msg", "Prices [«piet@klant.nl][2024-05-02 09.30.00].msg", "Quote [«piet@klant.nl][2024-05-02 09.30.00].msg"}, FiledFiles())
    End Sub

    ' The simple save (configuration "SaveAs") asks with a plain file dialog; the name chosen there
    ' keeps the sender and date filing adds.
    <Fact>
    Public Sub TheSimpleSaveFilesUnderTheNameChosenInItsFileDialog()
        LanReg.REG().ConfigKey = LanReg.REG().ConfigKeyValue2
        FileChoice = Path.Combine(Target, "Order 30 for Piet.msg")
        FileSelection(Nothing, Deliver("Order 30"))
        Assert.Equal({"Save e-mail"}, Shown)
        Assert.Equal({"Order 30 for Piet [«piet@klant.nl][2024-05-02 09.30.00].msg"}, FiledFiles())
    End Sub

    ' A mail filed again replaces its earlier (read-only) file.
    <Fact>
    Public Sub TheSameMailFiledAgainReplacesItsFile()
        Dim Mail As Object = Deliver("Order 9")
        FileSelection(SaveIn(Target), Mail)
        FileSelection(SaveIn(Target), Mail)
        Assert.Equal("", String.Join(";", Shown))
        Assert.Equal({"Order 9 [«piet@klant.nl][2024-05-02 09.30.00].msg"}, FiledFiles())
    End Sub

    <Fact>
    Public Sub WithSaveXmlTheFolderGetsItsXmlIndex()
        INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "SaveXml", "True")
        PublicValues.pSaveAsXml = PublicValues.SaveAsXml()
        FileSelection(SaveIn(Target), Deliver("Order 10"))
        Assert.Contains("Order 10 [«piet@klant.nl][2024-05-02 09.30.00].msg", FiledFiles())
        Assert.Contains("Order 10", File.ReadAllText(Path.Combine(Target, "Order 10 [«piet@klant.nl][2024-05-02 09.30.00].m2fxml")))
    End Sub

    ' The dialog asks before it makes a missing folder; answered No, nothing is filed.
    <Fact>
    Public Sub AMissingFolderNotToBeMadeFilesNothing()
        Dim Mail As Object = Deliver("Order 11")
        FileSelectionAnswering(SaveIn(Target & "\Klant\Piet"), "No", Mail)
        Assert.Equal({"MailToFileXL", "(dialog again)"}, Shown)
        Assert.Empty(Directory.GetFileSystemEntries(Target))
        Assert.Null(Mail.UserProperties.Find(UserPropsModule.UserProp_ArchOK()))
    End Sub
End Class
