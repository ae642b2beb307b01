' Lets the user choose a target directory and drop Outlook items onto a label, which saves every
' item in the active Outlook explorer's selection to files. The drop only starts the run: the
' dragged data is checked for a string format but not read, and the items come from the explorer's
' selection. Two flags connect the handlers. m_Save is set by Initialize and by validating the
' directory box, and it gates both the drop handler and ProcessRunDragDrop. m_Cancel is set by the
' Cancel button and checked before each item. The window position is restored on load and stored
' on closing, and the final choices are copied into DDData when the form closes.
Imports Microsoft.Office.Interop
Imports M2FRoutines.AuxiliaryFunctions
Imports M2FRoutines.FolderManipulation
Imports M2FRoutines.CustomObjects
Imports M2FRoutines.EFLibrary
Imports M2FRoutines.ILang
Imports M2FRoutines.INIRegistryLib

Public Class frmDragDrop
  ''' <summary>
  ''' Reset to False at the start of every run and checked at the top of each loop pass, so the item
  ''' in progress finishes first. A Phase2 failure also sets it, and once True it stays True for the
  ''' rest of the run.
  ''' </summary>
  Private m_Cancel As Boolean = False
  ''' <summary>
  ''' False blocks both the drop handler and ProcessRunDragDrop. Only Initialize and a non-empty
  ''' validation of the directory box change it.
  ''' </summary>
  Private m_Save As Boolean = True

  'Language
  Private m_txtOneMoment As String = "One moment please..."
  ''' <summary>
  ''' Default English texts for the status line; the write-only properties below can replace them
  ''' before the form is shown.
  ''' </summary>
  Private m_txtEnterDirFirst As String = "Enter a directory first!"
  Private m_txtDirNotFound As String = "Directory not found"
  Private m_txtSelectValidItems As String = "Select valid Outlook item(s)"
  Private m_txtErrorFirstItem As String = "Error: first item not recognized"
  Private m_txtTooManyItems As String = "Too many emails selected"
  Private m_txtProcessingItem As String = "Processing item "
  Private m_txtCancelled As String = "Cancelled"
  Private m_txtReady As String = "Ready"

  Private m_BrowseFolderCaption As String = "Please select a directory" 'Language

  ''' <summary>
  ''' Focuses the directory box and allows saving again, undoing an earlier failed validation.
  ''' </summary>
  Public Sub Initialize()
    Me.cboSaveIn.Focus()
    m_Save = True
  End Sub

  ''' <summary>
  ''' The current location is passed as the default, so a missing registry value leaves the window
  ''' where it is. A value that CInt cannot convert is swallowed, and the designer position stays.
  ''' The flag set here is cleared again in the Closing handler.
  ''' </summary>
  Private Sub frmDragDrop_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    PublicValues.pDragDropScreen = True
    Try
      Dim MeX As Integer = CInt(GetM2FRegINIValue(M2FRegType.MailToFile_USER_SETTINGS, "DragDrpX", Me.Location.X.ToString))
      Dim MeY As Integer = CInt(GetM2FRegINIValue(M2FRegType.MailToFile_USER_SETTINGS, "DragDrpY", Me.Location.Y.ToString))
      Me.Location = New Point(MeX, MeY)
    Catch ex As Exception
    End Try
    LoadCombo(Me.cboSaveIn)
  End Sub

  ''' <summary>
  ''' These setters only store the text; it is read later, when the matching message is shown.
  ''' </summary>
  Public WriteOnly Property txtOneMoment() As String
    Set(ByVal value As String)
      m_txtOneMoment = value
    End Set
  End Property

  Public WriteOnly Property txtEnterDirFirst() As String
    Set(ByVal value As String)
      m_txtEnterDirFirst = value
    End Set
  End Property
  Public WriteOnly Property txtDirNotFound() As String
    Set(ByVal value As String)
      m_txtDirNotFound = value
    End Set
  End Property
  Public WriteOnly Property txtSelectValidItems() As String
    Set(ByVal value As String)
      m_txtSelectValidItems = value
    End Set
  End Property
  Public WriteOnly Property txtErrorFirstItem() As String
    Set(ByVal value As String)
      m_txtErrorFirstItem = value
    End Set
  End Property
  Public WriteOnly Property txtTooManyItems() As String
    Set(ByVal value As String)
      m_txtTooManyItems = value
    End Set
  End Property
  Public WriteOnly Property txtProcessingItem() As String
    Set(ByVal value As String)
      m_txtProcessingItem = value
    End Set
  End Property
  Public WriteOnly Property txtCancelled() As String
    Set(ByVal value As String)
      m_txtCancelled = value
    End Set
  End Property
  Public WriteOnly Property txtReady() As String
    Set(ByVal value As String)
      m_txtReady = value
    End Set
  End Property
  Public WriteOnly Property txtBrowseFolderCaption() As String
    Set(ByVal value As String)
      m_BrowseFolderCaption = value
    End Set
  End Property
