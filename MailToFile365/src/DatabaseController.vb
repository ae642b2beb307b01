' Keeps one shared Access database object and a module-wide status, and writes mail details into
' the record whose number is taken from a reference string. UpdateDBRecord and UpdateRefRecord
' first check the status through HuidigeStatus. They then call M2FOpenDataBase, which picks the
' database file, reuses CM2FDB when its path matches or builds a new one, and returns a status
' that is stored back. An error status stops every later update until ResetDBStatus clears it.
' Most methods append letters to a pFlow string and log it, so the log shows how far a call got.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Office.Interop.Access.Dao
Imports M2FRoutines.Conversions

Module DatabaseController
    ''' <summary>
    ''' Read and written only through HuidigeStatus. DBUnknown means no open has set a status yet,
    ''' or the status was reset.
    ''' </summary>
    Private m_Status As DBStatus = DBStatus.DBUnknown
    ''' <summary>
    ''' Set when the central database is missing, and cleared again when pResetMsgs is raised.
    ''' </summary>
    Private m_FlexErrMsg As Boolean = False
    ''' <summary>
    ''' The one database wrapper reused by all calls. M2FOpenDataBase replaces it when the chosen
    ''' file changes, and CloseDataBase drops it.
    ''' </summary>
    Private CM2FDB As CDatabase
    ''' <summary>
    ''' Created on first use by DBE and then kept.
    ''' </summary>
    Private m_DBE As DBEngine = Nothing

    Private Enum DBStatus
        DBUnknown
        DBOK
        DBError
    End Enum

    ''' <summary>
    ''' Writes direction, parties, attachments, CC/BCC, reference, subject and archive path of a
    ''' mail into its record, and returns what CM2FDB.UpdERecord returns. It returns False without
    ''' writing on error status, a failed open, no matching record, or a stored document time that
    ''' differs from the mail time.
    ''' </summary>
    Public Function UpdateDBRecord(ByVal DBVolgnr As String, ByVal EMail As M2F_Mail, ByRef Meta As mcInterface.FCMeta) As Boolean
        Dim MyRec As Recordset = Nothing
        ' Step letters are appended as the code runs and logged in Finally; e.g. "abcdgh" means
        ' the date field was empty and was filled.
        Dim pFlow As String = "a"
        Try
            Dim EMailPath As String
            LogMethodTrace("UpdateDBRecord", True)

            Dim CcBcc As String
            EMailPath = ""
            ' An earlier failure blocks updates until ResetDBStatus is called.
            If HuidigeStatus() = DBStatus.DBError Then Return False
            ' The project directory is passed only outside central mode and when both FlexDB and
            ' ProjectDir have text. These are non-short-circuit And operators, so all three parts
            ' are evaluated.
            If pFlexCentralDB = False And REG().FlexDB <> "" And EMail.ProjectDir <> "" Then
                ' HuidigeStatus stores the result, except DBUnknown, which leaves the previous
                ' status in place.
                HuidigeStatus(M2FOpenDataBase(EMail, EMail.ProjectDir))
            Else
                HuidigeStatus(M2FOpenDataBase(EMail))
            End If
            If HuidigeStatus() = DBStatus.DBError Then Return False
            ' Only the trailing digits of the reference are used as the lookup value.
            Dim FinalNumber As String = ExtractDBID(DBVolgnr)
            MyRec = CM2FDB.GetERecord(REG.DBTable, REG.DBIDColumn, FinalNumber)
            LogValue("Database file", CM2FDB.DBPath)
            If MyRec Is Nothing Then
                LogLog("(MyRec Is Nothing dus nummer " & FinalNumber & " niet gevonden via 'GetERecord')", CLogger.LogCommandType.StandardLog_Command)
                Return False
            Else
                With MyRec
                    ' The empty recordset is closed and set to Nothing here, so the Finally block
                    ' does not close it again.
                    If .RecordCount = 0 Then
                        .Close()
                        MyRec = Nothing
                        LogLog("RECORDCOUNT=0!", CLogger.LogCommandType.StandardLog_Command)
                        LogLog("REG.DBTable='" & REG.DBTable & "', REG.DBIDColumn='" & REG.DBIDColumn & "', ZoekNummer='" & FinalNumber & "'", CLogger.LogCommandType.StandardLog_Command)
                        Return False
                    End If
                    pFlow &= "b"
                    .Edit()
                    pFlow &= "c"
                    ' A stored date must match the mail date. An empty value, or one whose text
                    ' equals Date.MinValue, counts as unset and is overwritten.
                    If .Fields("DatumDocument").Value.ToString <> "" Then
                        pFlow &= "d"
                        If .Fields("DatumDocument").Value.ToString <> Date.MinValue.ToString Then
                            pFlow &= "e"
                            If CompareTimes(.Fields("DatumDocument").Value, EMailDate(EMail)) = False Then
                                pFlow &= "f"
                                LogLog("Tijden verschillen dus geen Update-DB-Record!", CLogger.LogCommandType.StandardLog_Command)
                                ' The record is still in edit mode. The Finally block closes it
                                ' without calling Update.
                                Return False
                            End If
                        Else
                            .Fields("DatumDocument").Value = EMailDate(EMail)
                        End If
                    Else
                        pFlow &= "g"
                        'Be very carefull with dates, it appears that fields that are supposed to be dates are sometimes still
                        'text fields with date formatted values. The problem is that Access restricts the values based on
                        'the field type, while a date-string can indicate a date.
                        .Fields("DatumDocument").Value = EMailDate(EMail)
                    End If
                    pFlow &= "h"
                    ' Outgoing mail marks the record "u", stores the sender as internal party and
                    ' the To line as addressee. Incoming mail marks it "i" and swaps these roles.
                    ' Each text is cut with Left to the column Size so it fits.
                    If EMail.MailStatus(False) = M2F_Mail.M2F_MailStatus.Outgoing Then
                        pFlow &= "i"
                        .Fields("PostInUit").Value = "u"
                        .Fields("InternVan_Aan").Value = Left(GetOutmailSender(EMail), .Fields("InternVan_Aan").Size)
                        pFlow &= "j"
                        .Fields("Geadresseerde").Value = Left(EMail.oRDOMail.To, .Fields("Geadresseerde").Size)
                        .Fields("emailadres").Value = Left(OntvangersEMailWeergave(EMail, EMailWeergave.Adres, False, False, False), .Fields("emailadres").Size)
                    Else
                        pFlow &= "k"
                        .Fields("PostInUit").Value = "i"
                        .Fields("InternVan_Aan").Value = Left(EMail.oRDOMail.To, .Fields("InternVan_Aan").Size)
                        pFlow &= "l"
                        .Fields("emailadres").Value = Left(Geadresseerde(EMail, EMailWeergave.Adres, True, False), .Fields("emailadres").Size)
                        .Fields("Geadresseerde").Value = Left(GetSender(EMail), .Fields("Geadresseerde").Size)
                    End If
                    Dim sAtts As String
                    sAtts = ""
                    ' Each filename gets a trailing semicolon, and the last one is removed below,
                    ' so a.pdf and b.doc give "a.pdf;b.doc".
                    For ai As Integer = 0 To EMail.MyAttachments.Count - 1
                        pFlow &= "m"
                        sAtts &= (EMail.MyAttachments(ai).Filename & ";")
                    Next
                    If Len(sAtts) > 1 Then sAtts = Left(sAtts, Len(sAtts) - 1)
                    ' Like "" only matches an empty string, so the field is written only when the
                    ' joined text is not empty.
                    If sAtts Like "" = False Then
                        pFlow &= "n"
                        .Fields("Bijlagen").Value = Left(sAtts, .Fields("Bijlagen").Size)
                    End If
                    pFlow &= "o"
                    CcBcc = EMail.MyCC(False)
                    LogValue("EMail.CC", CcBcc)
                    ' The separator is added only when CC and BCC both have text: "A" and "B" give
                    ' "A; B", while "A" and "" give "A".
                    If CcBcc <> "" And EMail.MyBCC(False) <> "" Then
                        CcBcc &= "; "
                    End If
                    CcBcc &= EMail.MyBCC(False)
                    LogValue("EMail.BCC", EMail.MyBCC(False))
                    LogValue("CcBcc", CcBcc)
                    If CcBcc <> "" Then
                        pFlow &= "p"
                        .Fields("InternCC").Value = Left(CcBcc, .Fields("InternCC").Size)
                        LogValue(".Fields('InternCC').Value", CStr(.Fields("InternCC").Value))
                    End If
                    If EMail.FileRef Like "" = False Then
                        pFlow &= "q"
                        EMailPath = EMail.FileRef
                        ' A FileRef such as " Ref 12" becomes "12" after " Ref " is removed and
                        ' the rest trimmed.
                        EMailPath = Trim(Replace(EMailPath, " Ref ", ""))
                        If EMailPath Like "" = False Then
                            pFlow &= "r"
                            .Fields("OnsKenmerk").Value = Left(EMailPath, .Fields("OnsKenmerk").Size)
                        End If
                    End If
                    ' The subject is written only when the field has no text, so a subject already
                    ' in the record is kept.
                    If .Fields("Betreft").Value.ToString = "" Then
                        pFlow &= "s"
                        .Fields("Betreft").Value = Left(EMail.MySubject(False), .Fields("Betreft").Size)
                    ElseIf .Fields("Betreft").Value Like "" Then
                        pFlow &= "t"
                        .Fields("Betreft").Value = Left(EMail.MySubject(False), .Fields("Betreft").Size)
                    End If

                    EMailPath = EMail.FilePath & GetFileName(EMail, "")
                    ' The archive path is written when the field is empty or differs ignoring
                    ' case. A path that differs only in letter case is left as stored.
                    If .Fields("Archief").Value.ToString = "" Then
                        pFlow &= "u"
                        .Fields("Archief").Value = Left(EMailPath, .Fields("Archief").Size)
                    ElseIf StrComp(EMailPath, CStr(.Fields("Archief").Value), CompareMethod.Text) <> 0 Then
                        pFlow &= "v"
                        .Fields("Archief").Value = Left(EMailPath, .Fields("Archief").Size)
                    End If
                    pFlow &= "w"
                    .Fields("SoortDocument").Value = "Email"
                    pFlow &= "x"
                    ' Update commits the edit before the same recordset is handed to UpdERecord.
                    .Update()
                    pFlow &= "y"
                    Return CM2FDB.UpdERecord(REG().DBTable, REG().DBIDColumn, MyRec)
                End With
            End If
        Catch ex As Exception
            LogError(ex, "")
            ' The message box is shown once, guarded by DBErrorMsgShown, and not while LegacyBezig
            ' is set. The path part is empty when no database object exists.
            If LegacyBezig = False AndAlso DBErrorMsgShown = False Then
                MsgBox(LAN.ResString(13, ILang.ResStringType.RSErrors, ex.HResult.ToString) & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(CM2FDB Is Nothing, "", CM2FDB.DBPath),
                       vbExclamation, "MailToFile")
                LogLog("User message shown", CLogger.LogCommandType.StandardLog_Command)
                DBErrorMsgShown = True
            End If
            ' From now on UpdateDBRecord and UpdateRefRecord return False at once.
            SetErrorStatus()
            Return False
        Finally
            ' Closes any recordset still held, including one left in edit mode by an early return.
            If MyRec Is Nothing = False Then MyRec.Close()
            MyRec = Nothing
            LogMethodTrace("UpdateDBRecord (" & pFlow & ")", False)
        End Try
    End Function

    ''' <summary>
    ''' Stores the archive path and document date in the record found by the trailing number of
    ''' UniekeID. It returns False on an empty ID, error status, failed open, missing record or
    ''' exception, and True otherwise, even when the times did not match.
    ''' </summary>
    Public Function UpdateRefRecord(ByVal UniekeID As String, ByVal FullName As String,
                                    Optional ByVal RealDateTime As Date = #1/1/1900#, Optional ByVal ProjectDir As String = "") As Boolean
        Dim MyRec As Recordset = Nothing
        Dim pFlow As String = "a"
        Dim DBId As String
        Try
            Dim DBStat As DBStatus = HuidigeStatus()
            pFlow &= "b"
            If UniekeID = "" Then
                Return False
            End If
            pFlow &= "c"
            If DBStat = DBStatus.DBError Then
                Return False
            End If
            pFlow &= "d"
            ' In central mode, M2FOpenDataBase without a mail returns DBOK without choosing a
            ' file. This call therefore needs a status set by an earlier open, and gives up while
            ' it is DBUnknown.
            If pFlexCentralDB = True And DBStat = DBStatus.DBUnknown Then
                Return False
            End If
            pFlow &= "e"
            ' The trim makes a blank ProjectDir count as no project.
            DBStat = HuidigeStatus(M2FOpenDataBase(Nothing, ProjectDir.Trim))
            pFlow &= "f"
            If DBStat = DBStatus.DBError Then
                Return False
            End If
            DBId = ExtractDBID(UniekeID)
            pFlow &= "g"
            MyRec = CM2FDB.GetERecord(REG.DBTable, REG.DBIDColumn, DBId)
            pFlow &= "h"
            If MyRec Is Nothing Then
                Return False
            End If
            pFlow &= "i"
            ' Both sides are converted to Integer, so "0457" matches a stored 457. A record with
            ' another number is only logged and not edited.
            If CType(MyRec.Fields(REG.DBIDColumn).Value, Integer) = CType(DBId, Integer) Then
                With MyRec
                    pFlow &= "j"
                    .Edit()
                    ' An empty date, or one whose text equals Date.MinValue, jumps to DateUpdate.
                    ' That block writes date and archive path, then skips the time comparison
                    ' through UPDend.
                    If .Fields("DatumDocument").Value.ToString <> "" Then
                        If .Fields("DatumDocument").Value.ToString = Date.MinValue.ToString Then
                            GoTo DateUpdate
                        End If
                    Else
DateUpdate:
                        pFlow &= "k"
                        .Fields("DatumDocument").Value = M2FDateFormat(RealDateTime, True)
                        pFlow &= "l"
                        .Fields("Archief").Value = Left(FullName, .Fields("Archief").Size)
                        GoTo UPDend
                    End If
                    pFlow &= "1"
                    ' The stored date is compared with RealDateTime as day-month-year and dotted
                    ' time. Only a match rewrites the archive path and date.
                    If CompareTimes(.Fields("DatumDocument").Value.ToString, RealDateTime.ToString("dd-MM-yyyy HH.mm.ss")) Then
                        pFlow &= "m"
                        .Fields("Archief").Value = Left(FullName, .Fields("Archief").Size)
                        pFlow &= "n"
                        .Fields("DatumDocument").Value = M2FDateFormat(RealDateTime, True)
                        pFlow &= "o"
                    Else
                        ' On a mismatch both times are logged, and Update still runs with no field
                        ' changed.
                        LogLog("TIJDEN KLOPPEN NIET!", CLogger.LogCommandType.StandardLog_Command)
                        pFlow &= "p"
                        LogValue("theTimeToString(.Fields('DatumDocument').Value)", M2FDateFormat(CType(.Fields("DatumDocument").Value, Date), True))
                        pFlow &= "q"
                        LogValue("theTimeToString(RealDateTime)", M2FDateFormat(RealDateTime, True))
                    End If
UPDend:
                    pFlow &= "r"
                    .Update()
                    pFlow &= "s"
                    ' Closing and clearing MyRec here keeps the Finally block from closing it
                    ' twice.
                    .Close()
                    MyRec = Nothing
                    pFlow &= "t"
                End With
            Else
                pFlow &= "u"
                LogError("UpdateRefRecord: POINTER NAAR VERKEERDE RECORD!! Zoeknummer " & DBId & " niet gevonden!", -10)
            End If
            pFlow &= "v"
            Return True
        Catch ex As Exception
            LogError(ex, "UpdateRefRecord (" & pFlow & ")")
            Return False
        Finally
            If MyRec Is Nothing = False Then MyRec.Close()
            MyRec = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces CM2FDB with a new CDatabase for DBPath, unless the current one already has the same
    ''' non-empty path (compared case-sensitively). The old object is not closed here;
    ''' M2FOpenDataBase only calls this once CM2FDB is Nothing. An exception is logged and can leave
    ''' CM2FDB as Nothing.
    ''' </summary>
    Private Sub SetDBPath(ByVal DBPath As String, Optional ByVal External As Boolean = False)
        Dim pFlow As String = "a"
        Try
            LogMethodTrace("SetDBPath", True)
            If Not CM2FDB Is Nothing Then
                pFlow &= "b"
                If StrComp(CM2FDB.DBPath, DBPath) = 0 And StrComp(DBPath, "") <> 0 Then
                    Return
                End If
            End If
            pFlow &= "d"
            CM2FDB = Nothing
            pFlow &= "e"
            CM2FDB = New CDatabase()
            pFlow &= "f"
            CM2FDB.DBPath = DBPath
            pFlow &= "g"
            CM2FDB.ExternalCall = External
            pFlow &= "h"
        Catch ex As Exception
            LogError(ex, "")
        Finally
            LogMethodTrace("SetDBPath (" & pFlow & ")", False)
        End Try
    End Sub

    ''' <summary>
    ''' On Error Resume Next ignores any failure in CloseDB. Clearing CM2FDB makes the next open
    ''' build a new CDatabase.
    ''' </summary>
    Public Sub CloseDataBase()
        On Error Resume Next
        If Not CM2FDB Is Nothing Then
            CM2FDB.CloseDB()
            CM2FDB = Nothing
        End If
        LogValue("CM2FDB Is Nothing", CStr(CM2FDB Is Nothing))
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Decides which database file to use, points CM2FDB at it and opens it. It returns DBOK,
    ''' DBError, or DBUnknown when central mode has no file name. Exceptions inside each stage are
    ''' only logged, and the method goes on with the DBFile found so far.
    ''' </summary>
    Private Function M2FOpenDataBase(ByVal EMail As M2F_Mail, Optional ByVal Project As String = "") As DBStatus
        Dim pFlow As String = "a"
        Dim DBFile As String
        Try
            LogMethodTrace("M2FOpenDataBase", True)
            Dim fList As List(Of String)
            Dim bDB As Boolean
            LogValue("Project", Project)
            DBFile = ""
            ' Central mode takes the file from the mail. Without a mail it reports DBOK and leaves
            ' CM2FDB as it is.
            If pFlexCentralDB = True Then
                Try
                    pFlow &= "0"
                    LogLog("deel 1", CLogger.LogCommandType.StandardLog_Command)
                    If EMail Is Nothing Then Return DBStatus.DBOK
                    pFlow &= "1"
                    DBFile = EMail.CentralDB
                    If DBFile = "" Then
                        LogLog("pFlexCentralDB = True but DBFile is Nothing! Database file not set. No FlexDB reference added", CLogger.LogCommandType.StandardLog_Command)
                        ' DBUnknown leaves the caller's stored status unchanged.
                        Return DBStatus.DBUnknown
                    End If
                    If System.IO.File.Exists(DBFile) = False Then
                        LogLog("Database not found, checking drive...", CLogger.LogCommandType.StandardLog_Command)
                        ' A missing file may sit on a network drive that is not yet available, so
                        ' the drives in the path are checked before the file is tested again.
                        fList = LocalNetwork.DriveList(DBFile, "", "", "", "")
                        bDB = LocalNetwork.CheckDrives(fList)
                        If bDB = True Then bDB = FileFound(DBFile, "")
                        LogValue("Database found", bDB.ToString)
                        If System.IO.File.Exists(DBFile) = False Then
                            LogError("Database not found (" & DBFile & ")", -4242)
                            If pResetMsgs = True Then
                                pFlow &= "2"
                                pResetMsgs = False
                                m_FlexErrMsg = False
                            End If
                            If m_FlexErrMsg = False Then
                                pFlow &= "a"
                                m_FlexErrMsg = True
                            End If
                            pFlow &= "3"
                            Return DBStatus.DBError
                        End If
                    End If
                Catch exd As Exception
                    LogError(exd, "deel1")
                Finally
                    LogValue("flow1", pFlow)
                End Try
            Else
                Try
                    pFlow &= "4"
                    LogLog("deel 2", CLogger.LogCommandType.StandardLog_Command)
                    ' Outside central mode the registry path is the default. It is replaced only
                    ' by a project database that exists.
                    DBFile = REG().DBPath
                    LogValue("REG.DBPath", DBFile)
                    pFlow &= "b"
                    If REG.RefDirUse = True Then
                        pFlow &= "c"
                        If REG.RefRootDir Like "" = False Then
                            pFlow &= "d"
                            If REG.FlexDB Like "" = False _
                                    AndAlso Project Like "" = False Then
                                pFlow &= "5"
                                ' With a reference root, the project is a subfolder of it. When
                                ' FlexDB starts with a backslash, the folder's last character is
                                ' dropped before joining: "D:\Ref\P1\" and "\m2f.mdb" give
                                ' "D:\Ref\P1\m2f.mdb".
                                DBFile = GetDir(GetDir(REG().RefRootDir, True) & Project, True)
                                If Left(REG.FlexDB, 1) Like "\" Then
                                    DBFile = Left(DBFile, Len(DBFile) - 1) & REG.FlexDB
                                Else
                                    DBFile &= REG.FlexDB
                                End If
                                ' If the project database does not exist, the registry path is
                                ' used instead.
                                If FileFound(DBFile, "") = False Then
                                    DBFile = REG.DBPath
                                End If
                            End If
                        Else
                            pFlow &= "e"
                            If REG.FlexDB Like "" = False Then
                                pFlow &= "f"
                                ' An empty Project keeps the registry path; otherwise Project
                                ' itself is the folder.
                                If Project Like "" Then
                                Else
                                    pFlow &= "g"
                                    DBFile = GetDir(Project, True)
                                    If Left(REG.FlexDB, 1) Like "\" Then
                                        pFlow &= "h"
                                        DBFile = Left(DBFile, Len(DBFile) - 1) & REG().FlexDB
                                    Else
                                        pFlow &= "i"
                                        DBFile &= REG().FlexDB
                                    End If
                                    If FileFound(DBFile, "") = False Then
                                        pFlow &= "j"
                                        DBFile = REG.DBPath
                                    End If
                                    LogValue("DBFile (0)", DBFile)
                                End If
                            Else
                                pFlow &= "k"
                            End If
                        End If
                    End If
                Catch exd As Exception
                    LogError(exd, "deel2")
                Finally
                    LogValue("flow2", pFlow)
                End Try
            End If
            LogValue("DBFile (1)", DBFile)
            If Not CM2FDB Is Nothing Then
                Try
                    LogLog("deel 3", CLogger.LogCommandType.StandardLog_Command)
                    pFlow &= "5"
                    pFlow &= "f"
                    ' A different file closes and drops the current object, so a new one is built
                    ' below.
                    If CM2FDB.DBPath <> DBFile Then
                        LogLog("CM2FDB.DBPath <> DBFile", CLogger.LogCommandType.StandardLog_Command)
                        pFlow &= "g"
                        CloseDataBase()
                        CM2FDB = Nothing
                    End If
                Catch exd As Exception
                    LogError(exd, "deel3")
                Finally
                    LogValue("flow3", pFlow)
                End Try
            End If

            If CM2FDB Is Nothing Then
                Try
                    LogLog("deel 4", CLogger.LogCommandType.StandardLog_Command)
                    pFlow &= "5"
                    pFlow &= "h"
                    ' The drive check gives an offline network drive a chance before giving up.
                    ' The not-found error is logged only once, guarded by DBFileMsgShown.
                    If FileFound(DBFile, "") = False Then
                        pFlow &= "i"
                        LogLog("CM2FDB Is Nothing AND DBFILE NOT FOUND!", CLogger.LogCommandType.StandardLog_Command)

                        fList = LocalNetwork.DriveList(DBFile, "", "", "", "")
                        bDB = LocalNetwork.CheckDrives(fList)
                        If bDB = True Then bDB = FileFound(DBFile, "")
                        If bDB = False Then
                            pFlow &= "j"
                            If DBFileMsgShown = False Then
                                LogError("Database niet gevonden: '" & DBFile & "'", -1)
                                DBFileMsgShown = True
                            End If
                            Return DBStatus.DBError
                        End If
                        pFlow &= "k"
                        SetDBPath(DBFile, False)
                    Else
                        pFlow &= "l"
                        SetDBPath(DBFile, False)
                    End If
                Catch exd As Exception
                    LogError(exd, "deel4")
                Finally
                    LogValue("flow4", pFlow)
                End Try
            End If

            ' SetDBPath may have failed and left no object.
            If CM2FDB Is Nothing Then Return DBStatus.DBError
            pFlow &= "m"
            LogValue("DBFile (2)", DBFile)
            ' An existing object with the same path skips the earlier checks, so the file's
            ' presence is confirmed here.
            If FileFound(DBFile, "") = False Then
                Try
                    LogLog("deel 5", CLogger.LogCommandType.StandardLog_Command)
                    pFlow &= "6"
                    pFlow &= "n"
                    fList = LocalNetwork.DriveList(DBFile, "", "", "", "")
                    bDB = LocalNetwork.CheckDrives(fList)
                    If bDB = True Then bDB = FileFound(DBFile, "")
                    If bDB = False Then
                        pFlow &= "o"
                        If DBFileMsgShown = False Then
                            DBFileMsgShown = True
                        End If
                        Return DBStatus.DBError
                    End If
                Catch exd As Exception
                    LogError(exd, "deel5")
                Finally
                    LogValue("flow5", pFlow)
                End Try
            End If
            ' Errors from OpenDB are only logged; the IsOpen test after this block decides the
            ' result.
            If CM2FDB.IsOpen = False Then
                Try
                    LogLog("deel 6", CLogger.LogCommandType.StandardLog_Command)
                    pFlow &= "p7"
                    CM2FDB.IsOpen = False
                    pFlow &= "8"
                    LogLog("deel 6a", CLogger.LogCommandType.StandardLog_Command)
                    CM2FDB.OpenDB(False)
                    pFlow &= "9"
                    LogLog("deel 6b", CLogger.LogCommandType.StandardLog_Command)
                Catch exd As Exception
                    LogError(exd, "deel6")
                Finally
                    LogValue("flow6", pFlow)
                End Try
            End If

            If CM2FDB.IsOpen = False Then
                pFlow &= "q"
                LogLog("deel 7: niet open dus dbstatus=error", CLogger.LogCommandType.StandardLog_Command)
                Return DBStatus.DBError
            End If
            pFlow &= "r"
            Return DBStatus.DBOK
        Catch ex As Exception
            pFlow &= "S"
            LogError(ex, "")
            Return DBStatus.DBError
        Finally
            pFlow &= "t"
            LogMethodTrace("M2FOpenDataBase (" & pFlow & ")", False)
        End Try
    End Function

    ''' <summary>
    ''' Reads m_Status and can set it. Passing DBUnknown as SetStatus means read only, so the status
    ''' returns to DBUnknown only through Reset or an exception here. HuidigeStatus(DBOK) stores and
    ''' returns DBOK; HuidigeStatus() returns the stored value.
    ''' </summary>
    Private Function HuidigeStatus(Optional ByVal SetStatus As DBStatus = DBStatus.DBUnknown,
                                   Optional ByVal Reset As Boolean = False) As DBStatus
        Dim pFlow As String = "a"
        Try
            If Reset = True Then
                pFlow &= "b"
                m_Status = DBStatus.DBUnknown
            Else
                pFlow &= "c"
                If SetStatus <> DBStatus.DBUnknown Then
                    pFlow &= "d"
                    m_Status = SetStatus
                End If
            End If
            pFlow &= "e"
            Return m_Status
        Catch ex As Exception
            LogError(ex, "HuidigeStatus (" & pFlow & ")")
            m_Status = DBStatus.DBUnknown
            Return m_Status
        End Try
    End Function

    Public Sub SetErrorStatus()
        HuidigeStatus(DBStatus.DBError)
    End Sub

    Public Sub ResetDBStatus()
        ' An OK status is kept. An error becomes DBUnknown, so the next update tries to open
        ' again.
        If HuidigeStatus() = DBStatus.DBOK Then Exit Sub
        HuidigeStatus(Reset:=True)
    End Sub

    ''' <summary>
    ''' True only while an error status is stored.
    ''' </summary>
    Public Function IsErrorStatus() As Boolean
        Return HuidigeStatus() = DBStatus.DBError
    End Function

    ''' <summary>
    ''' Scans the trimmed reference backwards and keeps digits until the first non-digit. "AB-0457"
    ''' gives "0457", while "AB" gives "", which MyFormat turns into "0".
    ''' </summary>
    Private Function ExtractDBID(ByVal DBRef As String) As String
        Dim oReply As String
        Dim sDBR As String
        Dim ASCIIKey As String
        Dim i As Integer

        oReply = ""
        sDBR = Trim(DBRef)
        For i = Len(sDBR) To 1 Step -1
            ASCIIKey = Mid(sDBR, i, 1)
            ' Only characters 0 to 9 (codes 48 to 57) are kept.
            If Not (Asc(ASCIIKey) >= 48 And Asc(ASCIIKey) <= 57) Then
                Exit For
            End If
            oReply = ASCIIKey & oReply
        Next
        oReply = MyFormat(oReply, "###0")

        ExtractDBID = oReply
    End Function

    ''' <summary>
    ''' Compares the name with each field name ignoring case. An empty name gives False.
    ''' </summary>
    Private Function FieldExists(ByVal FieldName As String, ByVal RS As Recordset) As Boolean

        If FieldName Like "" Then Return False
        For Each FL As Object In RS.Fields
            If StrComp(FieldName, FL.Name, CompareMethod.Text) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Adds one "0" for each "0" among the leading format characters the value does not fill. With
    ''' "###0" only an empty value changes, becoming "0", while "7" stays "7". Text at least as long
    ''' as the format is returned as is; on an exception the plain text is returned.
    ''' </summary>
    Private Function MyFormat(ByVal oData As Object, ByVal sFormat As String) As String
        Try
            Dim aData As String
            Dim i As Integer
            aData = oData.ToString
            If aData.Length >= sFormat.Length Then
                Return aData
            End If
            MyFormat = ""
            For i = 1 To sFormat.Length - aData.Length
                If sFormat.Substring(i - 1, 1) = "0" Then
                    MyFormat &= "0"
                End If
            Next
            MyFormat &= aData
        Catch ex As Exception
            LogError(ex, "MyFormat")
            Return oData.ToString
        End Try
    End Function

    ''' <summary>for internal use only</summary>
    Friend Function DBE() As DBEngine
        ' Creates the DAO DBEngine once and returns the same one afterwards. On failure it logs
        ' and returns Nothing.
        Try
            If m_DBE Is Nothing Then
                m_DBE = New DBEngine
            End If
            Return m_DBE
        Catch ex As Exception
            LogError(ex, "DBE")
            Return Nothing
        End Try
    End Function

End Module
