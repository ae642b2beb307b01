' Handles the main form's menu, toolbar, context-menu and pane events for the directory tree (tv),
' the message grid (dgvMsgData) and the message body (rtbBody). tv loads subfolders lazily when a
' node expands, and a selection runs through tv_AfterSelect into SelectPath. Other code can
' suppress these handlers with the shared flags _SkipEvent, _ArrowPressed and _BusyExporting. A
' right-click on a node rewrites the tree context menu and stores the node's path in
' OpenFolderContextMenuItem.Tag, which that item's click handler reads back. Grid actions copy,
' print or show details of the selected rows from their mi_ columns, and a refresh drops cached
' datasets from _DSList before calling SelectPath again.
Imports System.ComponentModel, System.Data.OleDb, System.Globalization, System.IO, System.Reflection, System.Runtime.InteropServices, VB = Microsoft.VisualBasic

''' <Summary>
''' This is the main form
''' </Summary>
Partial Public Class MainScreen
    Inherits System.Windows.Forms.Form

#Region "Main screen form events"

    Private Sub WebsiteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WebsiteToolStripMenuItem.Click
        Call Library.ShellExec(Library.SupportSite(), "")
    End Sub

    Private Sub tsmiFind_Click(sender As Object, e As EventArgs) Handles tsmiFind.Click
        Call FindMsgs(tv.SelectedNode)
    End Sub

    Private Sub FindEmailsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FindEmailsToolStripMenuItem.Click
        ' Passes Nothing for sender and e, which is harmless because tsmiFind_Click reads neither
        ' and searches from tv's selected node.
        Call tsmiFind_Click(Nothing, Nothing)
    End Sub

    '' <summary>
    '' Clear the directories combo box, load it again, set it to the MRU folder name
    '' </summary>
    '' <remarks></remarks>
    '' 

    Private Sub tsbtnRefresh_Click(sender As Object, e As EventArgs) Handles tsbtnRefresh.Click
        ' The current text is saved first because Items.Clear and the reload below can change it.
        Dim cr As String = tscbDirectories.Text

        tscbDirectories.Items.Clear()
        _DefaultDir = GetDefaultDirectory(True)
        LoadDirs(tscbDirectories)
        LoadMRU(tscbDirectories)
        ' The user's folder is kept only if it is still in the reloaded list; otherwise the
        ' freshly computed default folder is shown. _PreviousDirectoriesText is then updated, and
        ' tsmiRefresh_Click falls back to it when SetDirectoriesText fails.
        If tscbDirectories.FindStringExact(cr) >= 0 Then
            tscbDirectories.Text = cr
        Else
            tscbDirectories.Text = _DefaultDir
        End If
        _PreviousDirectoriesText = tscbDirectories.Text
    End Sub

    ''' <summary>
    ''' Load the shortcuts and add them to the combo box
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Private Sub tsbtnRefreshShortcuts_Click(sender As Object, e As EventArgs) Handles tsBtnRefreshShortcuts.Click
        tscbShortcuts.Items.Clear()
        LoadShortcuts(tscbShortcuts)
    End Sub

    Private Sub RefreshContextMenuItem_Click(sender As Object, e As EventArgs) Handles RefreshContextMenuItem.Click
        Call tsmiRefresh_Click(sender, e)
    End Sub

    Private Sub FindContextMenuItem_Click(sender As Object, e As EventArgs) Handles FindContextMenuItem.Click
        Call FindMsgs(tv.SelectedNode)
    End Sub

    Private Sub OpenFolderContextMenuItem_Click(sender As Object, e As EventArgs) Handles OpenFolderContextMenuItem.Click
        Try
            ' The Tag was set to the right-clicked node's path by tv_MouseDown. A Tag that is
            ' still Nothing throws here, and the Catch below logs it.
            Dim FileName As String = GetDir(OpenFolderContextMenuItem.Tag.ToString, True)

            If FileName = "" Then Exit Sub

            If foDirectoryExists(FileName) Then
                Dim Result As Integer
                ' A path with a space is wrapped in double quotes so that explorer.exe receives it
                ' as one argument.
                If FileName.Contains(" ") Then

                    ' Drive contains space, put quotes around it
                    Result = MyShell("explorer.exe " & Chr(34) & FileName & Chr(34), AppWinStyle.NormalFocus, False, -1)
                Else
                    ' Execute as-is
                    Result = MyShell("explorer.exe " & FileName, AppWinStyle.NormalFocus, False, -1)
                End If

            End If


        Catch ex As Exception
            Logger.Error_("OpenFolderContextMenuItem_Click", ex.Message)
        End Try
    End Sub

    Private Sub CopyPathToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyPathToolStripMenuItem.Click
        Dim FileName As String

        Try
            ' Example: if GetDir returns "Computer\C:\\Data", the prefix is stripped to give
            ' "C:\\Data", and the doubled backslash is collapsed to give "C:\Data".
            FileName = GetDir(tv.SelectedNode.FullPath, True)
            If FileName.StartsWith("Computer\") Then FileName = FileName.Substring("Computer\".Length)
            FileName = FileName.Replace("\\", "\")

            Clipboard.SetText(FileName)
        Catch ex As Exception
            Logger.Error_("CopyPathToolStripMenuItem_Click", ex.Message)
        End Try
    End Sub

    Private Sub tv_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles tv.BeforeExpand
        ' Implements lazy loading. Each child added here gets one empty placeholder child so that
        ' it shows an expand glyph, and expanding that child clears the placeholder and lists the
        ' real subfolders.
        Dim Dir As String = Node2Path(e.Node, False, True)
        Dim sDirs As List(Of String)
        Dim sSortedDirs As String

        Try
            ' Clears the shared interrupt flag so that work started by this expansion is not cut
            ' short by an earlier request.
            _Interrupt = False

            If Dir = "" Then Exit Sub

            ' First check if we are the Computer node, if yes, the we do not expand, because we already did that
            If e.Node Is tv.Nodes(0) Then Exit Sub

            If Not foDirectoryExists(Dir) Then
                Exit Sub
            End If

            Logger.Log("BeforeExpand: " & Dir)

            ' Layout is suspended while children are replaced, and the Finally block resumes it
            ' even when an Exit Sub or exception leaves early.
            tv.SuspendLayout()

            sDirs = New List(Of String)

            ' Removes the empty placeholder, or stale entries from an earlier expansion, before
            ' the current subfolders are added.
            e.Node.Nodes.Clear()

            Dim Nodes As TreeNodeCollection = e.Node.Nodes

            ' Get the subdirs, but do not search the files simultaneously: it is too slow
            sDirs = GetSubdirs(Dir)

            If sDirs IsNot Nothing Then
                ' Add the new directories to the tree
                For Each sSortedDirs In sDirs
                    If sSortedDirs = "" Then Continue For

                    ' Only the last path segment becomes the node text. For example,
                    ' "C:\Data\Mail" becomes "Mail". Entries without a backslash are kept whole,
                    ' because LastIndexOf returns -1 and the substring then starts at 0.
                    Dim s As String = sSortedDirs.Substring(sSortedDirs.LastIndexOf("\") + 1)

                    Nodes.Add(s).Nodes.Add("")
                Next

            End If


        Catch ex As Exception
            Logger.Error_("tv_BeforeExpand", ex.Message)
        Finally
            tv.ResumeLayout(False)

        End Try
    End Sub
    Private Sub tv_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tv.AfterSelect
        ' LogStr records the path taken through this handler as letters. For example, "acd" means
        ' SelectPath ran, "ab" means an arrow key deferred the selection, and "ac" means
        ' _SkipEvent suppressed it.
        Dim LogStr As String = "a"

        Try
            ' Any filter from the previous selection is dropped, so a new node always starts
            ' unfiltered.
            _DataFilter = Nothing

            If _ArrowPressed Then
                LogStr &= "b"

                ' When arrow key pressed, then skip
                _SelectSkipped = True
                Exit Sub
            Else
                LogStr &= "c"

                ' tsmiRefresh_Click sets _SkipEvent while it moves the selection up, so that the
                ' move does not trigger a load.
                If _SkipEvent Then Exit Sub

                LogStr &= "d"

                ' Execute Selection of a path
                SelectPath()

            End If

        Catch ex As Exception
            LogStr &= "e[rror]"

        Finally
            Logger.Log("AfterSelect (" & LogStr & ")")
        End Try
    End Sub

    ''' <summary>
    ''' Executes code when the mouse is pressed on the treeview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    '''
    Private Sub tv_MouseDown(sender As Object, e As MouseEventArgs) Handles tv.MouseDown
        Logger.Log("tv_MouseDown")

        Try
            If _BusyExporting Then Exit Sub

            If e.Button = MouseButtons.Left Then
                Exit Sub

            ElseIf e.Button = MouseButtons.Right Then
                ' Right mouse button, thus show the context menu
                Dim oNode As TreeNode

                oNode = tv.GetNodeAt(e.X, e.Y)

                If oNode Is Nothing Then
                    Exit Sub
                End If

                ' The same path is used in all three menu captions and is stored in the Open
                ' item's Tag, which OpenFolderContextMenuItem_Click reads when clicked.
                Dim FullPath As String = GetDir(GetNodePath(oNode), True)
                Dim msg1 As String = My.Resources.Refresh & " '" & FullPath & "'"
                Dim msg2 As String = My.Resources.Find & " '" & FullPath & "'"
                Dim msg3 As String = My.Resources.Open & " '" & FullPath & "'"

                OpenFolderContextMenuItem.Tag = FullPath
                With RefreshContextMenuItem
                    .Text = msg1
                    .ShortcutKeys = Keys.F5
                End With

                With FindContextMenuItem
                    .Text = msg2
                    .ShortcutKeys = tsmiFind.ShortcutKeys
                End With

                With OpenFolderContextMenuItem
                    .Text = msg3
                End With

                ' The clicked node is selected before the menu opens, and DoEvents lets
                ' AfterSelect run first. Refresh and Find, which both work on tv.SelectedNode,
                ' then act on the node that was right-clicked.
                If Not tv.SelectedNode Is oNode Then
                    tv.SelectedNode = oNode
                    Application.DoEvents()
                End If

                ' The menu is positioned from the click point plus the tree and form offsets, with
                ' fixed extra offsets added to each axis.
                ContextMenuStrip1.Show(e.X + tv.Location.X + Me.Location.X + 5, e.Y + tv.Location.Y + Me.Location.Y + 80)

            End If

        Catch ex As Exception
            Logger.Error_("tv_MouseDown", ex.Message)
        Finally

        End Try
    End Sub


