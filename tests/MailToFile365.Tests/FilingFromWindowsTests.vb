Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports MailToFile365
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Access.Dao
Imports Microsoft.Office.Interop.Outlook

' Filing from an open mail (M3), on send (M4) and from the drag-and-drop pad (M5); the database
' register of filed mail (M15).
Public Class FilingFromWindowsTests
    Inherits Filing

    ' The add-in's wrapper of the one open mail window. Its NewInspector handler first logs the
    ' caption of the window in front through user32, which is not here, and so drops the window;
    ' the wrapper is made by the call behind it.
    Private Function OpenWindow() As IInsp
        AddInCode.RunNewInspector(Outlook.Inspectors(1), 0, 0, Nothing, False, False)
        Return PublicValues.MainAddIn.GetOLActiveIInspectors(False).Single()
    End Function

    <Fact>
    Public Sub TheOpenMailIsFiledFromItsWindow()
        Dim Mail As Object = Deliver("Order 20")
        Mail.Display()
        Dim Window As IInsp = OpenWindow()
        ' As IInsp.InScreenButton_Click calls it behind the trial check.
        Answering(SaveIn(Target), Sub() M2FMain.Mail2File(Window.InspectorHandle, Nothing, Window.CV_Item, Window.ParentEntryID, M2FMain.SendStatus.AlreadySent))
        Assert.Equal("", String.Join(";", Shown))
        Assert.Equal({"Order 20 [«piet@klant.nl][2024-05-02 09.30.00].msg"}, FiledFiles())
    End Sub

    ' The dialog is answered as the mail is sent; the sent mail goes to the temp folder
    ' MailToFile_temp and is filed from there when it arrives (ItemAdd).
    <Fact>
    Public Sub ASentMailIsFiledWhereTheDialogSaidOnceItIsSent()
        LanReg.REG().ActionOnSend = True
        Dim Mail As MailItem = CType(Outlook.CreateItem(OlItemType.olMailItem), MailItem)
        Mail.To = "piet@klant.nl"
        Mail.Subject = "Order 21"
        Mail.Body = "Hello"
        Mail.Display()
        Dim Window As IInsp = OpenWindow()
        Answering(SaveIn(Target),
                  Sub()
                      ' As RunItemSend goes on behind its trial check.
                      UserPropsModule.delete_M2FInfo(Window.CV_Item)
                      Window.CV_Item.NewMail = True
                      M2FMain.Mail2File(0, Nothing, Window.CV_Item, Window.ParentEntryID, M2FMain.SendStatus.BackupSent)
                      Assert.Empty(FiledFiles())
                      Mail.Send()
                  End Sub)
        Assert.Equal("", String.Join(";", Shown))
        Assert.Single(FiledFiles())
        Assert.StartsWith("Order 21 [»piet@klant.nl]", FiledFiles()(0))
    End Sub

    Private Class RibbonButton
        Implements IRibbonControl
        Public Sub New(Id As String)
            Me.Id = Id
        End Sub
        Public ReadOnly Property Id As String Implements IRibbonControl.Id
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
    End Class

    ' The pad opens from its ribbon button; a mail dragged from the explorer onto it is filed
    ' into the pad's folder.
    <Fact>
    Public Sub ThePadFilesTheExplorersSelectionIntoItsFolder()
        Dim Mail As Object = Deliver("Order 22")
        Explorer.AddToSelection(Mail)
        Call New RibbonM2F().R_Action(New RibbonButton("M2F_Drop"))
        Dim Pad As frmDragDrop = InteropForms.frmDragNDrop
        Try
            Pad.cboSaveIn.Text = Target
            ' What Outlook drags is text; the pad files the selection.
            Dim Drop As New DragEventArgs(New DataObject(DataFormats.StringFormat, "Order 22"), 0, 0, 0, DragDropEffects.All, DragDropEffects.All)
            Answering(Nothing, Sub() GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Pad.lblDrop, {Drop}))
        Finally
            Pad.Close()
        End Try
        Assert.Equal("", String.Join(";", Shown))
        Assert.Equal({"Order 22 [«piet@klant.nl][2024-05-02 09.30.00].msg"}, FiledFiles())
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