#Region "Base Comms"
  ''' <summary>
  ''' Sets the directory text directly, without validation, so m_Save keeps its current value until
  ''' the box is validated.
  ''' </summary>
  Public WriteOnly Property InitialPath() As String
    Set(ByVal value As String)
      Me.cboSaveIn.Text = value
    End Set
  End Property

  Public WriteOnly Property lblDirSaveIn() As String
    Set(ByVal value As String)
      Me.lblSaveIn.Text = value
    End Set
  End Property
  ''' <summary>
  ''' Shows the message in bold red in the status label and writes it to the log.
  ''' </summary>
  Public WriteOnly Property ErrorMsg() As String
    Set(ByVal value As String)
      ShowError(value)
    End Set
  End Property
  Public WriteOnly Property OutlookKeepLabel() As String
    Set(ByVal value As String)
      Me.chkKeepInOL.Text = value
    End Set
  End Property
  Public WriteOnly Property OutlookKeepTooltip() As String
    Set(ByVal value As String)
      Me.DragDropToolTips.SetToolTip(Me.chkKeepInOL, value)
    End Set
  End Property

  Public WriteOnly Property OutlookKeep() As Boolean
    Set(ByVal value As Boolean)
      Me.chkKeepInOL.Checked = value
    End Set
  End Property
  Public WriteOnly Property AttachmentsSaveTooltip() As String
    Set(ByVal value As String)
      Me.DragDropToolTips.SetToolTip(Me.chkSaveAtts, value)
    End Set
  End Property

  Public WriteOnly Property AttachmentsSaveCheckbox() As String
    Set(ByVal value As String)
      Me.chkSaveAtts.Text = value
    End Set
  End Property

  Public WriteOnly Property AttachmentsSave() As Boolean
    Set(ByVal value As Boolean)
      Me.chkSaveAtts.Checked = value
    End Set
  End Property
  Public WriteOnly Property DropBoxLabel() As String
    Set(ByVal value As String)
      Me.gbxDrop.Text = value
    End Set
  End Property

  Public WriteOnly Property DragDropTooltip() As String
    Set(ByVal value As String)
      Me.DragDropToolTips.SetToolTip(Me.lblDrop, value)
    End Set
  End Property
  Public WriteOnly Property CancelLabel() As String
    Set(ByVal value As String)
      Me.btnCancel.Text = value
    End Set
  End Property
#End Region

  ''' <summary>
  ''' Also bound to KeyPress and KeyDown, so any key on the focused button requests a cancel as
  ''' well. It only raises the flag, and the loop in ProcessRunDragDrop acts on it before the next
  ''' item.
  ''' </summary>
  Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click, btnCancel.KeyPress, btnCancel.KeyDown
    Try
      m_Cancel = True
    Catch ex As Exception
      LogError(ex, "btnCancel_Click")
    End Try
  End Sub

  ''' <summary>
  ''' With an empty directory, Effect is left unset, so the drop is not accepted and DragDrop does
  ''' not follow.
  ''' </summary>
  Private Sub lblDrop_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lblDrop.DragEnter
    ShowText("")
    If (cboSaveIn.Text = "") Then
      ShowError(m_txtEnterDirFirst)
      cboSaveIn.Focus()
      Exit Sub
    End If

    e.Effect = DragDropEffects.All
  End Sub

  ''' <summary>
  ''' The string-format test only confirms that something droppable arrived; the items saved are the
  ''' explorer's current selection. The path is checked once more with WillBePathNET before the run.
  ''' The Boolean result is not used, because the status label already shows the outcome.
  ''' </summary>
  Private Sub lblDrop_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles lblDrop.DragDrop
    Try
      If Not m_Save Then
        ShowError(m_txtDirNotFound)
        cboSaveIn.Focus()
        Exit Sub
      End If

      If e.Data.GetDataPresent(DataFormats.StringFormat) Then
        If WillBePathNET(cboSaveIn.Text, "", "") AndAlso ProcessRunDragDrop() = True Then
        End If
      Else
        ShowError(m_txtSelectValidItems)
      End If

    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    Finally
      ' Restores the colour that DragOver changed, whether the run succeeded, was refused or
      ' threw.
      Me.lblDrop.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.GradientInactiveCaption)
    End Try
  End Sub

  ''' <summary>
  ''' The dialog starts at the typed directory when it exists, and at the Desktop when the box is
  ''' empty or the path is missing. An empty result, as from a cancelled dialog, leaves the box
  ''' unchanged. The LogValue calls mark entry and exit.
  ''' </summary>
  Private Sub btnSaveInBrowse_Click(sender As Object, e As System.EventArgs) Handles btnSaveInBrowse.Click
    Try
      Dim str As String = ""
      LogValue("btnSaveInBrowse_Click", True)
      If Me.cboSaveIn.Text.Trim = "" Then
        str = My.Computer.FileSystem.SpecialDirectories.Desktop
      Else
        If System.IO.Directory.Exists(Me.cboSaveIn.Text) Then
          str = cboSaveIn.Text
        Else
          str = My.Computer.FileSystem.SpecialDirectories.Desktop
        End If
      End If
      Dim folderName As String = BrowseFolder(Me, FolderBrowserDialog1, str, m_BrowseFolderCaption)

      If folderName <> "" Then
        cboSaveIn.Text = folderName
      End If

    Catch ex As Exception
      LogError(ex, "btnSaveInBrowse_Click")
    Finally
      LogValue("btnSaveInBrowse_Click", False)
    End Try
  End Sub

  ''' <summary>
  ''' Clears any stale status or error as soon as the user edits the path.
  ''' </summary>
  Private Sub cboSaveIn_TextChanged(sender As Object, e As System.EventArgs) Handles cboSaveIn.TextChanged
    ShowText("")
  End Sub
  ''' <summary>
  ''' Runs when focus leaves the box. Empty text returns early and leaves m_Save as it was.
  ''' </summary>
  Private Sub cboSaveIn_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cboSaveIn.Validating
    Dim PathSrc As String
    Try
      PathSrc = Me.cboSaveIn.Text
      If (PathSrc = "") Then Exit Sub
      ' m_Save is set on every validation; an existing directory sets it true.
      If Not System.IO.Directory.Exists(PathSrc) Then
        m_Save = WillBePathNET(PathSrc, "", "") 'Text can be adapted by function!
      Else
        m_Save = True
      End If
      If m_Save Then
        ' If the path held in PathSrc no longer matches the box, the box is updated to it. When
        ' m_Save ends False, nothing is shown here; the error appears on the next drop.
        If (PathSrc <> cboSaveIn.Text) Then
          cboSaveIn.Text = PathSrc
        End If
        ShowText("")
      End If
    Catch ex As Exception
      LogError(ex, "cboSaveIn_Validating")
    End Try
  End Sub

  ''' <summary>
  ''' Builds a new bold font from the current one on each call, so the label keeps its face and
  ''' size.
  ''' </summary>
  Private Sub ShowError(ByVal ErrorMsg As String)
    Try
      Dim NewFont As New System.Drawing.Font(Me.lblProgress.Font, FontStyle.Bold)

      Me.lblProgress.Font = NewFont
      Me.lblProgress.ForeColor = Color.Red
      Me.lblProgress.Text = ErrorMsg

      LogLog("DragDrop: (Error) " & ErrorMsg, CLogger.LogCommandType.StandardLog_Command)
    Catch ex As Exception
      LogError(ex, "ShowError")
    End Try
  End Sub
  ''' <summary>
  ''' Counterpart of ShowError in regular black text, without logging; an empty string clears the
  ''' line.
  ''' </summary>
  Private Sub ShowText(ByVal Msg As String)
    Try
      Dim NewFont As New System.Drawing.Font(Me.lblProgress.Font, FontStyle.Regular)

      Me.lblProgress.Font = NewFont
      Me.lblProgress.ForeColor = Color.Black
      Me.lblProgress.Text = Msg

    Catch ex As Exception
      LogError(ex, "ShowText")
    End Try
  End Sub

  ''' <summary>
  ''' The position is stored as strings, which Load reads back with CInt. Exceptions are swallowed
  ''' and e.Cancel is never set, so closing is not blocked.
  ''' </summary>
  Private Sub frmDragDrop_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    Try
      SetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "DragDrpX", Me.Location.X.ToString, Microsoft.Win32.RegistryValueKind.String)
      SetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "DragDrpY", Me.Location.Y.ToString, Microsoft.Win32.RegistryValueKind.String)
      ' Restore = True marks DDData as holding this form's final path and checkbox states.
      With DDData
        .DropPath = Me.cboSaveIn.Text
        .KeepInOL = Me.chkKeepInOL.Checked
        .SaveAtts = Me.chkSaveAtts.Checked
        .Restore = True
      End With
      PublicValues.pDragDropScreen = False
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Highlights the drop area while an item hovers over it; DragLeave, Leave and the DragDrop
  ''' Finally block restore the colour.
  ''' </summary>
  Private Sub lblDrop_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles lblDrop.DragOver
    Me.lblDrop.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.GradientActiveCaption)
  End Sub

  Private Sub lblDrop_DragLeave(sender As Object, e As System.EventArgs) Handles lblDrop.DragLeave
    Me.lblDrop.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.GradientInactiveCaption)
  End Sub

  Private Sub lblDrop_Leave(sender As Object, e As System.EventArgs) Handles lblDrop.Leave
    Me.lblDrop.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.GradientInactiveCaption)
  End Sub

  ''' <summary>
  ''' Checks the first selected item and the licence limit, then saves each selected item through
  ''' FCBewaar.Phase2. In cut mode it deletes items from Outlook, and at the end it updates the MRU
  ''' list. It returns False on an early refusal or an exception, and True otherwise, cancelled runs
  ''' included.
  ''' </summary>
  Private Function ProcessRunDragDrop() As Boolean
    Dim m2f_Mail As M2F_Mail = Nothing
    Try
      LogMethodTrace("ProcessRunDragDrop", True)
      If Not m_Save Then Return False
      Dim explorerIndex As Integer = MainAddIn.GetActiveExplorer()
      Dim activeExplorer As Outlook.Explorer = MainAddIn.GetOLActiveIExplorers(False)(explorerIndex).ThisExplorer
      Dim objectLijst As Object = Nothing
      Dim Teller As Integer = 1
      Dim objectIn As Object = Nothing
      Dim strPath As String = ""
      Dim objProperty As New mcInterface.FCMeta
      Dim _Phase2Result As Boolean = False
      Dim _Phase2Error As Boolean = False
      Dim _eofFound As Boolean = False
      Dim saveOLIntern As Integer
      Dim copyType As PublicValues.CopyStyle

      saveOLIntern = BoolToLong(chkSaveAtts.Checked)

      ' Keep in Outlook unchecked selects CutPaste, and Verwijderen mirrors the same box to allow
      ' deletion after saving.
      copyType = CType(IIf(chkKeepInOL.Checked, PublicValues.CopyStyle.CopyPaste, PublicValues.CopyStyle.CutPaste), PublicValues.CopyStyle)
      ' -1 means no item limit; the licence check below sets it to 3 or 50.
      Dim Aantal As Integer = -1
      Dim Teller1 As Integer = 1
      Dim TelVerwerkt As Integer = 0
      Dim Verwijderen As Boolean = Not chkKeepInOL.Checked

      Dim strOneMoment As String = m_txtOneMoment
      ShowText(strOneMoment)

      objectLijst = activeExplorer.Selection

      ' Outlook collections start at 1, so an empty selection makes Item(1) throw, which returns
      ' False. Only the first item's type is checked here; later invalid items are skipped inside
      ' the loop.
      Try
        objectIn = objectLijst.Item(Teller1)

        If Not (IsEmail(objectIn) Or IsReport(objectIn) Or IsMeetingItem(objectIn)) Then
          ShowError(m_txtSelectValidItems)
          Return False
        End If
      Catch ex As System.Exception
        LogError(ex, "No valid Selection.Item(1)")
        Return False
      End Try

      If objectIn Is Nothing Then
        LogLog("DragDrop: First object is Nothing. Clear statusscreen...", CLogger.LogCommandType.StandardLog_Command)
        ShowText(m_txtErrorFirstItem)
        Return False
      End If
      ' The limited licences probe Item(Aantal + 1), so for Freeware with Aantal 3 the run checks
      ' Item(4). If a fourth item exists, the whole drop is refused rather than saving part of it.
      ' An out-of-range index throws, which gives Nothing and lets the run continue. Other
      ' unregistered types set Gebruiker and get no limit.
      If LanReg.REG.MailToFileLicense <> LicenseType.Registered Then
        Dim STMsg As String = ""
        Dim Gebruiker As Boolean = False
        If LanReg.REG.MailToFileLicense = LicenseType.Freeware Or LanReg.REG.MailToFileLicense = LicenseType.Tryout Then
          Aantal = 3
          STMsg = LanReg.LAN.ResString(24, ResStringType.RSMsgBoxes, Nothing)
        ElseIf LanReg.REG.MailToFileLicense = LicenseType.OEM Then
          Aantal = 50
          STMsg = LanReg.LAN.ResString(25, ResStringType.RSMsgBoxes, Nothing)
        Else
          Gebruiker = True
        End If
        If Not Gebruiker Then
          Try
            objectIn = objectLijst.Item(Aantal + 1)
          Catch ex As System.Exception
            objectIn = Nothing
          End Try
          If objectIn IsNot Nothing Then
            ShowError(m_txtTooManyItems)
            MsgBox(STMsg, MsgBoxStyle.Information, "MailToFileXL")
            Return False
          End If
        End If
      End If

      ' Items already in the store's Deleted Items folder are never deleted again, and a failed
      ' check also turns deletion off.
      Try
        If (activeExplorer.CurrentFolder.FolderPath = GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems, activeExplorer.CurrentFolder.StoreID, True).FolderPath) Then
          Verwijderen = False
        End If
      Catch ex As System.Exception
        LogError(ex, "DragDrop: (FolderCheck)")
        Verwijderen = False
      End Try

      btnCancel.Enabled = True
      m_Cancel = False
      ' The count is read once, so the loop bound is fixed at the selection size when the run
      ' starts.
      Teller = CInt(objectLijst.count)

      For Teller1 = 1 To Teller
        LogLog("-------------------------------------", CLogger.LogCommandType.StandardLog_Command)
        ' For example, the second of five items shows "Processing item 2/5...". TelVerwerkt also
        ' counts skipped items.
        ShowText(m_txtProcessingItem & (TelVerwerkt + 1).ToString & "/" & Teller.ToString & "...")
        If m_Cancel Then
          btnCancel.Enabled = False
          ShowText("Cancelled")
          Exit For
        End If

        ' If fetching an item fails, the loop ends rather than skipping to the next item.
        Try
          objectIn = objectLijst.Item(Teller1)
        Catch ex As System.Exception
          objectIn = Nothing
        End Try
        If objectIn Is Nothing Then
          LogError("Object is Nothing", -1)
          Exit For
        End If

        LogValue("MailObject.Subject", objectIn.Subject)
        _eofFound = False

        If (IsEmail(objectIn) Or IsReport(objectIn) Or IsMeetingItem(objectIn)) Then
          strPath = ""
          m2f_Mail = New M2F_Mail
          ' A failed Make marks the item as an error, so it is never deleted.
          If m2f_Mail.Make(objectIn, False) Then
            ' A CheckDate failure sets the result True, so the run goes on, and the error True, so
            ' the item stays in Outlook.
            If CheckDate(m2f_Mail) Then
              ' InitMeta fills the metadata from the form, and the three lines after it override
              ' the subject and save flags for drag and drop.
              objProperty = InitMeta(saveOLIntern, copyType,
                                     cboSaveIn.Text) 'Init Property class with data from form
              objProperty.FCCommon.OndwMail = m2f_Mail.MySubject(False)
              objProperty.FCCommon.SaveInOL = BoolToInt(True)
              objProperty.FCCommon.SaveMail = 1
              Dim t1 As Object = Nothing
              Dim mail As M2F_Mail = Nothing
              _Phase2Result = FCBewaar.Phase2(objProperty, t1, m2f_Mail, mail, False, True, True)

              _Phase2Error = False
            Else
              LogLog("DragDrop: CheckDate(EMail) = False!", CLogger.LogCommandType.StandardLog_Command)
              _Phase2Result = True
              _Phase2Error = True
            End If
            LogValue("Phase2Result", _Phase2Result.ToString)
          Else
            LogError("EMail.Make error!!", -1)
            _Phase2Error = True
          End If

          ' Rebuilds the expected file path so it can be checked on disk. Like "" matches only an
          ' empty string, so a non-empty AllowedChars setting lets a non-empty AllowedName replace
          ' the path.
          strPath = m2f_Mail.FilePath & GetFileName(m2f_Mail, "")
          If Not (GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "AllowedChars", "") Like "") Then
            If m2f_Mail.AllowedName <> "" Then
              strPath = m2f_Mail.AllowedName
            End If
          End If
          LogValue("FileFound(" & strPath & ")", FileFound(strPath, ""))
          '
          ' verwijderen van item uit Outlook
          '
          If (Verwijderen And Not (_Phase2Error)) Then
            If FileFound(strPath, "") Then
              Try
                LogLog("DragDrop: try to delete Object", CLogger.LogCommandType.StandardLog_Command)
                objectIn.Delete()
                LogLog("DragDrop: Object deleted", CLogger.LogCommandType.StandardLog_Command)
                Exit Try
              Catch ex As System.Exception
                LogError(ex, "DragDrop: MailItem not deleted!")
              End Try
            Else
              LogLog("DragDrop: File not found. Could not delete", CLogger.LogCommandType.StandardLog_Command)
            End If
          End If
          AddInCode.LogMailItemSaved(m2f_Mail, "DD")
          m2f_Mail = Nothing


          ' A False from Phase2 stops the remaining items at the next pass.
          If Not m_Cancel Then m_Cancel = Not _Phase2Result
        Else
          LogLog("Item " & (TelVerwerkt + 1).ToString & " is not a valid item", CLogger.LogCommandType.StandardLog_Command)
        End If
        ' After a normal save, this checks once more that the file exists and logs it if not.
        If Not m_Cancel And strPath <> "" Then
          If Not _Phase2Error Then
            If Not FileFound(strPath, "") Then
              LogError("The file '" & strPath & "' could not be saved.", 0)
            End If
          End If
        End If
        TelVerwerkt = TelVerwerkt + 1

        ' Enforces the licence limit; with OEM's 50, the run stops after the fiftieth item
        ' processed.
        If (Not (Aantal <= 0)) Then
          If (TelVerwerkt >= Aantal) Then
            Exit For
          End If
        End If

        If (Verwijderen) Then
          If (_eofFound) Then
            LogLog("DragDrop: stop because selection does not have next item", CLogger.LogCommandType.StandardLog_Command)
            Exit For
          End If
        End If
      Next

      ' Adds the used directory to the MRU list and reloads the box so it appears straight away.
      UpdateMRU(cboSaveIn.Text.Trim)
      LoadCombo(Me.cboSaveIn)

      If m_Cancel Then
        ShowText(m_txtCancelled)
      Else
        ShowText(m_txtReady)
      End If
      Return True
    Catch ex As Exception
      ShowText("Error occurred. See logfile for details.")
      LogError(ex, "")
      Return False
    Finally
      ' Clears up any M2F_Mail left over when an exception interrupts an item; on the normal path
      ' it is already set to Nothing.
      btnCancel.Enabled = False
      If m2f_Mail IsNot Nothing Then
        KillM2F_Mail(m2f_Mail)
      End If
      LogMethodTrace("ProcessRunDragDrop", False)
    End Try
  End Function

