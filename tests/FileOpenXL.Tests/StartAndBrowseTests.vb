' Each test builds folders and .msg files through a FiledMail instance, writes the settings it
' needs, then starts MainScreen. It drives the screen by setting controls or by calling a named
' handler directly, then checks the folder tree, the combo boxes, the grid and the preview.
' Settings a test means to be read at start are written before Start. Settings or mail that only a
' reload should pick up are written after it. Mail and Box belong to the test instance, so each
' test gets its own folders, and Dispose removes them.
Imports Microsoft.Win32
Imports FileOpenXL

' FileOpenXL's start, browsing, going to a folder, preview, sort and exit, through
' MainScreen's default instance and its own handlers, on filed mail the test makes.
Public Class StartAndBrowseTests
    Implements IDisposable

    ''' <summary>
    ''' Box is created in the field initializer, so every test has its Mail folder, whether or not
    ''' it files anything there.
    ''' </summary>
    Private ReadOnly Mail As New FiledMail
    Private ReadOnly Box As String = Mail.Folder("Mail")

    ''' <summary>
    ''' Screens are closed before Mail is disposed, so no window still shows the folders being
    ''' removed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
        Mail.Dispose()
    End Sub

    <Fact>
    Public Sub StartReadsSettingsFoldersMruAndShortcuts()
        Dim Other = Mail.Folder("Other")
        Mail.MailToFileSetting("DefaultDirectory1", Box)
        Mail.MailToFileSetting("MRUFolderList", Other, "USER_SETTINGS")
        Dim Links = Mail.Folder("Links")
        ' The shortcut is made with Windows Script Host and points at Other, so the shortcut
        ' folder holds exactly one link.
        Dim Link = CType(New IWshRuntimeLibrary.WshShell().CreateShortcut(Path.Combine(Links, "Archive.lnk")), IWshRuntimeLibrary.IWshShortcut)
        Link.TargetPath = Other
        Link.Save()
        Mail.MailToFileSetting("ShortcutFolder", Links)

        Dim Screen = Start()

        Dim Dirs = Screen.tscbDirectories.Items.Cast(Of Object).Select(Function(o) o.ToString).ToList
        Assert.Contains(Box, Dirs)
        Assert.Contains(Other, Dirs)
        Assert.Equal(1, Screen.tscbShortcuts.Items.Count)
        Assert.Equal("Computer", Screen.tv.Nodes(0).Text)
        ' The tree root is Computer, and the file system root "/" must appear among its children.
        Assert.Contains("/", Screen.tv.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
    End Sub

    <Fact>
    Public Sub StartTakesTheDefaultFolderFromMailToFileIniWithoutRegistry()
        ' Only the ini in MailToFile_App under the Personal folder carries DefaultDirectory1 here;
        ' nothing is written to the registry.
        Dim AppDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "MailToFile_App")
        Dim Made = Not Directory.Exists(AppDir)
        Directory.CreateDirectory(AppDir)
        Dim Ini = Path.Combine(AppDir, "mailtofile.ini")
        ' Made and Kept record what existed before, so the Finally block restores the old ini text
        ' or deletes the new file, and removes the folder only if the test created it.
        Dim Kept As String = If(File.Exists(Ini), File.ReadAllText(Ini), Nothing)
        File.WriteAllText(Ini, "[SETTINGS]" & vbCrLf & "DefaultDirectory1=" & Box & vbCrLf)
        Try
            Dim Screen = Start()
            Assert.Equal(Box, Screen.tscbDirectories.Items(0).ToString)
        Finally
            If Kept Is Nothing Then File.Delete(Ini) Else File.WriteAllText(Ini, Kept)
            If Made Then Directory.Delete(AppDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub ReloadOfTheFolderListTakesNewDefaultFolders()
        Mail.MailToFileSetting("DefaultDirectory1", Box)
        Dim Screen = Start()
        Dim Other = Mail.Folder("Other")
        ' DefaultDirectory2 is written after Start, so it can only show up if the refresh handler
        ' reads the settings again.
        Mail.MailToFileSetting("DefaultDirectory2", Other)

        Handler(Screen, "tsbtnRefresh_Click")

        Assert.Contains(Other, Screen.tscbDirectories.Items.Cast(Of Object).Select(Function(o) o.ToString))
    End Sub

    <Fact>
    Public Sub ShortcutOpensTheFolderItPointsTo()
        Dim Other = Mail.Folder("Other")
        Mail.Msg(Other, "a.msg", "Elsewhere", "alice@example.org", "x")
        Dim Links = Mail.Folder("Links")
        Dim Link = CType(New IWshRuntimeLibrary.WshShell().CreateShortcut(Path.Combine(Links, "Other.lnk")), IWshRuntimeLibrary.IWshShortcut)
        Link.TargetPath = Other
        Link.Save()
        Mail.MailToFileSetting("ShortcutFolder", Links)
        Dim Screen = Start()

        ' Setting SelectedIndex raises the selection event, and DoEvents lets the work it queues
        ' finish before the asserts.
        Screen.tscbShortcuts.SelectedIndex = 0
        Application.DoEvents()

        Assert.Equal("Other", Screen.tv.SelectedNode.Text)
        Assert.Equal({"Elsewhere"}, Column(Screen, "mi_Title"))
    End Sub

    <Fact>
    Public Sub DefaultFolderListsItsMsgFilesFromTheirProperties()
        Mail.Msg(Box, "a.msg", "Invoice March", "alice@example.org", "Please pay.", , "invoice.pdf")
        Mail.Msg(Box, "b.msg", "Lunch", "bob@example.org", "Lunch at noon?")
        Mail.Msg(Box, "c.msg", "Odd", "carol@example.org", "A mail ID with no space.", "2026-12-01T10-00-00Z")
        Mail.MailToFileSetting("DefaultDirectory1", Box)

        Dim Screen = Start()

        Assert.EndsWith("Mail", Screen.tv.SelectedNode.Text)
        ' The titles are sorted before comparing because the test does not fix the grid's row
        ' order.
        Assert.Equal({"Invoice March", "Lunch", "Odd"}, Column(Screen, "mi_Title").OrderBy(Function(t) t))
        Assert.Contains("alice@example.org", Column(Screen, "mi_From"))
    End Sub

    <Fact>
    Public Sub TypedFolderWithIndexListsTheIndexRows()
        Dim Sub1 = Mail.Folder(Path.Combine("Mail", "2026"))
        Dim Msg1 = Mail.Msg(Sub1, "x.msg", "On disk", "carol@example.org", "Body")
        ' The index row's title differs from the msg's own subject "On disk", so seeing "From the
        ' index" shows the rows come from the index.
        Mail.Index(Sub1, {Msg1, "2026-12-03 09-00-00 0003", "From the index", "From the index", "carol@example.org", "me@example.org"})
        Dim Screen = Start()

        OpenFolder(Screen, Sub1)

        Assert.Equal("2026", Screen.tv.SelectedNode.Text)
        Assert.Equal({"From the index"}, Column(Screen, "mi_Title"))
    End Sub

    <Fact>
    Public Sub RefreshReadsTheFolderAgain()
        Mail.Msg(Box, "a.msg", "First", "alice@example.org", "One")
        Mail.MailToFileSetting("DefaultDirectory1", Box)
        Dim Screen = Start()
        ' b.msg is written after the screen has read the folder, so only the refresh can list it.
        Mail.Msg(Box, "b.msg", "Second", "bob@example.org", "Two")

        Handler(Screen, "tsmiRefresh_Click")

        Assert.Equal({"First", "Second"}, Column(Screen, "mi_Title").OrderBy(Function(t) t))
    End Sub

    <Fact>
    Public Sub SelectedRowIsPreviewedWithBodyAndAttachments()
        Mail.Msg(Box, "a.msg", "Invoice March", "alice@example.org", "Please pay the invoice.", , "invoice.pdf")
        Mail.MailToFileSetting("DefaultDirectory1", Box)
        Dim Screen = Start()

        ' Selecting the row alone is not relied on; RowEnter is called for row 0 so the preview is
        ' filled.
        Screen.dgvMsgData.Rows(0).Selected = True
        Handler(Screen, "dgvMsgData_RowEnter", New DataGridViewCellEventArgs(0, 0))

        Assert.Contains("Please pay the invoice.", Screen.rtbBody.Text)
        Assert.Contains("invoice.pdf", Screen.lblAttachments.Text)
    End Sub

    <Fact>
    Public Sub ColumnHeaderClickSortsByThatColumn()
        Mail.Msg(Box, "a.msg", "Beta", "b@example.org", "x")
        Mail.Msg(Box, "b.msg", "Alpha", "a@example.org", "y")
        Mail.Msg(Box, "c.msg", "Gamma", "g@example.org", "z")
        Mail.MailToFileSetting("DefaultDirectory1", Box)
        Dim Screen = Start()
        Dim TitleIndex = Screen.dgvMsgData.Columns("mi_Title").Index
        ' Row index -1 marks a header cell, and the event is a single left click.
        Dim Click = New DataGridViewCellMouseEventArgs(TitleIndex, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))

        Handler(Screen, "dgvMsgData_ColumnHeaderMouseClick", Click)

        Assert.Equal({"Alpha", "Beta", "Gamma"}, Column(Screen, "mi_Title"))
    End Sub

    <Fact>
    Public Sub ExitKeepsWindowSizeColumnOrderAndWidths()
        Mail.Msg(Box, "a.msg", "Kept", "alice@example.org", "x")
        Mail.MailToFileSetting("DefaultDirectory1", Box)
        Dim Screen = Start()
        ' Order is a lambda that captures Screen, so it reads the new screen after the restart.
        Dim Order = Function() String.Join(",", Screen.dgvMsgData.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).Select(Function(c) c.Name))
        Screen.Size = New Drawing.Size(820, 610)
        Screen.dgvMsgData.Columns("mi_Title").DisplayIndex = Screen.dgvMsgData.Columns.Count - 1
        Screen.dgvMsgData.Columns("mi_Title").Width = 333
        Dim Moved = Order()
        ' This confirms the move took effect before exit, so the later comparison tests the saving
        ' and not the move.
        Assert.EndsWith(",mi_Title", Moved)
        Handler(Screen, "tsmiExit_Click")
        Assert.Contains("333", Registry.CurrentUser.OpenSubKey("Software\FileOpen\USER_SETTINGS").GetValue("ColWidth").ToString)
        ' Clearing the default instance makes Start build a new form, which has to read the saved
        ' layout again.
        Global.FileOpenXL.My.MyProject.Forms.MainScreen = Nothing

        Screen = Start()

        Assert.Equal(New Drawing.Size(820, 610), Screen.Size)
        Assert.Equal(333, Screen.dgvMsgData.Columns("mi_Title").Width)
        Assert.Equal(Moved, Order())
        ' The message-file column stays hidden after the layout is restored.
        Assert.False(Screen.dgvMsgData.Columns("mi_MsgFile").Visible)
    End Sub
End Class
