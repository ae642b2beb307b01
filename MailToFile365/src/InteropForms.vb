' Drives the add-in's dialog forms from Outlook code. Each Run method first makes sure its form
' object exists through InteropFormAvailable, fills captions from the language tables (LAN), and
' takes current values from globals, stored settings (REG, GetM2FRegINIValue) or an FCMeta record.
' It then shows the form and copies the user's choices back. Form instances are created lazily and
' kept in module fields, so the same object is reused across calls, and some methods set captions
' only once per process. Save dialogs use ConstructPath, HigherFolder and CheckPermissie to pick a
' start folder and to probe write access with a temporary file. Helpers also resolve Outlook
' folders by entry ID, obtain window handles, offer to create missing directories and read the
' maximum name length setting.
Imports System.IO
Imports Microsoft.Office.Interop

Module InteropForms
#Region " Declarations"
    ''' <summary>
    ''' Each form field stays Nothing until InteropFormAvailable creates it for the matching M2FForm
    ''' value; after that the same instance is reused by every later call.
    ''' </summary>
    Public frmMany2File As clsManyToFile
    Public frmLegacy As clsLecagy
    Public frmLicense As clsLicenseInfo
    Public frmRegistration As clsRegistration
    Public frmOptionsNET As clsOptions
    Public frmDialogs As clsDialogs
    Public frmInfoScreen As clsInfoScreen
    Public frmInteractor As clsInteractor
    Public frmBackup As clsBackup
    Public frmDragNDrop As frmDragDrop
    Public frmAutoArchive As clsAutoArchive
    Public frmArchiveRule As clsArchiveRule
    ''' <summary>
    ''' Name of the probe file that hasPermission writes into a target folder and deletes again to
    ''' test write access.
    ''' </summary>
    Private Const M2F_TempFile As String = "M2F.tmp"
    ''' <summary>
    ''' Last drag-drop form state; when Restore is True, RunDragDropNET reuses DropPath, KeepInOL
    ''' and SaveAtts instead of the stored defaults.
    ''' </summary>
    Friend DDData As DragDropFormData
    ''' <summary>
    ''' Fallback text used by MakeWillBePathMsg when the localized template lacks any of its $1 to
    ''' $5 placeholders or building it fails.
    ''' </summary>
    Friend m_WillBePathMsgDefault As String = "Directory does not exist. Make directory?"


    Friend Structure DragDropFormData
        Dim DropPath As String
        Dim KeepInOL As Boolean
        Dim SaveAtts As Boolean
        Dim Restore As Boolean
    End Structure
#End Region

#Region " Enumerations"
    ''' <summary>
    ''' Selects which form InteropFormAvailable makes sure exists; each Run method passes its own
    ''' value before touching its form field.
    ''' </summary>
    Public Enum M2FForm As Integer
        Many2File = 1
        Legacy = 2
        License = 3
        Registration = 4
        Options = 5
        Dialogs = 6
        M2FInfo = 7
        Interact = 8
        Backup = 9
        DragDrop = 10
        AutoArchive = 11
        ArchiveRule = 12
    End Enum

    ''' <summary>
    ''' Tells ConstructPath which stored folder set to build from; NoSourceProvided lets the
    ''' UseFldr, UseKlPr, UseCorr and UseFavs flags decide.
    ''' </summary>
    Private Enum PathSource As Integer
        NoSourceProvided = 0
        Correspondentie = 1
        KlantProject = 2
        AndereFolder = 3
        ShortcutFldr = 4
    End Enum
#End Region

#Region " Methods"
    ''' <summary>
    ''' Shows the many-to-file form and, on OK, exports an Outlook folder. Period settings are read
    ''' from and written back to the globals pPeriod, pPeriodFrom and pPeriodTill. The Windows
    ''' target folder is kept in the user settings under Many2FileSaveFolder, so the next run starts
    ''' where the last one ended.
    ''' </summary>
    Public Sub RunManyToFileNET()
        Try
            LogMethodTrace("RunManyToFileNET")
            If Not InteropFormAvailable(M2FForm.Many2File) Then
                Exit Sub
            End If
            With frmMany2File
                LogLog("Taal")

                .SimpleFolderBrowser = UseSimpleFldbrws
                .FormTitle = LAN().ResString(57)
                .OutlookFolderButton = LAN().ResString(8)
                .OKBtn = LAN().ResString(58)
                .CancelBtn = LAN().ResString(47)

                .OutlookFolderLabel = LAN().ResString(60)
                .OutlookSubfoldersCheckbox = LAN().ResString(68)
                .WindowsFolderLabel = LAN().ResString(61)

                .BrowseFolderCaption = LAN().ResString(112)
                .AttachmentsSaveCheckbox = LAN().ResString(53)
                .AttachmentsSaveTooltip = LAN().ResString(150)

                .PeriodCheckbox = LAN().ResString(180)
                .PeriodFromLabel = LAN().ResString(181)
                .PeriodTillLabel = LAN().ResString(182)

                .ExternalErrorMsg = LAN().ResString(7, ILang.ResStringType.RSMsgBoxes)
                .InvalidPathErrorMsg = LAN().ResString(11, ILang.ResStringType.RSMsgBoxes)
                .PathTooLongErrorMsg = LAN().ResString(87, ILang.ResStringType.RSMsgBoxes)
                ' The Outlook-folder button caption is inserted into this message with its
                ' ampersand removed, so the accelerator marker does not appear in the text.
                .InvalidOutlookFolderMsg = LAN().ResString(9, ILang.ResStringType.RSMsgBoxes, MyReplace(LAN().ResString(8), "&", "", CompareMethod.Binary))

                .RangeFromLabel = LAN().ResString(181)
                .RangeTillLabel = LAN().ResString(182)
                .RangeLabel = "Range"
                ' The range controls appear only when the ManyToFileRange setting reads true in
                ' any letter case. The default CStr(False) lowers to false, so the controls stay
                ' hidden when the setting is absent.
                .RangeVisible = (GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "ManyToFileRange", CStr(False)).ToLower = "true")

                LogLog("Waarden")
                .PeriodChecked = pPeriod
                .PeriodDateFrom = pPeriodFrom
                .PeriodDateTill = pPeriodTill
                .IncludeSubfolders = True
                .AttachmentsSave = False
                .WindowsFolderPath = GetM2FRegINIValue(M2FRegType.MailToFile_USER_SETTINGS, "Many2FileSaveFolder", "")
                ' Initialize runs after all captions and values are assigned and before
                ' ShowDialog, which blocks until the user closes the form.
                .Initialize()
                .ShowDialog()

                If .OK Then
                    LogLog("OK pressed")
                    LogValue(".PickedFolderInfo", .PickedFolderInfo)
                    LogValue("WindowsFolderPath", .WindowsFolderPath)
                    ' The folder is stored before the export starts, so it is remembered even if
                    ' the export itself fails.
                    SetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "Many2FileSaveFolder", .WindowsFolderPath)

                    pPeriod = CBool(.PeriodChecked)
                    pPeriodFrom = .PeriodDateFrom
                    pPeriodTill = .PeriodDateTill
                    pSaveAtts = .AttachmentsSave
                    pIncludeSubdirs = .IncludeSubfolders
                    LogValue("IncludeSubfolders", CStr(.IncludeSubfolders))

                    LogValue("PeriodChecked", .PeriodChecked.ToString)
                    If CBool(.PeriodChecked) Then
                        LogValue("PeriodDateFrom", .PeriodDateFrom)
                        LogValue("PeriodDateTill", .PeriodDateTill)
                    End If

                    LogValue("Save Attachments", .AttachmentsSave.ToString)

                    ' Cleared before the export so an interruption flag left by an earlier run
                    ' does not affect this one.
                    VeelToFileInterrupted = False

                    ' PickedFolder is a shared variable filled from the form's name;path;entryID
                    ' string; a Nothing result is only logged here.
                    PickedFolder = GetPickedFolder(.PickedFolderInfo)

                    If PickedFolder Is Nothing Then
                        Logger.ErrorR("PickedFolder Is Nothing!", -110)
                    End If

                    LogValue("Include Subdirectories", pIncludeSubdirs.ToString)


                    LogValue(".RangeVisible", .RangeVisible.ToString)
                    LogValue(".RangeChecked", .RangeChecked.ToString)
                    ' A range is passed only when the range controls were shown and ticked. In
                    ' that case nothing is exported unless the folder was resolved. In every other
                    ' case SaveMAPIFolder receives empty folder path and range strings.
                    If .RangeVisible And .RangeChecked Then
                        LogValue("RangeFrom", .RangeStart)
                        LogValue("RangeTill", .RangeEnd)
                        If PickedFolder IsNot Nothing Then SaveMAPIFolder(.WindowsFolderPath, BoolToLong(True), PickedFolder.FolderPath, .RangeStart, .RangeEnd)
                    Else
                        SaveMAPIFolder(.WindowsFolderPath, BoolToLong(True), "", "", "")
                    End If


                    ' Like with an empty pattern matches only the empty string, so this logs any
                    ' error text the form left behind.
                    If Not .ErrorMsg Like "" Then
                        Logger.ErrorR(.ErrorMsg, -617)
                    End If
                End If
            End With
        Catch ex As Exception
            LogError(ex)
        Finally
            LogMethodTrace("RunManyToFileNET", False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when the form cannot be created or an exception occurs; cancelling the
    ''' dialog still returns True. The Fast and Files choices persist between runs in pLegacyFast
    ''' and pLegacyCheckFiles.
    ''' </summary>
    Public Function RunLegacyNET() As Boolean
        Try
            If Not InteropFormAvailable(M2FForm.Legacy) Then Return False
            LogMethodTrace("RunLegacyNET")
            With frmLegacy
                .SimpleFolderBrowser = UseSimpleFldbrws
                .FormTitle = LAN().ResString(67, ILang.ResStringType.RSCaptions)
                .WindowsFolderLabel = LAN().ResString(138)
                .BrowseFolderCaption = LAN().ResString(112)
                .FastLabel = LAN().ResString(231)
                .FilesLabel = LAN().ResString(51, ILang.ResStringType.RSConstants)
                .AttachmentsSaveLabel = LAN().ResString(53)
                .AttachmentsSaveTooltip = LAN().ResString(150)
                .SubdirsLabel = LAN().ResString(68)
                .OKBtn = LAN().ResString(58)
                .CancelBtn = LAN().ResString(47)
                .InvalidPathErrorMsg = LAN().ResString(11, ILang.ResStringType.RSMsgBoxes)
                .NotFoundErrorMsg = LAN().ResString(10, ILang.ResStringType.RSMsgBoxes)
                .ExternalErrorMsg = LAN().ResString(7, ILang.ResStringType.RSMsgBoxes)

                ' LegacyAttachmnts is forced to False both before the form is shown and after OK,
                ' so the attachment checkbox always opens cleared and its state is not carried
                ' into the legacy run.
                LegacyAttachmnts = False
                .AttachmentsSave = LegacyAttachmnts

                .Fast = pLegacyFast
                .Files = pLegacyCheckFiles
                .Initialize()
                .ShowDialog()

                If .OK Then
                    pLegacyFast = .Fast
                    pLegacyCheckFiles = .Files
                    LegacyAttachmnts = False
                    ' Settings are re-read before DoLegacy, which decides from the chosen folder
                    ' whether RunLegacy runs; RunLegacy also receives the Subdirs choice.
                    InitReadRegistry()
                    If DoLegacy(.WindowsFolderPath) Then
                        RunLegacy(.WindowsFolderPath, .Subdirs)
                    End If
                End If
            End With

            Return True
        Catch ex As Exception
            LogError(ex)
            Return False
        Finally
            LogMethodTrace("RunLegacyNET", False)
        End Try
    End Function

    ''' <summary>
    ''' Shows the licence text file named by LicenseFile in a modal form. Returns True when the form
    ''' reports no error text. Returns False when it reports an error, when the form cannot be
    ''' created, or when a runtime error jumps to L0, which logs the error and leaves the default
    ''' False.
    ''' </summary>
    Public Function RunLicenseScreenNET(ByRef LicenseFile As String) As Boolean
        On Error GoTo L0
        ' This early return happens before the trace entry, so a missing form leaves no enter and
        ' leave pair in the trace.
        If Not InteropFormAvailable(M2FForm.License) Then Return False

        LogMethodTrace("RunLicenseScreenNET")

        With frmLicense
            .FormTitle = LAN.ResString(162)
            .ExitBtn = LAN.ResString(163)
            .LicenseTextFile = LicenseFile
            .ShowDialog()

            If Not .ErrMsg Like "" Then
                Logger.ErrorR("RunLicenseScreenNET: " & .ErrMsg, -123)
                RunLicenseScreenNET = False
            Else
                RunLicenseScreenNET = True
            End If
        End With
        LogMethodTrace("RunLicenseScreenNET", False)
        Exit Function
L0:     Logger.ErrorR(Err.Description, Err.Number)
        LogMethodTrace("RunLicenseScreenNET", False)
    End Function

    ''' <summary>
    ''' Current registration values are saved with RegSaveValues before the dialog and restored when
    ''' it is cancelled or reports an error, so a cancelled or failed registration leaves the
    ''' earlier values in place.
    ''' </summary>
    Public Function RunRegistrationScreenNET() As Boolean

        On Error GoTo L0
        If Not InteropFormAvailable(M2FForm.Registration) Then Return False

        LogMethodTrace("RunRegistrationScreenNET")

        RegSaveValues()
        With frmRegistration
            .FormTitle = LAN.ResString(104)
            .NameLabelCaption = LAN.ResString(105)
            .RegKeyLabelCaption = LAN.ResString(106)
            .OKButtonLabel = LAN.ResString(107)
            .CancelButtonLabel = LAN.ResString(108)
            .AccountInfo = DefaultAccountInfo()
            .MailToFileVersion = CurrentAppVersion()
            ' Prefills the name box from the stored RegINaam setting, with an empty default.
            .txtName.Text = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "RegINaam", "")
            .ShowDialog()
            If Not .OK Then RegRestoreValues()


            If Not .ErrMsg Like "" Then
                Logger.ErrorR(.ErrMsg, -125)
                ' This restore can follow the one above when a cancelled dialog has also set
                ' ErrMsg.
                RegRestoreValues()
                RunRegistrationScreenNET = False
                LogMethodTrace("RunRegistrationScreenNET", False)
                Exit Function
            End If
        End With

        LogMethodTrace("RunRegistrationScreenNET", False)

        Return True

