' Partial MainScreen handles form lifecycle and grid events for a browser of message files: a
' directory tree `tv`, a message grid `dgvMsgData`, and toolstrip combos for directories and
' shortcuts. Load reads settings, fills drives, directories, MRU entries and shortcuts, then picks
' a start folder. Shown closes the splash screen, and Closing releases resources and saves
' settings. Grid handlers keep the edit menu, message buttons, status label and sort glyphs in
' step with the selection. Shared flags such as `_BusyExporting`, `_SkipEvent`,
' `_SkipActivateMainscreen`, `_SkipDblClick`, `_MoveFocus` and `_Interrupt` pass state between
' handlers and suppress reactions while other work runs.
Imports System.Data, System.Management, System.Windows.Forms
Imports Microsoft.VisualBasic.FileIO
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Threading

Partial Public Class MainScreen
    Inherits System.Windows.Forms.Form

#Region "Form"
    ''' <summary>
    ''' MainScreen_Load(int.       ) used to load screen  
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MainScreen_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim iResult As Int32
        Dim IndexDefaultDrive As Integer

        Try

            ' The wait cursor stays until the Finally block, so it is restored even when any load
            ' step throws.
            Me.Cursor = Cursors.WaitCursor
            'Set the FileOpen screen properties
            iResult = Library.SetFormProp(Me.Handle)
            'Create the SplashScreen
            _sScreen = New FOSplashScreen
            _sScreen.Show()
            ' Settings load before the tree is sorted and before the registry-driven lists below
            ' are filled.
            LoadSettings()
            Logger.Log("Settings loaded")
            tv.Sort()
            Logger.Value("SetFormProp", iResult.ToString())
            _DefaultDir = INIRegistryLib.GetDefaultDirectory(False)
            Logger.Value("_DefaultDir (=GetDefaultDirectory)", _DefaultDir)
            ' Column layout is read only when no ColumnInfo exists yet. When no saved sort exists,
            ' it defaults to column mi_MailID, descending ("D"), matching the "A"/"D" codes the
            ' header click writes.
            If dgvColInfo Is Nothing Then
                dgvColInfo = New ColumnInfo()
                dgvColInfo.DisplayIndices = INIRegistryLib.GetRegINIValue(INIRegistryLib.RegType.FileOpen_USER_SETTINGS, "ColDisplay", "")
                dgvColInfo.ColumnWidths = INIRegistryLib.GetRegINIValue(INIRegistryLib.RegType.FileOpen_USER_SETTINGS, "ColWidth", "")
                dgvColInfo.SortColumn = "mi_MailID"
                dgvColInfo.SortDirection = "D"
            End If
            Logger.Log("dgvColInfo set")

            ' The data table must exist before drives and directory lists are loaded, because
            ' selecting a folder can fill the grid.
            InitDataTable()
            Logger.Log("Datatable initialized")
            LoadDrives()

            Logger.Log("Drives loaded")
            INIRegistryLib.LoadDirs(tscbDirectories)
            Logger.Log("Dirs loaded")
            INIRegistryLib.LoadMRU(tscbDirectories)
            Logger.Log("MRU loaded")
            INIRegistryLib.LoadShortcuts(tscbShortcuts)
            Logger.Log("Shortcuts loaded")
            INIRegistryLib.LoadRegValues()
            Logger.Log("Reg values loaded")
            ' The flag is true only when the stored text is "true" in any letter case. An empty or
            ' missing value gives False.
            Library.pSaveAsXml = (INIRegistryLib.GetRegINIValue(INIRegistryLib.RegType.MailToFile_SETTINGS, "SaveXml", "").ToLower = "true")
            Logger.Value("IndexSystemDrive", IndexDefaultDrive.ToString())
            ' A stored default directory wins only if it still exists on disk. Setting the combo
            ' text starts navigation there. Otherwise the tree node at IndexDefaultDrive is
            ' selected.
            If _DefaultDir <> "" AndAlso FileIO.FileSystem.DirectoryExists(_DefaultDir) Then
                tscbDirectories.Text = _DefaultDir
            ElseIf IndexDefaultDrive >= 0 Then
                tv.SelectedNode = tv.Nodes(IndexDefaultDrive)
            Else
                Logger.Log("KAN NIET! IndexSystemDrive=" & IndexDefaultDrive.ToString & "; _DefaultDir=" & _DefaultDir)
            End If
            EnableDisableEditMenu(True)
            Logger.Value("Threading.Thread.CurrentThread.CurrentUICulture", Threading.Thread.CurrentThread.CurrentUICulture.ToString())
            ' The UI culture is switched after all lists are loaded, so resource strings read
            ' later use the chosen language.
            Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo(MyLanguage(True))
            System.Windows.Forms.Application.DoEvents()
            If rtbBody.Text.StartsWith("neu &laden") Then rtbBody.Text = ""
        Catch ex As Exception
            Logger.Error_("MainScreen_Load", ex.Message)
        Finally
            Me.Cursor = Cursors.Default
            ' Bringing the form to front and tracing the exit happen in Finally, so both run on
            ' success and after a logged exception.
            TryToBringToFront()

            Logger.MethodTrace("MainScreen_Load", False)
        End Try


    End Sub
    ''' <summary>
    ''' MainScreen_Paint(int.       ) used to paint the screen initially and fill the text columns;    
    '''              Also used to enable/disable menus
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MainScreen_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' `s` collects one letter per step reached, so the logged error shows how far the handler
        ' got. For example, "ade" means it entered the first-time branch but failed inside
        ' `Library.ActivateForm`.
        Dim s As String = "a"
        Try
            ' `_MoveFocus` is set by the directory combo on Enter and is only cleared here.
            If _MoveFocus Then
                s &= "b"
                _MoveFocus = False
            End If
            ' While the About dialog is open, this flag is true, so painting does not activate or
            ' resize the main form.
            If _SkipActivateMainscreen Then
                s &= "c"
                Return
            End If
            s &= "d"
            ' `_FirstTime1` makes the activation block run on the first paint only. Later paints
            ' just pass through.
            If _FirstTime1 Then
                s &= "e"
                _FirstTime1 = False

                Library.ActivateForm(Me.Handle, Me.Text, False)
                s &= "f"
                ' A form that comes up minimized is restored to the saved `_WindowState` on its
                ' first paint.
                If Me.WindowState = FormWindowState.Minimized Then
                    s &= "g"
                    Me.WindowState = _WindowState
                    Logger.Log("MainScreen_Paint: WindowState set to " & _WindowState.ToString & " !")
                End If
                EnableDisableEditMenu(False)

            End If
        Catch ex As Exception
            Logger.Error_("Paint event (" & s & ")", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' GetFullPath(int.       ) used to retrieve FullPath from a node
    ''' </summary>
    ''' <param name="aNode">Full Path (string) either initiated or FullPath has this node</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFullPath(ByRef aNode As TreeNode) As String
        ' Any exception, including a Nothing node, yields the placeholder text instead of failing
        ' the caller.
        Try
            Return aNode.FullPath
        Catch ex As Exception
            Return "<No FullPath found>"
        End Try
    End Function

#End Region

#Region "dgvMessages"
    ''' <summary>
    ''' dgvMsgData_CellFormatting(int.       ) used to give an entry in the datagrid a specific "view"
    '''              depending on the column it is in
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvMsgData_CellFormatting(sender As Object,
                                          e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvMsgData.CellFormatting
        Try
            ' Formatting is chosen by column name rather than index, so reordered columns keep
            ' their formatting. On error the cell keeps its unformatted value.
            e.Value = FormatCell(dgvMsgData.Columns(e.ColumnIndex).Name, e.Value, False)

        Catch ex As Exception
            Logger.Error_("dgvMsgData_CellFormatting", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' dgvMsgData_RowEnter(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvMsgData_RowEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvMsgData.RowEnter
        ' During an export, row entry changes neither the status label nor the detail display.
        If _BusyExporting Then Return
        ' With several rows selected, only the count is shown. A single row is shown in detail by
        ' `DisplaySingleRow`.
        If dgvMsgData.SelectedRows.Count > 1 Then
            tsStatusLabel.Text = dgvMsgData.SelectedRows.Count.ToString & " " & My.Resources.Resources.Selected
        Else
            DisplaySingleRow(e.RowIndex)
        End If
    End Sub

    ''' <summary>
    ''' dgvMsgData_KeyDown(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvMsgData_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvMsgData.KeyDown
        If _BusyExporting Then Return
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter is marked handled so the grid does not also move to the next row.
                OpenMsgFiles()
                e.Handled = True
            Case Keys.Delete
                RunFileEditDeleteCommand()
            Case Keys.Escape
                ' Escape only sets the shared `_Interrupt` flag. The directory handlers reset it
                ' to False before each new navigation.
                _Interrupt = True
                Logger.Log("Escape pressed (dgv)")
        End Select

    End Sub
    ''' <summary>
    ''' dgvMsgData_MouseDown(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvMsgData_MouseDown(sender As Object, e As MouseEventArgs) Handles dgvMsgData.MouseDown
        If _BusyExporting Then Return
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Try
                With dgvMsgData

                    ' An empty grid gets no context menu.
                    If .Rows.Count = 0 Then Return

                    .Focus()
                    ' `sender` is the grid. The hit test finds the row under the cursor.
                    Dim hti As DataGridView.HitTestInfo = sender.HitTest(e.X, e.Y)


                    If hti.Type = DataGridViewHitTestType.Cell Then
                        ' Right-clicking a row that is already selected keeps the whole
                        ' multi-selection. Right-clicking an unselected row replaces the selection
                        ' with that row alone.
                        If .Rows(hti.RowIndex).Selected = False Then
                            dgvMsgData.ClearSelection()
                            .Rows(hti.RowIndex).Selected = True
                            DisplaySingleRow(hti.RowIndex)
                        End If
                    End If

                    AdjustContextMenu2()
                    ' Screen coordinates are built by adding the grid's and form's offsets and the
                    ' tree width to the mouse position, plus fixed offsets.
                    ContextMenuStrip2.Show(e.X + dgvMsgData.Location.X + Me.Location.X + 7 + tv.Width, e.Y + dgvMsgData.Location.Y + Me.Location.Y + 80)

                End With
            Catch ex As Exception
                Logger.Error_("dgvMsgData_MouseDown", ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' dgvMsgData_RowsAdded(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvMsgData_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles dgvMsgData.RowsAdded
        ' `_SkipEvent` suppresses button updates while rows are added in bulk.
        If _SkipEvent Then Return
        EnableDisableMsgButtons(dgvMsgData.SelectedRows.Count > 0)
    End Sub
    ''' <summary>
    ''' dgvMsgData_RowsRemoved(int.       ) Invoked when rows are removed from the dgvMessages datagridview - disables msg buttons if the amount of rows
    '''              in dgvmessages equals zero
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvMsgData_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles dgvMsgData.RowsRemoved
        ' When the last row is removed, the screen is cleared as well as the buttons disabled.
        If dgvMsgData.Rows.Count = 0 Then ClearScreen()
        EnableDisableMsgButtons(dgvMsgData.SelectedRows.Count > 0)

    End Sub
    ''' <summary>
    ''' dgvMsgData_SelectionChanged(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvMsgData_SelectionChanged(sender As Object, e As EventArgs) Handles dgvMsgData.SelectionChanged
        Try
            If _BusyExporting Then Return
            ' The edit menu is refreshed on every selection change. A multi-row count updates the
            ' status label here because RowEnter is not raised for every selection change.
            EnableDisableEditMenu(False)

            With dgvMsgData
                If .SelectedRows.Count > 1 Then
                    tsStatusLabel.Text = dgvMsgData.SelectedRows.Count.ToString & " " & My.Resources.Resources.Selected
                End If
                EnableDisableMsgButtons(.SelectedRows.Count > 0)
            End With
        Catch ex As Exception
            Logger.Error_("dgvMsgData_SelectionChanged", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' dgvMsgData_ColumnDisplayIndexChanged(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvMsgData_ColumnDisplayIndexChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles dgvMsgData.ColumnDisplayIndexChanged
        If _SkipEvent Then Return
        If e.Column.Visible Then
            ' Only visible columns mark the layout as changed, so moving hidden columns is
            ' ignored.
            _DisplayIndexChanged = True
        End If
    End Sub
    ''' <summary>
    ''' dgvMsgData_DataBindingComplete(int.       ) Used to restore dg row selection after Display-swap from one col to the other
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvMsgData_DataBindingComplete(sender As Object, e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgvMsgData.DataBindingComplete
        ' This pairs with `SaveRowSelection` in the header-click handler, so the rows selected
        ' before a re-sort are selected again after the grid rebinds.
        RestoreRowSelection()
    End Sub
    ''' <summary>
    ''' dgvMsgData_CellMouseDoubleClick(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvMsgData_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvMsgData.CellMouseDoubleClick
        If _BusyExporting Then Return
        Try
            ' A cell double-click (RowIndex 0 or more) always opens the selection. A header
            ' double-click (RowIndex -1) opens only when no header click set the flag. The flag is
            ' reset in Finally either way.
            If _SkipDblClick = False OrElse e.RowIndex >= 0 Then
                OpenMsgFiles()
            End If
        Catch ex As Exception
            Logger.Error_("dgvMsgData_CellMouseDoubleClick", ex.Message)
        Finally
            _SkipDblClick = False
        End Try
    End Sub
    ''' <summary>
    ''' dgvMsgData_ColumnAdded(int.       ) Used to set the SortMode of the columns in the grid to Programmatic in order to prevent the 
    '''              arrows from popping up
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvMsgData_ColumnAdded(sender As Object, e As DataGridViewColumnEventArgs) Handles dgvMsgData.ColumnAdded
        ' With Programmatic mode the grid never sorts by itself. Sorting happens only through the
        ' DataView sort string set in the header-click handler.
        dgvMsgData.Columns(e.Column.Name).SortMode = DataGridViewColumnSortMode.Programmatic
    End Sub
    ''' <summary>
    ''' dgvMsgData_ColumnHeaderMouseClick(int.       ) Event when the user clicks on a column head - this determines the sort order
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvMsgData_ColumnHeaderMouseClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvMsgData.ColumnHeaderMouseClick
        Try
            If _BusyExporting Then Return
            ' Right-clicks on a header leave the sort unchanged.
            If e.Button = Windows.Forms.MouseButtons.Right Then Return
            ' The selection is saved before the view is re-sorted and restored in
            ' DataBindingComplete.
            SaveRowSelection()
            With dgvMsgData
                Dim newColumn As DataGridViewColumn = .Columns(e.ColumnIndex)
                Dim oldColumn As DataGridViewColumn = .SortedColumn
                Dim newSort As ListSortDirection

                ' Clicking the column that is already sorted ascending switches it to descending.
                ' Any other click, including on the current column when it is descending, sorts
                ' ascending. For example, clicking A twice gives A ascending, then A descending,
                ' and a third click gives A ascending again.
                If oldColumn IsNot Nothing Then
                    ' Sort just this one column
                    If oldColumn Is newColumn AndAlso .SortOrder = Windows.Forms.SortOrder.Ascending Then
                        newSort = ListSortDirection.Descending
                    Else
                        newSort = ListSortDirection.Ascending
                        ' Clear old sort glyph
                        oldColumn.HeaderCell.SortGlyphDirection = Windows.Forms.SortOrder.None
                    End If
                Else
                    newSort = ListSortDirection.Ascending
                End If
                ' Sort the new column
                dgvColInfo.SortColumn = newColumn.Name

                ' Make new sort glyph

                If newSort = ListSortDirection.Ascending Then
                    newColumn.HeaderCell.SortGlyphDirection = Windows.Forms.SortOrder.Ascending
                    dgvColInfo.SortDirection = "A"
                Else
                    newColumn.HeaderCell.SortGlyphDirection = Windows.Forms.SortOrder.Descending
                    dgvColInfo.SortDirection = "D"
                End If


                ' The DataTable's default view is sorted, not the grid, because the columns use
                ' Programmatic sort mode. `dgvColInfo` keeps the chosen column and direction for
                ' later use.
                CType(.DataSource, DataTable).DefaultView.Sort = GetSortString(newColumn.Name, dgvColInfo.SortDirection)
            End With

        Catch ex As Exception
            Logger.Error_("dgvMsgData_ColumnHeaderMouseClick", ex.Message)
        Finally
            ' This runs in Finally, so every header click, even a failed one, makes the next
            ' double-click on a column header skip OpenMsgFiles. A fast second header click therefore
            ' does not open messages.
            _SkipDblClick = True
        End Try

    End Sub

#End Region

#Region "File menu"
    ''' <summary>
    ''' tsmiExit_Click(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tsmiExit_Click(sender As Object, e As EventArgs) Handles tsmiExit.Click
        Close()

    End Sub

    ''' <summary>
    ''' MainScreen_Shown(int.       ) Invoked when screen is shown 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MainScreen_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' While the About dialog is open, Shown is ignored, so the splash screen is not closed
        ' twice and the form is not pushed again.
        If _SkipActivateMainscreen Then Return
        Try
            Logger.Log("MainScreen_Shown > Splashscreen sluiten; datagridview zetten; ActivateForm uitvoeren")
            ' The splash screen created in Load is closed only once the form is visible.
            _sScreen.Close()
            SetLanguage(MyLanguage(True))
            Library.PushForm(Me)
        Catch ex As Exception
            Logger.Error_("MainScreen_Shown", ex.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Form_Closing(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Form_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Try
            Logger.Log("Form_Closing..")
            ' Shutdown order: close the folder browser, destroy the readers, remove the form
            ' property, drop the find form, stop the logger, then save settings. An exception
            ' stops the remaining steps and is logged.
            CheckFolderBrowser(True)
            Library.DestroyReaders()
            Library.RemoveFormProp(Me.Handle)
            _FindForm = Nothing
            Logger.ShutDown()
            SaveSettings()
        Catch ex As Exception
            Logger.Error_("Form_Closing", ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' LogLines(Errcheck506     ) creates a .log - file, storing error messages
    ''' </summary>
    ''' <param name="Line">Line to write to the log file</param>
    ''' <remarks></remarks>
    Private Sub LogLines(ByVal Line As String)
        ' Writes to Mylogfile.log in the user's Personal folder. Each line starts with a
        ' zero-padded time; for example, 9:05:03 gives "09:05:03 " followed by the text.
        Dim myLogFile As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

        Dim iFile As Integer
        Dim aText As String
        Dim Timing As Date = Now()

        myLogFile &= "\Mylogfile.log"

        aText = Timing.Hour.ToString("00") & ":" & Timing.Minute.ToString("00") & ":" &
                Timing.Second.ToString("00") & " "
        aText &= Line
        ' An existing file gets the line appended. A new file first gets a date line in yyyyMMdd
        ' form. Any I/O error is swallowed, so logging never raises.
        If File.Exists(myLogFile) = True Then
            Try
                iFile = FreeFile()
                ' LockWrite lets other readers open the file but not write to it while the line is
                ' added.
                FileOpen(iFile, myLogFile, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
                PrintLine(iFile, aText)
                FileClose(iFile)
                Return
            Catch
            End Try
        Else
            Try
                iFile = FreeFile()
                FileOpen(iFile, myLogFile, OpenMode.Output, OpenAccess.Write, OpenShare.LockWrite)
                PrintLine(iFile, Now.ToString("yyyyMMdd"))

                PrintLine(iFile, aText)
                FileClose(iFile)
                Return
            Catch
            End Try
        End If
    End Sub

#End Region

#Region "Help menu"
    ''' <summary>
    ''' AboutFileOpenToolStripMenuItem_Click(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub AboutFileOpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutFileOpenToolStripMenuItem.Click
        Try
            If ac Is Nothing Then
                ac = New FOSplashScreen
                With ac
                    .lblCompany.Visible = True
                    .lblCopyright.Visible = True
                    .lnklblOnlineSupport.Visible = True
                    .lblExit.Visible = True
                    .AboutScreen = True
                End With
            End If
            ' The flag stays true for the whole modal dialog and is cleared in Finally, so Paint
            ' and Shown resume normal activation even if the dialog throws.
            _SkipActivateMainscreen = True
            ac.ShowDialog(Me)
            Application.DoEvents()
        Catch ex As Exception
            Logger.Error_("AboutFileOpenToolStripMenuItem_Click", ex.Message)
        Finally
            _SkipActivateMainscreen = False
            ' After the dialog closes, the main window is made active and focused again.
            Library.SetActiveWnd(Me.Handle)
            Me.Focus()
        End Try
    End Sub

#End Region

#Region "toolstrip"
    ''' <summary>
    ''' tscbDirectories_KeyUp(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tscbDirectories_KeyUp(sender As Object, e As KeyEventArgs) Handles tscbDirectories.KeyUp
        ' Only Enter navigates. Typing alone does not. The interrupt flag is cleared first so the
        ' new directory load is not stopped by an earlier Escape.
        If e.KeyCode = Keys.Enter Then
            _Interrupt = False
            Logger.Value("_Interrupt (Enter)", "False")
            Logger.Log("Looking for directory '" & tscbDirectories.Text.Trim & "' (F5?) KeyDown")
            SetDirectoriesText(tscbDirectories.Text.Trim)
            ' The flag is cleared by the next paint.
            _MoveFocus = True
        End If
    End Sub
    ''' <summary>
    ''' tscbDirectories_SelectedIndexChanged(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tscbDirectories_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles tscbDirectories.SelectedIndexChanged
        Try
            ' `_SkipEvent` keeps programmatic changes to the combo from starting a navigation.
            If _SkipEvent Then Return
            _Interrupt = False
            Logger.Value("_Interrupt (Selection changed)", "False")
            Logger.Log("Looking for directory '" & tscbDirectories.Text.Trim & "' (F5?) SelectedIndexChanged")
            SetDirectoriesText(tscbDirectories.Text.Trim)
        Catch ex As Exception
            Logger.Error_("tscbDirectories_SelectedIndexChanged", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' tscbShortcuts_SelectedIndexChanged(int.       ) 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tscbShortcuts_SelectedIndexChanged(sender As Object, e As EventArgs) _
         Handles tscbShortcuts.SelectedIndexChanged
        Try
            ' An empty shortcut text means nothing is chosen, so no lookup is made.
            If CType(tscbShortcuts, ToolStripControlHost).Text = "" Then Return
            Logger.Value("tscbShortcuts.SelectedIndex", tscbShortcuts.SelectedIndex.ToString)
            Logger.Value("_Shortcuts.Count", _Shortcuts.Count.ToString)
            ' The selected index is used directly as an index into `_Shortcuts.Path`. If
            ' navigating to the resolved directory fails, the shortcut list is reloaded by calling
            ' the refresh button handler with no sender or arguments.
            If SetDirectoriesText(Library.GetDir(_Shortcuts.Path(tscbShortcuts.SelectedIndex), True)) = False Then
                tsbtnRefreshShortcuts_Click(Nothing, Nothing)
            End If
        Catch ex As Exception
            Logger.Error_("tscbShortcuts_SelectedIndexChanged", ex.Message)
        End Try
    End Sub

#End Region

End Class
