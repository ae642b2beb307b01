' Copies, moves, renames and deletes the message files behind the selected rows of dgvMsgData,
' logs the search criteria and fills the drive tree. The file commands read each row's path from
' its mi_MsgFile cell, act on the disk, and then bring the bound DataRowView rows and the _DSList
' cache back in step with it. Copy/move and delete call GetDataGridViewIndexes before they change
' any rows and SetDataGridViewIndexes afterwards. LoadDrives clears the tree and adds the
' "Computer" root. AddDrives then fills that root and appends to _VisibleDrives, which AddUncPaths
' and AddTooltips read after it, so the three calls must run in that order.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports FileOpenXL.Library

Partial Public Class MainScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks the first selected file's folder and asks for a target folder until the user picks
    ''' one that differs from the source, or cancels. Each selected file is then placed in the
    ''' target in two steps: first under its m2f-extension name, then moved to its msg-extension
    ''' name. Moved rows are removed from the grid and the cache. LogCode gathers one letter per
    ''' branch and is logged in Finally. For example, a plain copy of one existing file, using the
    ''' new browser and with no search results shown, ends as "abefijoqrst".
    ''' </summary>
    Private Sub RunFileEditCommand(CopyMsg As Boolean)
        '- if CopyMsg = TRUE, copy the messages
        '- if CopyMsg = FALSE, move the selected messages
        Dim fi As FileInfo
        Dim fo As FileInfo
        ' True makes the dialog loop show fldBrowser directly instead of calling BrowseFolder.
        Dim Check As Boolean = False            'if TRUE, OLD folderbrowser, else NEW
        Dim LogCode As String = "a"
        Dim ActionMsg As String             'copy or move
        Dim DirOut As String
        Try
            Logger.MethodTrace("RunFileEditCommand", True)
            '
            If CopyMsg = True Then
                LogCode += "b"
                Logger.Log("COPY")
            Else
                LogCode += "c"
                Logger.Log("MOVE")
            End If
            _Interrupt = False
            Logger.Value("_Interrupt (FileEdit)", _Interrupt.ToString())
            ' A False result only switches to the direct dialog path; the command still goes on.
            If CheckFolderBrowser(False) = False Then
                LogCode += "d"
                '- folderbrowser has a problem, use old
                Check = True
                Logger.Log("Check=False, use OLD folderbrowser")
            End If
            '
            Me.Cursor = Cursors.WaitCursor
            LogCode += "e"
            ' Only the first selected row supplies DirIn here, both for checking the folder and as
            ' the dialog's starting folder.
            fi = New FileInfo(GetUserMappedFileName(dgvMsgData.SelectedRows(0).Cells("mi_MsgFile").FormattedValue.ToString()))
            Dim DirIn As String = fi.DirectoryName
            LogCode += "f"
            Dim IsSearchResults As Boolean = HasSearchResults()     'true if results are displayed in datagridview
            ' Search results can come from many folders, so only the existence of the first row's
            ' folder is checked. A normal folder view goes through CheckDirectory, and a False
            ' result ends the command with no further message from this method.
            If IsSearchResults = True Then
                LogCode += "g"
                If LocalNetwork.foDirectoryExists(DirIn) = False Then
                    LogCode += "h[MsgBox]"
                    MessageBox.Show(My.Resources.Resources.DirNotFound + vbNewLine + DirIn, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            Else
                LogCode += "i"
                If CheckDirectory(fi.FullName) = False Then
                    Return
                End If
            End If
            ' For search results the dialog starts at the folder of the tree's selected node
            ' rather than at the file's own folder.
            If IsSearchResults = True Then
                '- choose current selected node in treeview
                Dim CurSelNode As TreeNode = tv.SelectedNode
                Dim NodePath As String = GetNodePath(CurSelNode)
                tv.SelectedNode = CurSelNode
                DirIn = NodePath
            End If
            '
            If CopyMsg = True Then
                LogCode += "j"
                ' Removes the menu mnemonic marker so that "&Copy" becomes the dialog description
                ' "Copy:".
                ActionMsg = tsmiCopy.Text.Replace("&", "") + ":"
            Else
                LogCode += "k"
                ActionMsg = tsmiMove.Text.Replace("&", "") + ":"
            End If
            '
            Do
                Me.Cursor = Cursors.Default
                If Check = True Then
                    '- use OLD folderbrowser
                    LogCode += "l"
                    Dim fld As FolderBrowserDialog = fldBrowser
                    fld.SelectedPath = DirIn
                    fld.Description = ActionMsg
                    If fld.ShowDialog() = DialogResult.OK Then
                        LogCode += "m"
                        DirOut = fld.SelectedPath
                    Else
                        LogCode += "n"
                        DirOut = ""
                    End If
                    fld = Nothing
                Else
                    LogCode += "o"
                    DirOut = BrowseFolder(Me, fldBrowser, DirIn, ActionMsg)
                End If
                If DirOut <> "" Then
                    ' Both paths go through GetDir(...,True) and are lower-cased, so "C:\Mail" and
                    ' "c:\mail\" count as the same folder. Picking the source again is allowed
                    ' only when search results are shown.
                    If GetDir(DirIn.ToLower(), True).ToLower() = GetDir(DirOut, True).ToLower() And IsSearchResults = False Then
                        LogCode += "p[MsgBox]"
                        MessageBox.Show(My.Resources.Resources.OtherFolder, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else
                        LogCode += "q"
                        Exit Do
                    End If
                Else
                    Return
                End If
            Loop
            '
            Dim FilesCopied As Integer = 0
            Dim FilesNotFound As String = ""
            Dim FilesNotFoundI As Integer = 0
            Dim Extra As String = ""
            Dim Attd As String = ""
            Dim CanRenSub As String = ""
            Dim DesignMsg As String = ""
            '
            Dim FilesNotFoundList As New List(Of String) 'list of fullnames being moved
            Dim UserMsg As String = dgvMsgData.SelectedRows.Count.ToString() + " files from '" + DirIn + "' to '" + DirOut + "'"
            '
            Dim OrigCount As Integer = dgvMsgData.Rows.Count
            Dim RowIndexes As New List(Of Integer)
            '
            Me.Cursor = Cursors.WaitCursor
            Application.DoEvents()
            If CopyMsg = True Then
                Logger.Log("Copying " + UserMsg)
            Else
                Logger.Log("Moving " + UserMsg)
            End If
            ' Captures the grid position before rows are deleted; SetDataGridViewIndexes restores
            ' it after the loop.
            GetDataGridViewIndexes()
            '
            Dim AskCreate As Boolean = True
            '
            For Each dr As DataGridViewRow In dgvMsgData.SelectedRows()
                LogCode += "r"
                Extra = ""
                ' DirIn is reset to each file's own folder, so after the loop it holds the last
                ' processed row's folder, which the index-file check after the loop relies on.
                fi = New FileInfo(GetUserMappedFileName(dr.Cells("mi_MsgFile").FormattedValue.ToString()))
                DirIn = fi.DirectoryName
                If fi.Exists = True Then
                    LogCode += "s"
                    '
                    Dim OK As Boolean = True
                    Try

                        ' Tries to open the file for exclusive read/write and closes it at once;
                        ' any exception is swallowed, so the transfer below is still attempted.
                        Dim fs As FileStream = fi.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                        fs.Close()

                    Catch ex As Exception

                    End Try
                    '
                    If CopyMsg Then
                        ' A copy overwrites any existing file with the same m2f name in the
                        ' target; a move renames the original itself, so fo and fi then refer to
                        ' the same object.
                        fo = fi.CopyTo(GetDir(DirOut, True) + RenameExtension(fi.Name, "m2f"), True)
                    Else
                        fo = fi
                        OK = MyMoveTo(fo, GetDir(DirOut, True) + RenameExtension(fi.Name, "m2f"), True, False, False)
                    End If
                    ' AndAlso skips the second step when the first move failed. Such a failure
                    ' only raises FilesNotFoundI, so that file's path does not appear in the
                    ' closing message.
                    If OK AndAlso MyMoveTo(fo, GetDir(DirOut, True) + RenameExtension(fi.Name, "msg"), True, True, AskCreate) = True Then
                        LogCode += "t"
                        Thread.Sleep(100)
                        '- dgvMsgData.SelectedRows(0).Index is moved if to another folder
                        '- if current messages are shown (previous folder) -> select next
                        '- rest are filtered out
                        Dim XMLType As CheckXml
                        If pSaveAsXml = False Then
                            XMLType = CheckXml.NotXml       '- feature not available
                        End If
                        If pSaveAsXml = True Then
                            XmlLibrary.SaveAsXml(dr, DirOut, XMLType)
                        End If
                        ' When the source folder has a mailtofileindex.xml.gz file, the cached
                        ' data for the source and the target folders is dropped as a whole.
                        ' Otherwise a move removes just this file's entry and queues its row for
                        ' deletion.
                        If pSaveAsXml = True And File.Exists(GetDir(DirIn, True) & "mailtofileindex.xml.gz") Then
                            _DSList.RemoveDS(DirIn)
                            If fo.DirectoryName.ToLower() <> DirIn.ToLower() Then
                                _DSList.RemoveDS(fo.DirectoryName)
                            End If
                        Else
                            If CopyMsg = False Then
                                '- delete data if msg is moved
                                RowIndexes.Add(dr.Index)
                                _DSList.RemoveDS(DirIn, fi.Name)
                            End If
                        End If
                        ' Counts both copied and moved files; the closing message picks the
                        ' wording from CopyMsg.
                        FilesCopied += 1
                    Else
                        LogCode += "u"
                        FilesNotFoundI += 1
                    End If
                Else
                    LogCode += "v"
                    FilesNotFound = FilesNotFound + fi.FullName + vbNewLine
                    FilesNotFoundI += 1
                End If
                fi = Nothing
            Next
            If FilesNotFoundI > 0 Then
                Logger.Value("Number not found", FilesNotFoundI.ToString())
            End If

            ' Sorting and then deleting from the highest index down keeps the lower indexes valid;
            ' with [5, 2], row 5 goes first and row 2 stays where it was.
            If RowIndexes.Count > 0 Then
                RowIndexes.Sort()
                For i As Integer = RowIndexes.Count - 1 To 0 Step -1
                    CType(dgvMsgData.Rows(RowIndexes(i)).DataBoundItem, DataRowView).Delete()
                Next
            End If

            ' After a move, an index file in the last file's folder triggers a full refresh
            ' through the Refresh menu handler instead of relying on the row deletions alone.
            If CopyMsg = False And File.Exists(GetDir(DirIn, True) & "mailtofileindex.xml.gz") Then
                LogCode += "x"
                tsmiRefresh_Click(Nothing, Nothing)
                Logger.Value("InitialCount", OrigCount.ToString())
                Logger.Value("Number Moved", FilesCopied.ToString())
                Logger.Value("Number not moved/not found", FilesNotFoundI.ToString())
            End If

            SetDataGridViewIndexes()

            Me.Cursor = Cursors.Default
            ' IIf returns Object, so ToString turns the chosen resource back into a string.
            UserMsg = FilesCopied.ToString() + " " + IIf(CopyMsg = True, My.Resources.Resources.FilesCopied, My.Resources.Resources.FilesMoved).ToString()
            If Not FilesNotFound = "" Then
                LogCode += "z"
                UserMsg += " "
                ' Upper-cases the first letter of the resource because it starts a new sentence
                ' after the count; "files not found" becomes "Files not found".
                UserMsg += My.Resources.Resources.FilesNotFound.Substring(0, 1).ToUpper()
                UserMsg += My.Resources.Resources.FilesNotFound.Substring(1)
                UserMsg = UserMsg + vbNewLine + FilesNotFound
            End If
            Logger.Value("User message", UserMsg)
            MsgBox(UserMsg, MsgBoxStyle.Information, My.Application.Info.ProductName)

        Catch ex As Exception
            ' Errors are only logged; Finally still restores the cursor and writes the trace with
            ' LogCode.
            Logger.Error_("", ex.Message)

        Finally
            fi = Nothing
            fo = Nothing
            Me.Cursor = Cursors.Default
            Logger.MethodTrace("RunFileEditCommand (" + LogCode + ")", False)
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user edit the subject of the first selected message in tForm. It writes the new
    ''' subject into the file, renames the file to a name built from that subject, updates the grid,
    ''' and leaves a marker file in the folder.
    ''' </summary>
    Private Sub RunFileEditRenameCommand()
        '- rename subject
        Dim fi As FileInfo
        Dim fo As FileInfo
        Try
            ' When CheckTitleForm fails, the method returns before the entry trace is written; the
            ' exit trace in Finally still runs.
            If CheckTitleForm() = False Then
                Return
            End If

            Logger.MethodTrace("RunFileEditRenameCommand", True)
            If dgvMsgData.Focused = False Then
                dgvMsgData.Focus()
            End If

            ' Despite its name, FullFileName holds the current subject from mi_Title; comparing it
            ' with the dialog text decides whether anything changed.
            Dim FullFileName As String = dgvMsgData.SelectedRows(0).Cells("mi_Title").FormattedValue.ToString()
            Dim MsgFile As String = dgvMsgData.SelectedRows(0).Cells("mi_MsgFile").FormattedValue.ToString()
            Dim DBRef As String = dgvMsgData.SelectedRows(0).Cells("mi_DBRef").FormattedValue.ToString()

            Dim Body As String = dgvMsgData.SelectedRows(0).Cells("mi_Body").FormattedValue.ToString()
            ' The "LogBody" user setting, default "False", turns on logging of up to 30 body
            ' characters at checkpoints A to F, so the body can be compared before and after each
            ' step. A value CBool cannot convert throws and ends in the outer Catch.
            If CBool(INIRegistryLib.GetRegINIValue(INIRegistryLib.RegType.FileOpen_USER_SETTINGS, "LogBody", "False")) Then
                If Body.Length > 30 Then
                    Body = Trim(Body.Substring(0, 30)).Replace(vbLf, "").Replace(vbCr, "").Trim()
                End If
                Logger.Value("Body A", Body)
                Body = ReadCustomProp(MsgFile, "Body0", 30)
                Logger.Value("Body B (from file)", Body)
            End If

            If CheckDirectory(MsgFile) = False Then
                Return
            End If


            ' Selects the whole subject so that typing replaces it.
            With Me.tForm.txtSubject
                .Text = FullFileName
                .SelectionStart = 0
                .SelectionLength = Me.tForm.txtSubject.TextLength
                .Focus()
            End With
            Dim Result As DialogResult = Me.tForm.ShowDialog(Me)
            '
            If Result = Windows.Forms.DialogResult.OK Then
                Dim NewSubject As String = Me.tForm.txtSubject.Text
                Dim OldSubject As String = ""
                Dim ErrorMsg As String = ""
                '
                If FullFileName = NewSubject Then
                    '- OK, not changed
                    Return
                Else
                    '- new subject is modified
                    Dim CheckFile As String = GetUserMappedFileName(MsgFile)
                    ' The original path and the subject as typed are kept because ProposedFile and
                    ' the file's location change later; both go into the marker file.
                    Dim OldCheckFile As String = CheckFile
                    Dim OldNewSubject As String = NewSubject
                    If CheckFile = "" Then
                        MsgBox(My.Resources.Resources.FileNotFound + vbNewLine + vbNewLine + MsgFile, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                        Return
                    End If

                    ' An empty result means failure, and ErrorMsg may explain it. When ErrorMsg is
                    ' empty, "<Unknown error>" is shown instead.
                    Dim ProposedFile As String = GetProposedName(CheckFile, NewSubject, FullFileName.Length, DBRef, ErrorMsg)
                    If ProposedFile = "" Then
                        MsgBox(My.Resources.Resources.ErrorOccurred + vbNewLine + IIf(ErrorMsg = "", "<Unknown error>", ErrorMsg).ToString(), MsgBoxStyle.Critical, My.Application.Info.ProductName)
                        '- do nothing
                        Return
                    Else
                        fo = New FileInfo(ProposedFile)
                        ' An existing file with the proposed name stops the rename before anything
                        ' is written.
                        If fo.Exists = True Then
                            MsgBox(My.Resources.Resources.AlreadyExists + vbNewLine + ProposedFile, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            Return
                        End If
                        fo = Nothing

                        Logger.Log("Renaming from '" & CheckFile & "' to '" & ProposedFile & "'")
                        If ModifyTitleProp(CheckFile, NewSubject, OldSubject, ErrorMsg) = True Then
                            ' The grid shows the new subject as soon as the title property is
                            ' written, even if the later rename fails. SelIdx restores the
                            ' selection after Refresh.
                            dgvMsgData.SelectedRows(0).Cells("mi_Title").Value = NewSubject
                            Dim SelIdx As Integer = dgvMsgData.SelectedRows(0).Index
                            dgvMsgData.Refresh()
                            dgvMsgData.Rows(SelIdx).Selected = True
                            MsgBox(My.Resources.Resources.SubjectRenamed, MsgBoxStyle.Information, My.Application.Info.ProductName)
                            If CBool(INIRegistryLib.GetRegINIValue(INIRegistryLib.RegType.FileOpen_USER_SETTINGS, "LogBody", "False")) Then
                                Body = ReadCustomProp(CheckFile, "Body0", 30)
                                Logger.Value("Body C (after msgbox)", Body)
                            End If
                            ' ProposedFile is only an intermediate name: after
                            ' RenameAndSetMsgDateTime the file is moved once more, to the
                            ' msg-extension version of that name, which the grid and status bar
                            ' then show.
                            If RenameAndSetMsgDateTime(CheckFile, ProposedFile, OldSubject) Then
                                Dim fit As New FileInfo(ProposedFile)
                                ProposedFile = RenameExtension(ProposedFile, "msg")
                                fit.MoveTo(ProposedFile)
                                If CBool(INIRegistryLib.GetRegINIValue(INIRegistryLib.RegType.FileOpen_USER_SETTINGS, "LogBody", "False")) Then
                                    Body = ReadCustomProp(ProposedFile, "Body0", 30)
                                    Logger.Value("Body D (after rename)", Body)
                                End If
                                dgvMsgData.SelectedRows(0).Cells("mi_MsgFile").Value = ProposedFile
                                tsStatusLabel.Text = ProposedFile
                                ' Drops the cached data for the folder so that it is read again.
                                _DSList.RemoveDS(fit.DirectoryName)
                                '
                                '- write renamed.m2ftmp to directory: to force reload of data
                                Dim UpdFile1 As New FileInfo(GetDir(fit.DirectoryName, True) & "renamed.m2ftmp")
                                ' FileInfo.OpenWrite does not truncate, so the old marker is
                                ' deleted first to keep stale bytes from trailing the new content;
                                ' deleting a missing file does not throw.
                                UpdFile1.Delete()
                                Using Writer As FileStream = UpdFile1.OpenWrite()
                                    ' Three lines: the final path, the original path, and the
                                    ' subject as the user typed it.
                                    Dim bytes As Byte() = New UTF8Encoding().GetBytes(ProposedFile + vbNewLine + OldCheckFile + vbNewLine + OldNewSubject)
                                    Writer.Write(bytes, 0, bytes.Length)
                                End Using
                                ' Clears all attributes before the marker is renamed to its m2fxml
                                ' extension.
                                UpdFile1.Attributes = CType(0, FileAttributes)
                                Dim AskCreate As Boolean = True
                                MyMoveTo(UpdFile1, RenameExtension(UpdFile1.FullName, "m2fxml"), False, False, AskCreate)
                                Thread.Sleep(1)

                                dgvMsgData.Refresh()
                                dgvMsgData.Rows(SelIdx).Selected = True
                                If CBool(INIRegistryLib.GetRegINIValue(INIRegistryLib.RegType.FileOpen_USER_SETTINGS, "LogBody", "False")) Then
                                    Body = ReadCustomProp(ProposedFile, "Body0", 30)
                                    Logger.Value("Body E (at end)", Body)
                                    '
                                    Body = dgvMsgData.SelectedRows(0).Cells("mi_Body").FormattedValue.ToString()
                                    If Body.Length > 30 Then
                                        Body = Trim(Body.Substring(0, 30)).Replace(vbLf, "").Replace(vbCr, "").Trim()
                                    End If
                                    Logger.Value("Body F (from datagrid)", Body)
                                End If
                            Else
                                ' At this point the subject inside the file has already been
                                ' changed, even though the rename failed.
                                MsgBox(ErrorMsg, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            End If
                        Else
                            If ErrorMsg <> "" Then
                                MsgBox(ErrorMsg, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Logger.Error_("RunFileEditRenameCommand", ex.Message)
        Finally
            Me.Cursor = Cursors.Default
            fo = Nothing
            fi = Nothing
            Logger.MethodTrace("RunFileEditRenameCommand", False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the name unchanged, both normally and on error; every path read from the grid in
    ''' this file goes through it.
    ''' </summary>
    Private Function GetUserMappedFileName(UnmappedFileName As String) As String
        Dim fi As FileInfo
        Try
            Return UnmappedFileName
        Catch ex As Exception
            Logger.Error_("GetUserMappedFileName", ex.Message)
            Return UnmappedFileName
        Finally
            fi = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asks once for confirmation, then deletes each selected file, with retries for locked files,
    ''' and removes the deleted rows from the grid. The closing message gives the deleted and
    ''' not-deleted counts.
    ''' </summary>
    Private Sub RunFileEditDeleteCommand()
        Dim fi As FileInfo
        Try
            Dim ErrorMsg As String = ""
            Dim NumbConfirmed As Integer = 0
            Dim NumbNotFound As Integer = 0
            If MsgBox(DeleteQuestion(dgvMsgData.SelectedRows.Count), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Application.Info.ProductName) = MsgBoxResult.No Then
                Return
            End If
            Me.Cursor = Cursors.WaitCursor
            Dim IsSearchResults As Boolean = HasSearchResults()
            Dim RowIndexes As New List(Of Integer)
            Dim FullNames As New List(Of String)

            GetDataGridViewIndexes()
            Dim DeleteResult As Boolean = False
            Dim MsgDel2 As MsgBoxResult = MsgBoxResult.Ok
            Dim DR As DataGridViewRow
            Dim SelDataGridViewRowsCount As Integer = dgvMsgData.SelectedRows.Count
            ' Walks the selected rows from last to first through their 1-based position.
            For j As Integer = dgvMsgData.SelectedRows.Count To 1 Step -1
                DR = dgvMsgData.SelectedRows(j - 1)
                fi = New FileInfo(GetUserMappedFileName(DR.Cells("mi_MsgFile").FormattedValue.ToString()))
                If fi.Exists = True Then
                    '
                    DeleteResult = TryDeleteMsg(fi.FullName)
                    ' One selected file gets Retry/Cancel; several get Yes/No/Cancel, where No
                    ' gives up on this file and Cancel gives up on the remaining files as well.
                    While DeleteResult = False
                        If SelDataGridViewRowsCount = 1 Then
                            MsgDel2 = MsgBox(My.Resources.Resources.Deleting + fi.Name + My.Resources.Resources.NotSuccessful + " " + My.Resources.Resources.FileOpened, MsgBoxStyle.RetryCancel + MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                        Else
                            MsgDel2 = MsgBox(My.Resources.Resources.Deleting + fi.Name + My.Resources.Resources.NotSuccessful + " " + My.Resources.Resources.FileOpened + vbNewLine + My.Resources.Resources.FileOpenedRetry, MsgBoxStyle.YesNoCancel + MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                        End If
                        If MsgDel2 = MsgBoxResult.Cancel Or MsgDel2 = MsgBoxResult.No Then
                            NumbNotFound = NumbNotFound + 1
                            Exit While
                        End If
                        DeleteResult = TryDeleteMsg(fi.FullName)
                    End While
                    ' Leaving the loop here still removes the rows already collected and shows the
                    ' summary.
                    If SelDataGridViewRowsCount > 1 And MsgDel2 = MsgBoxResult.Cancel Then
                        Exit For
                    End If
                    If DeleteResult = True Then
                        NumbConfirmed = NumbConfirmed + 1
                    End If

                    Thread.Sleep(100)

                Else
                    DeleteResult = False
                    Dim UpdAction As MsgBoxResult = MessageBox.Show(My.Resources.Resources.FileNotFound + vbNewLine + fi.FullName + vbNewLine + vbNewLine + My.Resources.Resources.RemoveFromList, My.Application.Info.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
                    ' The -1 cancels the +1 that the DeleteResult = False branch below adds, so a
                    ' missing file does not count as not deleted.
                    NumbNotFound = NumbNotFound - 1
                    Select Case UpdAction
                        ' Yes removes the row without touching the disk. Cancel returns at once,
                        ' skipping the row removal, index restore and summary below.
                        Case MsgBoxResult.Yes
                            'Message not found, user chooses to remove from list
                            RowIndexes.Add(DR.Index)
                            FullNames.Add(fi.FullName)
                            fi = Nothing
                        Case MsgBoxResult.No
                        Case MsgBoxResult.Cancel
                            Return
                    End Select
                End If

                If DeleteResult = True Then
                    'delete from list
                    RowIndexes.Add(DR.Index)
                    FullNames.Add(fi.FullName)
                    fi = Nothing
                Else
                    NumbNotFound = NumbNotFound + 1
                End If

            Next

            ' Deletes rows from the highest index down so earlier deletions do not shift later
            ' ones, and calls RemoveXmlData for the collected paths.
            RowIndexes.Sort()
            For i As Integer = RowIndexes.Count - 1 To 0 Step -1
                CType(dgvMsgData.Rows(RowIndexes(i)).DataBoundItem, DataRowView).Delete()
                RemoveXmlData(FullNames(i))
            Next
            dgvMsgData.Refresh()

            SetDataGridViewIndexes()

            Me.Cursor = Cursors.Default
            ' For example, 3 deleted and 1 failed gives "3 <FilesDeleted> 1 <FilesNotDeleted>";
            ' the second part is left out when NumbNotFound is 0.
            MsgBox(NumbConfirmed.ToString() + " " + My.Resources.Resources.FilesDeleted + IIf(NumbNotFound = 0, "", " " + NumbNotFound.ToString() + " " + My.Resources.Resources.FilesNotDeleted).ToString(), MsgBoxStyle.Information, My.Application.Info.ProductName)

        Catch ex As Exception
            Logger.Error_("tsmiDelete_Click", ex.Message)
        Finally
            Me.Cursor = Cursors.Default
            fi = Nothing
        End Try

    End Sub

#Region "delete message"

    ''' <summary>
    ''' Returns True when the file is gone, including when it was already missing, so callers treat
    ''' both as success.
    ''' </summary>
    Private Function TryDeleteMsg(FullName As String) As Boolean
        Dim fi As FileInfo = Nothing
        Dim FIsReadOnly As Boolean = True
        Try
            fi = New FileInfo(FullName)
            If Not fi.Exists Then
                Return True
            End If
            FIsReadOnly = fi.IsReadOnly
            ' Clearing read-only lets Delete succeed on read-only files. On success fi is set to
            ' Nothing, so Finally restores the original flag only after a failure.
            fi.IsReadOnly = False
            fi.Delete()
            fi = Nothing
            Application.DoEvents()
            Return True
        Catch ex As Exception
            Logger.Error_("TryDeleteMsg (" & FullName & ")", ex.Message)
            Return False
        Finally
            If Not fi Is Nothing Then
                fi.IsReadOnly = FIsReadOnly
                fi = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Word order follows the language: with 3 files, "en" and "fr" give DeleteFiles1 + " 3 " +
    ''' DeleteFiles2 + "?", while "nl" and "de" put "3" first. Any other code leaves s empty, and
    ''' the question is just "?".
    ''' </summary>
    Private Function DeleteQuestion(ByVal iFiles As Integer) As String
        Dim s As String = ""
        Select Case RegModule.MyLanguage(False)
            Case "en", "fr" 'en,fr
                s = My.Resources.Resources.DeleteFiles1 & " " & iFiles.ToString & " " & My.Resources.Resources.DeleteFiles2
            Case "nl", "de" 'nl,de
                s = iFiles.ToString & " " & My.Resources.Resources.DeleteFiles1 & " " & My.Resources.Resources.DeleteFiles2
        End Select
        s = s & "?"
        Return s
    End Function

#End Region

#Region "Logging"

    ''' <summary>
    ''' Writes the current _Search.Criteria to the log between trace markers, one setting per line.
    ''' </summary>
    Private Sub LogCriteria()
        Logger.MethodTrace("SEARCH CRITERIA", True)
        With _Search.Criteria
            Logger.Log("Text        = '" & .CTText & "'")
            ' The flags are tested in order, so Whole wins over And and And over Or; the location
            ' lines use the same order, All before Body before Subject.
            If .CTCondition.Cond_Whole Then
                Logger.Log("Condition   = Whole")
            ElseIf .CTCondition.Cond_And Then
                Logger.Log("Condition   = And")
            ElseIf .CTCondition.Cond_Or Then
                Logger.Log("Condition   = Or")
            Else
                Logger.Log("Condition   = <none>")
            End If
            If .CTAllFields Then
                Logger.Log("Location    = All")
            ElseIf .CTBody Then
                Logger.Log("Location    = Body")
            ElseIf .CTSubject Then
                Logger.Log("Location    = Subject")
            Else
                Logger.Log("Location    = <???>")
            End If
            Logger.Log("Sent        = " & .CTSent.ToString)
            Logger.Log("Received    = " & .CTRcvd.ToString)
            Logger.Log("From        = " & .CTFrom)
            Logger.Log("To          = " & .CTTo)
            Logger.Log("CC          = " & .CTCC)
            Logger.Log("BCC         = " & .CTBCC)
            Logger.Log("Any         = " & .CTAny.ToString)
            ' When none of the three attachment flags is set, no attachment line is written.
            If .CTAttachments.ATAll Then
                Logger.Log("Attachments = All")
            ElseIf .CTAttachments.ATWith Then
                Logger.Log("Attachments = With")
            ElseIf .CTAttachments.ATWithout Then
                Logger.Log("Attachments = Without")
            End If
            If .CTAttachNames <> "" Then
                Logger.Log("Att. Names  = '" & .CTAttachNames & "'")
            End If
            ' The time range is logged only when date filtering is on.
            If .CTDate Then
                Logger.Log("Between     = " & .CTFromTime & " and " & .CTTillTime)
            End If
            Logger.Log("Directory   = " & .CTDirectory)
            Logger.Log("Subdirs     = " & .CTSubdirs.ToString)
            Logger.Log("Reread      = " & .CTReread.ToString)
        End With
        Logger.MethodTrace("SEARCH CRITERIA", False)
    End Sub

#End Region

#Region "Load Drives"

    ''' <summary>
    ''' Rebuilds the tree from scratch: the "Computer" root, then one child per drive, then UNC
    ''' paths built from _VisibleDrives, then tooltips.
    ''' </summary>
    Private Sub LoadDrives()
        Try
            Me.Cursor = Cursors.WaitCursor
            tv.Nodes.Clear()
            tv.Nodes.Add(New TreeNode("Computer", 0, 0))
            AddDrives()
            AddUncPaths(_VisibleDrives)
            '
            AddTooltips()
        Catch ex As Exception
            Logger.Error_("LoadDrives", ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub AddDrives()
        Dim LogCode As String = "a"
        Try
            Logger.MethodTrace("AddDrives", True)
            ' An empty "DriveExceptions" setting falls back to "A".
            Dim ExceptionLetters As String = INIRegistryLib.GetRegINIValue(INIRegistryLib.RegType.FileOpen_USER_SETTINGS, "DriveExceptions", "")
            Dim MaxNumberOfDrives As Integer = INIRegistryLib.GetNoDrives
            LogCode += "b"
            If ExceptionLetters = "" Then
                ExceptionLetters = "A"
            End If
            Logger.Value("Exceptions", ExceptionLetters)
            ' Clears only the root's children and leaves the root node itself.
            If tv.Nodes(0).Nodes.Count > 0 Then tv.Nodes(0).Nodes.Clear()
            LogCode += "c"
            For Each drive As System.IO.DriveInfo In System.IO.DriveInfo.GetDrives()
                LogCode += "d"
                Logger.Value("SingleDrive", drive.Name)
                If DriveExcepted(drive.Name, ExceptionLetters) = False Then
                    LogCode += "e"
                    If DriveExcluded(drive.Name, MaxNumberOfDrives) = False Then
                        LogCode += "f"
                        ' Drives that are not ready are skipped, so they get neither a node nor a
                        ' _VisibleDrives entry.
                        If drive.IsReady = True Then
                            LogCode += "g"
                            ' The blank child node gives each drive node an expand marker in the
                            ' TreeView.
                            tv.Nodes(0).Nodes.Add(drive.RootDirectory.Name).Nodes.Add("")
                            ' Entries are appended without clearing _VisibleDrives here, so each
                            ' call adds to what is already in the list.
                            _VisibleDrives.Add(New MyDriveInfo(drive.RootDirectory.Name, drive.DriveType))
                        End If
                    End If
                End If
            Next
            LogCode += "h"
            tv.Nodes(0).Expand()
            LogCode += "i"

        Catch ex As Exception
            Logger.Error_("AddDrives", ex.Message)
        Finally
            Logger.MethodTrace("AddDrives (" + LogCode + ")", False)
        End Try
    End Sub

    ''' <summary>
    ''' Gives each drive node the UNC path of the first _VisibleDrives entry whose DrvName matches
    ''' the start of the node text, ignoring case.
    ''' </summary>
    Private Sub AddTooltips()
        Try
            For Each nod As TreeNode In tv.Nodes(0).Nodes
                For i As Integer = 0 To _VisibleDrives.Count - 1
                    ' Substring throws when the node text is shorter than DrvName; the Catch then
                    ' ends the whole pass and only logs it.
                    If nod.Text.Substring(0, _VisibleDrives(i).DrvName.Length).ToLower() = _VisibleDrives(i).DrvName.ToLower() Then
                        nod.ToolTipText = _VisibleDrives(i).DrvUNCPath
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            Logger.Error_("AddTooltips", ex.Message)
        End Try
    End Sub

#End Region

End Class