#Region "New"

  ''' <summary>
  ''' Reads the "|"-separated folder list from the user settings and sorts it only when MRUSort is
  ''' "true", in any case. Only entries shaped like a drive path (second and third characters ":\")
  ''' or a UNC path ("\\") are listed.
  ''' </summary>
  Private Sub LoadCombo(ByVal cboControl As ComboBox)
    Try
      Dim MRU As List(Of String) = RegToList(M2FRegType.MailToFile_USER_SETTINGS, "MRUFolderList", "|", "")

      If (GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "MRUSort", "").ToLower = "true") Then
        MRU.Sort()
      End If
      With cboControl
        Dim j As Integer = .Width
        Dim i As Integer = 0
        Dim k As Integer = 0
        Dim str As String = ""
        .Items.Clear()
        For i = 0 To MRU.Count - 1
          str = MRU(i)
          If (str.Substring(1, 2) = ":\" Or str.StartsWith("\\")) Then
            .Items.Add(str)
            ' The drop-down grows to the widest entry and never shrinks below the box. For
            ' example, a 200-pixel box with a 340-pixel path gets a 340-pixel drop-down.
            k = TextRenderer.MeasureText(str, .Font).Width
            If (k > j) Then
              j = k
            End If
          End If
        Next
        Try
          .DropDownWidth = j
        Catch ex As Exception
          LogError(ex, "Error assigning Drag n Drop Combo.DropDownWidth (MRUFolderList)")
        End Try

      End With

    Catch ex As Exception
      LogError(ex, "frmDragDrop_Load")
    End Try
  End Sub

#End Region
End Class
