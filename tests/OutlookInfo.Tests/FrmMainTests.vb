' Tests drive frmMain's two buttons against Outlook registry keys that the class writes and
' removes itself. The constructor clears both keys and shows a fresh form; a test may then write
' them through InstallOutlook, click buttons, and check text boxes and enabled state. Dispose
' closes every open form and clears the keys again, so no test sees another's state.
Imports Microsoft.Win32
Imports System.Windows.Forms

' The two buttons of frmMain, on the values an installed Outlook leaves in the registry.
Public Class FrmMainTests
    Implements IDisposable

    Private Const CurVerKey As String = "Outlook.Application\CurVer"
    Private Const OfficeKey As String = "SOFTWARE\Microsoft\Office\16.0\Outlook"
    Private ReadOnly Form As New OutlookInfo.frmMain()

    Public Sub New()
        ' With False, DeleteSubKeyTree does not throw when the key is absent, so setup works when
        ' no Outlook keys exist.
        Registry.ClassesRoot.DeleteSubKeyTree("Outlook.Application", False)
        Registry.LocalMachine.DeleteSubKeyTree(OfficeKey, False)
        Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList copies the collection first, because closing a form removes it from OpenForms
        ' during the loop; this also closes the draft that the mail test opens.
        For Each Open As Form In Application.OpenForms.Cast(Of Form).ToList()
            Open.Close()
        Next
        Registry.ClassesRoot.DeleteSubKeyTree("Outlook.Application", False)
        Registry.LocalMachine.DeleteSubKeyTree(OfficeKey, False)
    End Sub

    Private Sub InstallOutlook(Bitness As String)
        Registry.ClassesRoot.CreateSubKey(CurVerKey).SetValue("", "Outlook.Application.16")
        Dim Office = Registry.LocalMachine.CreateSubKey(OfficeKey)
        ' An empty bitness leaves the value unset, which the tests expect the form to show as
        ' "x32".
        If Bitness <> "" Then Office.SetValue("Bitness", Bitness)
    End Sub

    <Fact>
    Public Sub GetInfoShowsVersionAndBitness()
        InstallOutlook("x64")
        Form.btnInfoGet.PerformClick()
        Assert.Equal("16", Form.txtVersion.Text)
        Assert.Equal("x64", Form.txtBitness.Text)
        Assert.True(Form.btnInfoMail.Enabled)
    End Sub

    <Fact>
    Public Sub GetInfoWithoutBitnessValueShowsX32()
        InstallOutlook("")
        Form.btnInfoGet.PerformClick()
        Assert.Equal("x32", Form.txtBitness.Text)
    End Sub

    <Fact>
    Public Sub GetInfoWithoutOutlookShowsQuestionMarksAndNoMail()
        Form.btnInfoGet.PerformClick()
        Assert.Equal("??", Form.txtVersion.Text)
        Assert.False(Form.btnInfoMail.Enabled)
    End Sub

    <Fact>
    Public Sub MailInfoShowsTheDraftOnceThenDisablesItself()
        InstallOutlook("x64")
        Form.btnInfoGet.PerformClick()
        Form.btnInfoMail.PerformClick()

        ' Single fails if the draft is missing or open more than once.
        Dim Draft = Application.OpenForms.Cast(Of Form).Single(Function(F) F.Text = "Outlook Info concerning MailToFile")
        Dim Shown = String.Join(vbLf, Draft.Controls.Cast(Of Control).Select(Function(C) C.Text))
        Assert.Contains("support@helpdesk.example", Shown)
        Assert.Contains("Version=16" & vbCrLf & "Bitness=x64", Shown)
        Assert.False(Form.btnInfoMail.Enabled)
    End Sub
End Class
