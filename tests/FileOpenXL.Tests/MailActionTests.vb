' Drives MainScreen's menu handlers against filed mail made fresh for each test. Each test builds
' .msg files or an index in a temporary Mail folder through FiledMail, points MailToFile's first
' default directory at it and starts the main form. It then selects rows by title and calls a
' handler by name. Answers is created just before the handler: it replies, in the order given, to
' the windows the handler opens and records what the message boxes said. xUnit makes a new
' instance per test, so Dispose closes every open form and removes the folder and the registry
' values, and the next test starts from scratch.
Imports Microsoft.Win32
Imports FileOpenXL

' What the menus do with the selected filed mail, through MainScreen's own handlers, on
' filed mail the test makes. Modal windows are answered by Answers.
Public Class MailActionTests
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run in order, so FiledMail has cleared the settings and created its root
    ''' before Box makes the Mail folder under it.
    ''' </summary>
    Private ReadOnly Mail As New FiledMail
    Private ReadOnly Box As String = Mail.Folder("Mail")
    Private Screen As MainScreen

    ''' <summary>
    ''' Closing the forms first also resets the MainScreen default instance, so the next Start
    ''' builds a new window instead of reusing this test's one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
        Mail.Dispose()
    End Sub

    ''' <summary>
    ''' The setting is written before Start, which drops the folder kept from an earlier start, so
    ''' the screen opens on this folder.
    ''' </summary>
    Private Sub StartIn(Folder As String)
        Mail.MailToFileSetting("DefaultDirectory1", Folder)
        Screen = Start()
    End Sub

    ''' <summary>
    ''' Makes the first matching row current and then selects every row whose title is in Titles, so
    ''' handlers that use the current row and those that use the selection both see the chosen mail.
    ''' Focus and DoEvents let the grid's selection events run before the handler is called. A title
    ''' with no row leaves Rows empty, and Rows(0) then throws.
    ''' </summary>
    Private Sub SelectRow(ParamArray Titles As String())
        Screen.dgvMsgData.ClearSelection()
        Dim Rows = Screen.dgvMsgData.Rows.Cast(Of DataGridViewRow).Where(Function(r) Titles.Contains(r.Cells("mi_Title").Value.ToString)).ToList
        Screen.dgvMsgData.CurrentCell = Rows(0).Cells("mi_Title")
        Rows.ForEach(Sub(r) r.Selected = True)
        Screen.dgvMsgData.Focus()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub OpenOfAMissingFileOffersToRemoveItFromListAndIndex()
        ' Neither file is created on disk, so the rows come from the index alone; this is what
        ' lets Open find gone.msg missing.
        Mail.Index(Box, {Path.Combine(Box, "gone.msg"), "2026-12-02 10-00-00 0002", "Gone"}, {Path.Combine(Box, "kept.msg"), "2026-12-01 10-00-00 0001", "Kept"})
        StartIn(Box)
        SelectRow("Gone")

        ' The single Yes agrees to remove the entry. Said.Single also proves that just one box
        ' appeared.
        Using A As New Answers(DialogResult.Yes)
            Handler(Screen, "tsmiOpen_Click")
            Assert.Contains("File not found", A.Said.Single)
        End Using

        Assert.Equal({"Kept"}, Column(Screen, "mi_Title"))
        ' The removal must also be written back to the gzip index on disk, not only made in the
        ' grid.
        Assert.DoesNotContain("gone.msg", Mail.ReadIndex(Box))
    End Sub

    <Fact>
    Public Sub CopyPutsTheFilesAndThePathsOnTheClipboard()
        Dim A1 = Mail.Msg(Box, "a.msg", "Invoice", "a@example.org", "x")
        StartIn(Box)
        SelectRow("Invoice")

        ' Copying the path opens no window. Backslashes are turned into slashes before comparing,
        ' because A1 was built with the platform's own separator.
        Handler(Screen, "context2CopyPath_Click")
        Assert.Equal(A1, Clipboard.GetText.Replace("\", "/"))

        Using A As New Answers(DialogResult.OK)
            Handler(Screen, "tsmiCopyMails_Click")
            Assert.StartsWith("1 Copied selected", A.Said.Single)
        End Using
    End Sub

    <Fact>
    Public Sub PrintWithoutPrinterSaysSo()
        Mail.Msg(Box, "a.msg", "Invoice", "a@example.org", "x")
        StartIn(Box)
        SelectRow("Invoice")

        ' Comparing the whole Said list also proves that no other box appeared.
        Using A As New Answers(DialogResult.OK)
            Handler(Screen, "tsmiPrint_Click")
            Assert.Equal({"No printers found!"}, A.Said)
        End Using
    End Sub

    <Fact>
    Public Sub ExportWritesTheSelectedRowsToTheExcelStandIn()
        Mail.Msg(Box, "a.msg", "Invoice", "alice@example.org", "x", , "bill.pdf")
        Mail.Msg(Box, "b.msg", "Lunch", "bob@example.org", "y")
        StartIn(Box)
        SelectRow("Invoice")
        Dim Docs = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        ' The export writes a CSV named "FileOpenXL Export *.csv" into My Documents. The files
        ' already there are recorded so that only the new one is read.
        Dim Before = Directory.GetFiles(Docs, "FileOpenXL Export *.csv")
        ' An empty Excel.Application key is created under HKEY_CLASSES_ROOT for the export to
        ' find. The Finally removes it even when an assertion fails.
        Registry.ClassesRoot.CreateSubKey("Excel.Application").Close()
        Try
            Using A As New Answers(DialogResult.Yes)
                Handler(Screen, "tsBtnExcel_Click")
            End Using
            Dim Csv = Directory.GetFiles(Docs, "FileOpenXL Export *.csv").Except(Before).Single
            Dim Lines = File.ReadAllLines(Csv)
            File.Delete(Csv)
            ' Two lines means the header plus the one selected row, so Lunch was not exported. The
            ' quoted Yes is expected for the attachment given to a.msg.
            Assert.Equal(2, Lines.Length)
            Assert.Contains("""Invoice""", Lines(1))
            Assert.Contains("""Yes""", Lines(1))
        Finally
            Registry.ClassesRoot.DeleteSubKeyTree("Excel.Application", False)
        End Try
    End Sub

    <Fact>
    Public Sub MoveTakesTheFilesWithTheirPropertiesAndWritesTheirXml()
        Mail.Msg(Box, "a.msg", "Invoice", "alice@example.org", "x")
        Mail.Msg(Box, "b.msg", "Lunch", "bob@example.org", "y")
        Mail.Msg(Box, "c.msg", "Holiday", "carol@example.org", "z")
        Dim Other = Mail.Folder("Other")
        ' Other already holds an a.msg, so the move meets an existing file of that name.
        Mail.Msg(Other, "a.msg", "Invoice", "alice@example.org", "x")
        ' With SaveXml on, the move also writes an .m2fxml file beside the moved mail, which is
        ' checked below.
        Mail.MailToFileSetting("SaveXml", "True")
        StartIn(Box)
        SelectRow("Invoice", "Lunch")

        ' The string picks Other in the folder dialog, and the two OKs close the next two windows.
        Using A As New Answers(Other, DialogResult.OK, DialogResult.OK)
            Handler(Screen, "tsmiMove_Click")
        End Using

        Assert.False(File.Exists(Path.Combine(Box, "a.msg")))
        Assert.Equal("Invoice", MsgLib.ReadSingleFile(Path.Combine(Other, "a.msg")).Title)
        Assert.Equal("Lunch", MsgLib.ReadSingleFile(Path.Combine(Other, "b.msg")).Title)
        Assert.True(File.Exists(Path.Combine(Other, "a.m2fxml")))
        Assert.Equal({"Holiday"}, Column(Screen, "mi_Title"))
    End Sub

    <Fact>
    Public Sub DeleteAsksFirstThenRemovesTheFiles()
        Mail.Msg(Box, "a.msg", "Invoice", "alice@example.org", "x")
        Mail.Msg(Box, "b.msg", "Lunch", "bob@example.org", "y")
        Mail.Msg(Box, "c.msg", "Holiday", "carol@example.org", "z")
        StartIn(Box)
        SelectRow("Invoice", "Lunch")

        ' No to the confirmation must leave both files in place.
        Using A As New Answers(DialogResult.No)
            Handler(Screen, "tsmiDelete_Click")
        End Using
        Assert.True(File.Exists(Path.Combine(Box, "a.msg")))

        Screen.dgvMsgData.Focus()
        ' Yes confirms the question, which Said(0) holds, and OK closes the box that follows it.
        Using A As New Answers(DialogResult.Yes, DialogResult.OK)
            Handler(Screen, "tsmiDelete_Click")
            Assert.EndsWith("'Recycle Bin'?", A.Said(0))
        End Using
        Assert.False(File.Exists(Path.Combine(Box, "b.msg")))
        Assert.Equal({"Holiday"}, Column(Screen, "mi_Title"))
    End Sub

    <Fact>
    Public Sub RenameWritesTheTitleRenamesTheFileAndLeavesAMarker()
        ' The bracketed date follows a space here; the expected name below shows that space
        ' dropped after the rename.
        Mail.Msg(Box, "Invoice [2026-12-01 10-00-00].msg", "Invoice", "alice@example.org", "x")
        StartIn(Box)
        SelectRow("Invoice")

        ' The string is typed into the rename form's text box and accepted, and the OK closes the
        ' next window.
        Using A As New Answers("Paid invoice", DialogResult.OK)
            Handler(Screen, "tsmiRename_Click")
        End Using

        Dim Renamed = Column(Screen, "mi_MsgFile").Single
        Assert.Equal("Paid invoice[2026-12-01 10-00-00].msg", Path.GetFileName(Renamed.Replace("\", "/")))
        Assert.Equal("Paid invoice", MsgLib.ReadSingleFile(Renamed).Title)
        Assert.True(File.Exists(Path.Combine(Box, "renamed.m2fxml")))
    End Sub

    ' A file that already has the m2f extension keeps its data, and with a reference but no
    ' " Ref " in the name the part from the first "[" stays.
    <Fact>
    Public Sub RenameKeepsAnM2fFileAndTheNameWithoutReference()
        Dim M2f = Mail.Msg(Box, "a.m2f", "Invoice", "alice@example.org", "x")
        Dim Dt = "", Er = ""
        ' Er is the assertion's message, so a failure shows whatever the library left there.
        Assert.True(Library.ModifyTitleProp(M2f, "Paid", Dt, Er), Er)
        Assert.Equal("Paid", MsgLib.ReadSingleFile(M2f).Title)

        Dim Msg = Mail.Msg(Box, "Invoice [2026-12-01 10-00-00].msg", "Invoice", "alice@example.org", "x")
        ' Worked example: "Invoice [2026-12-01 10-00-00].msg" with the new title "Paid" gives
        ' "Paid[2026-12-01 10-00-00].msg". The old title and the space before "[" are gone.
        Assert.Equal("Paid[2026-12-01 10-00-00].msg", Path.GetFileName(Library.GetProposedName(Msg, "Paid", 7, "D1", Er).Replace("\", "/")))
    End Sub

    <Fact>
    Public Sub InfoShowsTheRowsFields()
        Mail.Msg(Box, "a.msg", "Invoice", "alice@example.org", "x")
        StartIn(Box)
        SelectRow("Invoice")
        Dim Shown As New List(Of String)

        ' The one reply is an Action, which records the Info form's caption and sender box and
        ' then closes the form with Cancel itself.
        Using A As New Answers(New Action(Of Form)(Sub(f)
                                                       Shown.Add(f.Text)
                                                       Shown.Add(CType(f, InfoForm).txtFrom.Text)
                                                       f.DialogResult = DialogResult.Cancel
                                                   End Sub))
            Handler(Screen, "context2Info_Click")
        End Using

        Assert.Equal({"Info - Invoice", "alice@example.org"}, Shown)
    End Sub
End Class
