' The ManyToFile ribbon command is driven through its windows by handlers that each take one
' window. The picker handler chooses the Outlook folder, and the screen's OK is pressed only once
' the Outlook folder box has been filled in. One test files the whole Inbox and expects one .msg
' file. The other first sets a period that leaves out every mail and expects nothing filed. It
' then reopens the screen, which keeps the last choices, moves the end date forward, and expects
' the Inbox mail plus the moved mail in an Offers subfolder.
Imports System.IO
Imports System.Windows.Forms
Imports MailToFile365

' ManyToFile files every mail of an Outlook folder into a Windows folder.
Public Class ManyToFileTests
    Inherits FromTheRibbon

    ''' <summary>
    ''' The name is unique for each test instance, so runs never share a target. New creates the
    ''' folder and Dispose deletes it with its contents.
    ''' </summary>
    Private ReadOnly Target As String = Path.Combine(Path.GetTempPath(), "m2f-many-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Target)
    End Sub

    Public Overrides Sub Dispose()
        ' The screen offers the last period again (for the session).
        ManyToFile.pPeriod = False
        Directory.Delete(Target, True)
        MyBase.Dispose()
    End Sub

    ' The Outlook folder picker of the ManyToFile screen: the folder of that name chosen.
    Private Shared Function PickFolder(Name As String) As Func(Of Form, Boolean)
        ' A window without a TreeView returns False and is left for another handler.
        Return Function(Window)
                   Dim Tree As TreeView = Window.Controls.OfType(Of TreeView).FirstOrDefault()
                   If Tree Is Nothing Then Return False
                   ' Each top-level node is expanded before its children are searched. Only direct
                   ' children are compared, and if several match, the last one stays selected.
                   For Each Store As TreeNode In Tree.Nodes
                       Store.Expand()
                       For Each Node As TreeNode In Store.Nodes
                           If Node.Text = Name Then Tree.SelectedNode = Node
                       Next
                   Next
                   ' The accept button is pressed later through BeginInvoke, after this handler
                   ' has returned True.
                   Window.BeginInvoke(New MethodInvoker(Sub() Window.AcceptButton.PerformClick()))
                   Return True
               End Function
    End Function

    <Fact>
    Public Sub TheInboxIsFiledIntoTheChosenFolder()
        Dim Screen As clsManyToFile = Nothing
        ' The add-in warns that the stand-in is online, and goes on.
        Click("M2F_Many", Answer("OK"),
              Use(Of clsManyToFile)(Sub(Form)
                                        Screen = Form
                                        Form.txtWindowsFolder.Text = Target
                                        Form.btnOutlookFolder.PerformClick()
                                    End Sub),
              PickFolder("Inbox"),
              Function(Window) Window Is Screen AndAlso Screen.txtOutlookFolder.Text <> "" AndAlso
                  Use(Of clsManyToFile)(Sub(Form) Form.btnOK.PerformClick())(Window))
        Assert.Equal("", String.Join(" | ", Unexpected))
        ' AllDirectories also counts mail filed into subfolders. The Inbox holds one mail here,
        ' hence one file.
        Dim Filed = Directory.GetFiles(Target, "*.msg", SearchOption.AllDirectories)
        Assert.Equal(1, Filed.Length)
    End Sub

    ' With a period chosen, mail from outside it stays; mail of a subfolder goes along into a
    ' folder of that name.
    <Fact>
    Public Sub OnlyMailOfThePeriodIsFiledSubfoldersIncluded()
        ' Moving the sent mail into a new Inbox subfolder means that filing the Inbox with its
        ' subfolders should make an Offers folder.
        Dim Offers = Outlook.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox).Folders.Add("Offers")
        Outlook.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail).Items(1).Move(Offers)
        Click("M2F_Many", Answer("OK"),
              Use(Of clsManyToFile)(Sub(Form)
                                        Form.txtWindowsFolder.Text = Target
                                        Form.chkPeriod.Checked = True
                                        ' A period of only 30 April 2024 excludes both mails,
                                        ' which the expected names date 1 May 2024, so nothing is
                                        ' filed.
                                        Form.dtpPeriodFrom.Value = #4/30/2024#
                                        Form.dtpPeriodTill.Value = #4/30/2024#
                                        Form.btnOutlookFolder.PerformClick()
                                    End Sub),
              PickFolder("Inbox"),
              Function(Window) TypeOf Window Is clsManyToFile AndAlso DirectCast(Window, clsManyToFile).txtOutlookFolder.Text <> "" AndAlso
                  Use(Of clsManyToFile)(Sub(Form) Form.btnOK.PerformClick())(Window))
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.Empty(Directory.GetFiles(Target, "*.msg", SearchOption.AllDirectories))

        ' The screen opens again with the choices of the last run.
        Click("M2F_Many", Answer("OK"),
              Use(Of clsManyToFile)(Sub(Form)
                                        ' Only the end date changes. The start date and the Inbox
                                        ' kept from the last run now bring the 1 May mails into
                                        ' range.
                                        Form.dtpPeriodTill.Value = #5/1/2024#
                                        Form.btnOK.PerformClick()
                                    End Sub))
        Assert.Equal("", String.Join(" | ", Unexpected))
        ' Paths relative to Target, ordered by length, put the top-level file before the longer
        ' Offers path.
        Assert.Equal({"Offer 12 [«piet@klant.nl][2024-05-01 10.00.00].msg", Path.Combine("Offers", "Re Offer 12 [«me@firma.nl][2024-05-01 10.00.00].msg")},
                     Directory.GetFiles(Target, "*.msg", SearchOption.AllDirectories).Select(Function(F) F.Substring(Target.Length + 1)).OrderBy(Function(F) F.Length))
    End Sub
End Class
