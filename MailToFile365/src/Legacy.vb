' Reprocesses a tree of saved .msg files folder by folder, bringing each folder's gz/XML index and
' each file's properties, name, date and attributes up to date. InitReadRegistry loads the exclude
' list and the From/Till range from settings, and DoLegacy sets m_Root and asks the user to
' confirm the range, so both must run before RunLegacy. RunLegacy resets the per-run state and
' walks the folders depth-first in sorted order through AllItemsRecurse, which applies the range
' and calls LegacyPerFolder for each folder. LegacyPerFolder compares the index with the files on
' disk and passes each file to UpdateFile, which rebuilds the mail metadata and renames and
' re-stamps the file. Problems go to a log that AddToLog opens on its first message, and RunLegacy
' reports that log at the end.
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports System.Xml
Imports MailToFile365.SaveProcedures
Imports M2FSaveRoutines

Module Legacy
    Private Mislukt As Integer
    Private AccessErr As Integer
    Private cFolders As Integer = 0
    Private cFilteredFiles As Integer = 0
    ''' <summary>
    ''' Folders whose subtree is left out of the walk. Only paths that existed when InitReadRegistry
    ''' ran are kept.
    ''' </summary>
    Private ExcludeDirs As New List(Of String)
    Private LogDBError As Boolean
    ''' <summary>
    ''' Opened by AddToLog on its first non-empty message and closed by RunLegacy. It stays Nothing
    ''' for a run that logged nothing, and RunLegacy uses that to decide whether to show the log
    ''' message.
    ''' </summary>
    Private m_ErrorLogFile As StreamWriter = Nothing
    Private m_LogFileName As String = ""
    ''' <summary>
    ''' Set by AddToLog once writing the log has failed, so later log calls in the same run return
    ''' at once. RunLegacy clears it at the start of each run.
    ''' </summary>
    Private m_Overslaan As Boolean = False
    ''' <summary>
    ''' From/Till are folder names relative to m_Root, without a trailing backslash. The range
    ''' checks compare against m_Root &amp; m_From and m_Root &amp; m_Till.
    ''' </summary>
    Private m_From As String
    Private m_Till As String
    Private m_Root As String
    ''' <summary>
    ''' Per-folder lists read from the current folder's gz index, with a separator placed in front.
    ''' UpdateFile's fast path looks up a file name or mail ID followed by m_Sep in them, to skip
    ''' files that are already indexed.
    ''' </summary>
    Private m_FileList As String = ""
    Private m_IDList As String = ""
    Private m_Sep As String = EF.Separator

    Public Sub InitReadRegistry()
        Try
            ExcludeDirs.Clear()
            ' The setting is a "|"-separated list of folders. Empty entries and folders that no
            ' longer exist are dropped, so ExcludeDirs holds only paths that existed at read time.
            Dim sl() As String = Split(GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "LegacyExclude", ""), "|")
            For Each sDir As String In sl
                If sDir <> "" Then
                    If Directory.Exists(sDir) Then
                        ExcludeDirs.Add(sDir)
                    End If
                End If
            Next sDir
            LogValue("ExcludeDirs.Count", ExcludeDirs.Count.ToString)

            m_From = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "LegacyDirFrom", "")
            m_Till = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "LegacyDirTill", "")

            ' Drops one trailing backslash so that m_Root & m_From forms a plain path. For
            ' example, "2010\" becomes "2010".
            If Right(m_From, 1) Like "\" Then m_From = Left(m_From, Len(m_From) - 1)
            If Right(m_Till, 1) Like "\" Then m_Till = Left(m_Till, Len(m_Till) - 1)

            LogValue("m_From", m_From)
            LogValue("m_Till", m_Till)

        Catch ex As Exception
            LogError(ex, "InitReadRegistry")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True to go ahead. When no From/Till range and no exclusions are set, it returns True
    ''' without asking. Otherwise it builds a localized Yes/No question describing the range and the
    ''' number of excluded folders, and returns whether the user chose Yes. An exception is logged
    ''' and returns False.
    ''' </summary>
    Public Function DoLegacy(ByRef Subdir As String) As Boolean
        Dim sMsg As String
        Dim iCount As Integer
        Try
            ' m_Root is set here, not in RunLegacy. The range checks in AllItemsRecurse,
            ' SmallerThan and LargerThan all build their filters from it, so DoLegacy must run
            ' first.
            m_Root = GetDir(Subdir, True)

            If m_From = "" And m_Till = "" And IsNothing(ExcludeDirs) Then
                Return True
            End If

            sMsg = LAN.ResString(28, ILang.ResStringType.RSCommon, Nothing)
            If m_From <> "" Then
                sMsg = sMsg & " " & LAN.ResString(29, ILang.ResStringType.RSCommon, Nothing) & vbCrLf & m_Root & m_From & vbCrLf
            End If
            If m_Till <> "" Then
                sMsg = sMsg & " " & LAN.ResString(30, ILang.ResStringType.RSCommon, Nothing) & vbCrLf & m_Root & m_Till & vbCrLf
            End If
            ' Aantal selecteren shortcuts vaststellen
            iCount = ExcludeDirs.Count
            If iCount > 0 Then
                ' Resource 32 or 33 is picked by count, so one excluded folder uses 32 and three
                ' use 33.
                sMsg = Trim(sMsg & " " & LAN.ResString(31, ILang.ResStringType.RSCommon, Nothing) & " " & iCount.ToString & " " & LAN.ResString(CShort(IIf(iCount = 1, 32, 33)), ILang.ResStringType.RSCommon, Nothing) & " " & LAN.ResString(31, ILang.ResStringType.RSCommon, Nothing))
                ' A space is inserted after every backslash in the shown text, and a line break
                ' just before the closing "?" is removed so the question mark stays on the last
                ' line.
                Return (MsgBox((sMsg.Replace("\", "\ ") & "?").Replace(vbCrLf & "?", "?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "MailToFile") = MsgBoxResult.Yes)
            ElseIf m_From <> "" Or m_Till <> "" Then
                Return (MsgBox((sMsg.Replace("\", "\ ") & "?").Replace(vbCrLf & "?", "?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "MailToFile") = MsgBoxResult.Yes)
            Else
                Return True
            End If
        Catch ex As Exception
            LogError(ex, "DoLegacy")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs one full legacy pass from Root. The global LegacyBezig is True only while the walk
    ''' runs, and UpdateFile writes to the legacy log only while it is set. After the walk, if
    ''' anything was logged, the log is closed and its path is shown to the user.
    ''' </summary>
    Public Sub RunLegacy(ByVal Root As String, ByRef Recurse As Boolean)
        Try
            If Not REG.DebugMode Then UserM2FPath(False, True, "")

            LogValue("pSaveAsXml", pSaveAsXml.ToString)
            LogValue("pLegacyFast", pLegacyFast.ToString)

            ' LogDBError lets UpdateFile check the database error status only once per run;
            ' UpdateFile clears the flag after its first check.
            If REG.UseDB Then LogDBError = True

            ' Per-run state is reset here. In particular, m_LogFileName is cleared so that the
            ' first logged message of this run creates a new log file.
            Mislukt = 0
            AccessErr = 0
            pShowLegacyErrMsg = True
            LegacyBezig = True
            m_LogFileName = ""
            m_Overslaan = False
            OpenOLMailsFromRoot(Root, Recurse)
            LegacyBezig = False
            If Not m_ErrorLogFile Is Nothing Then
                ' Calling AddToLog without a message writes nothing and only returns the current
                ' log file name.
                Dim LogBestand As String = AddToLog()
                If LogBestand = "" Then
                    LogBestand = "the Legacy-logfile"
                End If
                m_ErrorLogFile.Close()
                m_ErrorLogFile = Nothing

                ' The line break, the log path and the line break are passed as three separate
                ' values to the localized error text.
                MsgBox(LAN.ResString(40, ILang.ResStringType.RSErrors, Split(vbCrLf & "%&^" & Trim(LogBestand) & "%&^" & vbCrLf, "%&^")), MsgBoxStyle.Exclamation, LAN.ResString(67, ILang.ResStringType.RSCaptions, Nothing))
            End If
        Catch ex As Exception
            LogError(ex, "RunLegacy")
        End Try
    End Sub

    ''' <summary>
    ''' Shows and resets the status screen, walks the folders, then processes the recovery list and
    ''' hides the screen. Each stage has its own Try, so a failure in the status screen does not
    ''' prevent the walk, and a failure in the walk does not stop the final stage.
    ''' </summary>
    Private Sub OpenOLMailsFromRoot(ByVal Root As String, ByRef Recurse As Boolean)
        Try
            ' Database error and abort flags from any earlier run are cleared before the walk
            ' starts.
            ResetDBErrors()
            ResetAbortSaving()

            Try
                StScr.CancelSaving = False
                StScr.CancelSavingVisible = True
                StScr.Show()
                StScr.CancelSavingVisible = True
                StScr.Initialize()
                StScr.Refresh()
                StScr.Refresh()
                If m_Till <> "" Then
                    StScr.UpdateStatus(LAN.ResString(232, ILang.ResStringType.RSCaptions, Nothing))
                End If
            Catch ex As Exception
                LogError(ex, "OpenOLMailsFromRoot[1]")
            End Try

            AllItemsRoot(Root, Recurse)

            Try
                StScr.UpdateStatus(LAN.ResString(76, ILang.ResStringType.RSMsgBoxes, Nothing))
                ProcessRecoveryList()
                StScr.Verberg()
            Catch ex As Exception
                LogError(ex, "OpenOLMailsFromRoot[2]")
            End Try
        Catch ex As Exception
            LogError(ex, "OpenOLMailsFromRoot")
        End Try
    End Sub

    ''' <summary>
    ''' Processes one folder and returns True when the walk should continue, or False to stop the
    ''' whole run. AllItemsRecurse turns False into Recurse = False. It returns early when the user
    ''' cancels, when the folder is missing (REG.ContinueLegacy then decides) or when the path is
    ''' invalid. The Finally block always restores pLegacyFast and the folder timestamp.
    ''' </summary>
    Private Function LegacyPerFolder(ByVal FldrName As String, ByVal SubdirList As List(Of String)) As Boolean
        ' A sentinel date. If the method leaves before GetFolderDate runs, DateTimeCode in the
        ' Finally block sees this value and does not touch the folder date.
        Dim FDateTime As DateTime = #1/1/0100 12:00:01 AM#
        Dim DTString As String = ""
        ' The global pLegacyFast may be switched off for this folder only (see VitalFieldsMissing
        ' below). The saved value is written back in Finally, so the next folder starts from the
        ' user's setting.
        Dim LegacyCheckFast As Boolean = pLegacyFast
        Dim M As M2F_Mail
        Dim NieuweTo As String = Nothing
        Dim lAborted As Boolean

        Try
            Dim FullName As String
            Dim FileCount As Long = 0
            Dim bRebuildGz As Boolean = False
            Dim FileList As New List(Of String)

            LogMethodTrace("LegacyPerFolder", True)
            LogValue("Foldername", FldrName)
            LogValue("pLegacyFast", Bool2String(pLegacyFast))

            ' A missing folder is logged. REG.ContinueLegacy then decides whether the walk goes on
            ' or stops.
            If Not Directory.Exists(FldrName) Then
                LogError("Serious failure: Folder does not (or no longer) exist", -777)
                AddToLog("Serious failure: Folder does not (or no longer) exist: " & FldrName)
                Return REG.ContinueLegacy
            End If
            ' When the path check fails, the walk continues unless that check reports an abort
            ' through lAborted.
            If Not CheckPathLen(FldrName, False, lAborted) Then
                AddToLog("FolderName too long or contains illegal characters: '" & FldrName & "'")
                Return Not lAborted
            End If

            ' Update filelist
            For Each S As String In Split(EF.GetFileList(FldrName, "*.msg"), "|")
                ' File paths longer than 240 characters are shortened by FixMsgFileLength before
                ' they are queued.
                If S <> "" Then
                    If S.Length > 240 Then
                        S = FixMsgFileLength(S)
                    End If
                    FileList.Add(S)
                End If
            Next S

            'GetFolderDate
            FDateTime = GetFolderDate(FldrName)
            ' The folder's date is captured before any file is written. DateTimeCode compares it
            ' afterwards and restores it if processing changed it.
            DTString = GetFolderDateGeneral(FldrName)
            LogValue("DTString", DTString)

            If pSaveAsXml Then
                ' The user can cancel from the status screen. Answering No aborts, and the legacy
                ' data started for this folder is cleaned up by StopLgcy.
                If StScr.OnderbreekViaStatusScherm Then
                    StScr.ResetCancelSaving()
                    If MsgBox(LAN.ResString(16, ILang.ResStringType.RSMsgBoxes, Nothing), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                        lAborted = True
                        StopLgcy(lAborted, FldrName, FileList.Count)
                        Return Not lAborted
                    End If
                End If

                ' If the index lacks the file-name, mail-ID or sender fields, the fast comparison
                ' cannot be trusted, so this folder is processed fully.
                If VitalFieldsMissing(FldrName) Then
                    LogLog("Vital fields missing in '" & FldrName & "' gz file", CLogger.LogCommandType.StandardLog_Command)
                    pLegacyFast = False
                End If

                ' A folder without .msg files keeps no index, so both gz index files are removed
                ' and the folder counts as done.
                If FileList.Count = 0 Then
                    LogLog("No files found! Deleting GZ files if found.", CLogger.LogCommandType.StandardLog_Command)
                    FullName = MailToFileXmlDirFullname(FldrName)
                    If File.Exists(FullName) Then
                        File.Delete(FullName)
                    End If
                    FullName = MailToFileXmlMailFullname(FldrName)
                    If File.Exists(FullName) Then
                        File.Delete(FullName)
                    End If
                    Return Not lAborted
                End If

                Dim sMsgFiles As String
                Dim lMsgFiles() As String
                Dim S$
                ' Fast mode checks whether the index still matches the folder. The index is
                ' rebuilt when the entry count differs or when any file name on disk is missing
                ' from the list of file names in the index.
                If pLegacyFast Then
                    sMsgFiles = EF.GetFieldValueList(FldrName, "mi_MsgFile", m_Sep, False)
                    lMsgFiles = Split(sMsgFiles, m_Sep)
                    ' Split on a list whose entries each end with the separator yields one extra
                    ' empty element at the end. UBound−LBound therefore equals the number of
                    ' entries: for example, "a.msg", then the separator, "b.msg", then the
                    ' separator splits into 3 elements, and 2−0 = 2 matches two files.
                    If UBound(lMsgFiles) - LBound(lMsgFiles) <> FileList.Count Then
                        FullName = MailToFileXmlDirFullname(FldrName)
                        If File.Exists(FullName) Then
                            File.Delete(FullName)
                        End If
                        FullName = MailToFileXmlMailFullname(FldrName)
                        If File.Exists(FullName) Then
                            File.Delete(FullName)
                        End If
                        bRebuildGz = True
                    Else
                        For Each sFile As String In FileList
                            S = Mid(sFile, InStrRev(sFile, "\") + 1)
                            ' The file name is looked up with the separator attached,
                            ' case-insensitively. This stops "a.msg" from matching inside
                            ' "aa.msg", except where one name is a trailing part of another.
                            If InStr(1, sMsgFiles, S & m_Sep, CompareMethod.Text) = 0 Then
                                bRebuildGz = True
                                Exit For
                            End If
                        Next sFile
                    End If
                    LogValue("Difference", Bool2String(bRebuildGz))
                End If


            End If

            ' The legacy temp and XML files are removed first. If the temp file cannot be deleted,
            ' the folder is skipped, because legacy data could not be started on a clean base.
            If pSaveAsXml Then
                ' Mark to redo Legacy with new XML files
                LogLog("Try to delete legacy.m2ftmp and legacy.m2fxml", CLogger.LogCommandType.StandardLog_Command)
                FullName = GetDir(FldrName, True) & "legacy.m2ftmp"
                If File.Exists(FullName) Then
                    If Not TryDeleteFile(FullName, True) Then
                        LogError("Delete file: " & FullName, -46)
                        AddToLog("Could not delete file: '" & FullName & "'")
                        Return Not lAborted
                    End If
                End If
                FullName = GetDir(FldrName, True) & "legacy.m2fxml"
                If File.Exists(FullName) Then
                    If Not TryDeleteFile(FullName, True) Then
                        LogError("Delete file: " & FullName, -47)
                    End If
                End If

                ' The old XML files are removed only when the folder has files to reprocess.
                If FileList.Count > 0 Then
                    ' Remove old xml.gz files
                    DeleteXmlFiles(FldrName)
                End If
            End If

            If pSaveAsXml Then
                m_FileList = ""
                m_IDList = ""
                ' The subfolder list is written into the index, either by EF updating an existing
                ' directory index or, without one, by MakeSubdirXml building it from SubdirList. A
                ' failure is only logged and does not stop the folder.
                If GZDirFound(FldrName) Then
                    ' Folder with updated xml file
                    ' Redo the LEGACY stuff with xml files only
                    If EF.UpdateSubdirs(FldrName) Then ' Folder with gz-file
                        LogValue("EF.UpdateSubdirs", "True")
                    Else
                        ' EF reports why it failed through LastError, or failing that through
                        ' LastMessage. Whichever is set is logged, in that order.
                        If Not EF.LastError Like "" Then
                            LogError(EF.LastError, -747)
                        ElseIf Not EF.LastMessage Like "" Then
                            LogLog(EF.LastMessage, CLogger.LogCommandType.StandardLog_Command)
                        Else
                            LogValue("EF.UpdateSubdirs", "False !")
                        End If
                    End If
                Else
                    If MakeSubdirXml(FldrName, SubdirList) Then
                        LogValue("EF.MakeSubdirXml", "True")
                    Else
                        If Not EF.LastError Like "" Then
                            LogError(EF.LastError, -748)
                        ElseIf Not EF.LastMessage Like "" Then
                            LogLog(EF.LastMessage, CLogger.LogCommandType.StandardLog_Command)
                        Else
                            LogValue("EF.MakeSubdirXml", "False !")
                        End If
                    End If
                End If
                ' Fast mode with a matching index needs no reprocessing. With pLegacyCheckFiles
                ' set, each file is only opened as a mail to check that it is readable, and
                ' problems are logged. Then the folder is done.
                If Not bRebuildGz And pLegacyFast Then
                    ' No need to load the gz-files
                    If pLegacyCheckFiles Then
                        For Each FullName In FileList
                            FileCount += 1
                            StScr.UpdateStatus(LAN.ResString(13, ILang.ResStringType.RSCommon, Split(FileCount & "%&^" & FileList.Count & "%&^" & vbCrLf & "%&^" & FullName.ToString, "%&^")))
                            LogLog("Checking File '" & FullName.ToString & "'...", CLogger.LogCommandType.StandardLog_Command)
                            If StScr.OnderbreekViaStatusScherm Then
                                StScr.ResetCancelSaving()
                                If MsgBox(LAN.ResString(16, ILang.ResStringType.RSMsgBoxes, Nothing), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                                    lAborted = True
                                    StopLgcy(lAborted, FldrName, FileList.Count)
                                    Return Not lAborted
                                End If
                            End If
                            ' Each check creates a fresh M2F_Mail and releases it with
                            ' KillM2F_Mail, whether or not it could be built.
                            M = New M2F_Mail
                            If Not M.Make(FullName) Then ' New Mail object
                                If Not M.ErrorMsg = "" And LegacyBezig Then
                                    AddToLog("(Check msg) Could not make '" & FullName & "'. Error: " & M.ErrorMsg)
                                End If
                                M = Nothing
                            Else
                                Try
                                    NieuweTo = M.MyTo(False)
                                Catch
                                    AddToLog("(Check msg) Could not read '" & FullName & "'")
                                End Try
                                If NieuweTo Is Nothing Then
                                    AddToLog("(Check msg) Could not open '" & FullName & "'")
                                End If
                            End If
                            NieuweTo = Nothing
                            ' Kill M2F Class
                            KillM2F_Mail(M)
                        Next FullName
                    End If
                    Return Not lAborted
                End If

                ' The file-name and mail-ID lists are loaded once per folder, so UpdateFile can
                ' skip files the index already holds. Both lists were cleared above, so a folder
                ' without an index leaves them empty and disables that skip.
                If GZFound(FldrName) Then
                    m_FileList = EF.GetFieldValueList(FldrName, "mi_MsgFile", "", False)
                    If Not EF.LastError = "" Then
                        LogError(EF.LastError, -834)
                    ElseIf Not EF.LastMessage = "" Then
                        LogLog(EF.LastMessage, CLogger.LogCommandType.StandardLog_Command)
                    ElseIf m_FileList = "" Then
                        LogLog("FileList Is empty! No data in gz.", CLogger.LogCommandType.StandardLog_Command)
                    Else
                        m_FileList = m_Sep & m_FileList
                    End If
                    m_IDList = EF.GetFieldValueList(FldrName, "mi_MailID", "", False)
                    If Not EF.LastError = "" Then
                        LogError(EF.LastError, -835)
                    ElseIf Not EF.LastMessage = "" Then
                        LogLog(EF.LastMessage, CLogger.LogCommandType.StandardLog_Command)
                    ElseIf m_IDList = "" Then
                        LogLog("IDList Is empty! No data in gz.", CLogger.LogCommandType.StandardLog_Command)
                    Else
                        m_IDList = m_Sep & m_IDList
                    End If
                Else
                    LogLog("Index file Not found!", CLogger.LogCommandType.StandardLog_Command)
                End If
            End If

            InitSavedList()
            ' The legacy XML collection is started only when the index will be rebuilt: XML mode,
            ' and either not fast or no gz index. StopLgcy repeats this same test to decide
            ' whether it has to finish that collection.
            If pSaveAsXml And (Not pLegacyFast Or (pLegacyFast And Not GZFound(FldrName))) Then
                LogLog("Vlak voor 'StartLegacy()'", CLogger.LogCommandType.StandardLog_Command)
                If Not EF.StartLegacy(FldrName) Then
                    LogError(EF.LastError, -232)
                    Return Not lAborted
                End If
            End If
            lAborted = False
            ' One FCMeta object is reused for every file. UpdateFile empties it through
            ' MCI.EmptyFCMeta before filling it again.
            Dim idObj As New mcInterface.FCMeta

            For Each FullName In FileList
                FileCount += 1
                StScr.UpdateStatus(LAN.ResString(13, ILang.ResStringType.RSCommon, Split(FileCount & "%&^" & FileList.Count & "%&^" & vbCrLf & "%&^" & FullName.ToString, "%&^")))
                If StScr.OnderbreekViaStatusScherm Then
                    StScr.ResetCancelSaving()
                    If MsgBox(LAN.ResString(16, ILang.ResStringType.RSMsgBoxes, Nothing), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                        lAborted = True
                        StopLgcy(lAborted, FldrName, FileList.Count)
                        Return Not lAborted
                    End If
                Else
                    StScr.StatusToForeground()
                End If
                ' Names that fail CheckLength are only logged and skipped; they do not count as
                ' failures.
                If CheckLength(FullName, False) Then
                    ' A failed file either aborts (UpdateFile set Abort, or the user answered No)
                    ' or is logged when REG.ContinueLegacy allows going on without asking.
                    If Not UpdateFile(idObj, FullName.ToString, lAborted) Then
                            LogValue("Aborted", lAborted)
                            If Not lAborted Then
                                If REG.ContinueLegacy Then
                                    AddToLog("The file " & FullName.ToString & " could not be opened or processed.")
                                    lAborted = False
                                Else
                                    lAborted = (MsgBox(LAN.ResString(22, ILang.ResStringType.RSErrors, FullName.ToString) & vbCrLf & LAN.ResString(16, ILang.ResStringType.RSMsgBoxes, Nothing), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Application.Info.Title) = MsgBoxResult.No)
                                End If
                            End If
                            If lAborted Then
                                StopLgcy(lAborted, FldrName, FileList.Count)
                                Return Not lAborted
                            Else
                                StScr.StatusToForeground()
                            End If
                    End If
                Else
                    AddToLog("File Name too long: '" & FullName.ToString & "'")
                End If
            Next FullName

            ' StopLgcy finishes or discards the legacy data. On a normal end, the Return then
            ' reports True so the walk continues.
            StopLgcy(lAborted, FldrName, FileList.Count)

            Return Not lAborted

        Catch ex As Exception
            LogError(ex, "LegacyPerFolder")
            ' An unexpected exception stops the whole walk, because AllItemsRecurse treats False
            ' as a stop.
            Return False
        Finally
            pLegacyFast = LegacyCheckFast
            ' This always runs. It also runs on early returns, because the sentinel date guards
            ' the case where no folder date was read.
            DateTimeCode(FDateTime, DTString, FldrName)
            LogMethodTrace("LegacyPerFolder", False)
        End Try
    End Function

    ''' <summary>
    ''' Asks EF whether the index has the file-name, mail-ID and sender fields. The result of
    ''' EF.GetFieldValueList is returned directly. An exception returns False, which keeps fast mode
    ''' on.
    ''' </summary>
    Private Function VitalFieldsMissing(ByVal sFldr As String) As Boolean
        Try
            Dim SearchProps As New List(Of String)
            SearchProps.Add("mi_MsgFile")
            SearchProps.Add("mi_MailID")
            SearchProps.Add("mi_From")
            Return EF.GetFieldValueList(sFldr, SearchProps, m_Sep)
        Catch ex As Exception
            LogError(ex, "VitalFieldsMissing")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ends the legacy data for one folder. When EF.StartLegacy was called, an abort discards the
    ''' data. A folder without files only kills the data. Otherwise EF.StopLegacy completes the data
    ''' before the temp data is removed. In the other XML case it only removes legacy.m2ftmp.
    ''' </summary>
    Private Sub StopLgcy(ByVal Aborted As Boolean, ByVal FldrName As String, ByVal FileCount As Integer)
        Try
            Dim LegacyTmp As String = GetDir(FldrName, True) & "legacy.m2ftmp"
            ' This must match the test in LegacyPerFolder that decides whether EF.StartLegacy was
            ' called. pLegacyFast is still the per-folder value here, because it is restored only
            ' in LegacyPerFolder's Finally block.
            If pSaveAsXml And (Not pLegacyFast Or (pLegacyFast And Not GZFound(FldrName))) Then
                LogValue("Aborted", Aborted)
                If Aborted Then
                    ' EF.KillLegacyData is tried first. If it fails and the temp file still
                    ' exists, that file is deleted directly, and a file that survives is logged.
                    If EF.KillLegacyData() Then
                        LogLog("Legacy tempfile removed by EF", CLogger.LogCommandType.StandardLog_Command)
                    ElseIf File.Exists(LegacyTmp) Then
                        TryDeleteFile(LegacyTmp, 5)
                        If File.Exists(LegacyTmp) Then
                            LogError("Legacy file not removed (" & LegacyTmp & ")", -24)
                        End If
                    Else
                        LogError("(not a serious error) KillLegacy=False AND legacy.m2ftmp does not exist: " & EF.LastError, -14)
                    End If
                Else
                    If FileCount = 0 Then
                        LogLog("Vlak voor 'Call EF.KillLegacyData'", CLogger.LogCommandType.StandardLog_Command)
                        EF.KillLegacyData()
                    Else
                        LogLog("Vlak voor 'StopLegacy()'", CLogger.LogCommandType.StandardLog_Command)
                        If Not EF.StopLegacy() Then
                            LogError(EF.LastError, -4)
                        End If
                        LogLog("Now try to remove legacy file (if exists) '" & LegacyTmp & "'", CLogger.LogCommandType.StandardLog_Command)
                        If EF.KillLegacyData() Then
                            If pLegacyFast Then
                                LogLog("Legacy tempfile removed by EF", CLogger.LogCommandType.StandardLog_Command)
                            End If
                        ElseIf File.Exists(LegacyTmp) Then
                            LogLog("proberen '" & LegacyTmp & "' te verwijderen...", CLogger.LogCommandType.StandardLog_Command)
                            TryDeleteFile(LegacyTmp, 5)
                        End If
                        If File.Exists(LegacyTmp) Then
                            LogError("Niet gelukt", -320)
                        End If
                    End If
                End If
            ElseIf pSaveAsXml Then
                TryDeleteFile(LegacyTmp, 5)
            End If
        Catch ex As Exception
            LogError(ex, "StopLgcy")
        End Try
    End Sub

    ''' <summary>
    ''' Puts the folder's date back when processing changed it. The date strings from before and
    ''' after are compared as text. If they differ, EF.WriteFolderDateTime is tried first and
    ''' SetFolderDate second. If both fail, the failure goes into the legacy log.
    ''' </summary>
    Private Sub DateTimeCode(ByVal fDateTime As Date, ByVal DTString As String, ByVal FldrName As String)
        Try
            Dim DateTimeStr2 As String
            ' No date was captured (either the minimum date or the sentinel from LegacyPerFolder),
            ' so nothing is restored. For the walk root itself this is logged as information, for
            ' any other folder as an error.
            If fDateTime Like DateTime.MinValue Or fDateTime = #1/1/0100 12:00:01 AM# Then
                If m_Root <> "" And StrComp(FldrName, m_Root, CompareMethod.Text) = 0 Then
                    LogLog("DateTime1 not adjusted for this folder", CLogger.LogCommandType.StandardLog_Command)
                Else
                    LogError("DateTime1 incorrect; not adjusted for this folder", -22)
                End If
                Exit Sub
            End If
            DateTimeStr2 = GetFolderDateGeneral(FldrName)
            LogValue("DTString2", DateTimeStr2)

            ' Both strings must be non-empty to compare them. An empty one is logged as an error
            ' and leaves the date as it is.
            If Not DTString Like "" And Not DateTimeStr2 Like "" Then

                If StrComp(DTString, DateTimeStr2, CompareMethod.Text) <> 0 Then
                    If EF.WriteFolderDateTime(FldrName, fDateTime) Then
                        LogLog("DateTime set to " & DTString, CLogger.LogCommandType.StandardLog_Command)
                    ElseIf SetFolderDate(FldrName, fDateTime) Then
                        LogLog("Folderdate of folder '" & FldrName & "' set to '" & fDateTime & "'", CLogger.LogCommandType.StandardLog_Command)
                    Else
                        If Not EF.LastError = "" Then LogError(EF.LastError, -3)
                        AddToLog("Folder DateTime not set to original value: '" & FldrName & "'. Try closing Windows Explorer before starting Legacy.")

                    End If
                End If
            Else
                LogError("At least one of the dirdates (DTString or DTString2) is empty!", -1818)
            End If
        Catch ex As Exception
            LogError(ex, "DateTimeCode")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the names of the direct subfolders of ThisFolderName into its index through
    ''' EF.WriteSubdirs. The static flag persists across calls: once a call finds pSaveAsXml off,
    ''' every later call returns False at once.
    ''' </summary>
    Private Function MakeSubdirXml(ByVal ThisFolderName As String, ByVal SubdirList As List(Of String)) As Boolean
        Static AlreadyWrittenThisRun As Boolean
        If AlreadyWrittenThisRun Then
            Return False
        End If
        Try
            LogMethodTrace("MakeSubdirXml", True)
            If Not pSaveAsXml Then
                AlreadyWrittenThisRun = True
                LogLog("(pSaveAsXml=False)", CLogger.LogCommandType.StandardLog_Command)
                Return False
            End If
            Dim sFolder As String = ThisFolderName
            Dim sSubdirs As String = ""
            ' Only entries that start with the folder path (case-insensitive), with a non-empty
            ' remainder that has no backslash, are kept. With folder "C:\M\", the entry "C:\M\A"
            ' gives "A", while "C:\M\A\B" is dropped.
            For Each sEntry As String In SubdirList
                If StrComp(Left(sEntry, Len(sFolder)), sFolder, CompareMethod.Text) = 0 Then
                    sEntry = Mid(sEntry, Len(sFolder) + 1)
                    If sEntry <> "" Then
                        If InStr(sEntry, "\") = 0 Then
                            sSubdirs += sEntry & "|"
                        End If
                    End If
                End If
            Next sEntry
            ' The "|" after the last name is removed, so "A|B|" is written as "A|B".
            If sSubdirs <> "" Then
                If sSubdirs.EndsWith("|") Then
                    sSubdirs = Left(sSubdirs, Len(sSubdirs) - 1)
                End If
            End If
            LogValue("Separated xml list", sSubdirs)
            If EF.WriteSubdirs(sFolder, sSubdirs) Then
                LogLog("Subdirs saved", CLogger.LogCommandType.StandardLog_Command)
                Return True
            End If
            LogError(EF.LastError, -6)
            Return False
        Catch ex As Exception
            LogError(ex, "")
            Return False
        Finally
            LogMethodTrace("MakeSubdirXml", False)
        End Try
    End Function

    ''' <summary>
    ''' Removes the *.m2fxml* and *.m2ftmp* files through EF. If EF reports success for the temp
    ''' files, it returns there. Otherwise *.m2fxml* files are deleted directly with Dir, first
    ''' normal files and then hidden ones.
    ''' </summary>
    Private Sub DeleteXmlFiles(ByRef DirName As String)
        Try
            Dim SearchMask1 As String
            Dim Dirme As String
            Dim Files As String

            If EF.DeleteFiles(DirName, "*.m2fxml*") Then
                If Not EF.LastError = "" Then
                    LogError("DeleteXmlFiles: " & EF.LastError, -642)
                End If
            End If
            If EF.DeleteFiles(DirName, "*.m2ftmp*") Then
                If Not EF.LastError = "" Then
                    LogError("DeleteXmlFiles: " & EF.LastError, -643)
                End If
                Exit Sub
            End If

            ' Dir needs the folder in the mask and returns bare file names, so Dirme is put back
            ' in front of each name for the delete.
            Dirme = GetDir(DirName, True)
            SearchMask1 = Dirme & "*.m2fxml*"

            Files = Dir(SearchMask1, vbNormal)
            Do While Not Files Like ""
                IO.File.Delete(Dirme & Files)
                Files = Dir()
            Loop

            Files = Dir(SearchMask1, vbHidden)
            Do While Not Files Like ""
                IO.File.Delete(Dirme & Files)
                Files = Dir()
            Loop
        Catch ex As Exception
            LogError(ex, "DeleteXmlFiles")
        End Try

    End Sub

    Private Sub RecreateDirGz(ByVal FolderName As String)
        Dim FullName As String
        Try
            FullName = GetDir(FolderName, False)

            ' A path without a backslash is logged as unexpected and left alone.
            If Not FullName.Contains("\") Then
                LogError("Unexpected folder: " & FolderName, -3938)
                Exit Sub
            End If
            If File.Exists(FullName.Substring(0, FullName.LastIndexOf("\") + 1) + "mailtofiledir.xml.gz") Then

            End If

        Catch ex As Exception
            LogError(ex, "RecreateDirGz")
        End Try
    End Sub

    ''' <summary>
    ''' Reprocesses one saved mail file and returns True when it was handled. Abort is set when the
    ''' user cancels. NewFullName receives the file's final path on success. IsBijlage marks a mail
    ''' saved as an attachment, for which no database reference is written.
    ''' </summary>
    Public Function UpdateFile(ByRef Meta As mcInterface.FCMeta, ByVal FullName As String, _
                                Optional ByRef Abort As Boolean = False, Optional ByVal IsBijlage As Boolean = False, _
                                Optional ByRef NewFullName As String = "") As Boolean
        Dim bSkipSaving As Boolean
        Dim M As M2F_Mail = Nothing
        Try
            LogMethodTrace("UpdateFile", True)
            LogValue("FullName", FullName)
            Dim BestandsOnderwerp As String = ""
            Dim GP_DBRef As String = ""
            Dim Prefix As String = ""
            Dim GP_TaskRef As String = ""
            Dim Pos As Integer
            Dim sMsg As String = ""
            Dim lngFileTransfered As Boolean = False

            Dim InputProps As New DSO21Properties.PropertiesToUpdate
            Dim UpdateGz As Boolean = False


            ' A file that no longer exists is reported and counts as a failure.
            If Not File.Exists(FullName) Then
                ' We need the M2F-file to update it
                sMsg = "File has disappeared! '" & FullName & "'"
                If LegacyBezig Then AddToLog(sMsg)
                LogLog(sMsg, CLogger.LogCommandType.StandardLog_Command)
                Return False
            End If

            ' The file's stored properties are read once. MailProps1 is the same object, and
            ' CompareProps later compares the new properties against it.
            Dim InputProps1 As DSO21Properties.PropertiesToUpdate = DSO21Properties.GetAllProps(FullName)
            Dim MailProps1 As DSO21Properties.PropertiesToUpdate = InputProps1
            If pLegacyFast Then
                ' Fast mode: a file whose name or mail ID is already in the folder's index is
                ' handled and needs no work.
                If pSaveAsXml And m_FileList <> "" Then
                    Dim M2FFile As String = Mid(FullName, InStrRev(FullName, "\") + 1)
                    If InStr(1, m_FileList, M2FFile + m_Sep, vbTextCompare) > 0 Then
                        LogLog("Fast -> filename inindexfile", CLogger.LogCommandType.StandardLog_Command)
                        Return True
                    End If
                End If
                Dim LegacyFileID As String = ""
                Dim LegacyPropLevel As DSO21Properties.PropLevel = DSO21Properties.DSOPropLevel(InputProps1, LegacyFileID)
                If pSaveAsXml And m_IDList <> "" Then
                    ' A missing mail ID is an error only when the ID list is in use, because the
                    ' file could not be matched against it.
                    If LegacyFileID = "" Then
                        sMsg = "No mailID found in '" & FullName & "'"
                        If LegacyBezig Then AddToLog(sMsg)
                        LogError(sMsg, -31515)
                        Return False
                    ElseIf InStr(1, m_IDList, LegacyFileID + m_Sep, vbTextCompare) > 0 Then
                        LogLog("Fast -> MailID inindexfile", CLogger.LogCommandType.StandardLog_Command)
                        Return True
                    End If
                End If
                ' Level 0 means the file cannot hold custom properties, so it cannot be
                ' reprocessed.
                If LegacyPropLevel = 0 Then
                    sMsg = "No custom properties possible in '" & FullName & "'"
                    If LegacyBezig Then AddToLog(sMsg)
                    LogError(sMsg, -31516)
                    Return False
                End If
                ' A file that already has the full property set is only added to the XML index:
                ' added to the running legacy collection, or else saved as XML on its own. If that
                ' fails, the error is logged and the file goes on to full processing below.
                If LegacyPropLevel = DSO21Properties.PropLevel.MailToFileProps Then
                    If pSaveAsXml Then
                        EF.pMsgFile = FullName

                        EF.LoadProps(InputProps1, "")
                        If EF.LegacyRunning Then
                            SaveXml(FullName, InputProps, True)
                            LogLog("UpdateFile (Added to LegacyXml)", CLogger.LogCommandType.StandardLog_Command)
                            Return True
                        End If

                        If EF.SaveFileAsXml(LegacyFileID) Then
                            LogLog("UpdateFile (SaveAsXml)", CLogger.LogCommandType.StandardLog_Command)
                            Return True
                        End If
                        If Not EF.LastMessage = "" Then
                            LogLog(EF.LastMessage, CLogger.LogCommandType.StandardLog_Command)
                        End If
                        If Not EF.LastError = "" Then
                            LogError("Update file (Xml/Fast): " & EF.LastError, -45)
                        End If
                    Else
                        LogLog("Fast/non-Xml", CLogger.LogCommandType.StandardLog_Command)
                        Return True
                    End If
                End If
            End If

            ' Full processing starts here. An empty file is rejected before any property or rename
            ' work.
            If BestandsGrootte(FullName) = 0 Then
                BestandsGrootte(FullName)
                If LegacyBezig Then AddToLog(FullName & vbCrLf & Space(4) & "-File size = 0")
                LogLog("Bestandsgrootte van '" & FullName & "' = 0", CLogger.LogCommandType.StandardLog_Command)
                Return False
            End If

            ' Only the folder part of the path, up to and including the last backslash, is
            ' length-checked. The check can also set Abort.
            Pos = InStrRev(FullName, "\")
            If Pos > 0 Then
                Dim Pad1 As String = Left(FullName, Pos)
                If Not CheckPathLen(Pad1, False, Abort) Then
                    If LegacyBezig Then AddToLog(FullName & vbCrLf & Space(4) & "-Path name too long (" & Pad1 & ")")
                    LogLog("UpdateFile (Te lange padnaam '" & Pad1 & "')", CLogger.LogCommandType.StandardLog_Command)
                    Return False
                End If
            End If
            If Not ZetBestandsAttributen(FullName, FileAttributes.Archive) Then
                LogError("Archive Attribuut zetten maken niet gelukt", -7)
                If LegacyBezig Then AddToLog(FullName & "Archive Attribuut zetten maken niet gelukt")
                Return False
            End If

            ' FixSubjectTitle derives the file subject and may also return the reference prefix, a
            ' task reference and a message. A message is only logged for this file and does not
            ' stop it.
            BestandsOnderwerp = DSO21Properties.FixSubjectTitle(InputProps1, Prefix, GP_TaskRef, sMsg)

            BestandsOnderwerp = RemoveFromNew(BestandsOnderwerp, " >]")
            ' Two Chr(1) characters stand for an empty value in these properties, so they are
            ' turned into an empty string here and for the subject and title below.
            If BestandsOnderwerp = Chr(1) & Chr(1) Then BestandsOnderwerp = ""

            If sMsg <> "" And LegacyBezig Then
                AddToLog("Error for '" & FullName & "': " & sMsg)
            End If
            LogValue("BestandsOnderwerp", BestandsOnderwerp)

            If InputProps1.CP_DBRef Is Nothing Then
                GP_DBRef = ""
            Else
                GP_DBRef = InputProps1.CP_DBRef
            End If
            ' A stored reference of "false" (any case) counts as no reference.
            If GP_DBRef.ToLower = "false" Then
                GP_DBRef = ""
            End If

            ' With the central database, the reference can carry REG.Voorloop and a dot in front.
            ' With Voorloop "AB", "AB.123" becomes "123". The length test makes sure something
            ' follows the prefix.
            If pFlexCentralDB Then
                If REG.Voorloop <> "" Then
                    If GP_DBRef <> "" Then
                        If GP_DBRef.Length > REG.Voorloop.Length Then
                            If GP_DBRef.StartsWith(REG.Voorloop & ".") Then
                                GP_DBRef = GP_DBRef.Substring(REG.Voorloop.Length + 1)
                            End If
                        End If
                    End If
                End If
            End If

            ' The reference text (prefix plus reference) is removed from the subject. If the
            ' subject is nothing but that text under the central database, it becomes empty.
            If GP_DBRef <> "" Then
                If Prefix = "" Then Prefix = Get_Reference_Token()
                If pFlexCentralDB AndAlso StrComp(BestandsOnderwerp.Trim, (Prefix & GP_DBRef).Trim, CompareMethod.Text) = 0 Then
                    BestandsOnderwerp = ""
                Else
                    BestandsOnderwerp = Replace(BestandsOnderwerp, Prefix & GP_DBRef, "").Trim
                End If
            End If

            MCI.EmptyFCMeta(Meta)

            Meta.FCCommon.OndwMail = InputProps1.DP_Subject
            If Meta.FCCommon.OndwMail = Chr(1) & Chr(1) Then Meta.FCCommon.OndwMail = ""

            Meta.FCCommon.TitelMail = InputProps1.DP_Title
            If Meta.FCCommon.TitelMail = Chr(1) & Chr(1) Then Meta.FCCommon.TitelMail = ""

            Meta.FCCommon.DBRef = InputProps1.CP_DBRef

            ' The prefix is stripped again from the stored DBRef copied into Meta, because that
            ' copy was taken from the raw property above.
            If pFlexCentralDB Then
                If Meta.FCCommon.DBRef IsNot Nothing AndAlso Meta.FCCommon.DBRef.StartsWith(REG.Voorloop & ".") Then
                    Meta.FCCommon.DBRef = Meta.FCCommon.DBRef.Substring((REG.Voorloop & ".").Length)
                End If
            End If
            ' This is an existing stored file, not one being sent. SaveInOL is 0 and a single mail
            ' is processed.
            Meta.ItemSending = False
            Meta.FCCommon.SaveInOL = 0
            Meta.FCCommon.SaveAtt = GetSaveAttValue()
            Meta.FCInput.OneMail = True

            ' The subject and title in Meta are replaced by the cleaned file subject whenever they
            ' differ from it, ignoring case.
            If StrComp(Meta.FCCommon.OndwMail, BestandsOnderwerp, CompareMethod.Text) <> 0 Then
                LogValue(".FCCommon.OndwMail", Meta.FCCommon.OndwMail)
                LogValue("BestandsOnderwerp -1 [changed into]", BestandsOnderwerp)
                Meta.FCCommon.OndwMail = BestandsOnderwerp
            End If

            ' RemoveFromWhereRev with "\" gives the folder part of FullName, which becomes the
            ' output path.
            Meta.FCOutput.Path = RemoveFromWhereRev(FullName, "\", False)

            If StrComp(Meta.FCCommon.TitelMail, BestandsOnderwerp, CompareMethod.Text) <> 0 Then
                LogValue("Title 1 [changed into]", BestandsOnderwerp)
                Meta.FCCommon.TitelMail = BestandsOnderwerp
            End If
            LogValue("Title", Meta.FCCommon.TitelMail)

            M = New M2F_Mail

            If Not M.Make(FullName) Then
                LogValue("M.Make", "False")
                If Not M.ErrorMsg = "" And LegacyBezig Then
                    AddToLog("Could not make '" & FullName & "'. Error: " & M.ErrorMsg)
                End If
                M = Nothing
                Return False
            Else
                LogValue("M.Make", "True")
                If (M.MySubject(False) IsNot Nothing) AndAlso (StrComp(BestandsOnderwerp, M.MySubject(False), CompareMethod.Text) <> 0) Then
                    ' The mail's real subject replaces the file subject when it starts with it, or
                    ' with it minus its last character, to cover a shortened or changed last
                    ' character. For example, "Quarterly repor" is replaced by "Quarterly report".
                    If (M.MySubject(False).ToLower.StartsWith(BestandsOnderwerp.ToLower)) Or (BestandsOnderwerp.Length > 1 AndAlso M.MySubject(False).ToLower.StartsWith(BestandsOnderwerp.Substring(0, BestandsOnderwerp.Length - 1).ToLower)) Then
                        BestandsOnderwerp = RemoveFromNew(M.MySubject(False), " >]")
                        If StrComp(Meta.FCCommon.OndwMail, BestandsOnderwerp, CompareMethod.Text) <> 0 Then
                            Meta.FCCommon.OndwMail = BestandsOnderwerp
                            LogValue("BestandsOnderwerp 0 [changed into]", BestandsOnderwerp)
                        End If
                    End If
                    M.FileTitle = BestandsOnderwerp
                End If

                ' When no title could be set, the stored document title is used for both the mail
                ' and the metadata.
                If M.FileTitle = "" Then
                    M.FileTitle = InputProps1.DP_Title
                    Meta.FCCommon.TitelMail = InputProps1.DP_Title
                End If
                LogValue("IsBijlage", IsBijlage.ToString)

                If IsBijlage Then M.IsMsgFile = True

                If IsBijlage Then
                Else
                    If LCase(GP_DBRef) Like "false" Then GP_DBRef = ""

                    If GP_DBRef <> "" Then
                        If Prefix = "" Then Prefix = Get_Reference_Token()
                        M.FileRef = Prefix & GP_DBRef
                    End If
                End If

                Dim bSaved As Boolean
                bSaved = True
                ' Phase2PerItem does the save step for this mail. bSkipSaving means the user
                ' cancelled, which aborts the run, and bSaved False means a serious error in this
                ' file only.
                Phase2PerItem(Meta, False, M, True, FullName, False, GP_DBRef, bSkipSaving, False, bSaved)
                If bSkipSaving Then
                    LogLog("Cancelled", CLogger.LogCommandType.StandardLog_Command)
                    Abort = True
                    Return False
                End If

                If Not bSaved Then
                    If LegacyBezig Then AddToLog("Serious error in: " & FullName)
                    LogLog("Serious error in: " & FullName, CLogger.LogCommandType.StandardLog_Command)
                    Return False
                End If
                readMailData(M, False)

                ' Alle properties bijwerken
                Dim NieuwNaam As String = ""
                Dim ProjectDir As String = M.ProjectDir
                Dim DateTimeStr As String = ""

                ' The target name is built from the mail's path and the generated file name, then
                ' cleaned. Only a difference from FullName, ignoring case, triggers a rename.
                NieuwNaam = M.FilePath & SaveProcedures.GetFileName(M, "")
                NieuwNaam = CleanFileName(NieuwNaam)
                LogLog("Oude   bestandsnaam : " & FullName, CLogger.LogCommandType.StandardLog_Command)
                LogLog("Nieuwe bestandsnaam : " & NieuwNaam, CLogger.LogCommandType.StandardLog_Command)
                LogLog("Verschil            : " & (StrComp(FullName, NieuwNaam, CompareMethod.Text) <> 0).ToString, CLogger.LogCommandType.StandardLog_Command)

                ' The new property set comes from the processed mail. The date is read as text
                ' before the mail object is released, because it is needed afterwards.
                InputProps = DSO21Properties.PropertiesToUpdateFrom(M)
                InputProps.GP_FullName = NieuwNaam
                If IsBijlage Then
                Else
                    If GP_DBRef <> "" Then InputProps.CP_DBRef = GP_DBRef
                End If
                DateTimeStr = M.MyDateTime.ToString

                KillM2F_Mail(M)

                If StrComp(FullName, NieuwNaam, CompareMethod.Text) <> 0 Then

                    ' RenameSavedFile returns the name in use afterwards, or "" when the file
                    ' could not be moved there.
                    NieuwNaam = RenameSavedFile(FullName, NieuwNaam, InputProps.CP_MailID)

                End If
                LogValue("NieuwNaam", NieuwNaam)

                ' A target folder path that is too long counts as a transfer problem. Properties,
                ' attributes and XML are not written, and UpdateGz stays False. REG.ContinueLegacy
                ' decides whether this is only logged or the user is asked whether to go on.
                If NieuwNaam <> "" Then
                    Dim Pad1 As String = Left(NieuwNaam, InStrRev(NieuwNaam, "\"))
                    If Not CheckPathLen(Pad1, False, False) Then
                        If REG.ContinueLegacy Then
                            If LegacyBezig Then AddToLog(LAN.ResString(87, ILang.ResStringType.RSMsgBoxes, Nothing) & ": " & NieuwNaam)
                            Abort = False
                        Else
                            Abort = (MsgBox(LAN.ResString(37, ILang.ResStringType.RSMsgBoxes, Nothing), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "MailToFile") = MsgBoxResult.No)
                            If Not Abort AndAlso LegacyBezig Then AddToLog(LAN.ResString(87, ILang.ResStringType.RSMsgBoxes, Nothing) & ": " & NieuwNaam)
                        End If
                        lngFileTransfered = True
                        UpdateGz = False
                    Else
                        ' After the rename the file must exist under its new name before its
                        ' properties can be written.
                        If Not File.Exists(NieuwNaam) Then
                            LogError("Bestand <NieuwNaam> niet gevonden!", -826)
                            Return False
                        End If
                        LogLog("Voor UpdateProperties en MySetFileTime", CLogger.LogCommandType.StandardLog_Command)
                        Dim sMsg1 As String = ""
                        DSO21Properties.CompareProps(InputProps, MailProps1)
                        Dim Info As New FileInfo(NieuwNaam)
                        ' Read-only is lifted while the properties are written and then set back
                        ' to what it was. The file's date is then set from the mail's date.
                        Dim OldReadOnly As Boolean = Info.IsReadOnly
                        Info.IsReadOnly = False
                        ' The new name is stored in the property that matches the extension:
                        ' GP_M2FName for .m2f, GP_FullName for .msg.
                        If NieuwNaam.ToLower.EndsWith(".m2f") Then
                            InputProps.GP_M2FName = NieuwNaam
                        ElseIf NieuwNaam.ToLower.EndsWith(".msg") Then
                            InputProps.GP_FullName = NieuwNaam
                        End If
                        DSO21Properties.UpdateProperties(InputProps, sMsg1, NieuwNaam)
                        Info.IsReadOnly = OldReadOnly

                        UpdateGz = True
                        If Not EF.FileSetDateTime(NieuwNaam, CDate(DateTimeStr)) Then
                            LogError("EF.FileSetDateTime is False!", -9)
                            UpdateGz = False
                        End If
                    End If
                Else
                    UpdateGz = EF.FileSetDateTime(NieuwNaam, CDate(DateTimeStr))
                End If
                If Not lngFileTransfered Then
                    If UpdateGz AndAlso NieuwNaam <> "" Then
                        ' On success the file is marked archive plus read-only. RenameFileToMsg
                        ' can be cancelled by the user, which aborts the run.
                        If Not ZetBestandsAttributen(NieuwNaam, IO.FileAttributes.Archive Or IO.FileAttributes.ReadOnly) Then
                            LogLog("Attributes Not set for file: " & NieuwNaam, CLogger.LogCommandType.StandardLog_Command)
                        End If
                        Dim bCancelled As Boolean = False
                        RenameFileToMsg(NieuwNaam, bCancelled)
                        If bCancelled Then
                            LogLog("Cancelled from User error message", CLogger.LogCommandType.StandardLog_Command)
                            Abort = True
                            Return False
                        End If
                        NewFullName = NieuwNaam
                        ' The database record is updated only when the method is called outside a
                        ' legacy run.
                        If REG.UseDB And Not LegacyBezig Then
                            UpdateRefRecord(GP_DBRef, NieuwNaam, CDate(DateTimeStr), ProjectDir)
                            If LogDBError Then
                                If REG.UseDB AndAlso IsErrorStatus() Then
                                    If LegacyBezig Then AddToLog("Database error detected: " & NewFullName)
                                End If
                                LogDBError = False
                            End If
                        End If
                        ' The file is added to the XML index only after all the steps above
                        ' succeeded.
                        SaveXml(NieuwNaam, InputProps, False)
                    End If
                End If
                Return UpdateGz
            End If
        Catch ex As Exception
            LogError(ex, "")
            Return False
        Finally
            ' The mail object is released however the method ends, including on an exception.
            If M IsNot Nothing Then KillM2F_Mail(M)
            LogMethodTrace("UpdateFile", False)
        End Try
    End Function

    ''' <summary>
    ''' Checks that the root exists (the user is told if not), resets the folder and file counters,
    ''' and starts the recursive walk. Recurse is taken by value here, so a stop set during the walk
    ''' does not reach RunLegacy's caller.
    ''' </summary>
    Private Sub AllItemsRoot(ByVal Root As String, ByVal Recurse As Boolean)
        Try
            LogMethodTrace("AllItemsRoot", True)
            LogValue("Root", Root)

            If Root = "" Then
                Exit Sub
            End If

            If Not Directory.Exists(Root) Then
                MsgBox(LAN.ResString(17, ILang.ResStringType.RSCaptions, Root))
                LogError("User message: " & LAN.ResString(17, ILang.ResStringType.RSCaptions, Root), -436)

                Exit Sub
            End If

            cFilteredFiles = 0
            cFolders = 0
            AllItemsRecurse(Root, Recurse)
            LogValue("Total msg files processed", cFilteredFiles.ToString)
            LogValue("Total subfolders processed", cFolders.ToString)
        Catch ex As Exception
            LogError(ex, "")
        Finally
            LogMethodTrace("AllItemsRoot", False)
        End Try
    End Sub

    ''' <summary>
    ''' Visits one folder and then its sorted subfolders. Recurse is shared by reference through the
    ''' whole recursion: once LegacyPerFolder returns False, it is set to False and every level
    ''' stops its loop.
    ''' </summary>
    Private Sub AllItemsRecurse(ByVal Root As String, ByRef Recurse As Boolean)
        Dim SubFolderList As New List(Of String)
        Try
            LogMethodTrace("AllItemsRecurse", True)
            LogValue("Root", Root)
            StScr.UpdateStatus(LAN.ResString(232, ILang.ResStringType.RSCaptions, Nothing) & vbCrLf & Root)
            Dim SkipThisSubfolder As Boolean = False
            ' The walk root is recognised by comparing its GetDir form with m_Root, ignoring case.
            ' That is the form DoLegacy stored.
            Dim bIsRootFolder As Boolean = StrComp(GetDir(Root, True), m_Root, CompareMethod.Text) = 0
            If Recurse AndAlso Directory.Exists(Root) Then

                ' Subfolders are listed only when recursing. Excluded folders are matched both as
                ' returned and in their GetDir form. List.Contains compares case-sensitively, so
                ' an exclusion must match the case of the listed path.
                If ExcludeDirs.Count > 0 Then

                    For Each sEntry As String In Split(EF.GetDirectoryList(Root), "|")
                        If Not (ExcludeDirs.Contains(sEntry) Or ExcludeDirs.Contains(GetDir(sEntry, True))) Then
                            If sEntry <> "" Then
                                SubFolderList.Add(GetDir(sEntry, True))
                            End If
                        End If
                    Next sEntry
                Else
                    For Each sEntry As String In Split(EF.GetDirectoryList(Root), "|")
                        If sEntry <> "" Then SubFolderList.Add(GetDir(sEntry, True))
                    Next sEntry
                End If
                SubFolderList.Sort()
            End If

            ' With a range set, the root folder itself is never processed. A subfolder is
            ' processed when it is at or after From, at or before Till, or between both. Without a
            ' range, every folder is processed.
            If m_From <> "" And m_Till = "" Then
                If bIsRootFolder Then
                    SkipThisSubfolder = True
                ElseIf LargerThan(Root, True) Then
                    SkipThisSubfolder = False
                Else
                    SkipThisSubfolder = True
                End If
            ElseIf m_Till <> "" And m_From = "" Then
                If bIsRootFolder Then
                    SkipThisSubfolder = True
                ElseIf SmallerThan(Root, True) Then
                    SkipThisSubfolder = False
                Else
                    SkipThisSubfolder = True
                End If
            ElseIf m_From <> "" And m_Till <> "" Then
                If bIsRootFolder Then
                    SkipThisSubfolder = True
                ElseIf LargerThan(Root, True) And SmallerThan(Root, True) Then
                    SkipThisSubfolder = False
                Else
                    SkipThisSubfolder = True
                End If
            Else
                SkipThisSubfolder = False
            End If

            If SkipThisSubfolder = False Then
                If Not LegacyPerFolder(Root, SubFolderList) Then
                    Recurse = False
                    Exit Sub
                End If
            End If

            ' When a range is set, the root folder itself is skipped but its subfolders are still
            ' visited. Any other skipped folder is descended into only when it lies on the path to
            ' the From folder.
            If Recurse And (Not SkipThisSubfolder Or bIsRootFolder Or (m_From <> "" AndAlso (m_Root & m_From).StartsWith(GetDir(Root, True), StringComparison.OrdinalIgnoreCase))) Then
                ' Each child is visited in sorted order. The ByRef Recurse lets a stop inside a
                ' child end this loop at once.
                For Each sEntry As String In SubFolderList
                    AllItemsRecurse(sEntry, Recurse)
                    If Not Recurse Then Exit For
                Next sEntry
            End If
        Catch ex As Exception
            ' A failure in one folder is logged and the walk goes on with the next sibling.
            ' Recurse is not changed here.
            LogError("Folder: " & Root & ", Error: " & Err.Description, Err.Number)
            AddToLog("Folder '" & Root & " could not be opened. Path too long? Error message: " & Err.Description)
        Finally
            LogMethodTrace("AllItemsRecurse", False)
        End Try

    End Sub

    ''' <summary>
    ''' Tells whether a folder lies at or before the Till folder (OrEqual). With filter
    ''' "c:\mail\2010", the folder "c:\mail\20" is shorter and matches its start, so it is True as a
    ''' folder on the way. "c:\mail\2009\" is cut to 12 characters, "c:\mail\2009", which sorts
    ''' lower, so it is True. "c:\mail\2011\" gives "c:\mail\2011", which sorts higher, so it is
    ''' False.
    ''' </summary>
    Private Function SmallerThan(ByVal Subdir As String, Optional ByVal OrEqual As Boolean = False) As Boolean
        Try
            Dim LowDir As String = GetDir(Subdir, True).ToLower
            Dim LowFilter As String = (m_Root & m_Till).ToLower

            ' The longer value is cut to the length of the shorter one. A folder inside the Till
            ' folder therefore compares equal and counts as included.
            If Len(LowDir) <> Len(LowFilter) Then
                ' Like uses the filter's start as a pattern, so characters such as [, # or ? in
                ' the path act as wildcards.
                If Len(LowDir) < Len(LowFilter) And LowDir Like Left(LowFilter, Len(LowDir)) Then
                    Return True
                Else
                    Dim l As Integer = CInt(min(Len(LowDir), Len(LowFilter)))
                    LowDir = Left(LowDir, l)
                    LowFilter = Left(LowFilter, l)
                End If
            End If
            If OrEqual Then
                Return StrComp(LowDir, LowFilter, CompareMethod.Text) <= 0
            Else
                Return StrComp(LowDir, LowFilter, CompareMethod.Text) = 0
            End If
        Catch ex As Exception
            LogError(ex, "SmallerThan")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tells whether a folder lies at or after the From folder. It uses GetDir with False, not True
    ''' as in SmallerThan. A shorter folder that matches the start of the filter gives False. With
    ''' filter "c:\mail\2010", "c:\mail\2010\sub" cut to 12 characters compares equal and counts as
    ''' at or after.
    ''' </summary>
    Private Function LargerThan(ByVal Subdir As String, Optional ByVal OrEqual As Boolean = False) As Boolean
        Try
            Dim LowDir As String = GetDir(Subdir, False).ToLower
            Dim LowFilter As String = (m_Root & m_From).ToLower

            If Len(LowDir) <> Len(LowFilter) Then
                If Len(LowDir) < Len(LowFilter) And LowDir Like Left(LowFilter, Len(LowDir)) Then
                    Return False
                Else
                    Dim l As Integer = CInt(min(Len(LowDir), Len(LowFilter)))
                    LowDir = Left(LowDir, l)
                    LowFilter = Left(LowFilter, l)
                End If
            End If
            If OrEqual Then
                Return StrComp(LowDir, LowFilter, CompareMethod.Text) >= 0
            Else
                Return StrComp(LowDir, LowFilter, CompareMethod.Text) > 0
            End If
        Catch ex As Exception
            LogError(ex, "LargerThan")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves SavedFile to NewFile and returns the name that is then valid, or "" on failure. If
    ''' NewFile already exists, it returns SavedFile when SavedMailID is empty, "" when the existing
    ''' file's MailID differs, and otherwise replaces that copy of the same mail with SavedFile.
    ''' </summary>
    Private Function RenameSavedFile(ByRef SavedFile As String, ByRef NewFile As String, ByRef SavedMailID As String) As String
        Try
            LogMethodTrace("RenameSavedFile", True)
            ' RenameVariableToM2F may change NewFile, which is passed by reference, before the
            ' move uses it.
            If Not FileFound(NewFile, "") Then

                RenameVariableToM2F(NewFile)

                If MoveCopyFile2(SavedFile, NewFile) Then
                    LogValue("RenameSavedFile", NewFile)
                    Return NewFile
                Else
                    Return ""
                End If
            ElseIf SavedMailID Like "" Then
                Return SavedFile
            ElseIf StrComp(DSO21Properties.GetCustomPropertyFromFile(NewFile, "MailID"), SavedMailID, CompareMethod.Binary) <> 0 Then
                Return ""
            Else
                ' Both files are the same, except for the fullpath, using a Trick to be able to delete these duplicate files
                Dim Info As New FileInfo(NewFile)
                ' The existing copy holds the same mail ID. Read-only is cleared so the copy can
                ' be deleted, and then SavedFile is renamed into its place.
                Info.IsReadOnly = False
                Info.Refresh()
                If File.Exists(NewFile) Then
                    File.Delete(NewFile)
                End If

                RenameVariableToM2F(NewFile)

                RenameAFile(SavedFile, NewFile)
                LogValue("RenameSavedFile", NewFile)
                Return NewFile
            End If
        Catch ex As Exception
            LogError(ex, "")
            Return ""
        Finally
            LogMethodTrace("RenameSavedFile", False)
        End Try
    End Function

    ''' <summary>
    ''' Writes Melding with a timestamp to the legacy log and returns the log path. The file is
    ''' opened for appending on the first non-empty message. Its name is built once per run from day
    ''' and month without leading zeros and hour-minute-second with two digits each. After a write
    ''' failure the log is closed and m_Overslaan makes every later call return "".
    ''' </summary>
    Public Function AddToLog(Optional ByRef Melding As String = "") As String
        Try
            If m_Overslaan Then
                Return ""
            End If
            If m_ErrorLogFile Is Nothing And Melding <> "" Then
                If m_LogFileName = "" Then
                    m_LogFileName = UserM2FPath(False, True, "") & "MailToFile_Legacy " & CStr(DateAndTime.Day(Now)) & "-" & CStr(Month(Now)) & " " & Hour(Now).ToString(New String("0"c, 2)) & "-" & Minute(Now).ToString(New String("0"c, 2)) & "-" & Second(Now).ToString(New String("0"c, 2)) & ".log"
                End If
                m_ErrorLogFile = My.Computer.FileSystem.OpenTextFileWriter(m_LogFileName, True)
            End If
            If Melding <> "" Then
                m_ErrorLogFile.WriteLine(Now.ToString & " " & Melding)
            End If
            Return m_LogFileName
        Catch ex As Exception
            If m_ErrorLogFile IsNot Nothing Then
                Try
                    m_ErrorLogFile.Close()
                Catch
                End Try
                m_ErrorLogFile = Nothing
            End If
            m_Overslaan = True
            LogError(ex, "AddToLog")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Tries several ways to move a file. On Error Resume Next makes each failed step fall through
    ''' to the next: VB Rename, RenameAFile, MoveIO, and finally clearing read-only on the source,
    ''' renaming again and setting read-only again on whichever file then exists.
    ''' </summary>
    Private Function MoveCopyFile(ByRef FromFile As String, ByRef ToFile As String) As Boolean
        On Error Resume Next

        If File.Exists(ToFile) Then
            File.Delete(ToFile)
        End If
        ' Any existing target was deleted first, because Rename fails when the target already
        ' exists.
        Rename(FromFile, ToFile)

        If Err.Number = 0 Then
            Return True
        Else
            Err.Clear()
        End If

        RenameAFile(FromFile, ToFile)
        If Err.Number = 0 Then
            Return True
        End If

        If MoveIO(FromFile, ToFile) Then
            Return True
        End If

        Dim isROFSO As Boolean = isReadOnlyFSO(FromFile)
        If isROFSO Then
            If ClearReadOnlyFSO(FromFile) Then
                RenameAFile(FromFile, ToFile)
                If Err.Number = 0 Then
                    ' Restore ReadOnly attribute
                    SetReadOnly(ToFile)
                    Return True
                Else
                    ' Restore ReadOnly attribute
                    SetReadOnly(FromFile)
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Moves a file with FileInfo: read-only is cleared on the source and, if present, on the
    ''' target, which is deleted before MoveTo. Any failure is logged and gives False.
    ''' </summary>
    Private Function MoveCopyFile2(ByRef FromFile As String, ByRef ToFile As String) As Boolean
        Dim InfoTo As FileInfo = Nothing
        Dim InfoFrom As FileInfo

        Try
            InfoFrom = My.Computer.FileSystem.GetFileInfo(FromFile)
            InfoTo = My.Computer.FileSystem.GetFileInfo(ToFile)

            InfoFrom.IsReadOnly = False
            If InfoTo.Exists Then
                InfoTo.IsReadOnly = False
                InfoTo.Delete()
            End If
            InfoFrom.MoveTo(InfoTo.FullName)
            Return True

        Catch ex As Exception
            LogError(ex, "MoveCopyFile2")
            Return False
        Finally
            InfoTo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Moves by copying and then deleting the source. Read-only is taken off the source first and
    ''' put on the copy afterwards.
    ''' </summary>
    Friend Function MoveIO(ByVal FromFile As String, ByVal ToFile As String) As Boolean
        Dim OrgInfo As FileInfo = Nothing
        Dim NewInfo As FileInfo = Nothing
        Dim OrgWasReadOnly As Boolean
        Try
            If FromFile = "" Then Return False
            OrgInfo = New FileInfo(FromFile)
            If Not OrgInfo.Exists Then Return False
            OrgWasReadOnly = OrgInfo.IsReadOnly
            If OrgWasReadOnly Then
                ' ReadOnly is the value 1 in FileAttributes and is known to be set here, so
                ' subtracting 1 clears just that bit. Adding 1 below sets it again on the copy,
                ' where the bit is not yet set.
                OrgInfo.Attributes -= 1
            End If
            If ToFile <> "" Then
                NewInfo = New FileInfo(ToFile)
                If NewInfo.Exists Then
                    NewInfo.Delete()
                End If
                NewInfo = Nothing
            End If
            ' CopyTo with overwrite also covers the case where no target name was checked above.
            OrgInfo.CopyTo(ToFile, True)

            OrgInfo.Delete()

            If OrgWasReadOnly Then
                NewInfo = New FileInfo(ToFile)
                NewInfo.Attributes += 1
                NewInfo.Refresh()
            End If
            Return True
        Catch ex As Exception
            LogError(ex, "MoveIO")
            Return False
        Finally
            If OrgInfo IsNot Nothing Then OrgInfo = Nothing
            If NewInfo IsNot Nothing Then NewInfo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Tells whether the folder's mail gz index file exists. On an error the logged path ends the
    ''' function with the default False.
    ''' </summary>
    Public Function GZFound(ByVal PathName As String) As Boolean
        On Error GoTo Failure

        Return File.Exists(MailToFileXmlMailFullname(PathName))

Failure:
        LogError("GZFound: " & Err.Description, Err.Number)
    End Function

    ''' <summary>
    ''' The same check as GZFound, but for the directory gz index file.
    ''' </summary>
    Public Function GZDirFound(ByVal PathName As String) As Boolean
        On Error GoTo Failure

        Return File.Exists(MailToFileXmlDirFullname(PathName))

Failure:
        LogError("GZDirFound: " & Err.Description, Err.Number)
    End Function

    ''' <summary>
    ''' Returns a new Collection with the items as strings in sorted order. An empty collection, or
    ''' any error, returns the input collection itself. Collection indexes start at 1, the List at
    ''' 0.
    ''' </summary>
    Private Function SortCollection(ByVal InColl As Collection) As Collection
        Try
            If InColl.Count = 0 Then Return InColl
            Dim SortList As New List(Of String)
            For i As Integer = 1 To InColl.Count
                SortList.Add(CStr(InColl(i)))
            Next i
            SortList.Sort()
            Dim OutColl As New Collection
            For i As Integer = 0 To SortList.Count - 1
                OutColl.Add(SortList(i))
            Next i
            Return OutColl
        Catch
            LogError("BubbleSortCollection: " & Err.Description, Err.Number)
            Return InColl
        End Try

    End Function

End Module
