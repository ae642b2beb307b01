' Handles the main form's menu and toolbar commands and its directory-tree navigation. Excel
' export writes the displayed columns of the selected grid rows into a new workbook through
' late-bound COM calls. Each successful cell write is counted, so the export can report how many
' messages were not written. Open, move, copy, delete and rename commands hand off to helpers that
' act on the selected grid rows or the focused control. Path helpers split a directory path into
' node names, replace a UNC prefix with a mapped drive, and walk the tree from its first root
' node, expanding and selecting the node they reach.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading

Partial Public Class MainScreen
    Inherits Form

#Region "Ribbon Excel"

    ''' <summary>
    ''' Runs the whole export on the UI thread. _BusyExporting is set while cells are written, and
    ''' _Interrupt is checked after each row; the Finally block clears both flags on every exit
    ''' path.
    ''' </summary>
    Private Sub tsBtnExcel_Click(sender As Object, e As EventArgs) Handles tsmiExport.Click, tsBtnExcel.Click
        ' Captured before the Try so that Finally can restore it. This holds even when the method
        ' returns at one of the early exits.
        Dim prevCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' Declared outside the Try so the Catch can still make a partly filled workbook visible.
        Dim xlApp As Object = Nothing

        Try
            If MsgBox(My.Resources.Export, vbQuestion + vbYesNo) = vbNo Then
                Return
            End If

            Logger.Log("Exporting to Excel")
            If ExcelInstalled() = False Then
                Logger.Log("Excel not installed!")
                MsgBox(My.Resources.InstallExcel, vbCritical, My.Application.Info.ProductName)
                Return
            End If
            _BusyExporting = True

            Me.Cursor = Cursors.WaitCursor
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            ' Excel collections are 1-based, so item 1 is the first worksheet of the new workbook.
            Const imActiveListSheet = 1
            xlApp = CreateObject("Excel.Application")
            Dim xlWorkBook = xlApp.Workbooks.Add
            Dim xlSheets = xlWorkBook.Worksheets
            Dim sheet = xlWorkBook.Worksheets.Item(imActiveListSheet)
            Dim xlRange = sheet.Range("A1")
            ' r and c are 1-based Excel row and column indices; row 1 holds the headers.
            Dim r As Integer = 1
            Dim c As Integer = 1

            ' Excel stays hidden while the cells are filled and is shown only at the end or after
            ' an error. UserControl hands the instance over to the user, so it stays open once
            ' this code releases it.
            xlApp.Visible = False
            xlApp.UserControl = True

            Me.Focus()
            UpdateColumnValues()

            Dim DBRef As String

            ' Column names in on-screen display order. Each name indexes both the grid columns and
            ' the row cells, so the sheet matches the order the user sees.
            Dim List = dgvColInfo.DisplayOrderColumns
            ' SelectedMsgs is the number of rows expected in the workbook, and the final tally is
            ' checked against it.
            Dim SelectedMsgs = dgvMsgData.SelectedRows.Count
            Dim MsgCount = 0
            ' Header cells are written directly, not through SetXlValue, so they do not count
            ' toward MsgCount.
            For icol = 0 To List.Count - 1
                xlRange.Cells(r, c).Value = dgvMsgData.Columns.Item(List(icol)).HeaderText.ToString
                c += 1
            Next
            r = 2 'Skip header
            MsgCount = 0
            ' Walks every grid row and skips the unselected ones, so exported rows keep grid order
            ' rather than selection order.
            For irow = 0 To dgvMsgData.RowCount - 1
                If dgvMsgData.Rows(irow).Selected = True Then
                    ' r - 1 is the number of the data row being written; for the third selected
                    ' row of 10 the label ends with "(3/10)".
                    tsStatusLabel.Text = My.Resources.BusyExporting & " (" & (r - 1).ToString & "/" & SelectedMsgs.ToString & ")"
                    c = 1
                    For icol = 0 To List.Count - 1
                        DBRef = dgvMsgData.Rows(irow).Cells(List(icol)).Value.ToString
                        Select Case List(icol)
                            Case "mi_MailID"
                                ' Only the first 19 characters of the mail ID are written.
                                MsgCount += SetXlValue(List(icol), xlRange, r, c, DBRef.Substring(0, 19))
                            Case "mi_DBRef"
                                ' The leading apostrophe makes Excel store the value as text, so
                                ' it is not turned into a number.
                                MsgCount += SetXlValue(List(icol), xlRange, r, c, "'" & DBRef)
                            ' Any non-empty attachment value is shown as the localized "Yes"; an
                            ' empty value leaves the cell blank.
                            Case "mi_Attachments"
                                If DBRef = "" Then
                                    MsgCount += SetXlValue(List(icol), xlRange, r, c, "")
                                Else
                                    MsgCount += SetXlValue(List(icol), xlRange, r, c, My.Resources.ColYes)
                                End If
                            ' "In" and "Out" become localized labels; any other value is written
                            ' as "<?>".
                            Case "mi_InOut"
                                If DBRef = "In" Then
                                    MsgCount += SetXlValue(List(icol), xlRange, r, c, My.Resources.ColIn)
                                ElseIf DBRef = "Out" Then
                                    MsgCount += SetXlValue(List(icol), xlRange, r, c, My.Resources.ColOut)
                                Else
                                    MsgCount += SetXlValue(List(icol), xlRange, r, c, "<?>")
                                End If
                            Case Else
                                MsgCount += SetXlValue(List(icol), xlRange, r, c, DBRef)
                        End Select
                        c += 1
                    Next
                    ' The interrupt flag is read only after a full row. The interrupted row is
                    ' already written, and r is simply not advanced.
                    If _Interrupt Then
                        Exit For
                    Else
                        r += 1
                    End If
                End If
            Next
            tsStatusLabel.Text = My.Resources.Ready
            xlApp.Visible = True
            ActivateProcess("excel")
            ShowInTaskbar = True
            Application.DoEvents()
            ' Each written cell adds 1, so a complete export totals SelectedMsgs * List.Count. For
            ' example, with 4 rows and 5 columns the target is 20; a total of 17 reports 4 -
            ' Int(17 / 5) = 1 message not exported.
            If SelectedMsgs * List.Count <> MsgCount Then
                Me.Cursor = Cursors.Default
                MsgBox((SelectedMsgs - Int(MsgCount / List.Count)).ToString & " " & My.Resources.NotExported & IIf(_Interrupt, vbNewLine & " " & My.Resources.Interrupted, " " & My.Resources.SeeLogfile).ToString, vbCritical, My.Application.Info.ProductName)
            End If
        Catch ex As Exception
            Logger.Error_("tsBtnExcel_Click", ex.Message)
            ' Shows Excel so partial output is not left in a hidden instance. The inner Try
            ' ignores a failure if the COM object itself can no longer be used.
            If xlApp IsNot Nothing Then
                Try
                    xlApp.Visible = True
                Catch
                End Try
            End If
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message, vbCritical, My.Application.Info.ProductName)
        Finally
            _BusyExporting = False
            _Interrupt = False
            Logger.Value("_Interrupt (Excel)", "False")
            Thread.CurrentThread.CurrentCulture = prevCulture
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Writes one cell and returns 1 on success or 0 on failure, after logging the column and
    ''' value. One bad cell therefore lowers MsgCount without stopping the export. DoEvents between
    ''' cells lets pending UI messages run, which repaints the status label during the loop.
    ''' </summary>
    Private Function SetXlValue(ColumnName As String, xlRange As Object, xlRow As Integer, xlCol As Integer, CellValue As String) As Integer
        Try
            xlRange.Cells(xlRow, xlCol).Value = CellValue
            Application.DoEvents()
            Return 1
        Catch ex As Exception
            Logger.Error_("SetXlValue, Column " & ColumnName, ex.Message)
            Logger.Value("CellValue", CellValue)
            Return 0
        End Try
    End Function