#End Region

#Region "ContextMenu directory treeview"

    Private Sub context2OpenFolder_Click(sender As Object, e As EventArgs) Handles context2OpenFolder.Click
        ' The Tag holds a list of folder paths set elsewhere. When it is empty or unset, nothing
        ' happens.
        Dim oList As List(Of String) = context2OpenFolder.Tag
        If oList Is Nothing Then Exit Sub

        Dim Path As String
        Dim Result As Integer

        For i As Integer = 0 To oList.Count - 1
            Path = GetDir(oList(i), True)

            ' If a path no longer exists, the handler looks for the same last folder name under
            ' the folder in tscbDirectories. The appended part starts at the last backslash. For
            ' example, "X:\Old\Mail" becomes the result of GetDir for the combo text followed by
            ' "\Mail".
            If Not foDirectoryExists(Path) Then Path = GetDir(tscbDirectories.Text, False) & Path.Substring(Path.LastIndexOf("\"))
            If FileIO.FileSystem.DirectoryExists(Path) Then

                If Path.Contains(" ") Then
                    ' Directory contains space, put quotes around it
                    Result = MyShell("explorer.exe " & Chr(34) & Path & Chr(34), AppWinStyle.NormalFocus, False, -1)
                Else
                    Result = MyShell("explorer.exe " & Path, AppWinStyle.NormalFocus, False, -1)
                End If

            Else
                ' The loop stops at the first folder that is still missing, so later folders in
                ' the list are not opened.
                MessageBox.Show(My.Resources.DirNotFound & vbCrLf & Path, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit For

            End If
        Next
    End Sub

    Private Sub context2CopyPath_Click(sender As Object, e As EventArgs) Handles context2CopyPath.Click
        Try
            Dim TexttoCopy As String = ""

            For Each r As DataGridViewRow In dgvMsgData.SelectedRows
                ' Collects the first cell of every selected row, one per line, and the final
                ' trailing CRLF is cut off below.
                TexttoCopy &= r.Cells(0).Value & vbCrLf
            Next

            If TexttoCopy <> "" Then
                TexttoCopy = TexttoCopy.Substring(0, TexttoCopy.Length - vbCrLf.Length)
            End If

            Clipboard.SetText(TexttoCopy)
        Catch ex As Exception
            Logger.Error_("context2CopyPath_Click", ex.Message)
        End Try
    End Sub
    Private Sub context2OpenMsgfile_Click(sender As Object, e As EventArgs) Handles context2OpenMsgfile.Click
        OpenMsgFiles()
    End Sub

    Private Sub context2Info_Click(sender As Object, e As EventArgs) Handles context2Info.Click

        Try
            ' The info dialog is created once and then reused, so each call only refills its text
            ' boxes.
            If ad Is Nothing Then ad = New InfoForm

            ' Details are shown only when exactly one row is selected. With none or several
            ' selected, the handler does nothing.
            If dgvMsgData.SelectedRows.Count <> 1 Then Exit Sub

            With dgvMsgData.SelectedRows(0)
                FillTextboxWithColumnValue(ad.txtFile, "mi_MsgFile")
                FillTextboxWithColumnValue(ad.txtTitle, "mi_Title")
                FillTextboxWithColumnValue(ad.txtSubject, "mi_Subject")
                FillTextboxWithColumnValue(ad.txtCC, "mi_CC")
                FillTextboxWithColumnValue(ad.txtBCC, "mi_BCC")
                FillTextboxWithColumnValue(ad.txtAttachments, "mi_Attachments")
                FillTextboxWithColumnValue(ad.txtInOut, "mi_InOut")

                ' For outgoing messages the From and To boxes are filled from the swapped columns.
                ' For example, a row whose mi_InOut shows the ColOut text displays mi_To as From.
                If ad.txtInOut.Text = My.Resources.ColOut Then
                    FillTextboxWithColumnValue(ad.txtFrom, "mi_To")
                    FillTextboxWithColumnValue(ad.txtTo, "mi_From")
                Else
                    FillTextboxWithColumnValue(ad.txtFrom, "mi_From")
                    FillTextboxWithColumnValue(ad.txtTo, "mi_To")
                End If
                FillTextboxWithColumnValue(ad.txtDBRef, "mi_DBRef")
                FillTextboxWithColumnValue(ad.txtFormattedDateTime, "mi_MailID")
                FillTextboxWithColumnValue(ad.txtVersion, "mi_MailToFile")

                ad.Text = "Info - " & IIf(.Cells("mi_Title").FormattedValue.ToString = "", My.Resources.NoSubject, .Cells("mi_Title").FormattedValue).ToString

                ' This flag is raised while the modal dialog is open and is always lowered again
                ' in Finally, including when an exception occurs.
                _SkipActivateMainscreen = True
                ad.ShowDialog(Me)
            End With

        Catch ex As Exception
            Logger.Error_("context2Info_Click", Err.Description)

        Finally
            _SkipActivateMainscreen = False

        End Try

    End Sub

    Private Sub FillTextboxWithColumnValue(ByRef oTextBox As TextBox, ColumnName As String)
        ' Reads the formatted cell value from the first selected row, so callers must make sure a
        ' row is selected.
        oTextBox.Text = dgvMsgData.SelectedRows.Item(0).Cells(ColumnName).FormattedValue.ToString

        ' Only select all the text if some text was actually selected
        If oTextBox.SelectedText <> "" Then oTextBox.SelectedText = oTextBox.Text

    End Sub


#End Region

#Region "Right Pane (Msg Body)"

    Private Sub rtbBody_GotFocus(sender As Object, e As EventArgs) Handles rtbBody.GotFocus
        ' Enable the Find a text button
        Call EnableFindText()

    End Sub


    Private Sub rtbBody_LostFocus(sender As Object, e As EventArgs) Handles rtbBody.LostFocus
        ' Enable the Find a text button
        Call EnableFindText()

    End Sub

    Private Sub rtbBody_KeyDown(sender As Object, e As KeyEventArgs) Handles rtbBody.KeyDown
        ' CTRL+A select all text
        If _BusyExporting Then Exit Sub

        ' Ctrl+A selects all body text. The handler returns early while an export is running.
        If e.Control And e.KeyCode = Keys.A Then rtbBody.SelectAll()

    End Sub

    Private Sub rtbBody_LinkClicked(sender As Object, e As LinkClickedEventArgs) Handles rtbBody.LinkClicked
        Try
            Dim LinkText As String = e.LinkText
            If LinkText.StartsWith("www.", StringComparison.OrdinalIgnoreCase) Then LinkText = Uri.UriSchemeHttp & Uri.SchemeDelimiter & LinkText

            Dim LinkUri As Uri = Nothing
            ' Only http, https and mailto links are launched. Other schemes and texts that do not
            ' parse are ignored, and exceptions are swallowed.
            If Uri.TryCreate(LinkText, UriKind.Absolute, LinkUri) AndAlso
               (LinkUri.Scheme = Uri.UriSchemeHttp OrElse LinkUri.Scheme = Uri.UriSchemeHttps OrElse LinkUri.Scheme = Uri.UriSchemeMailto) Then
                System.Diagnostics.Process.Start(LinkUri.AbsoluteUri)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub rtbBody_MouseHover(sender As Object, e As EventArgs) Handles rtbBody.MouseHover
    End Sub

    Private Sub rtbBody_TextChanged(sender As Object, e As EventArgs) Handles rtbBody.TextChanged
        EnableFindText()
    End Sub

#End Region

#Region "Datagridview"

    Private Sub dgvMsgData_GotFocus(sender As Object, e As EventArgs) Handles dgvMsgData.GotFocus
        If _BusyExporting Then Exit Sub

        ' Find-text availability is rechecked whenever focus enters or leaves the grid or the
        ' body, or the body text changes.
        EnableFindText()

        ' An empty grid immediately hands focus back to tv, so the message buttons are never
        ' enabled without rows.
        If dgvMsgData.Rows.Count = 0 Then
            tv.Focus()
            Exit Sub
        End If
        ' The selection color is restored on focus and set to gray text on LostFocus, so the user
        ' can tell whether the grid has focus.
        dgvMsgData.RowsDefaultCellStyle.SelectionBackColor = Nothing
        EnableDisableMsgButtons(dgvMsgData.SelectedRows.Count > 0)
        EnableDisableEditMenu(False)
    End Sub

    Private Sub dgvMsgData_LostFocus(sender As Object, e As EventArgs) Handles dgvMsgData.LostFocus
        If _BusyExporting Then Exit Sub

        dgvMsgData.RowsDefaultCellStyle.SelectionBackColor = SystemColors.GrayText
        EnableDisableMsgButtons(False)
        EnableDisableEditMenu(False)

        EnableFindText()
    End Sub

    Private Sub dgvMsgData_MouseHover(sender As Object, e As EventArgs) Handles dgvMsgData.MouseHover
        If Me.Cursor = Cursors.Default Then
            dgvMsgData.Cursor = Cursors.Default
        End If
    End Sub


#End Region

#Region "Left Pane"
    ''' <summary>
    ''' Call the find Box and execute a find action
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' 
    Private Sub tsmiFindText_Click(sender As Object, e As EventArgs) Handles tsmiFindText.Click
        ' Does nothing when the body is blank, and does nothing when the dialog is cancelled or
        ' returns empty text. The last search text is offered again as the default.
        If rtbBody.Text.Trim = "" Then Exit Sub

        Dim Result As String = ""

        Dim f As New MyInputBox
        With f
            .Prompt = My.Resources.IBPrompt
            .Title = My.Resources.IBTitle
            .DefaultResponse = _FindText
            If .ShowDialog(Me) = DialogResult.OK Then Result = .txtInput.Text
        End With

        If Result = "" Then Exit Sub

        _FindText = Result

        ' Get the position of the selected text
        If rtbBody.Focused Then
            ' InStr is 1-based while SelectionStart is 0-based. For example, a selection at 10
            ' with length 4 gives a start of 15, which is 0-based index 14, the character just
            ' after the selection. Repeated finds therefore move forward.
            _FindTextPos = rtbBody.SelectionStart + rtbBody.SelectionLength + 1
        Else
            _FindTextPos = 1
        End If

        ' CompareMethod.Text makes the search case-insensitive. A hit at Pos 20 selects from
        ' 0-based index 19.
        Dim Pos As Integer = InStr(_FindTextPos, rtbBody.Text, _FindText, CompareMethod.Text)
        If Pos > 0 Then
            _FindTextPos = Pos
            With rtbBody
                .Focus()
                .SelectionStart = _FindTextPos - 1
                .SelectionLength = Len(_FindText)
                .ScrollToCaret()
            End With
        Else
            MessageBox.Show(My.Resources.TextNotFound, _FindText, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub
    Private Sub tsmiRefresh_Click(sender As Object, e As EventArgs) Handles tsmiRefresh.Click
        ' For the first root node, a refresh only rebuilds the root and drive entries; no folder
        ' is reloaded.
        If tv.SelectedNode Is tv.Nodes(0) Then

            ' Add the Computer and drives
            AddDrives()
            Exit Sub
        End If

        Try
            ' CheckSubdirs stays set for the whole refresh and is cleared in Finally, together
            ' with _SkipEvent.
            CheckSubdirs = True

            Dim Path As String = Node2Path(tv.SelectedNode, False, False)

            AddDrives()
            ' When the node path cannot be set into the directories combo, the last accepted combo
            ' text is used instead.
            If Not SetDirectoriesText(Path) Then
                Path = _PreviousDirectoriesText
            End If

            UpdateColumnValues()

            If Not foDirectoryExists(Path) Then
                ' _SkipEvent keeps AfterSelect from loading the higher node while the selection
                ' moves up to it.
                _SkipEvent = True
                ' Directory does not (any more) exists, so select a higher level
                Dim oNode As TreeNode = GetHigherNode(tv.SelectedNode)
                If oNode IsNot Nothing Then tv.SelectedNode = oNode

                _SkipEvent = False

            End If

            ' Even though the directory can exist, the user can have changed the files, so remove the existing dataset from the cache
            If HasSearchResults() Then
                ' When there are search results, the node itself had no subdirs, or did not exists, now it does
                ' so only remove its own dataset, not the subdirs, but only when the tree is collapsed
                If tv.SelectedNode.IsExpanded Then tv.SelectedNode.Collapse()

                Path = Node2Path(tv.SelectedNode, False, False)
                ' The path is re-read after collapsing, because the selected node may have changed
                ' above. Only that node's cached dataset is dropped before it is selected and
                ' expanded again.
                _DSList.RemoveDS(Path)
                Call SetDirectoriesText(Path)

                Call SelectPath()

                ' Expand again
                tv.SelectedNode.Expand()

            Else
                ' Without search results, the cached dataset is dropped. An expanded node is also
                ' collapsed and re-expanded so that tv_BeforeExpand rebuilds its children from
                ' disk.
                _DSList.RemoveDS(Path)
                If tv.SelectedNode.IsExpanded Then
                    ' Collapse and expand, to refresh the tree with new data
                    tv.SelectedNode.Collapse()
                    tv.SelectedNode.Expand()
                End If

                Call SetDirectoriesText(Path)
                Call SelectPath()

            End If
        Catch ex As Exception
            Logger.Error_("tsmiRefresh_Click (F5)", ex.Message)

        Finally
            _SkipEvent = False
            CheckSubdirs = False

        End Try
    End Sub

    Private Sub ProcessExited(sender As Object, e As EventArgs)
        ' The sender is expected to be the exited Process. It is closed before the main form is
        ' reactivated, and activation errors are ignored.
        Dim oProcess As Process = sender
        oProcess.Close()

        Try
            ' Activate the mainscreen
            SetActiveWindow(Me.Handle)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub tsmiCopyMails_Click(sender As Object, e As EventArgs) Handles tsBtnCopy.Click, tsmiCopyMails.Click, context2CopyMsgfile.Click
        Dim f As FileInfo

        Try
            ' When the grid does not have focus, Ctrl+C is sent to whichever control does, so this
            ' command also copies text from other panes.
            If Not dgvMsgData.Focused Then
                SendKeys.Send("^c")
                Exit Sub

            End If

            Dim doMain As New DataObject
            Dim sRes As String = ""
            Dim Found As Integer = 0
            Dim sMsgFile As String = ""

            Dim oMsgfiles As New List(Of String)

            For Each r As DataGridViewRow In dgvMsgData.SelectedRows
                sMsgFile = FixFilename(r.Cells("mi_MsgFile").Value.ToString)
                sMsgFile = GetUserMappedFileName(sMsgFile)

                f = New FileInfo(sMsgFile)
                ' Missing files are listed and counted in Found and are left out of the copy. For
                ' example, with three rows selected and one file missing, two files are copied and
                ' the message names the missing path.
                If f.Exists Then
                    oMsgfiles.Add(f.FullName)
                Else
                    sRes &= f.FullName & vbCrLf
                    Found += 1
                End If
                f = Nothing
            Next

            If oMsgfiles.Count = 0 Then
                MsgBox(Found.ToString & " " & My.Resources.FilesNotFound & vbCrLf & sRes, MsgBoxStyle.Critical, My.Application.Info.ProductName)

            Else
                Dim arMsgFiles(oMsgfiles.Count - 1) As String

                For i As Integer = 0 To oMsgfiles.Count - 1
                    arMsgFiles(i) = oMsgfiles.Item(i)
                Next
                ' The files are put on the clipboard in FileDrop format, and SetDataObject with
                ' True keeps them available after the application exits.
                doMain.SetData(DataFormats.FileDrop, True, arMsgFiles)
                Clipboard.Clear()
                Clipboard.SetDataObject(doMain, True)

                MsgBox(oMsgfiles.Count.ToString & " " & My.Resources.FilesCopiedToClipboard & IIf(sRes = "", "", " " & My.Resources.FilesNotFound & vbCrLf & sRes).ToString, MsgBoxStyle.Information, My.Application.Info.ProductName)


            End If

        Catch ex As Exception
            Logger.Error_("tsmiCopyMails_Click", ex.Message)
        Finally
            f = Nothing

        End Try
    End Sub

    Private Sub tsmiPrint_Click(sender As Object, e As EventArgs) Handles tsBtnPrint.Click, tsmiPrint.Click
        Dim f As FileInfo

        Try
            ' Checks for printers before asking for confirmation, so the user is not asked to
            ' print when no printer exists.
            If NoPrinters() Then
                MsgBox(My.Resources.NoPrinters, MsgBoxStyle.Critical)
                Exit Sub
            End If

            Dim doMain As New DataObject
            Dim sRes As String = ""
            Dim Found As Integer = 0
            Dim sMsgFile As String = ""

            Dim oMsgfiles As New List(Of String)

            If MsgBox(My.Resources.Print, MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub

            For Each r As DataGridViewRow In dgvMsgData.SelectedRows
                sMsgFile = FixFilename(r.Cells("mi_MsgFile").Value.ToString)
                sMsgFile = GetUserMappedFileName(sMsgFile)
                f = New FileInfo(sMsgFile)
                If f.Exists Then
                    oMsgfiles.Add(f.FullName)
                Else
                    sRes &= f.FullName & vbCrLf
                    Found += 1
                End If
                f = Nothing
            Next

            If oMsgfiles.Count = 0 Then
                MsgBox(Found.ToString & " " & My.Resources.FilesNotFound & vbCrLf & sRes, MsgBoxStyle.Critical, My.Application.Info.ProductName)

            Else

                ' _ShowErrors is set before PrintMsgFile runs for each existing file. The summary
                ' then reports the printed count and any missing paths.
                _ShowErrors = True

                For i As Integer = 0 To oMsgfiles.Count - 1
                    PrintMsgFile(oMsgfiles.Item(i))
                Next

                MsgBox(oMsgfiles.Count.ToString & " " & My.Resources.FilesPrinted & IIf(sRes = "", "", " " & My.Resources.FilesNotFound & vbCrLf & sRes).ToString, MsgBoxStyle.Information, My.Application.Info.ProductName)

            End If

        Catch ex As Exception
            Logger.Error_("tsmiCopyMails_Click", ex.Message)
        Finally
            f = Nothing

        End Try

    End Sub

#End Region

#Region "Fields"

    ''' <summary>
    ''' ad is created on first use by context2Info_Click and reused for every later info dialog.
    ''' </summary>
    Private ad As InfoForm
    Private ac As FOSplashScreen

#End Region


End Class
