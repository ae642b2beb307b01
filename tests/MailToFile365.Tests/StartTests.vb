Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports MailToFile365
Imports Microsoft.Win32
Imports OutlookHost

' The add-in started as Outlook starts it: the Outlook stand-in host opens a store folder with one
' mail in the Inbox, loads ThisAddIn through its own loader (Startup, logon, explorer) and shows its
' explorer window; the user files on send (ActieBijSend, off by default in the Demo edition).
' Closing the window shuts the add-in down.
Public Class StartTests
    Inherits AddInState

    Private ReadOnly StoreFolder As String = Path.Combine(Path.GetTempPath(), "m2f-host-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly MadeCurVer As Boolean
    Private ReadOnly HadOfficeKey As Boolean
    ' %temp% in the test run's own home, as the ribbon tests keep it.
    Private ReadOnly TempFolder As String = Path.Combine(MyDocuments, "Temp", "mailtofile.tmp")
    Private ReadOnly HadTempFolder As Boolean = Directory.Exists(TempFolder)
    Private ReadOnly Host As AddInHost
    Private ReadOnly Window As ExplorerWindow

    Public Sub New()
        Environment.SetEnvironmentVariable("temp", Path.Combine(MyDocuments, "Temp"))
        Registry.CurrentUser.CreateSubKey("Software\MailToFile\SETTINGS").SetValue("ActieBijSend", "True")
        Directory.CreateDirectory(Path.Combine(StoreFolder, "Inbox"))
        File.WriteAllText(Path.Combine(StoreFolder, "Inbox", "offer.eml"),
            "From: Piet Jansen <piet@klant.nl>" & vbCrLf & "To: Me <me@firma.nl>" & vbCrLf & "Subject: Offer 12" & vbCrLf &
            "Date: Wed, 1 May 2024 10:00:00 +0000" & vbCrLf & "Content-Type: text/plain" & vbCrLf & vbCrLf & "Hello" & vbCrLf)
        HadOfficeKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\16.0") IsNot Nothing
        MadeCurVer = Program.RegisterOutlook()
        Host = New AddInHost(StoreFolder)
        Window = Host.Start()
        Window.Show()
    End Sub

    <Fact>
    Public Sub StartRunsItsChainToTheEnd()
        Assert.Equal("1", StoredSetting("Lang"))
        Assert.True(Directory.Exists(Path.Combine(StoreFolder, "Sent Items", "MailToFile_temp")))
        Assert.True(Directory.Exists(TempFolder))
        Assert.Same(Host.Outlook.Explorers(1), PublicValues.MainAddIn.OLActiveIExplorers.Single().ThisExplorer)
        Dim Shown = Window.Ribbon.Items.Cast(Of ToolStripItem).Where(Function(I) I.Available AndAlso Not TypeOf I Is ToolStripSeparator)
        Assert.Equal({"New mail", "&MailToFile", "FileOpen", "Drag && Drop", "More", "FileOpen"}, Shown.Select(Function(I) I.Text))
    End Sub

    ' Rows selected in the list and dragged with the mouse onto the pad (opened from its button)
    ' are filed into the pad's folder.
    <Fact>
    Public Sub SelectedRowsDraggedOntoThePadAreFiled()
        Dim Target As String = StoreFolder & "-filed"
        Directory.CreateDirectory(Target)
        File.WriteAllText(Target & ".eml", File.ReadAllText(Path.Combine(StoreFolder, "Inbox", "offer.eml")).Replace("Offer 12", "Offer 13"))
        Host.Outlook.DeliverMail(Target & ".eml")
        Window.Ribbon.Items.Cast(Of ToolStripItem).Single(Function(I) I.Text = "Drag && Drop").PerformClick()
        Dim Pad As frmDragDrop = InteropForms.frmDragNDrop
        Try
            Pad.cboSaveIn.Text = Target
            Window.ItemList.Items(0).Selected = True
            Window.ItemList.Items(1).Selected = True
            Dim Row As Rectangle = Window.ItemList.Items(1).SubItems(2).Bounds
            Pointer.Drag(Window.ItemList.PointToScreen(New Point(Row.Left + 10, Row.Top + Row.Height \ 2)), Pad.lblDrop.PointToScreen(New Point(Pad.lblDrop.Width \ 2, Pad.lblDrop.Height \ 2)))
            Assert.Equal({"Offer 12", "Offer 13"}, Directory.GetFiles(Target).Select(Function(F) Path.GetFileName(F).Substring(0, 8)).OrderBy(Function(F) F))
        Finally
            Pad.Close()
            Directory.Delete(Target, True)
            File.Delete(Target & ".eml")
        End Try
    End Sub

    <Fact>
    Public Sub ClosingTheWindowShutsTheAddInDown()
        Dim AddIn = CType(Host.AddIn, ThisAddIn)
        Window.Close()
        ' The last explorer's Close let the add-in go (unregistered, log closed); Shutdown quit Outlook.
        Assert.Null(AddIn.OLInstance)
        Assert.Equal(0, Host.Outlook.Explorers.Count)
        Assert.Null(PublicValues.MainAddIn)
        Assert.Null(PublicValues.Logger)
    End Sub

    ' Unloaded while Outlook runs, the add-in leaves Outlook and its window open.
    <Fact>
    Public Sub AnAddInUnloadedLeavesOutlookOpen()
        Host.Shutdown()
        Assert.Equal(1, Host.Outlook.Explorers.Count)
        Assert.False(Window.IsDisposed)
    End Sub

    Public Overrides Sub Dispose()
        If Not Window.IsDisposed Then Window.Close()
        FolderManipulation.DestroyRDO_S()
        PublicValues.MainAddIn = Nothing
        ' The session's temp folders went with this Outlook.
        PublicValues.m2fTempRegistered = False
        PublicValues.pLocalTempDir = ""
        Directory.Delete(StoreFolder, True)
        If Not HadTempFolder AndAlso Directory.Exists(TempFolder) Then Directory.Delete(TempFolder, True)
        If MadeCurVer Then
            Registry.ClassesRoot.DeleteSubKey("Outlook.Application\CurVer", False)
            Dim Emptied As Boolean
            Using Key = Registry.ClassesRoot.OpenSubKey("Outlook.Application")
                Emptied = Key IsNot Nothing AndAlso Key.SubKeyCount = 0 AndAlso Key.ValueCount = 0
            End Using
            If Emptied Then Registry.ClassesRoot.DeleteSubKey("Outlook.Application", False)
        End If
        If Not HadOfficeKey Then Registry.CurrentUser.DeleteSubKeyTree("Software\Microsoft\Office\16.0", False)
        MyBase.Dispose()
    End Sub
End Class
