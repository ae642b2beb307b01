' Lists the auto-archive rules kept in the MailToFile settings, lets the user add, edit and remove
' them, and starts or stops timed archiving on the first active explorer. All rules live in one
' string: rules are separated by "|" and each holds five "*"-separated fields (Outlook folder,
' include-subfolders flag, rule document folder, rule document name, schedule). m_ArchiveRules is
' kept in step with the grid rows by hand on every add, edit and remove. Initialize repairs that
' string, fills the grid and restores column widths and interval. The Closing handler writes
' rules, settings, interval and column widths back.
Imports MailToFile365.INIRegistryLib
Imports BasicFunctions
Imports M2FLib
Public Class clsAutoArchive
    ''' <summary>
    ''' Reported through OK. It is set True only by Start, Run Selected and Save &amp; Close, so
    ''' closing any other way leaves it False.
    ''' </summary>
    Private m_OK As Boolean = False
    Private m_WordTemplatesPath As String = M2FLib.GetDir((AppDomain.CurrentDomain.BaseDirectory), True)
    ''' <summary>
    ''' Loaded once per form instance, then changed only in memory until the form closes and writes
    ''' it back.
    ''' </summary>
    Private m_ArchiveRules As String = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Rules", "")
    Private m_Settings As String = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Settings", "")
    Private m_BrowseFolderCaption1 As String = "Select the folder where the Rule Doc Templates (*.dotx) are located..."
    Private m_BrowseFolderCaption2 As String = "Select the folder where the Rule Documents will be saved..."
    Private m_BrowseFolderCaption3 As String = "Select the Template from which to create a new Rule Document..."
    Private m_InvalidPathErrorMsg As String = ""
    Private m_NotFoundErrorMsg As String = ""
    Private m_DocList As New List(Of String)
    Private m_Initialized As Boolean = False
    ''' <summary>
    ''' Call before showing the form. A repeat call only reruns the rule repair, because the guard
    ''' below returns early. m_Initialized is set in Finally, so a failed first run is not retried.
    ''' </summary>
    Public Sub Initialize()
        Try
            ' Repairs in memory and persists at once, so a repaired string reaches the registry
            ' even if the form is never closed.
            If FixArchiveRules() Then INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Rules", m_ArchiveRules, Microsoft.Win32.RegistryValueKind.String)
            If m_Initialized Then Exit Sub

            Try
                ' Expected as "header;w1;w2;w3": the row header width, then one width for each
                ' visible column among 1 to 4. Column 0 is never stored. For example,
                ' "41;120;200;80" sets the row header to 41 and the first three visible columns to
                ' 120, 200 and 80. A non-numeric part raises and is logged by the [Columns]
                ' handler.
                Dim ColWidths As String = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Columns", "")
                If ColWidths <> "" Then
                    Dim arrColWidths() As String = (CStr(ColWidths)).Split(";")
                    If arrColWidths.Length <> 4 Then
                        LogError("Unexpected AA_Columns registry value: " & ColWidths, 9195)
                    Else
                        With dgvRules
                            .RowHeadersWidth = CInt(CStr(arrColWidths(0)))
                            ' j walks the stored widths separately from i, because hidden columns
                            ' are skipped and take no stored width.
                            Dim j As Integer = 1
                            For i As Integer = 1 To 4
                                If .Columns(i).Visible Then
                                    .Columns(i).Width = CInt(CStr(arrColWidths(j)))
                                    j += 1
                                End If
                            Next
                        End With
                    End If
                End If
            Catch ex As Exception
                LogError(ex, "Initialize [Columns]")
            End Try

            If CStr(m_WordTemplatesPath).Trim = "" Then m_WordTemplatesPath = M2FLib.GetDir(AppDomain.CurrentDomain.BaseDirectory, True)
            LogValue("m_WordTemplatesPath", m_WordTemplatesPath)
            Try
                m_OK = False ' no important values changed
                ' Each rule needs exactly five fields, otherwise it is skipped silently. Field 1
                ' is converted to a Boolean for the checkbox column, and the other fields go into
                ' the grid as text.
                For Each row In CStr(m_ArchiveRules).Split("|")
                    If row <> "" Then
                        Dim sel_elements() As String = CStr(row).Split("*")
                        Try
                            Dim newrow As Object()
                            If sel_elements.Count = 5 Then
                                newrow = {sel_elements(0), String2Bool(sel_elements(1)), sel_elements(2), sel_elements(3), sel_elements(4)}
                            Else
                                Continue For
                            End If
                            dgvRules.Rows.Add(newrow)
                        Catch ex As Exception
                            LogError("Error in Rule. Elements.Count = " & sel_elements.Count.ToString, -553)
                        End Try
                    End If
                Next
                ' The checkbox reads only the first character of the settings string; "1" means
                ' execute at startup.
                m_Settings = AutoArchive.GetAASettings()
                chkExecAtStartup.Checked = (CStr(m_Settings).Substring(0, 1) = "1")
                Dim archiveinterval As String = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Interval", "")
                ' A missing interval defaults to 30 and anything below 1 becomes 60, so "0" gives
                ' 60. Non-numeric text raises in CInt and is logged.
                If archiveinterval = "" Then archiveinterval = "30"
                If CInt(archiveinterval) < 1 Then archiveinterval = "60"
                NumericUpDown.Value = CInt(archiveinterval)
                EnableRuleExecutionButtons()

                ' With startup execution on, opening the form also sets the timer of the first
                ' active explorer running.
                If chkExecAtStartup.Checked Then PublicValues.MainAddIn.GetOLActiveIExplorers(False)(0).TimerStarted = True
            Catch ex As Exception
                LogError(ex, "Initialize [Rows]")
            End Try
        Catch ex As Exception
            LogError(ex, "Initialize")
        Finally
            m_Initialized = True
        End Try

    End Sub

    '/ <summary>
    '/ set it to TRUE to always get a SimpleFolderBrowser 
    '/ </summary>
    Public WriteOnly Property SimpleFolderBrowser() As Boolean
        Set(ByVal value As Boolean)
            ' Stores the flag on M2FLib, not on this form, so it stays in effect after the form is
            ' gone.
            M2FLib.SimpleFldBrowser = value
        End Set
    End Property

    '/ <summary>
    '/ Return FALSE if no important values selected changed
    '/ </summary>
    Public ReadOnly Property OK() As Boolean
        Get
            Return m_OK
        End Get
    End Property

    Public WriteOnly Property InvalidPathErrorMsg() As String
        Set(ByVal value As String)
            m_InvalidPathErrorMsg = value
        End Set
    End Property

    Public WriteOnly Property NotFoundErrorMsg() As String
        Set(ByVal value As String)
            m_NotFoundErrorMsg = value
        End Set
    End Property
    Public WriteOnly Property FormTitle() As String
        Set(ByVal value As String)
            ' A leading space is prepended to the title.
            Me.Text = " " & value
        End Set
    End Property
    Private Sub chkExecAtStartup_CheckedChanged(sender As Object, e As EventArgs) Handles chkExecAtStartup.CheckedChanged
        Try
            ' Replaces the whole settings string with a single "1" or "0". It is persisted only by
            ' the Closing handler.
            m_Settings = CStr(IIf(chkExecAtStartup.Checked, "1", "0"))
        Catch ex As Exception
            LogError(ex, "chkExecAtStartup_CheckedChanged")
        End Try
    End Sub

    Private Sub btnArchiveStart_Click(sender As Object, e As EventArgs) Handles btnArchiveStart.Click
        Try
            ' ExecSingleRule "" and ExecRuleNr -1 clear any pending single-rule run, so the
            ' started timer processes the full rule list.
            With PublicValues.MainAddIn.GetOLActiveIExplorers(False)(0)
                .ExecSingleRule = ""
                .ExecRuleNr = -1
                .TimerStarted = True
                btnArchiveStop.Enabled = .TimerStarted
            End With
            btnArchiveStart.Enabled = Not btnArchiveStop.Enabled
            PublicValues.pAutoArchiveAgain = chkRunAgain.Checked
            PublicValues.pAutoArchiveAutoSwitch = True
            m_OK = True
            Me.Close()
        Catch ex As Exception
            LogError(ex, "btnArchiveStart_Click")
        End Try
    End Sub

    Private Sub btnArchiveStop_Click(sender As Object, e As EventArgs) Handles btnArchiveStop.Click
        Try
            PublicValues.MainAddIn.GetOLActiveIExplorers(False)(0).TimerStarted = False
            btnArchiveStop.Enabled = False
            btnArchiveStart.Enabled = True
            PublicValues.pAutoArchiveAutoSwitch = False
            Me.Close()
        Catch ex As Exception
            LogError(ex, "btnArchiveStop_Click")
        End Try
    End Sub

    Private Sub btnArchiveSelected_Click(sender As Object, e As EventArgs) Handles btnArchiveSelected.Click
        Try
            ' SelectedRows(0) needs a selected row. With none, an exception is raised and logged,
            ' and the form stays open.
            btnArchiveStop.Enabled = PublicValues.MainAddIn.GetOLActiveIExplorers(False)(0).TimerStarted
            m_OK = True
            With PublicValues.MainAddIn.GetOLActiveIExplorers(False)(0)
                ' The explorer gets both the rule text and the grid index. The form closes only
                ' when StartExecutionNow returns True.
                .ExecSingleRule = AutoArchive.RowToRule(dgvRules.SelectedRows(0))
                .ExecRuleNr = dgvRules.SelectedRows(0).Index
                If .StartExecutionNow() Then
                    ' close after Items not processed and "Execution now" started
                    Me.Close()
                End If
            End With
        Catch ex As Exception
            LogError(ex, "btnArchiveSelected_Click")
        End Try
    End Sub

    Private Sub btnSaveClose_Click(sender As Object, e As EventArgs) Handles btnSaveClose.Click
        PublicValues.pAutoArchiveAgain = chkRunAgain.Checked
        m_OK = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' Opens the archive rule dialog owned by frmAutoArchive, either blank (AddRule) or filled from
    ''' the selected row. If the user saves, the result goes into the grid and into m_ArchiveRules.
    ''' Returns False when the dialog is unavailable or an error is logged, True otherwise,
    ''' including on cancel.
    ''' </summary>
    Private Function RunArchiveRule(frmAutoArchive As clsAutoArchive, AddRule As Boolean, FormHeader As String) As Boolean
        Try
            If Not InteropForms.InteropFormAvailable(InteropForms.M2FForm.ArchiveRule) Then Return False

            LogMethodTrace("RunArchiveRule", True)

            With InteropForms.frmArchiveRule
                .Initialize(FormHeader, m_WordTemplatesPath, AddRule)
                Dim newrow As Object()
                Dim dgvrow As DataGridViewRow = Nothing
                Dim oldrulestring As String = ""
                Dim newrulestring As String = ""
                If AddRule Then
                    ' empty Controls for new row...
                    .OutlookFolder = ""
                    .IncludeSubfolders = False
                    .RuleDocFolder = ""
                    .RuleDocName = ""
                    ' A new rule is scheduled for the current time by default, for example
                    ' "@09:05" at 9:05.
                    .ScheduledDayTime = "@" & Now.Hour.ToString("00") & ":" & Now.Minute.ToString("00")
                Else
                    ' fill the Controls with datagridviewrow[0].value (this is crucial!, Timer could change column contents in between!)
                    dgvrow = dgvRules.SelectedRows(0)
                    .OutlookFolder = CStr(dgvrow.Cells(0).FormattedValue)
                    .IncludeSubfolders = String2Bool(CStr(dgvrow.Cells(1).FormattedValue))
                    .RuleDocFolder = CStr(dgvrow.Cells(2).FormattedValue)
                    .RuleDocName = CStr(dgvrow.Cells(3).FormattedValue)
                    .ScheduledDayTime = CStr(dgvrow.Cells(4).FormattedValue)
                    ' Captured before the dialog opens, so the later text replacement targets the
                    ' rule as it was shown to the user.
                    oldrulestring = AutoArchive.RowToRule(dgvrow)
                End If
                .ShowDialog(frmAutoArchive)
                If .Save Then
                    ' This field order must match the rule string layout and grid column order
                    ' that Initialize and FixArchiveRules expect.
                    newrow = {.OutlookFolder, .IncludeSubfolders, .RuleDocFolder, .RuleDocName, .ScheduledDayTime}
                    newrulestring = AutoArchive.RowToRule(newrow)
                    If AddRule Then
                        dgvRules.Rows.Add(newrow)
                        ' A separator is added only between rules, so the string never starts or
                        ' ends with "|".
                        If CStr(m_ArchiveRules) <> "" Then m_ArchiveRules &= "|"
                        m_ArchiveRules &= newrulestring
                    Else
                        dgvRules.SelectedRows(0).SetValues(newrow)
                        ' Replace is textual and changes every occurrence of the old rule text. If
                        ' two rules are identical, both change in the string while only the
                        ' selected row changes in the grid.
                        If oldrulestring <> newrulestring Then m_ArchiveRules = CStr(m_ArchiveRules).Replace(oldrulestring, newrulestring)
                    End If
                End If
            End With
            Return True
        Catch ex As Exception
            LogError(ex, "")
            Return False
        Finally
            LogMethodTrace("RunArchiveRule", False)
        End Try

    End Function

    Private Sub clsAutoArchive_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' With no columns, nothing is saved at all: not the rules, settings or interval
            ' either.
            If dgvRules.ColumnCount = 0 Then
                LogError("No columns inside datagridview!", -311)
                Exit Sub
            End If
            ' Writes the same "header;visible widths" layout that Initialize reads, then drops the
            ' trailing ";".
            Dim ColWidths As String = dgvRules.RowHeadersWidth.ToString & ";"
            For i As Integer = 1 To dgvRules.ColumnCount - 1
                If dgvRules.Columns(i).Visible Then
                    ColWidths &= dgvRules.Columns(i).Width.ToString & ";"
                End If
            Next
            ColWidths = ColWidths.Substring(0, ColWidths.Length - 1)
            INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Columns", ColWidths, Microsoft.Win32.RegistryValueKind.String)

            INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Rules", m_ArchiveRules, Microsoft.Win32.RegistryValueKind.String)
            INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Settings", m_Settings, Microsoft.Win32.RegistryValueKind.String)
            INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Interval", NumericUpDown.Value.ToString, Microsoft.Win32.RegistryValueKind.String)
        Catch ex As Exception
            LogError(ex, "clsAutoArchive_Closing")
        End Try

    End Sub

    Private Sub dgvRules_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles dgvRules.RowsAdded
        EnableRulesButtons()
    End Sub

    Private Sub dgvRules_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvRules.CellFormatting
        Try
            ' The tooltip shows the full path: the folder from the column to the left passed
            ' through GetDir, followed by the document name. Any error here, such as an empty cell
            ' value, is ignored so that painting can continue.
            If e.ColumnIndex = dgvRules.Columns("RuleDocName").Index Then
                Dim CellValue As DataGridViewCell = dgvRules.Rows(e.RowIndex).Cells(e.ColumnIndex)
                Dim CellFolder As DataGridViewCell = dgvRules.Rows(e.RowIndex).Cells(e.ColumnIndex - 1)
                CellValue.ToolTipText = M2FLib.GetDir(CellFolder.Value.ToString(), True) & CellValue.Value.ToString()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dgvRules_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles dgvRules.RowsRemoved
        EnableRulesButtons()
    End Sub

    Private Sub btnRulesAdd_Click(sender As Object, e As EventArgs) Handles btnRulesAdd.Click
        ' The cap of 100 matches the 100 per-rule flag characters kept in AA_Executed.
        If dgvRules.RowCount = 100 Then
            MsgBox("Maximum rules allowed is 100", MsgBoxStyle.Exclamation, "MailToFile - Auto Archive")
            Exit Sub
        End If
        RunArchiveRule(Me, True, "Add Auto Archive Rule")
    End Sub

    Private Sub btnRulesEdit_Click(sender As Object, e As EventArgs) Handles btnRulesEdit.Click
        RunArchiveRule(Me, False, "Edit Auto Archive Rule")
    End Sub

    Private Sub btnRulesRemove_Click(sender As Object, e As EventArgs) Handles btnRulesRemove.Click
        Dim rulestring As String
        If Not (MsgBox("Remove selected Archive Rule?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "MailToFile - Auto Archive") = MsgBoxResult.No) Then
            Try
                rulestring = ""
                ' AA_Executed is a two-digit day followed by one flag character per rule position.
                ' The flag for the rule at grid index k sits at character k+2. A missing value
                ' starts as today's day plus 100 zeros.
                Dim Executed As String = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Executed", "")
                Dim ExecutedIdx As Integer = -1
                If Executed.Length = 0 Then Executed = Now.Day.ToString("00") & "".PadRight(100, "0"c)
                If Executed.Length <> 102 Then Executed = Executed.PadRight(100, "0"c)
                For Each sel_Row As DataGridViewRow In dgvRules.SelectedRows
                    rulestring = AutoArchive.RowToRule(sel_Row)
                    ExecutedIdx = sel_Row.Index
                    dgvRules.Rows.Remove(sel_Row)
                    If m_ArchiveRules <> "" Then
                        ' The last rule in AA_Rules has no trailing "|", so it is removed with the
                        ' "|" before it. Any other rule is removed together with the "|" that
                        ' follows it.
                        If CStr(m_ArchiveRules).ToLower.EndsWith(rulestring.ToLower) Then
                            m_ArchiveRules = CStr(m_ArchiveRules).Replace(rulestring, "").TrimEnd("|"c)
                        Else
                            m_ArchiveRules = CStr(m_ArchiveRules).Replace(rulestring & "|", "")
                        End If
                    End If
                    ' Cuts out the flag of the removed row and appends a "0" so the length stays
                    ' the same. For example, "07"+"110…" with index 1 removed becomes
                    ' "07"+"10…"+"0", and later rules shift down one place just as the grid rows
                    ' do.
                    Executed = Executed.Substring(0, ExecutedIdx + 2) & Executed.Substring(ExecutedIdx + 3) & "0"
                    ' Written to the registry at once, unlike the rules string, which is saved
                    ' only when the form closes.
                    INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Executed", Executed, Microsoft.Win32.RegistryValueKind.String)
                Next
            Catch ex As Exception
                LogError(ex, "btnRulesRemove_ClickbtnRulesRemove_Click")
            End Try
        End If
    End Sub

    Private Sub btnRulesRemoveAll_Click(sender As Object, e As EventArgs) Handles btnRulesRemoveAll.Click
        If Not (MsgBox("Are you sure you want to remove all Archive Rules?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "MailToFile - Auto Archive") = MsgBoxResult.No) Then
            Try
                dgvRules.Rows.Clear()
                m_ArchiveRules = ""
                ' Resets every execution flag to zero under today's day. The emptied rules string
                ' is persisted on close.
                INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Executed", Now.Day.ToString("00") & "".PadRight(100, "0"c), Microsoft.Win32.RegistryValueKind.String)
            Catch ex As Exception
                LogError(ex, "btnRulesRemove_ClickbtnRulesRemove_Click")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Used only at initialization. Start and Stop mirror the startup checkbox, so exactly one of
    ''' them is enabled.
    ''' </summary>
    Private Sub EnableRuleExecutionButtons()
        btnArchiveSelected.Enabled = dgvRules.Rows.Count > 0
        btnArchiveStart.Enabled = (Not chkExecAtStartup.Checked)
        btnArchiveStop.Enabled = chkExecAtStartup.Checked
    End Sub

    ''' <summary>
    ''' Runs on every row add or remove, so edit, remove and run-selected are disabled whenever the
    ''' grid is empty.
    ''' </summary>
    Private Sub EnableRulesButtons()
        Dim rulesAvailable As Boolean = dgvRules.Rows.Count > 0
        btnRulesEdit.Enabled = rulesAvailable
        btnRulesRemove.Enabled = rulesAvailable
        btnRulesRemoveAll.Enabled = rulesAvailable
        btnArchiveSelected.Enabled = rulesAvailable
    End Sub

    Private Sub dgvRules_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvRules.CellDoubleClick
        ' The edit handler ignores its arguments, so Nothing is safe to pass here.
        btnRulesEdit_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Normalizes the stored rule string and returns True if anything changed. It converts ";"
    ''' field separators to "*", and trims text before an embedded "\\" so the rule starts with the
    ''' UNC path; for example, "x\\srv\a*1*b*c*d" becomes "\\srv\a*1*b*c*d". It drops every rule
    ''' that does not have exactly five fields. An empty string splits into one field-less element,
    ''' so it counts as fixed and is written back unchanged.
    ''' </summary>
    Private Function FixArchiveRules() As Boolean
        Try
            'correction for wrong separators:
            Dim ar As String = CStr(m_ArchiveRules)
            Dim Fixed As Boolean = False

            'Seperator = "|"
            'Subitems = "*"


            If ar.Contains(";") Then
                Fixed = True
                ar = ar.Replace(";", "*")
            End If

            Dim newAR As String = ""
            For Each Rulestring As String In ar.Split("|"c)
                If Not Rulestring.StartsWith("\\") And Rulestring.Contains("\\") Then
                    Fixed = True
                    Rulestring = Rulestring.Substring(Rulestring.IndexOf("\\"))
                End If

                If Rulestring.Split("*"c).Count = 5 Then
                    newAR &= Rulestring & "|"
                Else
                    Fixed = True
                End If
            Next
            If newAR = "" Then
                ' When no rule survives, the string is kept only after separator conversion rather
                ' than being emptied.
                If Fixed Then newAR = ar
            Else
                ' Removes the trailing "|" added after the last kept rule.
                newAR = newAR.Substring(0, newAR.Length - 1)
            End If

            If Fixed Then m_ArchiveRules = newAR
            Return Fixed
        Catch ex As Exception
            LogError(ex, "FixArchiveRules")
            Return False
        End Try
    End Function
End Class
