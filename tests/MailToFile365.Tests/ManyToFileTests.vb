Imports System.IO
Imports System.Windows.Forms
Imports MailToFile365

' M6: ManyToFile files every mail of an Outlook folder into a Windows folder.
Public Class ManyToFileTests
    Inherits FromTheRibbon

    Private ReadOnly Target As String = Path.Combine(Path.GetTempPath(), "m2f-many-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Target)
    End Sub

    Public Overrides Sub Dispose()
        Directory.Delete(Target, True)
        MyBase.Dispose()
    End Sub

    ' The Outlook folder picker of the ManyToFile screen: the folder of that name chosen.
    Private Shared Function PickFolder(Name As String) As Func(Of Form, Boolean)
        Return Function(Window)
                   Dim Tree As TreeView = Window.Controls.OfType(Of TreeView).FirstOrDefault()
                   If Tree Is Nothing Then Return False
                   For Each Store As TreeNode In Tree.Nodes
                       Store.Expand()
                       For Each Node As TreeNode In Store.Nodes
                           If Node.Text = Name Then Tree.SelectedNode = Node
                       Next
                   Next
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
        Dim Filed = Directory.GetFiles(Target, "*.msg", SearchOption.AllDirectories)
        Assert.Equal(1, Filed.Length)
    End Sub
End Class
