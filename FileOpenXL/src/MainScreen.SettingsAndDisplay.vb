' Loads and saves the main window's layout and options (window state, size, start position, both
' splitter positions, column layout, debug logging, network remapping) through GetRegINIValue and
' SetValue, using the same keys in both directions. It builds the window title for folder and
' search views, and HasSearchResults later reads that title back to tell which view is shown. It
' also fills the EditValues flags that drive the grid's context menu, works out tree-node paths,
' and creates or clears the shared folder browser and title form on demand. It starts, detects and
' activates external programs, and can block until a shell-launched file's program exits.
Partial Public Class MainScreen
    Inherits System.Windows.Forms.Form

#Region "Tools"

    Private Sub LoadSettings()
        Try
            Dim IsDebug As Boolean

            ' Window state is read first because the later branch uses it to pick between a stored
            ' size and a stored start position. StartupScreen holds the integer that SaveSettings
            ' writes from WindowState (Normal 0, Minimized 1, Maximized 2); any other value falls
            ' back to Normal.
            Dim tmpString As String = GetRegINIValue(RegType.FileOpen_USER_SETTINGS, "StartupScreen", "2")
            Select Case tmpString
                Case "0"
                    Me.WindowState = FormWindowState.Normal
                Case "1"
                    Me.WindowState = FormWindowState.Minimized
                Case "2"
                    Me.WindowState = FormWindowState.Maximized
                Case Else
                    Me.WindowState = FormWindowState.Normal
            End Select

            ' Logging is switched on before the first MethodTrace call so that call is recorded
            ' when debug mode is set.
            IsDebug = GetDebugValue()
            If IsDebug Then
                Logger.LogIt = True
                If CBool(GetRegINIValue(RegType.FileOpen_USER_SETTINGS, "DebugDirect", "False")) Then
                    Logger.Direct = True
                End If
            End If
            Logger.MethodTrace("MainScreen_Load", True)
            Logger.Log("Reading Registry values...")

            ' Only a Normal window gets the stored width and height, which SaveSettings writes
            ' only in that state. A non-numeric value makes CInt throw, and the outer Catch then
            ' skips the splitters and RemapNetwork as well.
            If (Me.WindowState = FormWindowState.Normal) Then
                'we use form height and width
                Dim newW As Integer = CInt(GetRegINIValue(RegType.FileOpen_USER_SETTINGS, "FormWidth", "800"))
                Dim newH As Integer = CInt(GetRegINIValue(RegType.FileOpen_USER_SETTINGS, "FormHeight", "600"))
                Dim newS As Drawing.Size = New Size(newW, newH)
                Me.Size = newS
                newS = Nothing
                Me.StartPosition = FormStartPosition.CenterScreen
            Else
                'We use startposition
                Dim newSP As Integer = CInt(GetRegINIValue(RegType.FileOpen_USER_SETTINGS, "StartPos", "2"))
                ' Values outside 0 to 4 are forced to 2, so a stored 7 gives
                ' WindowsDefaultLocation.
                If (newSP < 0) Or (newSP > 4) Then newSP = 2
                Select Case newSP
                    Case 0
                        Me.StartPosition = FormStartPosition.Manual
                    Case 1
                        Me.StartPosition = FormStartPosition.CenterScreen
                    Case 2
                        Me.StartPosition = FormStartPosition.WindowsDefaultLocation
                    Case 3
                        Me.StartPosition = FormStartPosition.WindowsDefaultBounds
                    Case 4
                        Me.StartPosition = FormStartPosition.CenterParent
                    Case Else
                        Me.StartPosition = FormStartPosition.WindowsDefaultLocation
                End Select
            End If
            Logger.Value("StartPosition", Me.StartPosition.ToString())

            ' Each splitter has its own Try, so a bad TreeWidth value does not stop GridHeight
            ' from loading. ResumeLayout is repeated in the Catch so every SuspendLayout stays
            ' paired.
            With SplitContainer1
                Try
                    .SuspendLayout()
                    .SplitterDistance = CheckSplit(CInt(GetRegINIValue(RegType.FileOpen_USER_SETTINGS, "TreeWidth", "340")), SplitContainer1)
                    .ResumeLayout()
                Catch xSC1 As Exception
                    Logger.Error_("LoadSettings -> SplitContainer1", xSC1.Message)
                    .ResumeLayout()
                End Try
            End With

            With SplitContainer2
                Try
                    .SuspendLayout()
                    .SplitterDistance = CheckSplit(CInt(GetRegINIValue(RegType.FileOpen_USER_SETTINGS, "GridHeight", "340")), SplitContainer2)
                    .ResumeLayout()
                Catch xSC2 As Exception
                    Logger.Error_("LoadSettings -> SplitContainer2", xSC2.Message)
                    .ResumeLayout()
                End Try
            End With

            _RemapNetwork = CBool(GetRegINIValue(RegType.FileOpen_USER_SETTINGS, "RemapNetwork", "True"))

        Catch ex As Exception
            Logger.Error_("LoadSettings", ex.Message)
        Finally
            Logger.Log("LoadSettings complete")
        End Try

    End Sub

    Private Function GetDebugValue() As Boolean
        Try
            Dim StrIn As String = GetRegINIValue(RegType.FileOpen_USER_SETTINGS, "DebugMode", "")
            ' Only the text "true", in any letter case, turns debug mode on; the empty default and
            ' anything else give False.
            GetDebugValue = (StrIn.ToLower() = "true")
        Catch ex As Exception
            Logger.Error_("GetDebugValue", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clamps a stored splitter distance into the container's allowed range, measured against its
    ''' Width. Example: Panel1MinSize 25, Panel2MinSize 25, Width 600 gives 340 unchanged, 10
    ''' becomes 25, and 700 becomes 575. If reading the container throws, the unchecked saved value
    ''' is returned.
    ''' </summary>
    Private Function CheckSplit(ByVal SavedValue As Integer, ByVal SCObject As SplitContainer) As Integer
        Try
            CheckSplit = SavedValue
            If (CheckSplit < SCObject.Panel1MinSize) Then CheckSplit = SCObject.Panel1MinSize
            If (CheckSplit > SCObject.Width - SCObject.Panel2MinSize) Then CheckSplit = (SCObject.Width - SCObject.Panel2MinSize)
        Catch ex As Exception
            Logger.Error_("CheckSplit", ex.Message)
            Return SavedValue
        End Try
    End Function

    Private Sub SaveSettings()
        Try
            ' The enum's integer is stored, which is the form that LoadSettings' Select Case
            ' expects.
            SetValue(RegType.FileOpen_USER_SETTINGS, "StartupScreen", CInt(Me.WindowState).ToString)

            ' Size is saved only in the Normal state, so a maximized or minimized size never
            ' replaces the restored size.
            If Me.WindowState = FormWindowState.Normal Then
                SetValue(RegType.FileOpen_USER_SETTINGS, "FormWidth", Me.Size.Width.ToString)
                SetValue(RegType.FileOpen_USER_SETTINGS, "FormHeight", Me.Size.Height.ToString)
            End If

            ' UpdateColumnValues runs before the column widths and display order are read from
            ' dgvColInfo.
            UpdateColumnValues()
            SetValue(RegType.FileOpen_USER_SETTINGS, "ColWidth", dgvColInfo.ColumnWidths)
            SetValue(RegType.FileOpen_USER_SETTINGS, "ColDisplay", dgvColInfo.DisplayIndices())

            With SplitContainer1
                SetValue(RegType.FileOpen_USER_SETTINGS, "TreeWidth", .SplitterDistance.ToString)
            End With

            With SplitContainer2
                SetValue(RegType.FileOpen_USER_SETTINGS, "GridHeight", .SplitterDistance.ToString)
            End With

        Catch ex As Exception
            Logger.Error_("SaveSettings", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' SelectedNode is ByRef: when its folder no longer exists but the parent's folder does, the
    ''' caller's variable is changed to the parent. When neither exists, nothing is refreshed.
    ''' </summary>
    Private Sub RefreshNode(ByRef SelectedNode As TreeNode)
        If SelectedNode Is Nothing Then Return
        If (Not foDirectoryExists(GetNodePath(SelectedNode))) Then
            'Onjuiste node is geselecteerd
            Dim PNode As TreeNode = SelectedNode.Parent
            If PNode IsNot Nothing AndAlso foDirectoryExists(GetNodePath(PNode)) Then
                'Verander selectie en ga door
                SelectedNode = PNode
            Else 'verlaat sub
                Return
            End If
        End If

        Try
            'We gaan refreshen, dit kan even duren
            Cursor = Cursors.WaitCursor
            Logger.Log("Refreshing " & GetNodePath(SelectedNode))
            'Haal subnodes weg, zodat hij zich opnieuw initialiseert
            SelectedNode.Nodes.Clear()
            'Wis gridview
            dgvMsgData.Rows.Clear()
            ' The header is built from tv.SelectedNode, not from the node passed in, so it shows
            ' the tree's current selection.
            DisplayScreenHeader()
            'Refresh gridview
            DatagridDisplay()
        Catch ex As Exception
            Logger.Error_("RefreshNode", ex.Message)
            Cursor = Cursors.Default
            tsStatusLabel.Text = ""
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Title format: the shortened folder name in single quotes, then the SearchResults text with
    ''' the row count in brackets; for example 'Data' plus that text and "(12 ...)". A non-empty
    ''' ExportText replaces all of this, folder name included, before the interrupt marker and the
    ''' window text are added.
    ''' </summary>
    Private Sub DisplaySearchResults(ByVal FolderName As String, Optional ByVal ExportText As String = "")
        Try
            'Compact naam bijsnijden
            If FolderName = "" Then
                If tv.SelectedNode IsNot Nothing Then
                    FolderName = GetDir(GetNodePath(tv.SelectedNode), False)
                End If
            End If
            Dim FN As String = "'" & ShortenedName(FolderName, 38) & "'"

            If ExportText = "" Then
                FN = FN & " " & My.Resources.SearchResults & " (" & dgvMsgData.Rows.Count.ToString & " " & My.Resources.Found & ")"
            Else
                FN = ExportText$
            End If
            If _Interrupt Then FN = FN & " " & My.Resources.Interrupted
            FN = FN & " - " & MyWindowText()
            Me.Text = FN
        Catch ex As Exception
            Logger.Error_("DisplaySearchResults", ex.Message)
        End Try
    End Sub

    Private Function HasSearchResults() As Boolean
        ' Decides which view is shown purely from the window title, case-insensitively, so it
        ' depends on DisplaySearchResults putting the SearchResults resource text into Text.
        Return (Text.ToLower().Contains(My.Resources.SearchResults.ToLower()))
    End Function

    ''' <summary>
    ''' With OverridingText empty, the title comes from the selected tree folder and the directory
    ''' combo box is set to the same text. With an empty header and no interrupt, the title is just
    ''' MyWindowText with no separator.
    ''' </summary>
    Private Sub DisplayScreenHeader(Optional ByVal OverridingText As String = "")
        'Gebruik altijd de geselecteerde directory in TreeView, bovenste Layover moet hetzelfde zijn
        Try
            Dim HeaderText As String = OverridingText$
            If HeaderText = "" Then HeaderText = GetDir(GetNodePath(tv.SelectedNode), False)
            Me.Text = HeaderText
            If _Interrupt Then Me.Text = Me.Text & " " & My.Resources.Interrupted
            If Me.Text = "" Then
                Me.Text = MyWindowText()
            Else
                Me.Text = Me.Text & " - " & MyWindowText()
            End If
            If OverridingText = "" Then tscbDirectories.Text = HeaderText

        Catch ex As Exception
            Logger.Error_("DisplayScreenHeader", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Gathers the distinct folders of the selected grid rows into context2OpenFolder.Tag for the
    ''' open-folder action. A folder that no longer exists is swapped for the combo box's directory.
    ''' Duplicates are checked with List.Contains, which is case-sensitive.
    ''' </summary>
    Private Sub AdjustContextMenu2()
        Dim TotalSelected As Integer = dgvMsgData.SelectedRows.Count

        Dim Files As New List(Of String)
        context2Info.Enabled = (TotalSelected = 1)
        context2OpenFolder.Text = CStr(IIf(TotalSelected = 1, My.Resources.OpenContainingFolder, My.Resources.OpenContainingFolders)).ToString
        Dim tmpString As String
        Dim FolderPath As String
        For i As Integer = 0 To TotalSelected - 1
            tmpString = dgvMsgData.SelectedRows(i).Cells("mi_MsgFile").FormattedValue.ToString
            FolderPath = tmpString.Substring(0, tmpString.LastIndexOf("\"))
            If (Not foDirectoryExists(FolderPath)) Then FolderPath = GetDir(tscbDirectories.Text, False)
            If FolderPath <> "" Then
                If (Not Files.Contains(FolderPath)) Then Files.Add(FolderPath)
            End If
        Next
        ' With no rows selected, Tag is not set and keeps the list it held before.
        If TotalSelected > 0 Then context2OpenFolder.Tag = Files

        'schrijven gegevens
        SetEditMenuValues()
        ' The indices match the layout SetEditMenuValues gives EditValues: 0 Open, 1 Move, 2 Copy,
        ' 3 Delete, 4 Rename.
        context2OpenFolder.Enabled = EditValues(0)
        context2EditMove.Enabled = EditValues(1)
        context2EditCopy.Enabled = EditValues(2)
        context2EditDelete.Enabled = EditValues(3)
        context2EditRename.Enabled = EditValues(4)

    End Sub

    ''' <summary>
    ''' EditValues grows to five entries on first use and is reset to False on later calls. Open,
    ''' Move, Copy and Delete need the grid to have focus and at least one selected row; Rename
    ''' needs exactly one selected row, with or without focus.
    ''' </summary>
    Private Sub SetEditMenuValues()
        Dim TotalSelected As Integer = dgvMsgData.SelectedRows.Count
        Dim TotalFocussed As Boolean
        'initialiseren
        If EditValues.Count = 0 Then
            For f As Integer = 1 To 5
                EditValues.Add(False)
            Next
        Else
            'clear values
            For f As Integer = 0 To 4
                EditValues(f) = False
            Next
        End If

        If dgvMsgData.Focused Then
            TotalFocussed = (TotalSelected > 0)
        Else
            TotalFocussed = False
        End If
        EditValues(0) = TotalFocussed 'Open
        EditValues(1) = TotalFocussed 'Move
        EditValues(2) = TotalFocussed 'Copy
        EditValues(3) = TotalFocussed 'Delete
        EditValues(4) = (TotalSelected = 1) 'Rename
    End Sub

    Friend Function GetNodePath(ByRef aNode As TreeNode) As String
        If aNode Is Nothing Then Return ""
        ' A null node gives an empty path, which the callers in this class pass on to GetDir and
        ' foDirectoryExists.
        Return GetDir(aNode.FullPath, True)
    End Function
    Private Function GetRootNode(ByVal RootNodeName As String) As TreeNode
        'Bevindt zich de gezochte RootNode in de treeview (root)
        Dim tmpNode As TreeNode
        For i As Integer = 0 To tv.Nodes.Count - 1
            tmpNode = tv.Nodes(i)
            ' Root names are matched exactly and case-sensitively, while GetSubNode ignores case
            ' and looks only at direct children.
            If tmpNode.Text = RootNodeName Then Return tmpNode
        Next
        Return Nothing
    End Function
    Private Function GetSubNode(ByRef RootNode As TreeNode, ByVal SubNodeName As String) As TreeNode
        'Bevindt zich de gezochte SubNode in de RootNode?
        If RootNode Is Nothing Then Return Nothing
        Dim tmpNode As TreeNode
        For i As Integer = 0 To RootNode.Nodes.Count - 1
            tmpNode = RootNode.Nodes(i)
            If tmpNode.Text.ToLower = SubNodeName.ToLower Then Return tmpNode
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Clears any selection and moves the current cell to the first row's mi_MailID cell. The
    ''' Finally block puts focus on the grid even when it is empty or the cell move throws.
    ''' </summary>
    Private Sub DatagridDisplay()

        Try
            With dgvMsgData
                If .Rows.Count > 0 Then
                    If .SelectedRows.Count > 0 Then .ClearSelection()
                    .CurrentCell = .Rows(0).Cells("mi_MailID")
                End If
            End With
        Catch ex As Exception
            Logger.Error_("DatagridDisplay", ex.Message)
        Finally
            dgvMsgData.Select()
        End Try
    End Sub

    ''' <summary>
    ''' Strips each listed prefix at most once, in list order, with a case-sensitive match. Example:
    ''' "Re: Fw: x" with {"Re: ", "Fw: "} gives "Fw: x" and then "x"; with the list reversed only
    ''' "Re: " is removed, giving "Fw: x".
    ''' </summary>
    Private Function RemoveWords(ByVal Input As String, ByVal Words As List(Of String)) As String
        RemoveWords = Input
        For i = 0 To Words.Count - 1
            Dim tmpWord As String = Words(i)
            If RemoveWords.Length >= tmpWord.Length Then
                If RemoveWords.Substring(0, tmpWord.Length) = tmpWord Then
                    RemoveWords = RemoveWords.Substring(tmpWord.Length)
                End If
            End If
        Next i

    End Function

    Private Sub RemoveTempNode(ByRef aNode As TreeNode)
        If aNode Is Nothing Then Return

        ' Only the first child is checked: it is removed when its text is empty or, failing that,
        ' when its Tag is Nothing.
        If aNode.Nodes.Count > 0 Then
            If aNode.Nodes(0).Text = "" Then aNode.Nodes(0).Remove() _
            Else If aNode.Nodes(0).Tag Is Nothing Then aNode.Nodes(0).Remove()
        End If

    End Sub

    ''' <summary>
    ''' Tells whether a file path lies directly in the tree's selected folder, ignoring case.
    ''' Example: "C:\Data\a.xls" gives "c:\data", which is compared after GetDir with the selected
    ''' node's path. A backslash before index 2, or none at all, returns False.
    ''' </summary>
    Private Function IsSelectedFolder(FolderName As String) As Boolean
        FolderName = FolderName.ToLower
        'get maindir
        Dim idx As Integer = FolderName.LastIndexOf("\")
        If idx < 2 Then Return False

        FolderName = GetDir(FolderName.Substring(0, idx), True)
        Return FolderName.Equals(GetDir(GetNodePath(tv.SelectedNode), True).ToLower)
    End Function

    Private Function OutlookRunning() As Boolean
        Dim p As System.Diagnostics.Process
        ' Process names carry no ".exe", so "outlook" is compared; with no match the function ends
        ' and returns its default of False.
        For Each p In System.Diagnostics.Process.GetProcesses
            If p.ProcessName.ToLower = "outlook" Then Return True
        Next
    End Function

    ''' <summary>
    ''' Returns True as soon as Start succeeds, without waiting for the program to be ready;
    ''' DoEvents lets the form repaint before the cursor is reset.
    ''' </summary>
    Private Function StartOutlook() As Boolean
        Try
            Cursor = Cursors.WaitCursor
            Dim p As New Process
            p.StartInfo.FileName = "Outlook.exe"
            p.Start()
            Application.DoEvents()
            Return True
        Catch ex As Exception
            Logger.Error_("StartOutlook", ex.Message)
            Return False
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

    Private Function ExcelRunning() As Boolean
        Dim p As System.Diagnostics.Process
        For Each p In System.Diagnostics.Process.GetProcesses
            If p.ProcessName.ToLower = "excel" Then Return True
        Next
    End Function

    Private Function StartExcel(Optional ByVal ExcelFile As String = "") As Boolean
        Try
            Cursor = Cursors.WaitCursor
            Dim p As New Process
            p.StartInfo.FileName = "Excel.exe"
            If ExcelFile <> "" Then
                ' The file name is wrapped in double quotes so paths with spaces arrive as one
                ' argument.
                p.StartInfo.Arguments = """" & ExcelFile & """"
            End If
            p.Start()
            Application.DoEvents()
            Return True
        Catch ex As Exception
            Logger.Error_("StartExcel", ex.Message)
            Return False
        Finally
            Cursor = Cursors.Default
        End Try

    End Function

    'Activate messed up windows
    Private Sub ActivateProcess(ByVal ProcessName As String)
        Try
            ' Every process with a matching name, compared without regard to case, has its
            ' MainWindowHandle passed to SetActiveWindow.
            For Each p As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses
                If p.ProcessName.ToLower.ToLower = ProcessName.ToLower Then
                    SetActiveWindow(p.MainWindowHandle)
                End If
            Next
        Catch ex As Exception
            Logger.Error_("ActivateProcess", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' An empty name returns False before anything starts. UseShellExecute lets FullName be a
    ''' document that opens in its associated program. The Exited handler is attached before Start,
    ''' and WaitForExit blocks this UI thread until that process ends. If Start returns False there
    ''' is nothing to wait for. Any exception is shown to the user with the file name and gives
    ''' False.
    ''' </summary>
    Private Function ShellExecWithEvents(ByVal FullName As String, Optional ByVal fnArguments As String = "") As Boolean

        Dim SEWEProcess As New Process
        If FullName = "" Then ShellExecWithEvents = False : Exit Function

        Try

            With SEWEProcess
                .StartInfo.FileName = FullName
                If fnArguments <> "" Then .StartInfo.Arguments = """" & fnArguments & """"
                'Shell
                .StartInfo.UseShellExecute = True
                .EnableRaisingEvents = True

                AddHandler .Exited, AddressOf ProcessExited
                'Start and wait for exit
                If .Start() Then
                    .WaitForExit()
                End If
                Application.DoEvents()
            End With
            SEWEProcess.Dispose()
            SEWEProcess = Nothing
            ShellExecWithEvents = True
        Catch FoException As Exception
            MessageBox.Show(FoException.Message & vbCrLf & FullName, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ShellExecWithEvents = False

        End Try
    End Function

    ''' <summary>
    ''' Measures header text with the row-header font. It returns at the first column whose header
    ''' text is not empty, passing twice that text height together with 30 to MinimumValue. With no
    ''' header text at all it returns the current ColumnHeadersHeight. Using disposes the Graphics
    ''' object on either return.
    ''' </summary>
    Private Function GetDesiredRowHeaderHeight() As Integer
        Dim TotalHeight As Single = 0
        Dim SizeF As Drawing.SizeF
        Dim DrawingFont As Drawing.Font = dgvMsgData.RowHeadersDefaultCellStyle.Font
        Using GDIText As Drawing.Graphics = Drawing.Graphics.FromHwnd(Me.Handle())

        With dgvMsgData
            For i As Integer = 0 To .Columns.Count - 1
                If .Columns(i).HeaderText <> "" Then
                    SizeF = GDIText.MeasureString(.Columns(i).HeaderText, DrawingFont)
                    If TotalHeight < SizeF.Height Then TotalHeight = SizeF.Height
                    Return MinimumValue(CInt(TotalHeight * 2), 30)
                End If
            Next
        End With
        End Using

        Return dgvMsgData.ColumnHeadersHeight
    End Function

    ''' <summary>
    ''' Creates the shared folder browser on demand with the new-folder button shown. With
    ''' KillObject set, it only drops the reference and returns True.
    ''' </summary>
    Private Function CheckFolderBrowser(Optional ByVal KillObject As Boolean = False) As Boolean
        Try
            If KillObject Then
                If fldBrowser IsNot Nothing Then
                    fldBrowser = Nothing
                    Application.DoEvents()
                End If
                Return True
            End If

            If fldBrowser Is Nothing Then
                fldBrowser = New FolderBrowserDialog
                fldBrowser.ShowNewFolderButton = True
            End If
            Return True
        Catch ex As Exception
            Logger.Error_("CheckFolderBrowser", ex.Message)
            Return False
        End Try
    End Function

    Private Function CheckTitleForm() As Boolean
        Try
            If tForm Is Nothing Then
                Me.Cursor = Cursors.WaitCursor
                tForm = New TitleForm
                ' The "&" mnemonic marks are removed, so a menu text "&Rename" becomes the form
                ' title "Rename".
                tForm.Text = tsmiRename.Text.Replace("&", "")
                Me.Cursor = Cursors.Default
            End If
            Return True
        Catch ex As Exception
            Logger.Error_("CheckTitleForm", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Counterpart of CheckTitleForm: it disposes tForm and clears it so the next CheckTitleForm
    ''' builds a new one. The Catch resets the cursor because an exception would skip the reset
    ''' inside the If.
    ''' </summary>
    Private Function DisposeTitleForm() As Boolean
        Try
            If tForm IsNot Nothing Then
                Me.Cursor = Cursors.WaitCursor
                tForm.Dispose()
                tForm = Nothing
                Me.Cursor = Cursors.Default
            End If
            Return True
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Logger.Error_("DisposeTitleForm", ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region "Meegebruike schermobjecten"

#End Region

End Class
