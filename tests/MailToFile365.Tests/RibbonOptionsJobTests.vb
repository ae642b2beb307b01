Imports System.Windows.Forms
Imports MailToFile365

' From the ribbon: the Options screen shows the settings, and what is chosen there is what it
' shows at the next open.
Public Class RibbonOptionsJobTests
    Inherits FromTheRibbon

    Public Sub New()
        ' An existing folder, so the screen makes no Shortcuts folder of its own.
        LanReg.REG().ShortcutFolder = MyDocuments
    End Sub

    <Fact>
    Public Sub TheScreenShowsTheDatePrefixChosenAtTheLastOpen()
        LanReg.REG().UsePrefix = True
        LanReg.REG().PrefixDate = "yyyyMMdd"
        Dim Shown As String = ""
        Click("M2F_Options",
              Use(Of clsOptions)(Sub(Screen)
                                     Shown = Screen.cboDateFirst.SelectedIndex & " " & Screen.txtDatePrefix.Text
                                     Screen.txtDatePrefix.Text = "yyyy-MM-dd"
                                     Screen.btnOK.PerformClick()
                                 End Sub))
        Assert.Equal("2 yyyyMMdd", Shown)

        Click("M2F_Options",
              Use(Of clsOptions)(Sub(Screen)
                                     Shown = Screen.cboDateFirst.SelectedIndex & " " & Screen.txtDatePrefix.Text
                                     Screen.btnCancel.PerformClick()
                                 End Sub))
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.Equal("2 yyyy-MM-dd", Shown)
    End Sub

    ' Clicked with the mouse, Cancel closes a fresh screen, and so does OK once filing on send is
    ' switched on: the date prefix, disabled there, is not checked.
    <Fact>
    Public Sub CancelOrOKClickedOnAFreshScreenCloseIt()
        For Each OnSend In {False, True}
            Click("M2F_Options",
                  Use(Of clsOptions)(Sub(Screen)
                                         If OnSend Then Screen.cboActionOnSend.SelectedIndex = 0
                                         ' A refused check would keep the screen open for good.
                                         AddHandler Screen.FormClosing, Sub(sender, e) e.Cancel = False
                                         Dim Pressed As Button = If(OnSend, Screen.btnOK, Screen.btnCancel)
                                         Dim Middle As New Drawing.Point(Pressed.Width \ 2, Pressed.Height \ 2)
                                         Pointer.Drag(Pressed.PointToScreen(Middle), Pressed.PointToScreen(Middle))
                                     End Sub))
        Next
        Assert.Equal("", String.Join(" | ", Unexpected))
        Assert.True(LanReg.REG().ActionOnSend)
    End Sub
End Class
