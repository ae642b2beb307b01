Imports System.Windows.Forms
Imports MailToFile365

' The Options screen as the ribbon opens it (InteropForms.RunOptionsScreenNET): what is chosen
' there goes back into the settings through Options.SaveOptions.
Public Class OptionsTests
    Inherits AddInState

    Private ReadOnly Shown As New List(Of String)

    Public Sub New()
        PublicValues.InitLogger()
        ' An existing folder, so the screen makes no Shortcuts folder of its own.
        LanReg.REG().ShortcutFolder = MyDocuments
    End Sub

    ' Opens the screen modally; once it shows, Choose works it. Any other window that comes up
    ' (a refusal's message box) is noted and closed.
    Private Function RunScreen(Choose As Action(Of clsOptions)) As Boolean
        Dim Act As New Timer With {.Interval = 200}
        Dim Watch As New Timer With {.Interval = 300}
        AddHandler Act.Tick, Sub()
                                 Act.Stop()
                                 Choose(InteropForms.frmOptionsNET)
                             End Sub
        AddHandler Watch.Tick, Sub()
                                   For Each Open As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not TypeOf Open Is clsOptions Then Shown.Add(Open.Text) : Open.Close()
                                   Next
                               End Sub
        Act.Start() : Watch.Start()
        Try
            Return InteropForms.RunOptionsScreenNET()
        Finally
            Act.Dispose() : Watch.Dispose()
        End Try
    End Function

    <Fact>
    Public Sub ChosenDatePrefixAndSendActionAreStored()
        Dim OnSend As Boolean = LanReg.REG().ActionOnSend
        Dim Ran As Boolean = RunScreen(Sub(Screen)
                                  Screen.cboActionOnSend.SelectedIndex = If(OnSend, 1, 0)
                                  Screen.cboDateFirst.SelectedIndex = 2
                                  Screen.txtDatePrefix.Text = "yyyy-MM-dd HH.mm"
                                  Screen.btnOK.PerformClick()
                              End Sub)
        Assert.Equal("", String.Join(";", Shown))
        Assert.True(Ran)
        Assert.Equal("", InteropForms.frmOptionsNET.ErrorMsg)

        Assert.Equal(Not OnSend, LanReg.REG().ActionOnSend)

        LanReg.DestroyREG()
        Assert.True(LanReg.REG().UsePrefix)
        Assert.Equal("yyyy-MM-dd HH.mm", LanReg.REG().PrefixDate)
        ' The Demo edition keeps a changed send action for this session only.
        Assert.Equal(OnSend, LanReg.REG().ActionOnSend)
    End Sub

    <Theory>
    <InlineData("yyyy/MM/dd")>
    <InlineData("d")>
    <InlineData("Offer")>
    Public Sub ADatePrefixThatIsNoFileNameDateIsRefused(Prefix As String)
        Assert.True(RunScreen(Sub(Screen)
                                  Screen.cboDateFirst.SelectedIndex = 2
                                  Screen.txtDatePrefix.Text = Prefix
                                  Screen.btnOK.PerformClick()
                                  Screen.btnCancel.PerformClick()
                              End Sub))
        Assert.NotEmpty(Shown)

        LanReg.DestroyREG()
        Assert.False(LanReg.REG().UsePrefix)
        Assert.Equal("", LanReg.REG().PrefixDate)
    End Sub

    ' OK with a folder that doesn't exist keeps the screen open, so the other changes aren't lost.
    <Fact>
    Public Sub AFolderThatIsNoFolderKeepsTheScreenOpen()
        Dim StillOpen As Boolean = False
        Assert.True(RunScreen(Sub(Screen)
                                  Screen.cboDirs.SelectedIndex = 3
                                  Screen.txtPath.Text = "Q:\nowhere\at all"
                                  Screen.btnOK.PerformClick()
                                  StillOpen = Screen.Visible
                                  Screen.btnCancel.PerformClick()
                              End Sub))
        Assert.True(StillOpen)
    End Sub
End Class
