' An options dialog that shows and edits the add-in's settings. The caller fills each combo from
' semicolon-separated text, sets captions, tooltips and selected indexes through write-only
' properties, and passes the save directories as one pipe-separated string into m_SaveDirs.
' cboDirs chooses which m_SaveDirs slot txtPath shows, and edits in txtPath are written back into
' that slot. Most change handlers enable OK; on OK, CheckValues validates the date prefix and the
' directories, Options.SaveOptions stores everything, and the temporary PST store is then found,
' added or removed to match the send-action setting. Errors build up in m_ErrorMsg, which the
' caller reads through ErrorMsg.
Imports M2FRoutines

''' <summary>
''' Message boxes appear only when AllowMsg was set to True; otherwise a failed check only moves
''' focus and leaves the dialog open.
''' </summary>
Public Class clsOptions
    ''' <summary>
    ''' Directory entries in the order given to SaveDirs, indexed by cboDirs.SelectedIndex. Slot 2
    ''' may stay blank, and slot 3 is the only one validated unless the save screen index is 0.
    ''' </summary>
    Private m_SaveDirs As New List(Of String)
    Private m_BrowseFolderCaption As String = "Select a directory..."
    ''' <summary>
    ''' One message per m_SaveDirs entry, in the same order; CheckValues refuses to continue when
    ''' the two counts differ.
    ''' </summary>
    Private m_DirsErrorMsgs As New List(Of String)
    Private m_PrefixErrMsg As String = ""
    Private m_LocationErrMsg As String = ""
    Private m_ShortcutTooltip As String = ""
    ''' <summary>
    ''' Reset at the start of each CheckValues run, overwritten by the SaveOptions result, and
    ''' otherwise only appended to by SetErrorMsg.
    ''' </summary>
    Private m_ErrorMsg As String = ""
    Private m_AllowMsg As Boolean = False
    Private m_JustStarted As Boolean = True

    ''' <summary>
    ''' Runs CheckValues first; on failure the handler returns and the dialog stays open for
    ''' correction. On success the options are saved and the dialog closes before the PST store is
    ''' reconciled.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            If CheckValues() Then
                With Me
                    ' The Joliet combo's Enabled state is passed along with its index, so the
                    ' MaxLenEnabled setting reaches SaveOptions. Directory slot 3 is passed before
                    ' slot 2, so the argument order differs from the m_SaveDirs order. With fewer
                    ' than four entries these indexes throw, and the Catch records the error.
                    m_ErrorMsg = Options.SaveOptions(.cboSaveScreen.Text,
                                                     .cboActionOnSend.SelectedIndex,
                                                     .cboSaveInOL.Text,
                                                     .cboInitialSelection.SelectedIndex,
                                                     .cboDateFirst.SelectedIndex,
                                                     .cboJolietStorage.Enabled,
                                                     .cboJolietStorage.SelectedIndex,
                                                     .cboAttachSeparate.Text,
                                                     .cboRenameAttachments.SelectedIndex,
                                                     .txtDatePrefix.Text,
                                                     .cboLanguage.SelectedIndex,
                                                     .m_SaveDirs(0),
                                                     .m_SaveDirs(1),
                                                     .m_SaveDirs(3),
                                                     .m_SaveDirs(2))
                End With

                ' Everything after this runs with the form already closed; any exception is still
                ' recorded through SetErrorMsg for the caller.
                Close()
                ' When the add-in's own storage is not in use, existing stores are left untouched.
                If Not PublicValues.pUseMailToFileStorage Then
                    Exit Sub
                End If
                If LanReg.REG.ActionOnSend Then
                    'Make sure the store exists
                    PublicValues.pSaveSentStoreID = ""
                    PublicValues.LogLog(">> Search for MailToFileStore", CLogger.LogCommandType.StandardLog_Command)
                    Dim StorePath As String
                    StorePath = ""
                    For Each rdoStore As Redemption.RDOStore In FolderManipulation.RDO_S.Stores
                        Try
                            ' Called late-bound through CObj, so a store that has no PstPath
                            ' member throws and is treated as having no path instead of stopping
                            ' the loop.
                            StorePath = CObj(rdoStore).PstPath
                        Catch ex As Exception
                            StorePath = ""
                        End Try
                        ' Matched by how the file path ends, so any folder holding that file name
                        ' counts; the first match wins.
                        If StorePath.EndsWith("MailToFileTempStorage.pst") Then
                            PublicValues.pSaveSentStoreID = rdoStore.IPMRootFolder.StoreID
                            Exit For
                        End If
                    Next

                    ' Still empty means no store matched, so the store is added.
                    If PublicValues.pSaveSentStoreID = "" Then
                        'Make sure the store is added
                        PublicValues.LogLog(">> Add MailToFileStore", CLogger.LogCommandType.StandardLog_Command)
                        M2FMain.AddMailToFileStore()
                    End If
                    'Enable the M2FTemp buttons, if appropriate
                    AddInCode.Register_M2FTemp(True)
                Else
                    ' With the send action switched off, the temporary store is removed.
                    M2FMain.RemoveMailToFileStore()
                End If

            Else
                Exit Sub
            End If
            ' This is only reached after the options were saved; a failed check leaves the dialog open.
            Close()
        Catch ex As Exception
            ' Appends rather than replaces, so the SaveOptions result stored above is kept.
            SetErrorMsg("btnOK_Click: " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Call this after filling values and setting indexes. Setting a combo index fires its change
    ''' handler, which enables OK, so calling it earlier would leave OK enabled before the user
    ''' changes anything.
    ''' </summary>
    Public Sub Initialize()
        btnOK.Enabled = False
    End Sub

    'Public Properties
    Public WriteOnly Property FormTitle() As String
        Set(ByVal val As String)
            ' The title always gets one leading space.
            Text = " " & val
        End Set
    End Property

    Public WriteOnly Property SimpleFolderBrowser() As Boolean
        Set(ByVal value As Boolean)
            ' Written straight to M2FLib; the form keeps no copy.
            M2FLib.SimpleFldBrowser = value
        End Set
    End Property

    ''' <summary>
    ''' After a successful OK this holds what SaveOptions returned, plus any later errors joined
    ''' with "; ".
    ''' </summary>
    Public ReadOnly Property ErrorMsg() As String
        Get
            Return m_ErrorMsg
        End Get
    End Property

    ''' <summary>
    ''' Gates every MsgBox in this form, including the location warning in
    ''' cboDirs_SelectedIndexChanged.
    ''' </summary>
    Public WriteOnly Property AllowMsg() As Boolean
        Set(ByVal val As Boolean)
            m_AllowMsg = val
        End Set
    End Property

    Public WriteOnly Property gbxOLSettingsCaption() As String
        Set(ByVal val As String)
            gbxOLSettings.Text = val
        End Set
    End Property

    Public WriteOnly Property lblSaveScreenCaption() As String
        Set(ByVal val As String)
            lblSaveScreen.Text = val
        End Set
    End Property
    Public WriteOnly Property lblActionOnSendCaption() As String
        Set(ByVal val As String)
            lblActionOnSend.Text = val
        End Set
    End Property
    Public WriteOnly Property lblSaveInOLCaption() As String
        Set(ByVal val As String)
            lblSaveInOL.Text = val
        End Set
    End Property
    Public WriteOnly Property lblInitialSelectionCaption() As String
        Set(ByVal val As String)
            lblInitialSelection.Text = val
        End Set
    End Property

    Public WriteOnly Property gbxSaveSettingsCaption() As String
        Set(ByVal val As String)
            gbxSaveSettings.Text = val
        End Set
    End Property

    Public WriteOnly Property lblDateFirstCaption() As String
        Set(ByVal val As String)
            lblDateFirst.Text = val
        End Set
    End Property
    Public WriteOnly Property lblDatePrefixCaption() As String
        Set(ByVal val As String)
            lblDatePrefix.Text = val
        End Set
    End Property
    Public WriteOnly Property lblJolietStorageCaption() As String
        Set(ByVal val As String)
            lblJolietStorage.Text = val
        End Set
    End Property
    Public WriteOnly Property lblAttachSeparateCaption() As String
        Set(ByVal val As String)
            lblAttachSeparate.Text = val
        End Set
    End Property
    Public WriteOnly Property lblRenameAttachmentsCaption() As String
        Set(ByVal val As String)
            lblRenameAttachments.Text = val
        End Set
    End Property

    Public WriteOnly Property gbxSaveLocationsCaption() As String
        Set(ByVal val As String)
            gbxSaveLocations.Text = val
        End Set
    End Property
    Public WriteOnly Property lblSaveLocationCaption() As String
        Set(ByVal val As String)
            lblSaveLocation.Text = val
        End Set
    End Property
    Public WriteOnly Property btnBrowseCaption() As String
        Set(ByVal val As String)
            btnBrowse.Text = val
        End Set
    End Property

    Public WriteOnly Property btnOKCaption() As String
        Set(ByVal val As String)
            btnOK.Text = val
        End Set
    End Property
    Public WriteOnly Property btnCancelCaption() As String
        Set(ByVal val As String)
            btnCancel.Text = val
        End Set
    End Property

    Public WriteOnly Property cboSaveScreenValues() As String
        Set(ByVal value As String)
            FillCombo(cboSaveScreen, value)
        End Set
    End Property

    Public WriteOnly Property cboSaveScreenTooltip() As String
        Set(ByVal value As String)
            OptionsToolTips.SetToolTip(cboSaveScreen, value)
        End Set
    End Property

    Public Property cboSaveScreenIndex() As Integer
        Get
            Return cboSaveScreen.SelectedIndex
        End Get
        Set(ByVal val As Integer)
            SetComboValue(cboSaveScreen, val)
        End Set
    End Property

    ''' <summary>
    ''' When the language combo is shown, cboSaveScreen is shortened to end 6 pixels before it. For
    ''' example, with cboLanguage at X=300 and cboSaveScreen at X=120, the width becomes 174. When
    ''' it is hidden, the width matches cboActionOnSend.
    ''' </summary>
    Public WriteOnly Property ShowLanguage() As Boolean
        Set(ByVal value As Boolean)
            cboLanguage.Visible = value
            If value Then
                cboSaveScreen.Width = cboLanguage.Location.X - 6 - cboSaveScreen.Location.X
            Else
                cboSaveScreen.Width = cboActionOnSend.Width
            End If
        End Set
    End Property

    Public WriteOnly Property cboLanguageValues() As String
        Set(ByVal value As String)
            FillCombo(cboLanguage, value)
        End Set
    End Property

    Public Property cboLanguageIndex() As Integer
        Get
            Return cboLanguage.SelectedIndex
        End Get
        Set(ByVal val As Integer)
            SetComboValue(cboLanguage, val)
        End Set
    End Property

    Public WriteOnly Property cboActionOnSendValues() As String
        Set(ByVal value As String)
            FillCombo(cboActionOnSend, value)
        End Set
    End Property
    Public WriteOnly Property cboActionOnSendTooltip() As String
        Set(ByVal value As String)
            OptionsToolTips.SetToolTip(cboActionOnSend, value)
        End Set
    End Property
    Public Property cboActionOnSendIndex() As Integer
        Get
            Return cboActionOnSend.SelectedIndex
        End Get
        Set(ByVal val As Integer)
            SetComboValue(cboActionOnSend, val)
        End Set
    End Property

    Public WriteOnly Property cboSaveInOLValues() As String
        Set(ByVal value As String)
            FillCombo(cboSaveInOL, value)
        End Set
    End Property
    Public WriteOnly Property cboSaveInOLTooltip() As String
        Set(ByVal value As String)
            OptionsToolTips.SetToolTip(cboSaveInOL, value)
        End Set
    End Property

    Public Property cboSaveInOLIndex() As Integer
        Get
            Return cboSaveInOL.SelectedIndex
        End Get
        Set(ByVal val As Integer)
            SetComboValue(cboSaveInOL, val)
        End Set
    End Property

    Public WriteOnly Property cboInitialSelectionValues() As String
        Set(ByVal value As String)
            FillCombo(cboInitialSelection, value)
        End Set
    End Property

    Public Property cboInitialSelectionIndex() As Integer
        Get
            Return cboInitialSelection.SelectedIndex
        End Get
        Set(ByVal val As Integer)
            SetComboValue(cboInitialSelection, val)
        End Set
    End Property

    Public WriteOnly Property cboDateFirstValues() As String
        Set(ByVal value As String)
            FillCombo(cboDateFirst, value)
        End Set
    End Property
    Public WriteOnly Property cboDateFirstTooltip() As String
        Set(ByVal value As String)
            OptionsToolTips.SetToolTip(cboDateFirst, value)
        End Set
    End Property

    Public Property cboDateFirstIndex() As Integer
        Get
            Return cboDateFirst.SelectedIndex
        End Get
        Set(ByVal val As Integer)
            SetComboValue(cboDateFirst, val)
        End Set
    End Property

    Public Property txtDatePrefixValue() As String
        Get
            Return txtDatePrefix.Text
        End Get
        Set(ByVal value As String)
            txtDatePrefix.Text = value
        End Set
    End Property
    Public WriteOnly Property txtDatePrefixTooltip() As String
        Set(ByVal value As String)
            OptionsToolTips.SetToolTip(txtDatePrefix, value)
        End Set
    End Property

    Public WriteOnly Property cboJolietStorageValues() As String
        Set(ByVal value As String)
            FillCombo(cboJolietStorage, value)
        End Set
    End Property
    Public WriteOnly Property cboJolietStorageTooltip() As String
        Set(ByVal value As String)
            OptionsToolTips.SetToolTip(cboJolietStorage, value)
        End Set
    End Property

    Public Property cboJolietStorageIndex() As Integer
        Get
            Return cboJolietStorage.SelectedIndex
        End Get
        Set(ByVal val As Integer)
            SetComboValue(cboJolietStorage, val)
        End Set
    End Property

    ''' <summary>
    ''' Also controls whether the Joliet combo's value is treated as active, because btnOK_Click
    ''' passes this Enabled state to SaveOptions.
    ''' </summary>
    Public WriteOnly Property MaxLenEnabled() As Boolean
        Set(ByVal value As Boolean)
            cboJolietStorage.Enabled = value
            lblJolietStorage.Enabled = value
        End Set
    End Property

    Public WriteOnly Property cboAttachSeparateValues() As String
        Set(ByVal value As String)
            FillCombo(cboAttachSeparate, value)
        End Set
    End Property
    Public WriteOnly Property cboAttachSeparateTooltip() As String
        Set(ByVal value As String)
            OptionsToolTips.SetToolTip(cboAttachSeparate, value)
        End Set
    End Property

    Public Property cboAttachSeparateIndex() As Integer
        Get
            Return cboAttachSeparate.SelectedIndex
        End Get
        Set(ByVal val As Integer)
            SetComboValue(cboAttachSeparate, val)
        End Set
    End Property

    Public WriteOnly Property cboRenameAttachmentsValues() As String
        Set(ByVal value As String)
            FillCombo(cboRenameAttachments, value)
        End Set
    End Property
    Public WriteOnly Property cboRenameAttachmentsTooltip() As String
        Set(ByVal value As String)
            OptionsToolTips.SetToolTip(cboRenameAttachments, value)
        End Set
    End Property

    Public Property cboRenameAttachmentsIndex() As Integer
        Get
            Return cboRenameAttachments.SelectedIndex
        End Get
        Set(ByVal val As Integer)
            SetComboValue(cboRenameAttachments, val)
        End Set
    End Property

    Public WriteOnly Property cboDirsValues() As String
        Set(ByVal value As String)
            FillCombo(cboDirs, value)
        End Set
    End Property
    Public Property cboDirsIndex() As Integer
        Get
            Return cboDirs.SelectedIndex
        End Get
        Set(ByVal val As Integer)
            SetComboValue(cboDirs, val)
        End Set
    End Property
    Public Property txtPathValue() As String
        Get
            Return txtPath.Text
        End Get
        Set(ByVal value As String)
            txtPath.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before cboDirsIndex or txtPathValue, because both handlers index m_SaveDirs by
    ''' cboDirs.SelectedIndex. For example, "a|b||d" gives four slots, with slot 2 blank.
    ''' </summary>
    Public WriteOnly Property SaveDirs() As String
        Set(ByVal value As String)
            Dim Dir() As String
            m_SaveDirs.Clear()
            Dir = value.Split("|"c)
            For Each DirVal As String In Dir
                m_SaveDirs.Add(DirVal)
            Next
        End Set
    End Property
    Public WriteOnly Property BrowseFolderCaption() As String
        Set(ByVal value As String)
            m_BrowseFolderCaption = value
        End Set
    End Property
    ''' <summary>
    ''' Split on ";", one message per directory slot; CheckValues needs the count to equal that of
    ''' SaveDirs.
    ''' </summary>
    Public WriteOnly Property DirsErrorMsgs() As String
        Set(ByVal value As String)
            Dim Msg() As String
            m_DirsErrorMsgs.Clear()
            Msg = value.Split(";"c)
            For Each MsgVal As String In Msg
                m_DirsErrorMsgs.Add(MsgVal)
            Next
        End Set
    End Property
    Public WriteOnly Property PrefixErrMsg() As String
        Set(ByVal value As String)
            m_PrefixErrMsg = value
        End Set
    End Property
    Public WriteOnly Property LocationErrMsg() As String
        Set(ByVal value As String)
            m_LocationErrMsg = value
        End Set
    End Property
    Public WriteOnly Property ShortcutTooltip() As String
        Set(ByVal value As String)
            m_ShortcutTooltip = value
        End Set
    End Property

    ''' <summary>
    ''' Clears the existing items, so any earlier selection is lost; set the index only after the
    ''' values. Splitting empty text gives a single blank item.
    ''' </summary>
    Private Sub FillCombo(ByVal cboControl As ComboBox, ByVal cboValues As String)
        With cboControl
            .Items.Clear()
            For Each Val As String In cboValues.Split(";"c)
                .Items.Add(Val)
            Next
        End With
    End Sub

    ''' <summary>
    ''' An index outside the item range throws, and the combo then falls back to the first item. If
    ''' the combo is empty it keeps no selection; -1 is accepted and clears the selection.
    ''' </summary>
    Private Sub SetComboValue(ByVal cboControl As ComboBox, ByVal SetIndex As Integer)
        With cboControl
            Try
                .SelectedIndex = SetIndex
            Catch ex As Exception
                If .Items.Count > 0 Then .SelectedIndex = 0
            End Try
        End With
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' The current path is used as the starting folder, and an empty result (the dialog was
        ' cancelled) leaves txtPath unchanged.
        Dim CustDir As String = M2FLib.BrowseFolder(Me, FolderBrowserDialog1, txtPath.Text, m_BrowseFolderCaption)

        If CustDir <> "" Then
            txtPath.Text = CustDir
        End If
    End Sub

    Private Sub EnableOK()
        btnOK.Enabled = True
    End Sub

    Private Sub txtDatePrefix_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDatePrefix.Validating
        ' Cancelling keeps focus in the prefix box until the prefix passes CheckPrefix; a disabled
        ' box is never checked.
        If txtDatePrefix.Enabled AndAlso Not CheckPrefix() Then e.Cancel = True
    End Sub

    Private Sub cboDateFirst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDateFirst.SelectedIndexChanged
        ' The custom prefix applies only to the third date option (index 2), so both controls
        ' follow that choice.
        lblDatePrefix.Enabled = (cboDateFirst.SelectedIndex = 2)
        txtDatePrefix.Enabled = (cboDateFirst.SelectedIndex = 2)
        EnableOK()
    End Sub

    Private Sub txtDatePrefix_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatePrefix.TextChanged
        EnableOK()
    End Sub

    Private Sub cboInitialSelection_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboInitialSelection.SelectedIndexChanged
        ' Re-evaluated only when the initial selection changes. For save screen index 3, initial
        ' selections 1 and 2 disable OK and any other selection enables it.
        If cboSaveScreen.SelectedIndex = 3 Then
            'disable the 'ok' button if the screen is set to cancel/retry and the initial selection is to 'cancel'/'retry'
            btnOK.Enabled = Not (cboInitialSelection.SelectedIndex = 1 Or cboInitialSelection.SelectedIndex = 2)
        Else
            EnableOK()
        End If
    End Sub

    Private Sub cboSaveInOL_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSaveInOL.SelectedIndexChanged
        EnableOK()
    End Sub

    Private Sub cboActionOnSend_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboActionOnSend.SelectedIndexChanged
        EnableOK()
    End Sub

    Private Sub cboLanguage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLanguage.SelectedIndexChanged
        EnableOK()
    End Sub

    Private Sub cboSaveScreen_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSaveScreen.SelectedIndexChanged
        ' The initial selection applies only to save screen indexes 0 and 3.
        lblInitialSelection.Enabled = (cboSaveScreen.SelectedIndex = 0 Or cboSaveScreen.SelectedIndex = 3)
        cboInitialSelection.Enabled = (cboSaveScreen.SelectedIndex = 0 Or cboSaveScreen.SelectedIndex = 3)

        ' Save screens 1 and 2 use only slot 3; setting the index fires
        ' cboDirs_SelectedIndexChanged, which loads that slot into txtPath.
        If (cboSaveScreen.SelectedIndex = 1 Or cboSaveScreen.SelectedIndex = 2) AndAlso cboDirs.SelectedIndex <> 3 Then
            cboDirs.SelectedIndex = 3
        End If
        EnableOK()
    End Sub

    Private Sub cboJolietStorage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboJolietStorage.SelectedIndexChanged
        EnableOK()
    End Sub

    Private Sub cboAttachSeparate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAttachSeparate.SelectedIndexChanged
        EnableOK()
    End Sub

    Private Sub cboRenameAttachments_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRenameAttachments.SelectedIndexChanged
        EnableOK()
    End Sub

    Private Sub cboDirs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDirs.SelectedIndexChanged
        ' Blocks leaving slot 3 while the save screen is neither 0 nor 3. Setting the index
        ' re-enters this handler, which then passes straight through with index 3.
        If cboSaveScreen.SelectedIndex <> 0 And cboSaveScreen.SelectedIndex <> 3 Then
            If cboDirs.SelectedIndex <> 3 Then
                If m_AllowMsg Then
                    MsgBox(m_LocationErrMsg, MsgBoxStyle.Information, "MailToFileXL")
                End If
                m_JustStarted = False
                cboDirs.SelectedIndex = 3
            End If
        End If

        ' Assigning the text fires txtPath_TextChanged when the text differs, which writes the
        ' trimmed text back into the same slot and enables OK, so merely switching slots can
        ' enable OK.
        txtPath.Text = m_SaveDirs(cboDirs.SelectedIndex)

        ' Slot 2 is the one CheckValues lets stay blank; only it gets the shortcut tooltip, and
        ' the other slots clear it.
        If cboDirs.SelectedIndex = 2 Then
            OptionsToolTips.SetToolTip(txtPath, m_ShortcutTooltip)
        Else
            OptionsToolTips.SetToolTip(txtPath, "")
        End If

    End Sub

    Private Sub txtPath_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPath.Validating
        ' Reuses the prefix handler only for its EnableOK call, so leaving the path box always
        ' enables OK.
        txtDatePrefix_TextChanged(Nothing, Nothing)
    End Sub

    Private Sub txtPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPath.TextChanged
        ' Writes into the slot that cboDirs currently selects; with no selection the index -1
        ' throws. Trimming means "  C:\x  " is stored as "C:\x" while the box still shows the
        ' spaces.
        m_SaveDirs(cboDirs.SelectedIndex) = txtPath.Text.Trim
        EnableOK()
    End Sub

    ''' <summary>
    ''' A prefix passes only if Options.ValidDateFormat accepts it and every single character
    ''' appears in Options.ValidDateChars. The first character that is not listed fails the check,
    ''' and an exception also counts as a failure.
    ''' </summary>
    Private Function CheckPrefix() As Boolean
        Try
            If Options.ValidDateFormat(txtDatePrefix.Text) Then
                'Valid separator characters are given by ValidDateChars
                Dim ValidChars As String = Options.ValidDateChars
                ' Checks one character at a time, so an eight-character prefix makes up to eight
                ' lookups.
                For PrefixLoop As Integer = 0 To txtDatePrefix.Text.Length - 1
                    If Not ValidChars.Contains(txtDatePrefix.Text.Substring(PrefixLoop, 1)) Then
                        If m_AllowMsg Then
                            MsgBox(m_PrefixErrMsg, MsgBoxStyle.Exclamation, "MailToFileXL")
                        End If
                        Return False
                    End If
                Next
                Return True
            Else
                If m_AllowMsg Then
                    MsgBox(m_PrefixErrMsg, MsgBoxStyle.Exclamation, "MailToFileXL")
                End If
                Return False
            End If
        Catch ex As Exception
            SetErrorMsg("CheckPrefix: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks run in a fixed order: the prefix (only while its box is enabled), then the count
    ''' match, then the directories. The first failure returns False, and focus is moved to the
    ''' control to correct.
    ''' </summary>
    Private Function CheckValues() As Boolean
        Dim LastDone As String
        m_ErrorMsg = ""
        ' Records progress; a letter is added at each stage and "d" on each loop pass. For
        ' example, "abcdd" in the error text means the exception came during the second directory
        ' (slot 1).
        LastDone = "a"
        Try
            If txtDatePrefix.Enabled Then
                If Not CheckPrefix() Then
                    txtDatePrefix.Focus()
                    Return False
                End If
            End If

            LastDone &= "b"
            ' The per-slot messages are indexed by the same counter as the directories, so unequal
            ' counts would misreport or throw; the dialog stays open with the focus on Cancel.
            If m_SaveDirs.Count <> m_DirsErrorMsgs.Count Then
                m_ErrorMsg = "Something wrong: m_SaveDirs.Count <> m_DirsErrorMsgs.Count"
                btnCancel.Focus()
                Return False
            End If

            LastDone &= "c"
            ' Save screen 0 checks every slot in order, while other screens check only slot 3.
            If cboSaveScreen.SelectedIndex = 0 Then
                'Check everything and give as many error messages as needed
                For UserCtr As Integer = 0 To m_SaveDirs.Count - 1
                    Dim CheckOK As Boolean
                    LastDone &= "d"
                    ' Stops at the first invalid slot; any later slots are not checked on this
                    ' pass.
                    If UserCtr <> 2 OrElse m_SaveDirs(UserCtr) <> "" Then
                        'Allow the user to leave the shortcut folder blank
                        CheckOK = FileSystemManipulation.isPath(m_SaveDirs(UserCtr), False, False, False)
                        If Not CheckOK Then
                            If m_AllowMsg Then
                                MsgBox(m_DirsErrorMsgs(UserCtr), MsgBoxStyle.Exclamation, "MailToFileXL")
                            End If
                            ' Selecting the failing slot loads its path into txtPath, so the user
                            ' sees and edits the entry that failed.
                            cboDirs.SelectedIndex = UserCtr
                            txtPath.Focus()
                            Return False
                        End If
                    End If
                Next
            Else
                'Check the Path setting
                Dim CheckOK As Boolean
                ' Slot 3 is the only location other save screens use; see
                ' cboSaveScreen_SelectedIndexChanged.
                CheckOK = FileSystemManipulation.isPath(m_SaveDirs(3), False, False, False)
                If Not CheckOK Then
                    LastDone &= "e"
                    If m_AllowMsg Then
                        MsgBox(m_DirsErrorMsgs(3), MsgBoxStyle.Exclamation, "MailToFileXL")
                    End If
                    cboDirs.SelectedIndex = 3
                    txtPath.Focus()
                    Return False
                End If
            End If

            LastDone &= "f"
            Return True
        Catch ex As Exception
            SetErrorMsg("CheckValues: (" & LastDone & ") " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Joins messages with "; ". For example, "CheckPrefix: X" followed by "btnOK_Click: Y" gives
    ''' "CheckPrefix: X; btnOK_Click: Y".
    ''' </summary>
    Private Sub SetErrorMsg(ByVal ErrMsg As String)
        If m_ErrorMsg = "" Then
            m_ErrorMsg = ErrMsg
        Else
            m_ErrorMsg &= "; " & ErrMsg
        End If
    End Sub
End Class