L0:     Logger.ErrorR(Err.Description, Err.Number)
        LogMethodTrace("RunRegistrationScreenNET", False)
    End Function

    ''' <summary>
    ''' Shows the auto-archive form with a fixed English title; returns False only when creating or
    ''' showing it throws.
    ''' </summary>
    Public Function RunAutoArchive() As Boolean

        Try
            If Not InteropFormAvailable(M2FForm.AutoArchive) Then Return False

            LogMethodTrace("RunAutoArchive")

            With frmAutoArchive
                .SimpleFolderBrowser = UseSimpleFldbrws
                .FormTitle = "Auto Archive"
                .Initialize()
                .ShowDialog()
            End With
            Return True
        Catch ex As Exception
            LogError(ex)
            Return False
        Finally
            LogMethodTrace("RunAutoArchive", False)
        End Try
    End Function

    ''' <summary>
    ''' The static frmOptionsSet makes the caption and tooltip block run once per process, because
    ''' the options form instance is kept and reused. Dropdown lists and selected indexes are
    ''' refilled on every call, so they reflect the current settings.
    ''' </summary>
    Public Function RunOptionsScreenNET() As Boolean
        Static frmOptionsSet As Boolean

        Try
            If Not InteropFormAvailable(M2FForm.Options) Then Return False

            LogMethodTrace("RunOptionsScreenNET")

            With frmOptionsNET

                If Not frmOptionsSet Then
                    .FormTitle = LAN().ResString(210)
                    .SimpleFolderBrowser = UseSimpleFldbrws

                    LogValue("SetValues", "False")

                    .gbxOLSettingsCaption = LAN().ResString(37, ILang.ResStringType.RSConstants)
                    .lblSaveScreenCaption = LAN().ResString(95)
                    .cboSaveScreenTooltip = LAN().ResString(145)
                    .lblActionOnSendCaption = LAN().ResString(91)
                    .cboActionOnSendTooltip = LAN().ResString(146)
                    .lblSaveInOLCaption = LAN().ResString(93)
                    .cboSaveInOLTooltip = LAN().ResString(147)
                    .lblInitialSelectionCaption = LAN().ResString(45, ILang.ResStringType.RSConstants)
                    .gbxSaveSettingsCaption = LAN().ResString(38, ILang.ResStringType.RSConstants)
                    .lblDateFirstCaption = LAN().ResString(141)
                    .cboDateFirstTooltip = LAN().ResString(148)
                    .lblDatePrefixCaption = LAN().ResString(183)
                    .txtDatePrefixTooltip = LAN().ResString(184)
                    .lblJolietStorageCaption = LAN().ResString(89)
                    .cboJolietStorageTooltip = LAN().ResString(149)
                    .lblAttachSeparateCaption = LAN().ResString(92)
                    .cboAttachSeparateTooltip = LAN().ResString(150)
                    .lblRenameAttachmentsCaption = LAN().ResString(90)
                    .cboRenameAttachmentsTooltip = LAN().ResString(151)
                    .gbxSaveLocationsCaption = LAN().ResString(39, ILang.ResStringType.RSConstants)
                    .lblSaveLocationCaption = LAN().ResString(193)
                    .btnBrowseCaption = LAN().ResString(102)
                    .btnOKCaption = LAN().ResString(58)
                    .btnCancelCaption = LAN().ResString(72)
                    .ShortcutTooltip = LAN().ResString(47, ILang.ResStringType.RSConstants)
                    .BrowseFolderCaption = LAN().ResString(112)
                    ' Four error texts, one per save folder, joined with semicolons in the same
                    ' order as cboDirsValues: strings 99, 100, 188 and 101.
                    .DirsErrorMsgs = LAN().ResString(34, ILang.ResStringType.RSErrors, LAN().ResString(99)) & ";" & LAN().ResString(34, ILang.ResStringType.RSErrors, LAN().ResString(100)) & ";" & LAN().ResString(34, ILang.ResStringType.RSErrors, LAN().ResString(188)) & ";" & LAN().ResString(34, ILang.ResStringType.RSErrors, LAN().ResString(101))
                    ' Builds one multi-line message: the prefix error, then a line listing the
                    ' allowed characters from ValidDateChars, then a closing hint after a blank
                    ' line.
                    .PrefixErrMsg = LAN().ResString(44, ILang.ResStringType.RSErrors, LAN().ResString(183)) & vbCrLf & " " & LAN().ResString(69, ILang.ResStringType.RSMsgBoxes) & vbCrLf & " " & ValidDateChars() & vbCrLf & vbCrLf & LAN().ResString(201, ILang.ResStringType.RSMsgBoxes)
                    .LocationErrMsg = LAN().ResString(83, ILang.ResStringType.RSMsgBoxes, LAN().ResString(101))
                    frmOptionsSet = True
                End If
                .ShowLanguage = REG().ShowLanguage
                ' The list order is ConfigKeyValue1, 3, 2, 4, and the index chosen further down
                ' follows that order, so ConfigKeyValue3 maps to entry 1 and ConfigKeyValue2 to
                ' entry 2.
                .cboSaveScreenValues = ConfigKey2DisplayString(REG().ConfigKeyValue1) & ";" & ConfigKey2DisplayString(REG().ConfigKeyValue3) & ";" & ConfigKey2DisplayString(REG().ConfigKeyValue2) & ";" & ConfigKey2DisplayString(REG().ConfigKeyValue4)

                If REG().ShowLanguage Then
                    ' Five language codes in index order, 0 for NL through 4 for PL;
                    ' cboLanguageIndex takes LAN().Language directly, the same numbering
                    ' theLicenseFile uses.
                    .cboLanguageValues = "NL;EN;DE;FR;PL"
                    .cboLanguageIndex = LAN().Language
                End If

                .cboActionOnSendValues = LAN().ResString(39) & ";" & LAN().ResString(142)
                .cboSaveInOLValues = LAN().ResString(16, ILang.ResStringType.RSConstants) & ";" & LAN().ResString(17, ILang.ResStringType.RSConstants) & ";" & LAN().ResString(18, ILang.ResStringType.RSConstants)
                .cboInitialSelectionValues = LAN().ResString(46, ILang.ResStringType.RSConstants) & ";" & LAN().ResString(99) & ";" & LAN().ResString(100) & ";" & LAN().ResString(188) & ";" & LAN().ResString(101) & ";" & LAN().ResString(212)
                .cboDateFirstValues = LAN().ResString(40, ILang.ResStringType.RSConstants) & ";" & LAN().ResString(41, ILang.ResStringType.RSConstants) & ";" & LAN().ResString(44, ILang.ResStringType.RSConstants)
                .txtDatePrefixValue = REG().PrefixDate
                .cboJolietStorageValues = LAN().ResString(42, ILang.ResStringType.RSConstants) & ";" & LAN().ResString(43, ILang.ResStringType.RSConstants)
                .cboAttachSeparateValues = LAN().ResString(22, ILang.ResStringType.RSConstants) & ";" & LAN().ResString(23, ILang.ResStringType.RSConstants) & ";" & LAN().ResString(24, ILang.ResStringType.RSConstants)
                .cboRenameAttachmentsValues = LAN().ResString(143) & ";" & LAN().ResString(144)
                .cboDirsValues = LAN().ResString(99) & ";" & LAN().ResString(100) & ";" & LAN().ResString(188) & ";" & LAN().ResString(101)

                .cboActionOnSendIndex = 1 - BoolToLong(REG().ActionOnSend)
                ' Behouden is compared case-sensitively: BehoudenValue1 selects the third entry
                ' (index 2), BehoudenValue2 the second, and anything else the first.
                If StrComp(REG().Behouden, REG().BehoudenValue1, CompareMethod.Binary) = 0 Then
                    .cboSaveInOLIndex = 2
                ElseIf StrComp(REG().Behouden, REG().BehoudenValue2, CompareMethod.Binary) = 0 Then
                    .cboSaveInOLIndex = 1
                Else
                    .cboSaveInOLIndex = 0
                End If

                ' Six initial-selection entries are listed above, so only 0 to 5 are accepted; any
                ' other stored value, such as 7 or -1, falls back to entry 0.
                If CShort(REG().InitialSelection) >= 0 And CShort(REG().InitialSelection) <= 5 Then
                    .cboInitialSelectionIndex = CShort(REG().InitialSelection)
                Else
                    .cboInitialSelectionIndex = 0
                End If

                ' UsePrefix overrides DateFirst and selects the third date entry; otherwise the
                ' index comes from the DateFirst flag through BoolToLong.
                If REG().UsePrefix Then
                    .cboDateFirstIndex = 2
                Else
                    .cboDateFirstIndex = BoolToLong(REG().DateFirst)
                End If

                Dim MaxLen As Short = GetMaxLen()
                ' A MaxLenCustom setting of true, in any letter case, disables the length control
                ' on the form.
                Dim MaxLenDisabled As Boolean = (GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "MaxLenCustom", "false").ToLower = "true")
                ' GetMaxLen never returns less than 30. A length of 64 or less selects the second
                ' storage entry and anything larger selects the first, so the default of 100 gives
                ' index 0.
                If MaxLen <= 64 Then .cboJolietStorageIndex = 1 Else .cboJolietStorageIndex = 0

                .MaxLenEnabled = Not MaxLenDisabled

                ' Attachment mode maps in list order: AttachmentsOpslaanValue1 to 0,
                ' AttachmentsOpslaanValue2 to 1, and any other value to 2.
                If StrComp(REG().AttachmentsOpslaan, REG().AttachmentsOpslaanValue1, CompareMethod.Binary) = 0 Then
                    .cboAttachSeparateIndex = 0
                ElseIf StrComp(REG().AttachmentsOpslaan, REG().AttachmentsOpslaanValue2, CompareMethod.Binary) = 0 Then
                    .cboAttachSeparateIndex = 1
                Else
                    .cboAttachSeparateIndex = 2
                End If

                .cboRenameAttachmentsIndex = 1 - BoolToLong(REG().HernoemAttachments)
                ' Pipe-separated in the order KlPr, Corr, shortcut folder, Fldr, the same order as
                ' cboDirsValues and DirsErrorMsgs.
                .SaveDirs = REG().RootKlPr & "|" & REG().RootCorr & "|" & GetShortcutFolder() & "|" & REG().RootFldr

                ' Compared without regard to case; if ConfigKey matches none of the four values,
                ' cboSaveScreenIndex is not assigned here.
                If StrComp(REG().ConfigKey, REG().ConfigKeyValue1, CompareMethod.Text) = 0 Then
                    .cboSaveScreenIndex = 0
                ElseIf StrComp(REG().ConfigKey, REG().ConfigKeyValue3, CompareMethod.Text) = 0 Then
                    .cboSaveScreenIndex = 1
                ElseIf StrComp(REG().ConfigKey, REG().ConfigKeyValue2, CompareMethod.Text) = 0 Then
                    .cboSaveScreenIndex = 2
                ElseIf StrComp(REG().ConfigKey, REG().ConfigKeyValue4, CompareMethod.Text) = 0 Then
                    .cboSaveScreenIndex = 3
                End If

                ' For licence values 4096, 4 and 2, the fourth folder entry is preselected and
                ' RootFldr is shown as its path. Other licences select entry 0, with AllowMsg off
                ' while the index is set. AllowMsg is True again for both branches before
                ' Initialize.
                If REG().MailToFileLicense = 4096 Or _
                    REG().MailToFileLicense = 4 Or _
                    REG().MailToFileLicense = 2 Then
                    .cboDirsIndex = 3
                    .txtPathValue = REG().RootFldr
                Else
                    .AllowMsg = False
                    .cboDirsIndex = 0
                End If

                .AllowMsg = True

                .Initialize()
                .ShowDialog()
                ' TOSeen is set after the dialog closes, and only for licence value 4096.
                If REG().MailToFileLicense = 4096 Then REG().TOSeen = True
                If Not .ErrorMsg Like "" Then
                    Logger.ErrorR(.ErrorMsg, -765)
                End If

            End With
            Return True
        Catch ex As Exception
            Logger.ErrorR(ex.Message, ex.HResult)
            Return False
        Finally
            LogMethodTrace("RunOptionsScreenNET", False)
        End Try
    End Function

    ''' <summary>
    ''' Asks where to save a mail and writes the outcome into Meta.FCOutput (Save, DontSave, Path)
    ''' and Meta.FCCommon (MapFldr, OndwMail, SaveAtt). The method uses a file-save dialog for a
    ''' single mail and a folder browser otherwise. On the way out UseFldr is set and UseCorr and
    ''' UseKlPr are cleared, so later path building uses MapFldr. Returns False only when the
    ''' dialogs object cannot be created.
    ''' </summary>
    Public Function RunSimpleSaveNET(ByRef Meta As FCMeta, Optional ByRef M2FMail As M2F_Mail = Nothing) As Boolean
        Dim Create50 As Boolean ' Dialoogboodschap over niet bestaande folder
        Dim Fout As Boolean
        Dim Positie As Short
        Dim FilterString As String
        Dim InitDir As String
        Dim FilFltrIx As Short
        Dim Use50Dialog As Boolean

        If Not InteropFormAvailable(M2FForm.Dialogs) Then Return False

        LogMethodTrace("RunSimpleSaveNET")
        ' The handler is installed after the availability check, so only errors from this point on
        ' reach L0.
        On Error GoTo L0

        With Meta.FCInput

            ' The file dialog is used when simple-save and a single mail coincide, or for a single
            ' mail when the file-save dialog is enabled and the form is not in reply/forward mode.
            If (.UseSS And .OneMail) Then
                Use50Dialog = True
            Else
                Use50Dialog = (.OneMail And .UseFSDlg And Not .ShowReFw)
            End If
        End With
        If Use50Dialog Then
            LogLog("SimpleSaveNET: FileSaveAs-dialoog")
            If Meta.FCInput.FilFltrDesc Like "" Then
                FilterString = LAN().ResString(13, ILang.ResStringType.RSConstants)
            Else
                FilterString = Meta.FCInput.FilFltrDesc
            End If
            ' The filter format is description|pattern, with *.msg as the default pattern; with
            ' ShowAtt a second description|*.msg pair is appended. FilFltrIx = SaveAtt + 1 selects
            ' the first pair for SaveAtt 0 and the second for SaveAtt 1, and the SaveAtt
            ' assignment after the dialog reverses this.
            FilterString = FilterString & "|"
            If Meta.FCInput.FilFltr Like "" Then FilterString = FilterString & "*.msg" Else FilterString = FilterString & Meta.FCInput.FilFltr
            If Meta.FCInput.ShowAtt Then
                FilterString = FilterString & "|" & LAN().ResString(14, ILang.ResStringType.RSConstants) & "|*.msg"
                FilFltrIx = Meta.FCCommon.SaveAtt + 1
            Else
                FilFltrIx = 0
            End If
            If Meta.ItemSending Then
                frmDialogs.FileSaveDialogTitle = LAN().ResString(88)
            Else
                frmDialogs.FileSaveDialogTitle = LAN().ResString(54)
            End If
            With Meta.FCCommon
                LogValue(".UseFldr", CStr(.UseFldr))
                ' With UseFldr the stored MapFldr is used as it is; otherwise ConstructPath picks
                ' the source from the Use flags.
                If .UseFldr Then
                    .MapFldr = ConstructPath(Meta, PathSource.AndereFolder)
                Else
                    .MapFldr = ConstructPath(Meta)
                End If
                LogValue(".MapFldr ", .MapFldr)

                frmDialogs.FileSaveFileFilter = FilterString
                frmDialogs.FileSaveFilterIndex = FilFltrIx
                ' The subject passes through FilterFileASCII before it becomes the proposed file
                ' name.
                frmDialogs.FileSaveFileName = FilterFileASCII(.OndwMail)
                frmDialogs.FileSaveInitialPath = .MapFldr
                ' If the start folder is missing, the user is asked. On yes the dialog opens in
                ' the nearest existing parent found by HigherFolder; on no nothing is shown and
                ' the save is treated as declined.
                If isFolder(frmDialogs.FileSaveInitialPath) Then
                    Create50 = True
                Else
                    ' Splitting on the %&^ marker gives a four-element array, the path followed by
                    ' three line breaks, which serves as the message arguments.
                    Create50 = (MsgBox(LAN().ResString(34, ILang.ResStringType.RSMsgBoxes, Split(frmDialogs.FileSaveInitialPath & "%&^" & vbCrLf & "%&^" & vbCrLf & "%&^" & vbCrLf, "%&^")), vbYesNo + vbQuestion) = vbYes)
                    If Create50 Then
                        frmDialogs.FileSaveInitialPath = HigherFolder(frmDialogs.FileSaveInitialPath)
                    End If
                End If
                If Create50 Then
                    ' Write access is probed on the start folder before the dialog and on the
                    ' chosen file path afterwards; either failure ends in the DontSave branch.
                    If CheckPermissie(frmDialogs.FileSaveInitialPath) Then
                        Fout = frmDialogs.ShowFileSave()
                    Else
                        Fout = False
                    End If
                End If
                If Fout Then Fout = CheckPermissie(frmDialogs.FileSaveSelectedPath)
                If Fout Then
                    On Error GoTo L0
                    .OndwMail = frmDialogs.FileSaveFileName
                    ' Reduces the chosen file name to a subject. A trailing .msg is cut, the part
                    ' after the last backslash is kept, and the text is cut before the first
                    ' case-insensitive occurrence of localized marker string 5 or 6, then
                    ' right-trimmed. For example C:\Mail\Offer.msg becomes Offer.
                    If Right(.OndwMail, Len(".msg")) Like ".msg" Then .OndwMail = Left$(.OndwMail, Len(.OndwMail) - Len(".msg"))
                    Positie = InStrRev(.OndwMail, "\")
                    If Positie > 0 Then .OndwMail = Mid$(.OndwMail, Positie + 1)
                    Positie = InStr(UCase(.OndwMail), UCase(LAN().ResString(5, ILang.ResStringType.RSConstants)))
                    If Positie > 0 Then .OndwMail = RTrim(Left(.OndwMail, Positie - 1))
                    Positie = InStr(UCase(.OndwMail), UCase(LAN().ResString(6, ILang.ResStringType.RSConstants)))
                    If Positie > 0 Then .OndwMail = RTrim(Left(.OndwMail, Positie - 1))
                    ' Maps the filter choice back to SaveAtt: the first filter gives 0 and the
                    ' second gives 1.
                    .SaveAtt = (frmDialogs.FileSaveFilterIndex - 1)
                    .MapFldr = GetDir(frmDialogs.FileSaveSelectedPath)
                    With Meta.FCOutput
                        .Cancel = False
                        .DontSave = False
                        .Save = True
                        .Path = frmDialogs.FileSaveSelectedPath
                    End With
                Else
                    .MapFldr = ""
                    With Meta.FCOutput
                        .Cancel = False
                        .DontSave = True
                        .Save = False
                    End With
                End If
            End With
        Else
            LogLog("SimpleSaveNET: 'Browse for Folder'-dialoog")
            InitDir = Meta.FCCommon.RootFldr
            ' With no RootFldr the constructed path is tried. ConstructPath returns a lone
            ' backslash when no source applies, so both an empty result and a lone backslash fall
            ' back to the user's Documents folder.
            If InitDir Like "" Then
                If Meta.FCCommon.UseFldr Then
                    InitDir = ConstructPath(Meta, PathSource.AndereFolder)
                Else
                    InitDir = ConstructPath(Meta)
                End If
                If InitDir Like "" OrElse InitDir = "\" Then InitDir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
            End If
            frmDialogs.BrowseDirTitle = LAN().ResString(54)
            frmDialogs.BrowseDirSelectedPath = InitDir
            ' On OK the chosen folder becomes MapFldr and FCOutput.Path; on cancel MapFldr is
            ' cleared and DontSave is set.
            If frmDialogs.ShowBrowseDirs() Then
                Meta.FCCommon.MapFldr = GetDir(frmDialogs.BrowseDirSelectedPath)
                With Meta.FCOutput
                    .Cancel = False
                    .DontSave = False
                    .Save = True
                    .Path = frmDialogs.BrowseDirSelectedPath
                End With
            Else
                Meta.FCCommon.MapFldr = ""
                With Meta.FCOutput
                    .Cancel = False
                    .DontSave = True
                    .Save = False
                End With
            End If
        End If

        ' Runs for both dialog kinds and for both outcomes.
        With Meta.FCCommon
            .UseCorr = False
            .UseFldr = True
            .UseKlPr = False
        End With
        LogMethodTrace("RunSimpleSaveNET", False)

        Return True
' Error 5 is cleared, after which the method logs again and returns True. Any other error resumes
' at the statement after the failing one, so processing continues with whatever values were
' already set.
L0:
        Logger.ErrorR("RunSimpleSaveNET Error1: " & vbCrLf & Err.Description, Err.Number)
        If Err.Number = 5 Then
            Err.Clear()
        Else
            Resume Next
        End If
        Logger.ErrorR("RunSimpleSaveNET Error2: " & vbCrLf & Err.Description, Err.Number)
        LogMethodTrace("RunSimpleSaveNET (Error2)", False)
        Return True
    End Function

    ''' <summary>
    ''' Shows the modal info form with the two text lines and the register-label visibility taken
    ''' from Meta.FCInput.Nag. A runtime error is logged and the function returns its default False.
    ''' </summary>
    Public Function RunInfoScreenNET(ByRef Meta As FCMeta, Optional ByRef M2FMail As M2F_Mail = Nothing) As Boolean

        If Not InteropFormAvailable(M2FForm.M2FInfo) Then Return False

        LogMethodTrace("RunInfoScreenNET")

        On Error GoTo L0
        With Meta.FCInput
            frmInfoScreen.LicenseeText = .Nag.Line1
            frmInfoScreen.LicenseDataText = .Nag.Line2
            frmInfoScreen.RegisterVisible = .Nag.RegisterLbl
            frmInfoScreen.ShowDialog()
        End With

        LogMethodTrace("RunInfoScreenNET", False)
        Return True

L0:
        Logger.ErrorR(Err.Description, Err.Number)
        LogMethodTrace("RunInfoScreenNET", False)
    End Function

    ''' <summary>
    ''' Opens the drag-and-drop form modelessly with Show, so this method returns while the form
    ''' stays open.
    ''' </summary>
    Public Sub RunDragDropNET()

        Try
            LogMethodTrace("RunDragDropNET")
            If Not InteropFormAvailable(M2FForm.DragDrop) Then Exit Sub

            With frmDragNDrop
                LogLog("Taal")
                .lblDirSaveIn = LAN().ResString(139)
                .OutlookKeepLabel = LAN().ResString(50)
                .OutlookKeepTooltip = LAN().ResString(65)
                .AttachmentsSaveCheckbox = LAN().ResString(53)
                .AttachmentsSaveTooltip = LAN().ResString(150)
                .DropBoxLabel = LAN().ResString(39, ILang.ResStringType.RSCommon)
                .DragDropTooltip = LAN().ResString(40, ILang.ResStringType.RSCommon)
                .CancelLabel = LAN().ResString(5, ILang.ResStringType.RSCaptions)
                .txtCancelled = LAN().ResString(41, ILang.ResStringType.RSCommon)
                .txtEnterDirFirst = LAN().ResString(50, ILang.ResStringType.RSCommon)
                .txtDirNotFound = LAN().ResString(42, ILang.ResStringType.RSCommon)
                .txtErrorFirstItem = LAN().ResString(43, ILang.ResStringType.RSCommon)
                .txtOneMoment = LAN().ResString(44, ILang.ResStringType.RSCommon)
                .txtProcessingItem = LAN().ResString(45, ILang.ResStringType.RSCommon)
                .txtReady = LAN().ResString(46, ILang.ResStringType.RSCommon)
                .txtBrowseFolderCaption = LAN().ResString(112)
                .txtSelectValidItems = LAN().ResString(47, ILang.ResStringType.RSCommon)
                .txtTooManyItems = LAN().ResString(48, ILang.ResStringType.RSCommon)

                LogLog("Waarden")
                ' Restore reuses the last drop path and checkbox states from DDData. Otherwise
                ' both checkboxes come from the stored Outlook-keep and attachment settings, where
                ' any nonzero value means checked, and no initial path is set.
                If DDData.Restore Then
                    .InitialPath = DDData.DropPath
                    .OutlookKeep = DDData.KeepInOL
                    .AttachmentsSave = DDData.SaveAtts
                Else
                    .OutlookKeep = (GetSaveInOLValue() <> 0)
                    .AttachmentsSave = (GetSaveAttValue() <> 0)

                End If

                .Initialize()
                .Show()

            End With
        Catch ex As Exception
            LogError(ex)
        Finally
            LogMethodTrace("RunDragDropNET", False)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the save-choice form from Meta, shows it modally and copies the user's choices back
    ''' into Meta.FCCommon and Meta.FCOutput. Captions are set once, tracked by the static
    ''' frmInteractorSet, and OnlyInitialize stops the call after that step. Flow collects one
    ''' marker per stage and is written to the trace in Finally, which shows how far the call got
    ''' before an exception. Returns False when the form cannot be created or an exception occurs.
    ''' </summary>
    Public Function RunInteractorNET(ByRef Meta As FCMeta, ByRef IsMultiSelect As Boolean, _
                            Optional ByRef M2FMail As M2F_Mail = Nothing, _
                            Optional ByVal InspCaption As String = "", _
                            Optional OnlyInitialize As Boolean = False) As Boolean
        Static frmInteractorSet As Boolean = False
        Dim Flow As String = "a"
        Try
            LogMethodTrace("RunInteractorNET")

            ' Checked before InteropFormAvailable creates a form, so a newly created form gets its
            ' captions.
            If frmInteractor Is Nothing Then frmInteractorSet = False

            ' With no owner window handle and an inspector caption given, GetWindowHandle is
            ' called with that caption; its return value is not used here.
            If Meta.FCInput.OwnrHandle = 0 And InspCaption <> "" Then
                GetWindowHandle(InspCaption, False)
            End If
            Flow &= "b"
            If Not InteropFormAvailable(M2FForm.Interact) Then
                Return False
            End If
            With frmInteractor
                LogValue("FolderChooser Size (BxH)", .Size.Width.ToString & " x " & .Size.Height.ToString)
                If Not frmInteractorSet Then
                    Flow &= "c"
                    LogLog("Begin Initializing")

                    .SimpleFolderBrowser = UseSimpleFldbrws

                    .lblDir1RadioButton = LAN().ResString(189)
                    .lblDir2RadioButton = LAN().ResString(190)
                    .lblFavsRadioButton = LAN().ResString(187)
                    .lblDir3RadioButton = LAN().ResString(191)
                    .lblPrev1RadioButton = LAN().ResString(192)
                    .lblPrev2RadioButton = LAN().ResString(179)
                    .lblDirSaveIn = LAN().ResString(139)
                    .lblBtnSave = LAN().ResString(45)
                    .lblBtnDontSave = LAN().ResString(46)
                    .lblBtnCancel = LAN().ResString(47)
                    .lblSubjectText = LAN().ResString(48)
                    .lblChkSubjectMail = LAN().ResString(194)
                    .lblChkSubjectParent = LAN().ResString(49)
                    .lblSaveInOl = LAN().ResString(50)
                    .lblSaveInOlTooltip = LAN().ResString(65)
                    .lblSaveInOlParent = LAN().ResString(195)
                    .lblSaveInOlParentTooltip = LAN().ResString(65)
                    .lblSaveAtt = LAN().ResString(53)
                    .lblSaveAttTooltip = LAN().ResString(150)
                    .lblSaveAttParent = LAN().ResString(196)
                    .lblSaveAttParentTooltip = LAN().ResString(150)
                    .lblName = LAN().ResString(214)
                    .lblNameParent = LAN().ResString(214)
                    .lblPrintMail = LAN().ResString(197)
                    .lblPrintMailTooltip = LAN().ResString(199)
                    .lblPrintMailParent = LAN().ResString(198)
                    .lblPrintMailParentTooltip = LAN().ResString(199)

                    .BrowseFolderCaption = LAN().ResString(112)
                    .ErrorMsgTypePath = LAN().ResString(82, ILang.ResStringType.RSMsgBoxes)
                    .ErrorMsgPathTooLong = LAN().ResString(51, ILang.ResStringType.RSErrors, CStr(195))
                    .ErrorMsgSaveParent = LAN().ResString(65, ILang.ResStringType.RSMsgBoxes)
                    .ExternalErrorMsg = LAN().ResString(7, ILang.ResStringType.RSMsgBoxes)
                    ' Passes the tokens $1 to $5 as message arguments so the localized text keeps
                    ' five placeholders, the same scheme MakeWillBePathMsg uses.
                    .WillBePathMsg = LAN().ResString(19, ILang.ResStringType.RSMsgBoxes, Split("$1%&^$2%&^$3%&^$4%&^$5", "%&^"))
                    .CannotProcess = LAN().ResString(97, ILang.ResStringType.RSMsgBoxes)
                    .AttachmentsWillBeSavedInCaption = LAN().ResString(215)
                    .ErrorDirIsFile = LAN().ResString(54) & "." & vbCrLf & LAN().ResString(230)
                    .DriveNotFound = LAN().ResString(98, ILang.ResStringType.RSMsgBoxes)
                    .ServerDirNotFound = LAN().ResString(99, ILang.ResStringType.RSMsgBoxes)
                    .NameNotEmpty = LAN().ResString(202, ILang.ResStringType.RSMsgBoxes)
                    frmInteractorSet = True
                    LogLog("End Initializing")
                End If

                Flow &= "d"
                ' Returning here leaves the value assignments below undone and shows nothing.
                If OnlyInitialize Then
                    Return True
                End If

                Flow &= "e"
                LogLog("Begin Values")
                .ResetValues()
                LogLog("(After ResetValues)")
                .SaveAsXml = pSaveAsXml
                .LoadMRUList("|")
                .Sending = Meta.ItemSending

                .UseEasy = Meta.FCInput.UseEasy
                .UseSmart = Meta.FCInput.UseSmart
                .IsEasy = Meta.FCCommon.IsEasy
                .IsDemo = Meta.FCCommon.IsDemo
                .FormTitle = Meta.FCInput.FormTitl
                .ReplyForward = Meta.FCInput.ShowReFw
                .OneMail = Meta.FCInput.OneMail
                .TitleDeleteSubdir = Meta.FCInput.TDelSubdir
                .TitleDeleteText = Meta.FCInput.TDelText
                .TitleDeleteMinLen = Meta.FCInput.TDelMinLen
                .FolderCorr = Meta.FCCommon.MapCorr
                .FolderCorrRoot = Meta.FCCommon.RootCorr
                .FolderCorrSub = Meta.FCCommon.SubCorr
                .FolderCorrSub2 = Meta.FCCommon.Sub2Corr
                .FolderKlPr = Meta.FCCommon.MapKlPr
                .FolderKlPrRoot = Meta.FCCommon.RootKlPr
                .FolderKlPrSub = Meta.FCCommon.SubKlPr
                .FolderKlPrSub2 = Meta.FCCommon.Sub2KlPr
                .FolderFavs = Meta.FCCommon.FavDir
                .FolderFldrRoot = Meta.FCCommon.RootFldr
                LogValue("Meta.FCCommon.RootPrev", Meta.FCCommon.RootPrev)
                Flow &= "f"
                .FolderPrevRoot = Meta.FCCommon.RootPrev
                .valSaveMail = LongToBool(Meta.FCCommon.SaveMail)
                .valSubjectText = Meta.FCCommon.OndwMail
                .valSubjectParentText = Meta.FCCommon.OndwParent
                .valSaveInOL = LongToBool(Meta.FCCommon.SaveInOL)
                .valSaveInOLParent = LongToBool(Meta.FCCommon.SaveInOLParent)
                .AttachmentFolders = Meta.FCCommon.AttFolders
                .valSaveAtt = (Meta.FCCommon.SaveAtt <> 0)
                .valSaveAttParent = (Meta.FCCommon.SaveAttParent <> 0)
                .NamesChange = Meta.FCCommon.NamesChange
                Flow &= "g"
                .NameMailNew = Meta.FCCommon.NameMailNew
                .NameParentNew = Meta.FCCommon.NameParentNew
                Flow &= "h"
                .MultiSelect = IsMultiSelect
                Flow &= "i"
                .valPrintMail = Meta.FCCommon.PrintMail
                Flow &= "j"
                .valPrintMailParent = Meta.FCCommon.PrintParent
                .valSaveParent = LongToBool(Meta.FCCommon.SaveParent)
                .valSaveMail = LongToBool(Meta.FCCommon.SaveMail)
                Flow &= "k"
                ' Only licence value 131072 counts as a full licence here.
                .IsFullLicense = (REG().MailToFileLicense = 131072)

                Flow &= "0"
                .SetAttButtons()
                .InitialSelection = Meta.FCCommon.InitRadio
                Flow &= "l"
                ' A False result from ResetTheScreen is logged with the form's LastError, and the
                ' method still goes on to show the form.
                If Not .ResetTheScreen() Then
                    Logger.ErrorR("InteropNET > ResetTheScreen: " & .LastError, -654)
                    Flow &= "m"
                End If
                ' The shortcut button and its texts are set up only when easy mode is off.
                .ShortCutButton = Not Meta.FCInput.UseEasy

                If .ShortCutButton Then
                    .ShortcutToolTip = LAN().ResString(66)
                    .ShortcutCaption = LAN().ResString(63, ILang.ResStringType.RSCaptions)
                    .ShortcutPrompt = LAN().ResString(59, ILang.ResStringType.RSCaptions)
                    .ShortcutDelete = LAN().ResString(55, ILang.ResStringType.RSMsgBoxes)
                End If

                LogLog("End Values")

                ' After the modal dialog every choice is read back, whether the user saved,
                ' declined or cancelled; the Cancel and DontSave flags tell callers which.
                .ShowDialog()
                If .LastError <> "" Then LogValue(".LastError", .LastError)
                Meta.FCCommon.SaveMail = BoolToLong(.valSaveMail)
                Meta.FCCommon.SaveParent = BoolToLong(.valSaveParent)
                Meta.FCCommon.SaveInOL = BoolToLong(.valSaveInOL)
                Meta.FCCommon.SaveInOLParent = BoolToLong(.valSaveInOLParent)
                Meta.FCCommon.SaveAtt = BoolToLong(.valSaveAtt)
                Meta.FCCommon.AttMailPath = .SaveAttPath
                Meta.FCCommon.SaveAttParent = BoolToLong(.valSaveAttParent)
                Meta.FCCommon.AttParentPath = .SaveAttPathParent
                Meta.FCCommon.NameMailChange = .valNameChange
                Meta.FCCommon.NameMailNew = .NameMailNew
                Meta.FCCommon.NameParentChange = .valNameChangeParent
                Meta.FCCommon.NameParentNew = .NameParentNew
                Meta.FCCommon.PrintMail = (BoolToLong(.valPrintMail) <> 0)
                Meta.FCCommon.PrintParent = (BoolToLong(.valPrintMailParent) <> 0)
                Meta.FCCommon.OndwMail = .valSubjectText
                Meta.FCCommon.OndwParent = .valSubjectParentText
                Meta.FCOutput.Path = Trim$(.PathSave)
                Meta.FCOutput.Save = .valSaveMail
                Meta.FCOutput.SaveParent = .valSaveParent
                Meta.FCOutput.DontSave = .DontSave
                Meta.FCOutput.Cancel = .Cancel
                LogValue("Meta.FCCommon.AttMailPath", Meta.FCCommon.AttMailPath)
                LogValue("Meta.FCCommon.AttParentPath", Meta.FCCommon.AttParentPath)

                ' Attachment settings are made consistent with the save choices. Saving the mail
                ' with attachments but no attachment path uses the output path. Saving without
                ' attachments clears the path. Not saving the mail clears SaveAtt. The parent
                ' block below applies the same rules.
                If CBool(Meta.FCCommon.SaveMail) Then
                    If CBool(Meta.FCCommon.SaveAtt) Then
                        If Meta.FCCommon.AttMailPath Like "" Then
                            Meta.FCCommon.AttMailPath = Meta.FCOutput.Path
                        End If
                    Else
                        Meta.FCCommon.AttMailPath = ""
                    End If
                Else
                    Meta.FCCommon.SaveAtt = BoolToLong(False)
                End If
                If CBool(Meta.FCCommon.SaveParent) Then
                    If CBool(Meta.FCCommon.SaveAttParent) Then
                        If Meta.FCCommon.AttParentPath Like "" Then
                            Meta.FCCommon.AttParentPath = Meta.FCOutput.Path
                        End If
                    Else
                        Meta.FCCommon.AttParentPath = ""
                    End If
                Else
                    Meta.FCCommon.SaveAttParent = BoolToLong(False)
                End If
                If .LastError <> "" Then
                    LogError("RunInteractor.NET: " & .LastError, -999)
                End If
            End With
            Return True
        Catch ex As Exception
            ' On an exception SaveInOL and SaveInOLParent are both set, so callers see them as
            ' true whatever the form held.
            Meta.FCCommon.SaveInOL = BoolToLong(True)
            Meta.FCCommon.SaveInOLParent = BoolToLong(True)
            LogError(ex)
            Return False
        Finally
            LogMethodTrace("RunInteractorNET (Flow=" & Flow & ")", False)
        End Try

    End Function

    ''' <summary>
    ''' Shows the backup form with localized texts. Error text already on the form before it is
    ''' shown is only logged. Error text present after the dialog makes the method return False.
    ''' </summary>
    Public Function RunBackupNET() As Boolean
        Try

            LogMethodTrace("RunBackupNET")

            If Not InteropFormAvailable(M2FForm.Backup) Then Return False
            With frmBackup
                If Not .ErrorMsg Like "" Then
                    Logger.ErrorR(.ErrorMsg, -122)
                End If
                .FormTitle = LAN().ResString(217)
                .GroupBoxCaption = LAN().ResString(218)
                .MakeButtonCaption = LAN().ResString(219)
                .RestoreButtonCaption = LAN().ResString(220)
                .ExitButtonCaption = LAN().ResString(221)
                .TextErrOccurred = LAN().ResString(222)
                .TextbckQuestion = LAN().ResString(223)
                .TextbckCreated = LAN().ResString(224)
                .TextbckNotCreated = LAN().ResString(225)
                .TextresCannot = LAN().ResString(226)
                .TextresQuestion = LAN().ResString(227)
                .TextresSuccess = LAN().ResString(228)
                .TextresNoSuccess = LAN().ResString(229)

                .ShowDialog()
                If Not .Statistics Is Nothing Then
                End If
                If .ErrorMsg <> "" Then
                    LogError(.ErrorMsg, -126)
                    Return False
                End If
            End With
            Return True
        Catch ex As Exception
            LogError(ex)
            Return False
        Finally
            LogMethodTrace("RunBackupNET", False)
        End Try

    End Function

    ''' <summary>
    ''' Creates the requested form on first use and keeps it in its module field for reuse; returns
    ''' False only when a constructor throws. FormType is passed ByRef but never changed.
    ''' </summary>
    Public Function InteropFormAvailable(ByRef FormType As M2FForm) As Boolean
        Try
            Select Case FormType
                Case M2FForm.Many2File '   1
                    LogLog("1 (many2file)")
                    If frmMany2File Is Nothing Then frmMany2File = New clsManyToFile
                Case M2FForm.Legacy '   2
                    LogLog("2 (legacy)")
                    If frmLegacy Is Nothing Then frmLegacy = New clsLecagy

                Case M2FForm.License '   3
                    LogLog("3 (license)")
                    If frmLicense Is Nothing Then frmLicense = New clsLicenseInfo

                Case M2FForm.Registration '   4
                    LogLog("4 (registration)")
                    If frmRegistration Is Nothing Then frmRegistration = New clsRegistration

                Case M2FForm.Options '   5
                    LogLog("5 (options)")
                    If frmOptionsNET Is Nothing Then frmOptionsNET = New clsOptions


                Case M2FForm.Dialogs '   6
                    LogLog("6 (dialogs)")
                    If frmDialogs Is Nothing Then frmDialogs = New clsDialogs

                Case M2FForm.M2FInfo '   7
                    LogLog("7 (M2FInfocreen)")
                    If frmInfoScreen Is Nothing Then frmInfoScreen = New clsInfoScreen

                Case M2FForm.Interact '   8
                    LogLog("8 (interact)")
                    If frmInteractor Is Nothing Then frmInteractor = New clsInteractor

                Case M2FForm.Backup '    9
                    LogLog("9 (backup)")
                    If frmBackup Is Nothing Then frmBackup = New clsBackup


                Case M2FForm.DragDrop ' 10
                    LogLog("10 (Drag n drop)")
                    ' The drag-drop form is replaced only while pDragDropScreen is False: any
                    ' existing instance is discarded and a new one is made, then the flag is set.
                    ' While the flag is True, the current instance is kept.
                    If Not pDragDropScreen Then
                        If frmDragNDrop Is Nothing Then
                            frmDragNDrop = New frmDragDrop
                        Else
                            frmDragNDrop = Nothing
                            frmDragNDrop = New frmDragDrop

                        End If
                        pDragDropScreen = True
                    End If
                Case M2FForm.AutoArchive '   11
                    LogLog("11 (AutoArchive)")

                    If frmAutoArchive Is Nothing Then frmAutoArchive = New clsAutoArchive
                Case M2FForm.ArchiveRule '   12
                    If frmArchiveRule Is Nothing Then frmArchiveRule = New clsArchiveRule

            End Select

            Return True

        Catch ex As Exception
            LogError(ex, "InteropFormAvailable")
            Return False
        End Try
    End Function

#End Region

#Region " Private Methods"
    ''' <summary>
    ''' Builds a save folder from the stored folder parts in Meta.FCCommon. Without ForceUse, the
    ''' source follows the first set flag in the order UseFldr, UseKlPr, UseCorr, UseFavs. With no
    ''' flag set, or with UseFavs, no branch builds a path and the result is a lone backslash. The
    ''' result always ends in a backslash.
    ''' </summary>
    Private Function ConstructPath(ByRef Meta As FCMeta, Optional ByRef ForceUse As PathSource = PathSource.NoSourceProvided) As String
        Dim tempPath As String = ""
        Dim PSource As PathSource
        Dim Backslash

        With Meta.FCCommon
            If ForceUse = PathSource.NoSourceProvided Then
                If .UseFldr Then
                    PSource = PathSource.AndereFolder
                ElseIf .UseKlPr Then
                    PSource = PathSource.KlantProject
                ElseIf .UseCorr Then
                    PSource = PathSource.Correspondentie
                ElseIf .UseFavs Then
                    PSource = PathSource.ShortcutFldr
                End If
            Else
                PSource = ForceUse
            End If
            ' Backslash is cleared when the root already ends in one, so the separator is not
            ' doubled.
            Backslash = "\"
            If PSource = PathSource.AndereFolder Then
                tempPath = .MapFldr
            ElseIf PSource = PathSource.KlantProject Then
                If Microsoft.VisualBasic.Right(.RootKlPr, 1) Like Backslash Then Backslash = ""
                ' For example RootKlPr C:\Klant\, MapKlPr Acme, MidDirKl Mail and SubKlPr Offers
                ' give C:\Klant\Acme\Mail\Offers; MidDirKl is inserted only when both it and
                ' SubKlPr are non-empty.
                tempPath = .RootKlPr & Backslash & .MapKlPr & "\"

                If Not .MidDirKl Like "" And Not .SubKlPr Like "" Then tempPath = tempPath & .MidDirKl & "\"
                tempPath = tempPath & LTrim(.SubKlPr)
            ElseIf PSource = PathSource.Correspondentie Then
                If Microsoft.VisualBasic.Right(.RootCorr, 1) Like Backslash Then Backslash = ""
                tempPath = .RootCorr & Backslash & .MapCorr & "\" & LTrim(.SubCorr)
            End If
        End With
        ' DeleteAllCharsRev receives backslash and space as its characters before one backslash is
        ' appended.
        ConstructPath = DeleteAllCharsRev(tempPath, "\ ", CompareMethod.Binary) & "\"
    End Function

    ''' <summary>
    ''' Walks up from Foldername and returns the nearest ancestor that isFolder accepts, with its
    ''' trailing backslash, or an empty string when none is found. For C:\A\B\ it drops the final
    ''' backslash, then tries C:\A\, then C:\.
    ''' </summary>
    Private Function HigherFolder(ByRef Foldername As String) As String
        Dim tempPath As String
        Dim ZoekPos As Short
        tempPath = Foldername
        If Microsoft.VisualBasic.Right(tempPath, 1) <> "\" Then
        Else
            tempPath = Microsoft.VisualBasic.Left$(tempPath, Len(tempPath) - 1)
        End If
        Do While Len(tempPath) > 0
            ZoekPos = InStrRev(tempPath, "\")
            If ZoekPos <> 0 Then
                tempPath = Microsoft.VisualBasic.Left$(tempPath, ZoekPos)
                If isFolder(tempPath) Then
                    Return tempPath
                End If
                ' The trailing backslash is removed so the next InStrRev finds the separator one
                ' level higher.
                tempPath = Microsoft.VisualBasic.Left$(tempPath, Len(tempPath) - 1)
            Else
                Exit Do
            End If
        Loop
        HigherFolder = ""

    End Function

    ''' <summary>
    ''' Returns hasPermission's result and, when that result is False, first shows a warning naming
    ''' the folder.
    ''' </summary>
    Friend Function CheckPermissie(ByRef FolderNaam As String) As Boolean
        LogValue("CheckPermissie > FolderNaam", FolderNaam)

        If hasPermission(FolderNaam) Then
            Return True
        Else
            MsgBox(LAN().ResString(50, ILang.ResStringType.RSMsgBoxes, "'" & FolderNaam & "'."), vbExclamation, "MailToFile")
            Return False
        End If

    End Function

    ''' <summary>
    ''' Tests write access by creating the probe file if it is absent and then deleting it. When
    ''' deletion fails, the file's hidden attribute is changed with ChangeHidden up to 10 times,
    ''' waiting half a second after each failure, so about five seconds at most. The final result
    ''' comes from one more ChangeHidden call. A runtime error is logged and the default False is
    ''' returned.
    ''' </summary>
    Private Function hasPermission(ByVal fldr As String) As Boolean
        On Error GoTo L0
        LogMethodTrace("hasPermission")
        Dim FName As String
        Dim ix As Short
        Dim isSuccess As Boolean
        Dim Change As Boolean

        fldr = GetDir(fldr)
        ' A folder that does not exist is replaced by its drive root, so the probe tests the drive
        ' instead.
        If Directory.Exists(fldr) = False Then
            fldr = DriveRoot(fldr)
        End If

        FName = fldr & M2F_TempFile
        LogValue("FName", FName)

        ' FreeFile supplies an unused file number for the FileOpen, PrintLine and FileClose calls.
        ix = FreeFile()

        If File.Exists(FName) = False Then ' Dan moet de M2F.tmp even opgebouwd worden.
            FileOpen(ix, FName, OpenMode.Output)
            PrintLine(ix, " ")
            FileClose(ix)
        End If

        isSuccess = TryDelete(FName)

        If isSuccess Then
            hasPermission = True
            LogValue("fldr", fldr)
            LogMethodTrace("hasPermission (TryDelete=True)", False)
            Exit Function
        End If


        ' Hier wordt geprobeerd of het lukt.... Na 10x een aantal dingen
        ' oorzaak: onbekend.

        Dim iCount As Short = 1
        Change = False
        Do
            If ChangeHidden(FName) Then
                Change = True
                Exit Do
            Else
                Wait(0.5)
            End If
            iCount += 1
        Loop While iCount <= 10

        LogValue("Change", CStr(Change))

        If Not Change Then
            LogMethodTrace("hasPermission (Change=False)", False)
            Return False
        Else
            ' With SetHidden True a hidden file is left as it is and a visible one is hidden, so
            ' this returns True unless an attribute call fails.
            hasPermission = ChangeHidden(FName, True)
            LogMethodTrace("hasPermission", False)
        End If
        Exit Function
L0:
        Logger.ErrorR(Err.Description, Err.Number)
        LogMethodTrace("hasPermission", False)
    End Function

    ''' <summary>
    ''' Returns True only when File.Delete raises no error; File.Delete does not raise for a missing
    ''' file in an existing folder, so that case also returns True. Errors jump to L0 and leave the
    ''' default False.
    ''' </summary>
    Public Function TryDelete(ByRef FullName As String) As Boolean
        On Error GoTo L0
        File.Delete(FullName)
        Return True
L0:
    End Function

    ''' <summary>
    ''' Changes the hidden attribute: a visible file is hidden, and a hidden file is made visible
    ''' unless SetHidden is True. Adding or subtracting FileAttribute.Hidden is exact because the
    ''' bit has been checked first. Returns True unless an attribute call fails.
    ''' </summary>
    Private Function ChangeHidden(ByRef FullName As String, Optional ByRef SetHidden As Boolean = False) As Boolean
        On Error GoTo L0

        If (FileSystem.GetAttr(FullName) And FileAttribute.Hidden) <> FileAttribute.Hidden Then
            ' Is normal now
            SetAttr(FullName, GetAttr(FullName) + FileAttribute.Hidden)
        ElseIf Not SetHidden Then ' Is not the opposite here, is hidden but should be normal
            SetAttr(FullName, GetAttr(FullName) - FileAttribute.Hidden)
        End If
        Return True
L0:
    End Function

    ''' <summary>
    ''' Picks the licence text file in the application folder by LAN().Language: 0 Dutch, 2 German,
    ''' 3 French, and 1, 4 or any other value the English file.
    ''' </summary>
    Public Function theLicenseFile() As String
        Dim ix As Short
        ix = LAN().Language
        Dim AppDir As String = GetDir(AppDomain.CurrentDomain.BaseDirectory)

        Select Case ix
            Case 0
                Return AppDir & "Licentievoorwaarden MailToFile.txt"
            Case 1
                Return AppDir & "License Conditions MailToFile.txt"
            Case 2
                Return AppDir & "Lizenzkonditionen MailToFile.txt"
            Case 3
                Return AppDir & "Conditions de Licence MailToFile.txt"
            Case 4
                Return AppDir & "License Conditions MailToFile.txt"
            Case Else
                Return AppDir & "License Conditions MailToFile.txt"
        End Select

    End Function

    ''' <summary>
    ''' Calls SetForegroundWindow and logs any error instead of raising it.
    ''' </summary>
    Private Sub SetForegroundWindowSafe(ByRef hWnd As Integer)
        On Error GoTo L0

        SetForegroundWindow(hWnd)
        Exit Sub
L0:
        Logger.ErrorR(Err.Description, Err.Number)
    End Sub

    ''' <summary>
    ''' Looks up the window handle by the active explorer's caption; on failure it returns 0, since
    ''' Nothing converts to 0 for Integer.
    ''' </summary>
    Friend Function GetExplorerHandle() As Integer

        Try
            GetExplorerHandle = GetWindowHandle(MainAddIn.OLInstance.ActiveExplorer.Caption, False)
        Catch ex As Exception
            LogError(ex, "GetExplorerHandle")
            GetExplorerHandle = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the explorer's window handle through a SafeExplorer COM object created by its ProgID.
    ''' A positive handle is registered with AddInCode.Add2Handles and returned; zero, a negative
    ''' value or any exception gives 0.
    ''' </summary>
    Friend Function GetSafeExplorerHandle(Expl As Outlook.Explorer) As Integer
        Try
            Dim RSafExplorer As Redemption.SafeExplorer
            Dim iHandl As Integer
            RSafExplorer = CreateObject("M2f_Rdm.SafeExplorer")
            RSafExplorer.Item = Expl
            iHandl = RSafExplorer.HWnd
            If Not RSafExplorer Is Nothing Then
                If iHandl > 0 Then
                    AddInCode.Add2Handles(iHandl)
                    GetSafeExplorerHandle = iHandl
                Else
                    GetSafeExplorerHandle = Nothing
                End If
            Else
                GetSafeExplorerHandle = Nothing
            End If
        Catch ex As Exception
            LogError(ex, "GetSafeExplorerHandle")
            GetSafeExplorerHandle = Nothing
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same steps as GetSafeExplorerHandle, for an inspector window through a SafeInspector object.
    ''' </summary>
    Friend Function GetSafeInspectorHandle(Insp As Outlook.Inspector) As Integer
        Try
            Dim RSafInspector As Redemption.SafeInspector
            Dim iHandl As Integer
            RSafInspector = CreateObject("M2f_Rdm.SafeInspector")
            RSafInspector.Item = Insp
            iHandl = RSafInspector.HWnd
            If Not RSafInspector Is Nothing Then
                If iHandl > 0 Then
                    AddInCode.Add2Handles(iHandl)
                    GetSafeInspectorHandle = iHandl
                Else
                    GetSafeInspectorHandle = Nothing
                End If
            Else
                GetSafeInspectorHandle = Nothing
            End If
        Catch ex As Exception
            LogError(ex, "GetSafeInsporerHandle")
            GetSafeInspectorHandle = Nothing
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Overload that looks up the window handle for a given caption instead of the active
    ''' explorer's caption.
    ''' </summary>
    Friend Function GetExplorerHandle(ExCaption As String) As Integer
        Try
            GetExplorerHandle = GetWindowHandle(ExCaption, False)

        Catch ex As Exception
            LogError(ex, "GetExplorerHandle")
            GetExplorerHandle = Nothing
        End Try
    End Function


    ''' <summary>
    ''' PFInfo must hold exactly three semicolon-separated parts, name;path;entryID, for example
    ''' A;B;C. Only the entry ID is used, to look the folder up through the MAPI namespace. Empty
    ''' input, no semicolon, a different part count, an unresolved ID or a runtime error gives
    ''' Nothing.
    ''' </summary>
    Private Function GetPickedFolder(ByRef PFInfo As String) As Microsoft.Office.Interop.Outlook.MAPIFolder
        Dim PickedFolderData() As String
        Dim FldName As String
        Dim FldPath As String
        Dim FldEID As String
        Dim FoundFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
        On Error GoTo L0
        If PFInfo Like "" Then
            Return Nothing
        End If

        If InStr(PFInfo, ";") = 0 Then
            Return Nothing
        End If
        FoundFolder = Nothing
        PickedFolderData = Split(PFInfo, ";")
        ' Upper minus lower bound is 2 for three parts; A;B gives 1 and A;B;C;D gives 3, and both
        ' are rejected.
        If UBound(PickedFolderData) - LBound(PickedFolderData) <> 2 Then
            Logger.ErrorR("GetPickedFolder: Unexpected length of PickedFolderInfo (" & UBound(PickedFolderData) - LBound(PickedFolderData) & ")", -670)
            Return Nothing
        End If
        FldName = PickedFolderData(LBound(PickedFolderData))
        FldPath = PickedFolderData(LBound(PickedFolderData) + 1)
        FldEID = PickedFolderData(LBound(PickedFolderData) + 2)
        LogValue("FldName", FldName)
        LogValue("FldPath", FldPath)
        LogValue("FldEID", FldEID)

        Dim qFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
        qFolder = CType(getMAPI(), Microsoft.Office.Interop.Outlook._NameSpace).GetFolderFromID(FldEID)
        If Not qFolder Is Nothing Then
            FoundFolder = qFolder
            qFolder = Nothing
            Return FoundFolder
        End If
        Logger.ErrorR("GetPickedFolder: folder " & FldEID & " niet gevonden", -671)
        Return FoundFolder

L0:     Logger.ErrorR("GetPickedFolder: " & Err.Description, Err.Number)
        qFolder = Nothing
    End Function

    ''' <summary>
    ''' Returns True when the folder part of PathName exists. Otherwise a relative path is made
    ''' absolute under the Documents folder; PathName is ByRef, so the caller sees the change.
    ''' EvaluatePathNET then splits the path into an existing part and a missing part, and the user
    ''' is asked whether MakeDirectory should create the missing part. Existing receives the
    ''' existing part, and LastError receives any exception message.
    ''' </summary>
    Friend Function WillBePathNET(ByRef PathName As String, Optional ByRef Existing As String = "", Optional ByRef LastError As String = "") As Boolean
        Dim NonExisting As String
        Dim ExistingDir As String
        Try
            If Directory.Exists(GetDir(PathName, False)) Then
                Return True
            End If
            ' A path counts as absolute when it starts with \\ or contains :\; for example
            ' Mail\Offers becomes the Documents folder followed by Mail\Offers.
            If Not (PathName.StartsWith("\\") Or PathName.Contains(":\")) Then
                PathName = GetDir(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)) & PathName
            End If
            NonExisting = ""
            ExistingDir = PathName
            If EvaluatePathNET(PathName, ExistingDir, NonExisting) Then
                Existing = ExistingDir
                If NonExisting = "" Then LogError("NonExistingDir is empty!", -396)
                ' With no existing part found, ForceMapping is tried on the missing part instead
                ' of asking the user.
                If ExistingDir = "" Then
                    LogLog("ExistingDir is empty! Try mapping once more.")
                    Return ForceMapping(NonExisting)
                End If
                If MsgBox(MakeWillBePathMsg(ExistingDir, Chr(34) & NonExisting & Chr(34)), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "MailToFileXL") = MsgBoxResult.Yes Then
                    Return MakeDirectory(PathName, ExistingDir, NonExisting, True, True)
                End If
                Return False
            Else
                LogValue("EvaluatePathNET", "False!!")
                Return False
            End If
        Catch ex As Exception
            LastError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the localized make-directory question. The template is fetched with the tokens $1 to
    ''' $5 as arguments; then $1 and $5 become the missing part, $3 the existing part, and $2 and $4
    ''' line breaks. If any token is missing from the text, or an exception occurs,
    ''' m_WillBePathMsgDefault is returned.
    ''' </summary>
    Private Function MakeWillBePathMsg(Existing As String, Nonexisting As String) As String
        Try
            Dim returnMsg As String = LAN().ResString(19, ILang.ResStringType.RSMsgBoxes, Split("$1%&^$2%&^$3%&^$4%&^$5", "%&^"))
            If Not returnMsg.Contains("$1") OrElse
                Not returnMsg.Contains("$2") OrElse
                Not returnMsg.Contains("$3") OrElse
                Not returnMsg.Contains("$4") OrElse
                Not returnMsg.Contains("$5") Then
                Return m_WillBePathMsgDefault
            Else
                returnMsg = returnMsg.Replace("$1", Nonexisting)
                returnMsg = returnMsg.Replace("$2", vbCrLf)
                returnMsg = returnMsg.Replace("$3", Existing)
                returnMsg = returnMsg.Replace("$4", vbCrLf)
                returnMsg = returnMsg.Replace("$5", Nonexisting)
                Return returnMsg
            End If
        Catch ex As Exception
            Return m_WillBePathMsgDefault
        End Try
    End Function


    ''' <summary>
    ''' Reads the MaxLen setting, defaulting to 100. Zero or a negative value becomes 64, and
    ''' anything under 30 becomes 30: 0 gives 64, 20 gives 30, and 150 stays 150. A value that
    ''' cannot convert to Short raises, and the catch returns 100.
    ''' </summary>
    Friend Function GetMaxLen() As Short
        Try
            Dim MaxLen As Short
            MaxLen = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "MaxLen", "100")

            If MaxLen <= 0 Then MaxLen = 64
            If MaxLen < 30 Then MaxLen = 30
            Return MaxLen
        Catch ex As Exception
            LogError(ex, "GetMaxLen")
            Return 100
        End Try
    End Function
#End Region

End Module