#End Region

    Private Sub tsmiOpen_Click(sender As Object, e As EventArgs) Handles tsmiOpen.Click
        OpenMsgFiles()
    End Sub

    'EDIT
    Private Sub tsmiMove_Click(sender As Object, e As EventArgs) Handles tsmiMove.Click, context2EditMove.Click
        ' Move and copy share one helper; move passes False and copy passes True.
        RunFileEditCommand(False)
    End Sub

    Private Sub tsmiCopy_Click(sender As Object, e As EventArgs) Handles tsmiCopy.Click, context2EditCopy.Click
        RunFileEditCommand(True)
    End Sub

    Private Sub tsmiDelete_Click(sender As Object, e As EventArgs) Handles tsmiDelete.Click, context2EditDelete.Click
        ' Delete depends on focus. With the grid focused it deletes the selected entries, with the
        ' directory box focused it clears that text, and otherwise it does nothing.
        If dgvMsgData.Focused Then
            RunFileEditDeleteCommand()
        ElseIf tscbDirectories.Focused Then
            tscbDirectories.Text = ""
        End If
    End Sub

    Private Sub tsmiRename_Click(sender As Object, e As EventArgs) Handles tsmiRename.Click, context2EditRename.Click
        ' Rename acts only when the grid has focus.
        If dgvMsgData.Focused Then
            RunFileEditRenameCommand()
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Delegate Sub SafeSetActiveWnd(WindowHandle As IntPtr)
    ''' <summary>
    ''' When called from a worker thread, this re-invokes itself on the form's thread before passing
    ''' the handle to SetActiveWnd as a 32-bit value.
    ''' </summary>
    Private Sub SetActiveWindow(WindowHandle As IntPtr)
        If MyBase.InvokeRequired Then
            Dim del As New SafeSetActiveWnd(AddressOf SetActiveWindow)
            Me.Invoke(del, WindowHandle)
        Else
            SetActiveWnd(WindowHandle.ToInt32)
        End If
    End Sub

    ''' <summary>
    ''' The Refresh calls repaint the cleared status strip and body text at once, instead of waiting
    ''' for the next message-loop pass.
    ''' </summary>
    Friend Sub ClearScreen()
        lblAttachments.Text = ""
        tsStatusLabel.Text = ""
        StatusStrip.Refresh()
        rtbBody.Text = ""
        rtbBody.Refresh()
    End Sub

    ''' <summary>
    ''' One flag drives the toolbar buttons and their matching menu items, keeping the two sets in
    ''' step.
    ''' </summary>
    Private Sub EnableDisableMsgButtons(SetValue As Boolean)
        Dim DoEnable As Boolean = SetValue
        tsBtnOpenMsgs.Enabled = DoEnable
        tsBtnCopy.Enabled = DoEnable
        tsBtnPrint.Enabled = DoEnable
        tsBtnExcel.Enabled = DoEnable

        'Menu
        tsmiOpen.Enabled = DoEnable
        tsmiCopyMails.Enabled = DoEnable
        tsmiPrint.Enabled = DoEnable
        tsmiExport.Enabled = DoEnable
    End Sub

    ''' <summary>
    ''' SetEditMenuValues fills EditValues, which must hold exactly five flags in the order Edit,
    ''' Move, Copy, Delete, Rename. With any other count the menu is left unchanged and an error is
    ''' logged. ForceDisable turns all five off whatever the flags say.
    ''' </summary>
    Private Sub EnableDisableEditMenu(Optional ForceDisable As Boolean = False)
        SetEditMenuValues()
        If EditValues.Count <> 5 Then
            Logger.Error_("EnableDisableEditMenu", "EditValues not yet set!")
        Else
            If ForceDisable Then
                'Menu
                tsmiEdit.Enabled = False
                tsmiMove.Enabled = False
                tsmiCopy.Enabled = False
                tsmiDelete.Enabled = False
                tsmiRename.Enabled = False
            Else
                'Menu
                tsmiEdit.Enabled = EditValues(0)
                tsmiMove.Enabled = EditValues(1)
                tsmiCopy.Enabled = EditValues(2)
                tsmiDelete.Enabled = EditValues(3)
                tsmiRename.Enabled = EditValues(4)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a sort expression with mi_MailID descending as the tie-breaker. For example,
    ''' ("mi_Subject", "a") gives "mi_Subject Asc,mi_MailID Desc", while ("mi_MailID", "D") gives
    ''' "mi_MailID Desc". A direction other than A or D adds no direction keyword.
    ''' </summary>
    Private Function GetSortString(SortColumn As String, Direction As String) As String
        Dim _SortString As String = SortColumn
        If Direction.ToUpper = "A" Then
            _SortString &= " Asc"
        ElseIf Direction.ToUpper = "D" Then
            _SortString &= " Desc"
        End If
        If SortColumn <> "mi_MailID" Then
            _SortString &= ",mi_MailID Desc"
        End If
        Return _SortString
    End Function

    Private Sub OpenMsgFiles()
        Dim MsgFullName As String
        Dim MsgName As String

        SetActiveWnd(Handle.ToInt32)

        For Each irow As DataGridViewRow In dgvMsgData.SelectedRows
            ' The stored path is first cleaned and turned from a network name into a mapped drive
            ' path. If that file is missing, the file name (from its last backslash on) is tried
            ' inside the directory chosen in the combo box.
            MsgFullName = FixFilename(irow.Cells("mi_MsgFile").Value.ToString)
            MsgFullName = GetUserMappedFileName(MsgFullName) 'Translate network names to drive letters
            ' MsgName keeps the path from before the fallback; it is used for the not-found prompt
            ' and as the key passed to RemoveXmlData.
            MsgName = MsgFullName
            Try
                If FileIO.FileSystem.FileExists(MsgFullName) = False Then
                    'Open message from folder
                    MsgFullName = GetDir(tscbDirectories.Text, False) & MsgFullName.Substring(MsgFullName.LastIndexOf("\"))
                End If
                If FileIO.FileSystem.FileExists(MsgFullName) Then
                    ' Outlook is started only when it is not running. If it cannot be started, the
                    ' rest of the selection is abandoned.
                    If OutlookRunning() = False Then
                        If StartOutlook() = False Then
                            Exit Sub
                        End If
                        SetActiveWnd(Handle.ToInt32) 'Return focus to F/O
                    End If
                    If OpenMsgFile(MsgFullName) = False Then
                        Logger.Error_("OpenMsgFiles", "Cannot open '" & MsgFullName & "'")
                    End If
                Else
                    'File not found!
                    Select Case MessageBox.Show(My.Resources.FileNotFound & vbNewLine & MsgName & vbNewLine & vbNewLine & My.Resources.RemoveFromList, My.Application.Info.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                        Case MsgBoxResult.Yes
                            RemoveXmlData(MsgName)
                            ' Deleting through the DataRowView removes the row from the bound
                            ' data; the grid indexes are then renumbered.
                            CType(irow.DataBoundItem, DataRowView).Delete()
                            dgvMsgData.Refresh()
                            SetDataGridViewIndexes()
                        Case MsgBoxResult.No
                            'Next row/msg
                        Case MsgBoxResult.Cancel
                            Exit For
                    End Select
                End If
            Catch ex As Exception
                ' Errors are caught per row, so one failing message does not stop the remaining
                ' selected rows.
                MessageBox.Show(ex.Message, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Next
    End Sub

    Private Function OpenMsgFile(FullName As String) As Boolean
        Return ShellExec(FullName, "")
    End Function

    ''' <summary>
    ''' Returns the "FileOpen" folder under the roaming application-data folder, creating it when
    ''' absent. It returns "" if creation fails or the folder still does not exist afterwards.
    ''' </summary>
    Private Function CreateFOCache() As String
        Try
            Dim CachePath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\FileOpen"
            If foDirectoryExists(CachePath) = False Then
                FileIO.FileSystem.CreateDirectory(CachePath)
                Application.DoEvents()
            End If
            If FileIO.FileSystem.DirectoryExists(CachePath) Then
                Return CachePath
            Else
                Return ""
            End If
        Catch ex As Exception
            Logger.Error_("CreateFOCache", ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Searches only the direct children of RootNode, with an exact, case-sensitive text match;
    ''' returns Nothing when none matches.
    ''' </summary>
    Private Function GetNode(ByRef RootNode As TreeNode, NodeName As String) As TreeNode
        Try
            For Each node As TreeNode In RootNode.Nodes
                If node.Text = NodeName Then
                    Return node
                End If
            Next
        Catch ex As Exception
            Logger.Error_("GetNode", Err.Description)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Validates the path, turns a UNC path into its mapped-drive form, and splits it into node
    ''' names. It then walks down from the first root node, matching each name among the current
    ''' node's children and expanding each node it finds. It returns True only when the last name is
    ''' found and selected.
    ''' </summary>
    Private Function ExpandNode(NodePath As String) As Boolean
        Dim NodeName As String = NodePath
        FixName(NodeName)
        If NodeName.Length < 2 Then
            Return False
        End If
        ' Only paths starting with two backslashes are remapped; drive-letter paths are used as
        ' they are.
        If NodeName.Substring(0, 2) = "\\" Then
            NodeName = RemapDir(NodeName)
        End If
        If foDirectoryExists(NodeName) = False Then
            MessageBox.Show(My.Resources.DirNotFound & vbNewLine & vbNewLine & NodeName, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Dim NodeList = GetNodeNames(NodeName)
        If NodeList.Count = 0 Then
            Return False
        End If
        ' The walk always starts at the first top-level node; the first list entry, the drive, is
        ' looked up among its children.
        Dim dir As TreeNode = tv.Nodes(0)
        If dir Is Nothing Then
            Return False
        End If

        Try
            Logger.Value("SearchNode", dir.ToString)
            Logger.Value("SearchNode.Nodes.Count", dir.Nodes.Count.ToString)
            ' The root is expanded only when there is more than one name to descend through.
            If NodeList.Count > 1 Then
                If dir.IsExpanded = False Then
                    dir.Expand()
                End If
            End If
            For ilist = 0 To NodeList.Count - 1
                If NodeList(ilist) <> "" Then
                    dir = GetChildNode(dir, NodeList(ilist))
                    If dir IsNot Nothing Then
                        If dir.IsExpanded = False Then
                            dir.Expand()
                        End If
                    End If
                End If
            Next
            ' Reaching Nothing here means the last lookup failed, so the user is advised to
            ' refresh the tree.
            If dir Is Nothing Then
                Logger.Error_("ExpandNode", "F5, path='" & NodeName)
                MessageBox.Show(My.Resources.TryRefresh, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            tv.SelectedNode = dir
            If tv.SelectedNode IsNot Nothing Then
                Logger.Log("ExpandNode. NodePath=" & NodePath & "; tv.SelectedNode=" & tv.SelectedNode.Text.ToString)
                DisplayScreenHeader("")
            End If
            Return True
        Catch ex As Exception
            Logger.Error_("ExpandNode", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Case-insensitive child lookup. A Nothing root means the children of the first top-level node
    ''' are searched. FuncTrace records the branches taken and is logged on every call. For example,
    ''' "afggh" means a given root whose second child matched, and "abcddi" means a search from the
    ''' top with two children examined and no match.
    ''' </summary>
    Private Function GetChildNode(ByRef RootNode As TreeNode, SubNodeName As String) As TreeNode
        Dim FuncTrace As String = "a"

        Try
            If RootNode Is Nothing Then
                FuncTrace &= "b"
                If tv.Nodes(0).Nodes IsNot Nothing Then
                    FuncTrace &= "c"
                    For irow = 0 To tv.Nodes(0).Nodes.Count - 1
                        FuncTrace &= "d"
                        If tv.Nodes(0).Nodes(irow).Text.ToLower = SubNodeName.ToLower Then
                            FuncTrace &= "e"
                            Return tv.Nodes(0).Nodes(irow)
                        End If
                    Next
                End If
            Else
                FuncTrace &= "f"
                For irow = 0 To RootNode.Nodes.Count - 1
                    FuncTrace &= "g"
                    If RootNode.Nodes(irow).Text.ToLower = SubNodeName.ToLower Then
                        FuncTrace &= "h"
                        Return RootNode.Nodes(irow)
                    End If
                Next
            End If
            FuncTrace &= "i"
            Return Nothing
        Catch ex As Exception
            Logger.Error_("GetChildNode (" & FuncTrace & ")", ex.Message)
            Return Nothing
        Finally
            Logger.Log("GetChildNode (" & FuncTrace & ")")
        End Try
    End Function

    ''' <summary>
    ''' Scans the visible drives in order, and the first one whose UNC path is a case-insensitive
    ''' prefix of the input wins. That prefix plus the separator after it is replaced by the drive
    ''' name; with no match the input comes back unchanged.
    ''' </summary>
    Private Function RemapDir(NetworkPath As String) As String
        Try
            Dim RemappedPath As String = NetworkPath
            Dim NetName As String
            For idrv = 0 To _VisibleDrives.Count - 1
                NetName = _VisibleDrives(idrv).DrvUNCPath
                If NetName.Length > 0 Then
                    If NetworkPath.Length >= NetName.Length Then
                        If NetworkPath.Substring(0, NetName.Length).ToLower = NetName.ToLower Then
                            RemappedPath = _VisibleDrives(idrv).DrvName & NetworkPath.Substring(NetName.Length + 1)
                            Exit For
                        End If
                    End If
                End If
            Next
            Return RemappedPath
        Catch ex As Exception
            Logger.Error_("RemapDir", ex.Message)
            Return NetworkPath
        End Try
    End Function

    Private Function GetNodeNames(DirectoryName As String) As List(Of String)
        Dim List As New List(Of String)
        If DirectoryName = "" Then
            Return List
        End If
        ' For "C:\a\b" this gives GetDir("C:", True), "a", "b". A UNC path starts with two empty
        ' segments, so it yields only the server, share and folder names.
        ' Under Mono a path such as "/home/a/b" or "\home\a\b" starts with the root drive "/" and
        ' may use "/" between folders as well: "/", "home", "a", "b".
        If DirectoryName.StartsWith("/") OrElse (DirectoryName.StartsWith("\") AndAlso Not DirectoryName.StartsWith("\\")) Then DirectoryName = "/\" & DirectoryName.Substring(1).Replace("/", "\")
        Dim Subdirs() As String = DirectoryName.Split("\".ToCharArray())
        If Subdirs.Length > 0 Then
            ' Only the first segment goes through GetDir; empty segments from doubled or leading
            ' separators are skipped here and in the loop below.
            If Subdirs(0) <> "" Then
                List.Add(GetDir(Subdirs(0), True))
            End If
        End If
        For idir = 1 To Subdirs.Length - 1
            If Subdirs(idir) <> "" Then
                List.Add(Subdirs(idir))
            End If
        Next
        Return List
    End Function

    ''' <summary>
    ''' Resolves a path to its node without expanding or selecting anything. The first name is found
    ''' through GetRootNode and each later name through GetSubNode. The result is Nothing as soon as
    ''' any level is not found.
    ''' </summary>
    Private Function Path2Node(PathName As String) As TreeNode
        Dim Names As List(Of String) = GetNodeNames(PathName)
        Dim RootNode As TreeNode = GetRootNode(Names(0))
        If RootNode Is Nothing Then
            Return Nothing
        End If
        For inode = 1 To Names.Count - 1
            RootNode = GetSubNode(RootNode, Names(inode))
            If RootNode Is Nothing Then
                Exit For
            End If
        Next
        Return RootNode
    End Function

End Class
