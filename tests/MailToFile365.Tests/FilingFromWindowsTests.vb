Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports MailToFile365
Imports Microsoft.Office.Interop.Access.Dao
Imports Microsoft.Office.Interop.Outlook

' Filing from an open mail, on send and from the drag-and-drop pad; the database
' register of filed mail.
Public Class FilingFromWindowsTests
    Inherits Filing

    ' Opening the mail (NewInspector) gives its window the add-in's wrapper, whose button files it
    ' with its attachment.
    <Fact>
    Public Sub TheOpenMailIsFiledFromItsWindow()
        Dim Mail As Object = Deliver("Order 20", "prices.txt")
        Mail.Display()
        Dim Window As IInsp = PublicValues.MainAddIn.GetOLActiveIInspectors(False).Single()
        ' As IInsp.InScreenButton_Click calls it behind the trial check.
        Answering(SaveIn(Target, Attachments:=True), Sub() M2FMain.Mail2File(Window.InspectorHandle, Nothing, Window.CV_Item, Window.ParentEntryID, M2FMain.SendStatus.AlreadySent))
        Assert.Equal("", String.Join(";", Shown))
        Assert.Equal({"Order 20 [A][«piet@klant.nl][2024-05-02 09.30.00].msg", "prices [«piet@klant.nl][2024-05-02 09.30.00].txt"}, FiledFiles())
    End Sub

    ' A mail written in the host's window is wrapped as it opens; at Send the dialog is answered
    ' (as RunItemSend goes on behind its trial check) and the mail, sent into the temp folder
    ' MailToFile_temp, is filed from there when it arrives (ItemAdd).
    <Fact>
    Public Sub ASentMailIsFiledWhereTheDialogSaidOnceItIsSent()
        LanReg.REG().ActionOnSend = True
        Dim Compose As OutlookHost.ComposeWindow = OutlookHost.ComposeWindow.Open(Outlook, Nothing)
        Dim Window As IInsp = PublicValues.MainAddIn.GetOLActiveIInspectors(False).Single()
        Compose.ToBox.Text = "piet@klant.nl"
        Compose.SubjectBox.Text = "Order 21"
        File.WriteAllText(Target & ".txt", "Prices")
        Compose.Mail.Attachments.Add(Target & ".txt")
        AddHandler Outlook.ItemSend,
            Sub(Item As Object, ByRef Cancel As Boolean)
                Window.CV_Item.MySubject = Item.Subject
                UserPropsModule.delete_M2FInfo(Window.CV_Item)
                Window.CV_Item.NewMail = True
                M2FMain.Mail2File(0, Nothing, Window.CV_Item, Window.ParentEntryID, M2FMain.SendStatus.BackupSent)
                Assert.Empty(FiledFiles())
            End Sub
        Answering(SaveIn(Target, Attachments:=True), AddressOf Compose.SendButton.PerformClick)
        File.Delete(Target & ".txt")
        Assert.Equal("", String.Join(";", Shown))
        Assert.Equal(2, FiledFiles().Length)
        Assert.StartsWith(Path.GetFileName(Target) & " [»piet@klant.nl]", FiledFiles()(0))
        Assert.StartsWith("Order 21 [A][»piet@klant.nl]", FiledFiles()(1))
    End Sub

    ' The pad opens from its ribbon button; mail dragged from the explorer onto it is filed into
    ' the pad's folder, but the Demo edition takes no more than 3 at a time.
    <Fact>
    Public Sub ThePadFilesTheExplorersSelectionIntoItsFolder()
        Dim Mails As Object() = {Deliver("Order 22"), Deliver("Order 23"), Deliver("Order 24"), Deliver("Order 25")}
        Call New RibbonM2F().R_Action(New FromTheRibbon.RibbonButton("M2F_Drop"))
        Dim Pad As frmDragDrop = InteropForms.frmDragNDrop
        Try
            Pad.cboSaveIn.Text = Target
            ' What Outlook drags is text; the pad files the selection.
            Dim Drop As New DragEventArgs(New DataObject(DataFormats.StringFormat, "Order"), 0, 0, 0, DragDropEffects.All, DragDropEffects.All)
            For Each Selected In {Mails, Mails.Take(3).ToArray()}
                Explorer.ClearSelection()
                Array.ForEach(Selected, AddressOf Explorer.AddToSelection)
                Answering(Nothing, Sub() GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Pad.lblDrop, {Drop}))
                If Selected Is Mails Then Assert.Empty(FiledFiles())
            Next
        Finally
            Pad.Close()
        End Try
        Assert.Equal({"MailToFileXL"}, Shown)
        Assert.Equal({"Order 22", "Order 23", "Order 24"}, FiledFiles().Select(Function(F) F.Substring(0, 8)))
    End Sub

    ' A folder typed wrong and then right: the pad files into the right one.
    <Fact>
    Public Sub ThePadFilesAfterAWrongFolderWasCorrected()
        Dim Mail As Object = Deliver("Order 26")
        Call New RibbonM2F().R_Action(New FromTheRibbon.RibbonButton("M2F_Drop"))
        Dim Pad As frmDragDrop = InteropForms.frmDragNDrop
        Dim Validate As MethodInfo = GetType(Control).GetMethod("OnValidating", BindingFlags.NonPublic Or BindingFlags.Instance)
        Try
            Answering(Nothing, Sub()
                                   Pad.cboSaveIn.Text = Target & "-missing"
                                   Validate.Invoke(Pad.cboSaveIn, {New System.ComponentModel.CancelEventArgs()})
                               End Sub, "No")
            Pad.cboSaveIn.Text = Target
            Validate.Invoke(Pad.cboSaveIn, {New System.ComponentModel.CancelEventArgs()})
            Explorer.ClearSelection()
            Explorer.AddToSelection(Mail)
            Dim Drop As New DragEventArgs(New DataObject(DataFormats.StringFormat, "Order"), 0, 0, 0, DragDropEffects.All, DragDropEffects.All)
            Answering(Nothing, Sub() GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Pad.lblDrop, {Drop}))
        Finally
            Pad.Close()
        End Try
        Assert.Equal({"Order 26"}, FiledFiles().Select(Function(F) F.Substring(0, 8)))
    End Sub

    ' With the database register on, the filed mail gets a record that points at its file.
    <Fact>
    Public Sub WithTheRegisterOnTheFiledMailGetsARecord()
        Dim DBFile As String = Target & ".mdb"
        File.WriteAllBytes(DBFile, New Byte() {})
        Try
            Dim Db As Database = New DBEngine().OpenDatabase(DBFile)
            Db.Execute(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MailToFile.sql")))
            Db.Close()
            INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "GebruikDataBase", "True")
            ' Read again, as at the next start.
            LanReg.DestroyREG()
            LanReg.REG().DBPath = DBFile

            FileSelection(SaveIn(Target), Deliver("Order 23"))

            Assert.Equal("", String.Join(";", Shown))
            Dim Record As Recordset = New DBEngine().OpenDatabase(DBFile).OpenRecordset("SELECT * FROM QryDocGeg WHERE Volgnummer = 1")
            Assert.Equal("Order 23", Record.Fields("Betreft").Value)
            ' The file is named with the record's reference (year and number).
            Assert.Single(FiledFiles())
            Assert.Contains(" Ref ", FiledFiles()(0))
            Assert.Contains(Now.ToString("yy") & ".1 [«piet@klant.nl][2024-05-02 09.30.00].msg", FiledFiles()(0))
            Assert.Equal(Target & "\" & FiledFiles()(0), Record.Fields("Archief").Value)
        Finally
            DatabaseController.CloseDataBase()
            DatabaseController.ResetDBStatus()
            File.Delete(DBFile)
        End Try
    End Sub
End Class
