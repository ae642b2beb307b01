' Tests MainScreen's search features on three filed mails made in the constructor. Invoice and
' Holiday sit in the Mail folder and Lunch in its 2026 subfolder, and "invoice" occurs in the
' bodies of Invoice and Lunch. Each test opens the screen on Mail and calls a menu handler while
' Answers fills in and submits the dialog that handler shows. Find builds that answer for the Find
' dialog, and Titles reads the grid's titles sorted, so row order does not matter. Dispose closes
' the forms and removes the mail and the settings.
Imports Microsoft.Win32
Imports FileOpenXL

' The Find dialog over a folder and its subfolders, filtering the rows, finding text in
' the previewed body, and the About box, through MainScreen's own handlers.
Public Class SearchTests
    Implements IDisposable

    Private ReadOnly Mail As New FiledMail
    Private ReadOnly Box As String = Mail.Folder("Mail")
    Private Screen As MainScreen

    Public Sub New()
        Mail.Msg(Box, "a.msg", "Invoice", "alice@example.org", "Please pay the invoice.")
        ' Lunch lies in a subfolder, so finding it proves subfolders are searched. Its MailID
        ' 2026-11-15 is the only one inside the November range used in SearchBySenderOrByDate; the
        ' other two keep the default 2026-12-01.
        Mail.Msg(Mail.Folder(Path.Combine("Mail", "2026")), "b.msg", "Lunch", "bob@example.org", "The invoice is attached, see you at lunch.", "2026-11-15 12-00-00 0002")
        Mail.Msg(Box, "c.msg", "Holiday", "carol@example.org", "Off next week.")
        Mail.MailToFileSetting("DefaultDirectory1", Box)
        Screen = Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
        Mail.Dispose()
    End Sub

    ' Fills in the Find dialog as a user would and presses Search.
    Private Function Find(Text As String, Optional Condition As String = Nothing, Optional Folder As String = Nothing) As Action(Of Form)
        ' Subdirectories are always ticked. An empty Condition or Folder, unlike Nothing, is
        ' written into its box, which is how a test clears the folder. When the search is refused,
        ' the dialog is still visible after its message box has been answered, so it is cancelled
        ' here and the handler can return.
        Return Sub(f)
                   Dim d = CType(f, Global.FileOpenXL.Find)
                   d.txtFind.Text = Text
                   If Condition IsNot Nothing Then d.cboCondition.Text = Condition
                   If Folder IsNot Nothing Then d.txtDirectory.Text = Folder
                   d.chkSubdirs.Checked = True
                   d.btnFind.PerformClick()
                   If d.Visible Then d.DialogResult = DialogResult.Cancel
               End Sub
    End Function

    Private Function Titles() As List(Of String)
        ' Sorted, so the expected lists are written alphabetically whatever order the grid uses.
        Return Column(Screen, "mi_Title").OrderBy(Function(t) t).ToList
    End Function

    <Fact>
    Public Sub SearchFindsTheTextInTheFolderAndItsSubfolders()
        Using A As New Answers(Find("invoice"))
            Handler(Screen, "tsmiFind_Click")
        End Using

        ' Lower-case "invoice" matches both "Please pay the invoice." and "The invoice is
        ' attached", but not "Off next week.".
        Assert.Equal({"Invoice", "Lunch"}, Titles())
    End Sub

    <Fact>
    Public Sub SearchResultsGoToExcelWithTheExtraBox()
        ' With the Extra user setting on, the Find dialog shows the Excel box that the action
        ' ticks.
        Mail.UserSetting("Extra", "True")
        Dim Docs = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Dim Before = Directory.GetFiles(Docs, "FileOpenXL Export *.csv")
        Registry.ClassesRoot.CreateSubKey("Excel.Application").Close()
        Try
            ' The action ticks Excel and runs the search, and the Yes answers the box that
            ' follows.
            Using A As New Answers(New Action(Of Form)(Sub(f)
                                                           CType(f, Global.FileOpenXL.Find).chkExcel.Checked = True
                                                           Find("invoice")(f)
                                                       End Sub), DialogResult.Yes)
                Handler(Screen, "tsmiFind_Click")
            End Using
            Dim Csv = Directory.GetFiles(Docs, "FileOpenXL Export *.csv").Except(Before).Single
            Dim Lines = File.ReadAllLines(Csv)
            File.Delete(Csv)
            ' Three lines are expected: the header plus the two mails that contain "invoice".
            Assert.Equal(3, Lines.Length)
            Assert.Contains(Lines, Function(l) l.Contains("""Lunch"""))
        Finally
            Registry.ClassesRoot.DeleteSubKeyTree("Excel.Application", False)
        End Try
    End Sub

    <Fact>
    Public Sub SearchForSeveralWordsTakesAllOrOneOfThem()
        ' "pay" occurs only in Invoice and "lunch" only in Lunch, so no mail holds both words.
        ' "All of the words" therefore finds nothing, and "one of the words" finds both.
        Using A As New Answers(Find("pay lunch", "Where all of the words are"))
            Handler(Screen, "tsmiFind_Click")
        End Using
        Assert.Empty(Titles())

        Using A As New Answers(Find("pay lunch", "Where one of the words is"))
            Handler(Screen, "tsmiFind_Click")
        End Using
        Assert.Equal({"Invoice", "Lunch"}, Titles())
    End Sub

    <Fact>
    Public Sub SearchBySenderOrByDate()
        Using A As New Answers(New Action(Of Form)(Sub(f)
                                                       CType(f, Global.FileOpenXL.Find).txtFrom.Text = "bob"
                                                       Find("")(f)
                                                   End Sub))
            Handler(Screen, "tsmiFind_Click")
        End Using
        Assert.Equal({"Lunch"}, Titles())

        Using A As New Answers(New Action(Of Form)(Sub(f)
                                                       Dim d = CType(f, Global.FileOpenXL.Find)
                                                       ' The sender box is emptied so that only the date
                                                       ' range narrows this search. Lunch, dated
                                                       ' 2026-11-15, is the one mail between 1 and 30
                                                       ' November.
                                                       d.txtFrom.Text = ""
                                                       d.chkBetween.Checked = True
                                                       d.dtpFrom.Value = New Date(2026, 11, 1)
                                                       d.dtpTill.Value = New Date(2026, 11, 30)
                                                       Find("")(f)
                                                   End Sub))
            Handler(Screen, "tsmiFind_Click")
        End Using
        Assert.Equal({"Lunch"}, Titles())
    End Sub

    <Fact>
    Public Sub SearchWithoutFolderOrInAMissingOneSaysSoAndSearchesNothing()
        ' Neither refused search may change the rows that were listed before it.
        Dim Before = Titles()
        ' An empty folder gives "Enter Directory" and a missing folder gives the "cannot find"
        ' message. Each box is closed by the OK, after which Find cancels the dialog.
        Using A As New Answers(Find("invoice", , ""), DialogResult.OK)
            Handler(Screen, "tsmiFind_Click")
            Assert.Equal({"Enter Directory"}, A.Said)
        End Using
        Using A As New Answers(Find("invoice", , Path.Combine(Box, "nowhere")), DialogResult.OK)
            Handler(Screen, "tsmiFind_Click")
            Assert.StartsWith("Your system cannot find the directory", A.Said.Single)
        End Using
        Assert.Equal(Before, Titles())
    End Sub

    <Fact>
    Public Sub FilterKeepsTheRowsWithTheWordAndNarrowsFurther()
        ' Invoice and Holiday both contain "i". "week" occurs only in Holiday's body "Off next
        ' week.", so the second filter also looks at bodies and narrows the rows already kept.
        Using A As New Answers("i")
            Handler(Screen, "FilterDataToolStripMenuItem_Click")
        End Using
        Assert.Equal({"Holiday", "Invoice"}, Titles())

        Using A As New Answers("week")
            Handler(Screen, "FilterDataToolStripMenuItem_Click")
        End Using
        Assert.Equal({"Holiday"}, Titles())

        ' Cancelling the input box leaves the narrowed rows as they are.
        Using A As New Answers(DialogResult.Cancel)
            Handler(Screen, "FilterDataToolStripMenuItem_Click")
        End Using
        Assert.Equal({"Holiday"}, Titles())
    End Sub

    <Fact>
    Public Sub FindTextSelectsItInTheBodyOrSaysItIsNotThere()
        Dim Row = Screen.dgvMsgData.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells("mi_Title").Value.ToString = "Invoice")
        Row.Selected = True
        ' RowEnter is called directly for Invoice's row so that rtbBody shows its body before the
        ' text is searched.
        Handler(Screen, "dgvMsgData_RowEnter", New DataGridViewCellEventArgs(0, Row.Index))

        ' The match ignores case: "PAY" selects "pay" in "Please pay the invoice.".
        Using A As New Answers("PAY")
            Handler(Screen, "tsmiFindText_Click")
        End Using
        Assert.Equal("pay", Screen.rtbBody.SelectedText)

        ' Text absent from the body gives a single message box, which the OK closes.
        Using A As New Answers("zebra", DialogResult.OK)
            Handler(Screen, "tsmiFindText_Click")
            Assert.Equal({"The requested text is not found."}, A.Said)
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndTheCompanyAndClosesTwice()
        Dim Shown As New List(Of String)
        ' The About box is opened twice: once closed with Escape and once with its Exit label.
        ' After each, the main screen must be enabled again.
        For i = 1 To 2
            Using A As New Answers(New Action(Of Form)(Sub(f)
                                                           Dim s = CType(f, FOSplashScreen)
                                                           Shown.Add(s.lblVersion.Text)
                                                           Shown.Add(s.lblCompany.Visible.ToString)
                                                           ' Escape first: only an About box first closed by it showed the fault.
                                                           If i = 1 Then Handler(s, "FOSplashScreen_KeyDown", New KeyEventArgs(Keys.Escape)) Else Handler(s, "lblExit_Click")
                                                       End Sub))
                Handler(Screen, "AboutFileOpenToolStripMenuItem_Click")
            End Using
            Assert.True(Screen.Enabled)
        Next

        ' Each opening records two values; only the first opening's values are checked further.
        Assert.Equal(4, Shown.Count)
        Assert.StartsWith("Version ", Shown(0))
        Assert.Equal("True", Shown(1))
    End Sub
End Class
