Imports System.Reflection
Imports System.Windows.Forms
Imports MailToFile365

' The info screen, the licence text it opens from the add-in's folder, and registration,
' which the licence component refuses: the edition stays Demo.
Public Class InfoTests
    Inherits FromTheRibbon

    ' A click on one of the screen's link labels.
    Private Shared Sub ClickLabel(Link As Label)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Link, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub TheInfoScreenShowsTheLicenceText()
        Dim Text As String = ""
        Click("M2F_Info",
              Use(Of clsInfoScreen)(Sub(Screen) ClickLabel(Screen.lblLicense)),
              Use(Of clsLicenseInfo)(Sub(Form)
                                         Text = Form.txtLicense.Text
                                         Form.btnExit.PerformClick()
                                     End Sub),
              Use(Of clsInfoScreen)(Sub(Screen) ClickLabel(Screen.lblClose)))
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.Contains("MailToFile", Text)
    End Sub

    ' The info screen's Register link says that this version registers no more (version below 5
    ' in Outlook 16); the registration screen itself is tried right behind that check.
    <Fact>
    Public Sub ARegistrationKeyIsRefusedAndTheEditionStaysDemo()
        Work(Sub() InteropForms.RunRegistrationScreenNET(),
             Use(Of clsRegistration)(Sub(Form)
                                         Form.txtName.Text = "Firma BV"
                                         Form.txtRegKey.Text = "ABCD-EFGH-IJKL-MNOP"
                                         Form.btnOK.PerformClick()
                                     End Sub),
             Answer("OK"))
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.Equal(4096L, LanReg.REG().MailToFileLicense)
    End Sub
End Class
