' Saves Outlook mail items to files and keeps the bookkeeping around each save. Phase2 is the
' entry point for a selection or a single mail, plus an optional parent; it can show the status
' screen and passes each item to Phase2PerItem. Phase2PerItem records the sender-to-folder link
' through BewaarKoppeling, works out a reference string, rewrites the subject and file title,
' fills the mail's save settings, updates the database record when enabled and calls M2FSave.
' Phase2 clears the module flag m_AbortSaving; Phase2PerItem sets it when the user declines to
' continue and returns at once while it is set, so one refusal stops the rest of a batch. Phase4
' saves an item from stored data and removes its stored setting once the file exists. The other
' functions help with file names, the sender lookup and deciding whether an attachment is inline.
#Disable Warning IDE1006

Imports System.IO
Imports M2FRoutines
Imports Microsoft.Win32
Imports M2FRoutines.FileSystemManipulation
Imports M2FRoutines.ConversionFunctions
Imports M2FRoutines.ControleModule
Imports M2FRoutines.INIRegistryLib
Imports M2FRoutines.EmailBewerkingen
Imports M2FRoutines.SaveProcedures
Imports M2FRoutines.DatabaseController
Imports M2FRoutines.ExternalDataModule
Imports M2FRoutines.ILang
Imports M2FRoutines.LanReg
Imports M2FRoutines.FXLRoutines
Imports DataType = M2FRoutines.StringManipulations.DataType
Imports M2FRoutines.M2FLib
Imports M2FRoutines.StringManipulations
Imports EF.ExternalFunctions
Imports Microsoft.Office.Interop

Friend Module FCBewaar

    ''' <summary>
    ''' Set only in Phase2PerItem, when the user answers No after a cancel request. Phase2 and
    ''' ResetAbortSaving clear it. While it is True, each later Phase2PerItem call exits at once,
    ''' and Phase2 returns its negation.
    ''' </summary>
    Dim m_AbortSaving As Boolean
    ''' <summary>
    ''' Cache for UserName. It is filled on the first call and reused afterwards. An empty value
    ''' means it is not computed yet, so an empty lookup result is tried again on the next call.
    ''' </summary>
    Dim m_GetUser As String = ""

    ''' <summary>
    ''' Lets callers outside Phase2 clear the abort flag before they call Phase2PerItem directly,
    ''' because a leftover True makes that function return False at once.
    ''' </summary>
    Public Sub ResetAbortSaving()
        m_AbortSaving = False
    End Sub

    ''' <summary>
    ''' Stores a link between the recipient's domain part and the first subfolder of the output
    ''' path. Under RootCorr it goes into the registry value Dir2Connection, and under RootKlPr into
    ''' Dir1Connection. It then passes the full address list and the path to AddPrevious. Errors are
    ''' logged and never passed to the caller.
    ''' </summary>
    Public Sub BewaarKoppeling(ByRef Meta As FCMeta, ByRef EMail As M2F_Mail)

        'Indien nodig wordt bij elke item-dir de koppeling tussen dir en verzender bijgehouden

        Const cFuncName As String = "BewaarKoppeling"
        Dim HHHZenders As String
        Dim Subdir As String
        Dim DeStatus As String
        ' Trail of letters, one for each branch taken. Finally writes it into the exit trace, so
        ' the path through the method can be read from the log.
        Dim Msg As String = "a"
        Dim Msf1 As String
        Dim Msd1 As String

        Try
            LogMethodTrace(cFuncName, True)

            With Meta.FCCommon

                If EMail Is Nothing Then
                    Msg &= "b"
                    LogValue("EMail", "Nothing")
                    Exit Sub
                End If

                Msg &= "c"

                ' Tries the recipients as addresses first, then as display names, then falls back
                ' to MyTo. The fallbacks get an "@" prefix, which the trimming steps below remove
                ' again.
                HHHZenders = Geadresseerden(CType(Nothing, Outlook.Selection), EMail, EMailWeergave.Adres, False)
                ' A Like pattern of "" matches only the empty string, so this is an emptiness
                ' test.
                If HHHZenders Like "" Then
                    Msg &= "d"
                    HHHZenders = Geadresseerden(CType(Nothing, Outlook.Selection), EMail, EMailWeergave.Naam, False)
                    If HHHZenders Like "" Then
                        HHHZenders = "@" & EMail.MyTo
                    Else
                        Msg &= "g"
                        HHHZenders = "@" & HHHZenders
                    End If
                End If
                DeStatus = Status2String(EMail)

                Msg &= "h"

                LogLog("Bewaarkoppeling: DeGeadresseerde = " & HHHZenders & "; Status = " & DeStatus)

                If HHHZenders.EndsWith(";") Then HHHZenders = HHHZenders.Substring(0, HHHZenders.Length - 1)
                If HHHZenders.StartsWith(";") Then HHHZenders = HHHZenders.Substring(1, HHHZenders.Length - 1)
                If HHHZenders.EndsWith(",") Then HHHZenders = HHHZenders.Substring(0, HHHZenders.Length - 1)
                If HHHZenders.StartsWith(",") Then HHHZenders = HHHZenders.Substring(1, HHHZenders.Length - 1)
                If HHHZenders.StartsWith("@") Then HHHZenders = HHHZenders.Substring(1, HHHZenders.Length - 1)

                ' Case-insensitive prefix test on the output path. If RootCorr is empty, Left
                ' returns "" and the test passes, and GetSubDir then returns the first segment of
                ' the whole path.
                If StrComp(Left(Meta.FCOutput.Path, Len(.RootCorr)), .RootCorr, CompareMethod.Text) = 0 Then
                    Msg &= "i"

                    Subdir = GetSubDir(Meta.FCOutput.Path, .RootCorr)
                    Logger.Value("Subdir", Subdir)
                    If Subdir <> "" Then
                        Msg &= "l"
                        ' "-1" marks a missing registry value, so an absent value starts from an
                        ' empty list. UpdateDomein merges this domain and subfolder pair into the
                        ' list, and the result is written back as a string value.
                        Msf1 = GetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "Dir2Connection", "-1", Nothing)
                        If Msf1 = "-1" Then Msf1 = ""
                        Msf1 = UpdateDomein(Msf1, GetFromWhere(HHHZenders, "@", True), Subdir)
                        SetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "Dir2Connection", Msf1, RegistryValueKind.String)
                    End If
                End If

                ' This check does not depend on the RootCorr block, so both blocks run when the
                ' output path lies under both roots.
                If StrComp(Left(Meta.FCOutput.Path, Len(.RootKlPr)), .RootKlPr, CompareMethod.Text) = 0 Then
                    Msg &= "k"

                    Subdir = GetSubDir(Meta.FCOutput.Path, .RootKlPr)

                    If Subdir <> "" Then
                        Msg &= "l"
                        Msf1 = GetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "Dir1Connection", "-1", Nothing)
                        If Msf1 = "-1" Then Msf1 = ""
                        Msf1 = UpdateDomein(Msf1, GetFromWhere(HHHZenders, "@", True), Subdir)
                        SetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "Dir1Connection", Msf1, RegistryValueKind.String)
                    End If
                End If
            End With
            Msg &= "m"
            'Save Previous Value (always)
            Msd1 = Geadresseerden(CType(Nothing, Outlook.Selection), EMail, EMailWeergave.Adres, True)
            If Msd1 <> "" AndAlso Msd1.EndsWith(";") Then Msd1 = Msd1.Substring(0, Msd1.Length - 1)
            ' This also runs when neither root matched. It is skipped only when EMail is Nothing
            ' or when an earlier step throws. The address list loses just one trailing ";" before
            ' it is stored.
            AddPrevious(Msd1, Meta.FCOutput.Path)
        Catch ex As Exception
            LogError(ex)
        Finally
            ' Finally also runs after the early Exit Sub. For example, a path under RootCorr with
            ' a subfolder, where the addresses are found at the first try, logs the flow "achilm".
            LogMethodTrace(cFuncName & " (flow=" & Msg & ")", False)
        End Try

    End Sub

    ''' <summary>
    ''' Turns MailStatus into a label for the log line in BewaarKoppeling. Any value outside the
    ''' four known ones gives "&lt;kan niet&gt;".
    ''' </summary>
    Private Function Status2String(ByRef EMail As M2F_Mail) As String
        Dim Msg As String
        If (EMail.MailStatus = M2F_Mail.M2F_MailStatus.Outgoing) Then
            Msg = "Outgoing"
        ElseIf (EMail.MailStatus = M2F_Mail.M2F_MailStatus.Incoming) Then
            Msg = "Incoming"
        ElseIf (EMail.MailStatus = M2F_Mail.M2F_MailStatus.Internal) Then
            Msg = "Internal"
        ElseIf (EMail.MailStatus = M2F_Mail.M2F_MailStatus.Unknown) Then
            Msg = "Unknown"
        Else
            Msg = "<kan niet>"
        End If
        Return Msg
    End Function

    ''' <summary>
    ''' Entry point for one save action. When Selectie is set, every mail, report or meeting item in
    ''' it is saved and m2f is ignored. Otherwise m2f is saved when SaveMail is non-zero. The result
    ''' is False only when the user aborted or an exception reached this level. A failed item inside
    ''' a selection stops the loop but leaves the result True.
    ''' </summary>
    Public Function Phase2(ByRef Meta As FCMeta, ByRef Selectie As Object, ByRef m2f As M2F_Mail,
                           ByRef m2fParent As M2F_Mail, Optional CheckStatusSchermZichbaarheid As Boolean = True, Optional bMsg As Boolean = True,
                           Optional bSkipLog As Boolean = False) As Boolean

        Const cFuncName As String = "Phase2"

        Try
            LogMethodTrace(cFuncName, True)
            ' SkipLog is shared state. Finally sets it back to False, so an exception cannot leave
            ' logging switched off.
            If bSkipLog Then
                SkipLog = True
            End If

            ' Clears any abort left over from an earlier run. Without this, Phase2PerItem would
            ' return at once for every item.
            m_AbortSaving = False

            LogValue("CheckStatusSchermZichbaarheid", CheckStatusSchermZichbaarheid.ToString())

            If CheckStatusSchermZichbaarheid Then
                LogValue("Meta.ItemSending", Meta.ItemSending.ToString())
                ' The status screen appears when the item is not being sent, or when a parent is
                ' present. Its cancel button is offered only for selections.
                If (Not Meta.ItemSending) OrElse m2fParent IsNot Nothing Then
                    StScr.CancelSavingVisible = (Selectie IsNot Nothing)
                    StScr.Initialize()
                    StScr.Show()
                    StScr.UpdateStatus(LAN.ResString(11, ILang.ResStringType.RSCommon))
                End If
            End If

            LogValue("parent Is Nothing", (m2fParent Is Nothing).ToString())
            LogValue("Meta.FCCommon.OndwMail", Meta.FCCommon.OndwMail)

            ' The parent is saved before the item itself, with isParent True, so its own
            ' SaveInOLParent, PrintParent and attachment settings apply. Its result is not
            ' checked.
            If (m2fParent IsNot Nothing) AndAlso (Meta.FCInput.ShowReFw And Meta.FCCommon.SaveParent <> 0) Then
                LogLog(">Entering Phase2Peritem (1)")
                Phase2PerItem(Meta, True, m2fParent, , , , , , True)
            End If

            If Selectie IsNot Nothing Then
                'Dit wil zeggen opslaan van een hele serie mails tegelijk
                Dim NumSelect As Integer = -1
                Dim RV2 As Boolean = False
                Try
                    NumSelect = Selectie.Count
                Catch ex As Exception
                    LogError(ex, "Selectie.Count")
                    MsgBox(LAN.ResString(15, ILang.ResStringType.RSMsgBoxes), MsgBoxStyle.Exclamation)
                End Try
                LogLog(">Entering Phase2Peritem (2): Selection.Count=" & NumSelect.ToString())
                Dim TempItem As Object
                Dim myitem As M2F_Mail
                ' Walks the 1-based selection from the last index down to 1. OndwMail in the
                ' shared Meta is overwritten with each item's subject, so title and subject
                ' handling in Phase2PerItem follows the current item.
                For i As Integer = NumSelect To 1 Step -1
                    TempItem = Selectie.Item(i)
                    If IsEmail(TempItem) OrElse IsReport(TempItem) OrElse IsMeetingItem(TempItem) Then
                        myitem = New M2F_Mail
                        myitem.Make(TempItem, False)
                        Meta.FCCommon.OndwMail = myitem.MySubject
                        ' RV2 becomes True when Phase2PerItem returns False, which happens for a
                        ' failed save, an exception or a pending abort. The loop then ends after
                        ' this item.
                        RV2 = (Not Phase2PerItem(Meta, False, myitem, , , , , , bMsg, True))
                        myitem = Nothing
                    End If
                    TempItem = Nothing
                    If RV2 Then Exit For
                Next
            ElseIf m2f IsNot Nothing Then
                ' A single mail is saved only when SaveMail is non-zero. Otherwise Phase2 does
                ' nothing for it and still returns True.
                If Meta.FCCommon.SaveMail <> 0 Then
                    LogLog(">Entering Phase2Peritem (3)")
                    Phase2PerItem(Meta, False, m2f, , , , , , bMsg, True)
                End If
            End If

            ' Also hidden in Finally, which covers the exception path. Calling it twice on the
            ' normal path is harmless to the flow here.
            If CheckStatusSchermZichbaarheid Then
                StScr.Verberg()
            End If

            ' Only the abort flag decides the result. Individual save failures in Phase2PerItem do
            ' not.
            Phase2 = (Not m_AbortSaving)

        Catch ex As Exception
            LogError(ex)
            Phase2 = False
        Finally
            If bSkipLog Then
                SkipLog = False
            End If
            LogMethodTrace(cFuncName, False)
            If CheckStatusSchermZichbaarheid Then
                StScr.Verberg()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Prepares one mail and saves it. The steps run in order: link bookkeeping, Outlook removal
    ''' and print flags, the reference string, subject rewriting, archive ID, file title, name
    ''' change, sender and recipients, date, attachment lists, file name, database record, and then
    ''' M2FSave or writeMailData. The result is M2FSave's return value, so it stays False when
    ''' DontSaveMail is set. NewRefStr is ByRef, so the caller gets the computed reference back.
    ''' </summary>
    Public Function Phase2PerItem(ByRef Meta As FCMeta, ByRef isParent As Boolean,
                                  Optional ByRef m2f As M2F_Mail = Nothing, Optional ByRef DontSaveMail As Boolean = False,
                                  Optional ByRef OldFilename As Object = Nothing,
                                  Optional ByRef Force As Boolean = True, Optional ByRef NewRefStr As String = "",
                                  Optional ByRef Cancelled As Boolean = False, Optional bMsg As Boolean = True,
                                  Optional bOK As Boolean = True) As Boolean
        'isParent is used when dealing with Update Parents.

        Const cFuncName As String = "Phase2PerItem"

        Dim RetVal As Boolean = False
        Dim Msg As String = ""

        Try

            Dim NewsgPath As String
            Dim sLowLevel As String
            Dim ProjectSuffix As String
            Dim OldDir As String
            Dim RefInfo As M2F_Mail.TypPostBoekInfo
            LogMethodTrace(cFuncName, True)

            ' Sets Cancelled and returns the default False, which also ends Phase2's selection
            ' loop.
            If m_AbortSaving Then
                LogLog("Cancelled")
                Cancelled = True
                Exit Function
            End If

            sLowLevel = ""
            NewsgPath = ""
            ProjectSuffix = ""

            ' Link bookkeeping is skipped while the legacy or Veel2File batch modes are running.
            If (Not PublicValues.LegacyBezig) And (Not PublicValues.Veel2FileBezig) Then BewaarKoppeling(Meta, m2f)

            ' Parent and item each have their own settings. A setting of 0 means the mail is not
            ' kept in Outlook, so RemoveFromOL is True exactly when that setting is 0.
            If isParent Then
                'So far m2f contains MailParent contents
                m2f.RemoveFromOL = (Meta.FCCommon.SaveInOLParent = 0)
                m2f.PrintMail = LongToBool(Meta.FCCommon.PrintParent)
            Else
                m2f.RemoveFromOL = (Meta.FCCommon.SaveInOL = 0)
                m2f.PrintMail = LongToBool(Meta.FCCommon.PrintMail)
            End If

            'Input for REF. in Subject
            m2f.DirProject = (GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "DirProject", "").ToLower() = "true")
            ' ProjectDir is derived from the output path and the mail's central database fields,
            ' with surrounding spaces trimmed. It feeds FilePath here and the project suffix
            ' further down.
            m2f.ProjectDir = ExtractProjectDir(Meta.FCOutput.Path, m2f.CentralDBRef, m2f.CentralDB).Trim()

            ' NewsgPath is the token placed before the reference, both in the subject and in
            ' FileRef.
            NewsgPath = Get_Reference_Token_M2F(m2f, "")
            LogValue("Email.ProjectDir", m2f.ProjectDir)
            m2f.FilePath = AddSubDir(Meta.FCOutput.Path, isInMail(m2f), m2f.ProjectDir)
            LogValue("Email.Path", m2f.FilePath)
            LogValue("Get_Reference_Token_M2F", NewsgPath)

            LogValue("m2f.MySender", m2f.MySender)

            ' The condition on OldFilename reduces to "no OldFilename, or NewRefStr is empty". So
            ' a caller that passes both an old file name and a reference keeps that reference and
            ' skips the lookups here.
            If PublicValues.Veel2FileBezig Then
                NewRefStr = TPBIToStr(m2f.Reference(False, ""))
            ElseIf REG.UseDB And (Not pFlexCentralDB) _
                And ((IsNothing(OldFilename)) Or ((IsNothing(OldFilename) = False) And NewRefStr = "")) _
                And (PublicValues.LegacyBezig = False) Then

                ' The XML lookup runs only when there is no reference yet and XML saving is on,
                ' and only for received items or parents. Outgoing non-parent items go to the
                ' ElseIf below.
                If (NewRefStr = "") And pSaveAsXml And ((Not Meta.ItemSending) Or isParent) Then
                    LogLog("Zoek DBRef in Xml") : Msg = "a"
                    'Examen: als de mail last save date heeft en een id dan kan er gekeken worden
                    'of de .m2dbr file er is, wat inhoudt dat het bestand niet verplaatst is
                    'Gooi de Mail id's en Titels in de Xml file erbij
                    PublicValues.EF.pMailID = GetMailIDFormat(m2f)
                    PublicValues.EF.pTitle = Meta.FCCommon.OndwMail
                    PublicValues.EF.pSubject = Meta.FCCommon.OndwMail
                    PublicValues.EF.pTitle = Meta.FCCommon.TitelMail
                    If PublicValues.EF.pTitle = "" Then PublicValues.EF.pTitle = PublicValues.EF.pSubject
                    If isUitMail(m2f, False) Then
                        PublicValues.EF.pInOut = "Out"
                    Else
                        PublicValues.EF.pInOut = "In"
                    End If

                    LogValue("EF.pMailID", PublicValues.EF.pMailID)
                    LogValue("EF.pSubject", PublicValues.EF.pSubject)
                    LogValue("EF.pTitle", PublicValues.EF.pTitle)
                    LogValue("EF.pInOut", PublicValues.EF.pInOut)

                    Dim HHHSource As String
                    ' HHHSource is only logged here.
                    HHHSource = GetUNC(Meta.FCOutput.Path)
                    LogValue("Meta.FCOutput.Path", Meta.FCOutput.Path)
                    LogValue("GetUNC(Meta.output.Path)", HHHSource)

                    ' Registry defaults are strings: "10" for Sleep and "5" for TimeOut. The
                    ' TimeOut string is passed on to FindMail as it is.
                    PublicValues.EF.SleepInMs = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "Sleep", "10")

                    Msg &= "b"

                    PublicValues.EF.UseSearchFunctions = M2FRegSetting("UseSearchFunctions", True)

                    Dim HHHWatch As String
                    Dim HHHTimeout As String
                    HHHWatch = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "WatchDirectory", "")
                    HHHTimeout = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "TimeOut", "5")
                    PublicValues.EF.WatchDirectory = HHHWatch
                    LogValue("WatchDirectory", PublicValues.EF.WatchDirectory)
                    Dim rv1 As Boolean
                    ' An empty WatchDirectory or a folder that does not exist selects
                    ' ".m2fdbr"/".m2fdba". Only an existing folder selects
                    ' ".m2fXLdbr"/".m2fXLdba". Msg records "1", "2" or "3" for the branch taken.
                    If HHHWatch Like "" Then
                        Msg &= "1"
                        rv1 = PublicValues.EF.FindMail(Meta.FCOutput.Path, UserName(), HHHTimeout, ".m2fdbr", ".m2fdba")
                    Else
                        If Directory.Exists(HHHWatch) = True Then
                            Msg &= "2"
                            rv1 = PublicValues.EF.FindMail(Meta.FCOutput.Path, UserName(), HHHTimeout, ".m2fXLdbr", ".m2fXLdba")
                        Else

                            Msg &= "3"
                            rv1 = PublicValues.EF.FindMail(Meta.FCOutput.Path, UserName(), HHHTimeout, ".m2fdbr", ".m2fdba")

                        End If
                    End If

                    If rv1 Then
                        LogValue("EF.LastMessage", PublicValues.EF.LastMessage)
                        Msg &= "c"
                        ' A DBRef of "" or "false" (in any case) counts as no reference. NewRefStr
                        ' then stays empty, which later triggers the database error status.
                        If (PublicValues.EF.pDBRef = "") Or (PublicValues.EF.pDBRef.ToLower() = "false") Then
                            Msg &= "d"
                            LogLog("Wel gevonden in Xml maar geen DBRef bij deze mail! " &
                                "LastError=" & PublicValues.EF.LastError)

                        Else
                            Msg &= "e"
                            ' On success, NewRefStr holds the reference built from the stored
                            ' DBRef. A LastError that is also set is only logged.
                            NewRefStr = TPBIToStr(DBRefToTPBIm2f(PublicValues.EF.pDBRef, Meta.ItemSending))
                            LogLog("EF.FindMail: Gevonden in Xml. Toegekende Ref: " & NewRefStr)
                            If PublicValues.EF.LastError <> "" Then
                                Logger.ErrorR("Goed gegaan maar wel error opgetreden: " & PublicValues.EF.LastError, -59)
                            End If
                            'mapje aanpassen naar item_xxxxxxx; omdat de .m2fdbr-file pas verwijderd wordt
                            'nadat de Sleep inmiddels doorlopen is ...
                            Msg &= "f"
                            Dim OldMSg As String

                            ' If the message file named by pMsgFile is still in the output folder,
                            ' it gets the first free name that ends in "bak" plus a counter, and
                            ' is then deleted. For example, "D:\Out\x.msg" becomes
                            ' "D:\Out\x.bak1", or "x.bak2" when "x.bak1" already exists.
                            OldMSg = GetDir(Meta.FCOutput.Path, True) & PublicValues.EF.pMsgFile
                            If File.Exists(OldMSg) Then
                                Msg &= "g"
                                Dim Hp1 As Short = 1

                                ' The last three characters are replaced, so this assumes a
                                ' three-letter extension such as "msg".
                                Do Until (Not File.Exists(Left(OldMSg, Len(OldMSg) - 3) & "bak" & Hp1))
                                    Hp1 = Hp1 + 1
                                Loop
                                Dim NewMSg As String = Left(OldMSg, Len(OldMSg) - 3) & "bak" & Hp1
                                Msg &= "h"
                                ' A failed rename or delete is only logged, and saving goes on
                                ' either way.
                                If TryMoveFile(OldMSg, NewMSg) Then
                                    Msg &= "i1"
                                    LogLog("Msg hernoemd naar '" & NewMSg)
                                    ' The Boolean second argument binds to the single-attempt
                                    ' overload, which logs its own failure.
                                    If TryDeleteFile(NewMSg, True) Then
                                        Msg &= "i2"
                                        LogLog(NewMSg & "' is nu verwijderd")
                                    Else
                                        Msg &= "i3"
                                        LogLog(NewMSg & " kon niet verwijderd worden")
                                    End If
                                Else
                                    Msg &= "i4"
                                    LogLog(OldMSg & " kon niet hernoemd worden")
                                End If
                            End If
                            Msg &= "j"

                        End If

                    Else
                        ' When nothing is found, NewRefStr stays empty. The LastMessage and Flow
                        ' details are logged only if LastError is set.
                        Msg &= "k"
                        LogLog("EF.FindMail: Niet gevonden in Xml")
                        If PublicValues.EF.LastError <> "" Then
                            LogError("EF.FindMail: " & PublicValues.EF.LastError, -44)
                            If PublicValues.EF.LastMessage <> "" Then
                                LogLog("EF.FindMail: LastMessage=" & PublicValues.EF.LastMessage)

                            End If
                            LogValue("EF.Flow", PublicValues.EF.Flow)
                        End If
                    End If

                ElseIf (Not pFlexCentralDB) OrElse m2f.CentralDB <> "" Then
                    ' In this branch pFlexCentralDB is False, so this ElseIf holds whenever the
                    ' XML lookup was not taken, and the reference comes directly from the mail.
                    NewRefStr = TPBIToStr(m2f.Reference(True, ""))
                    LogValue("NewRefStr 1", NewRefStr)

                End If
            End If

            ' In legacy mode the reference is cut out of the original subject. For example, "Quote
            ' Ref AB.12 >]" gives "AB.12 >]", the text after the dot leaves "12 >]", and
            ' RemoveFromNew is then applied with " >]".
            If PublicValues.LegacyBezig Then
                'Subject is the original one from the Legacy file!
                sLowLevel = Meta.FCCommon.OndwMail
                Dim P64 As Integer = InStr(sLowLevel, " Ref ")
                If P64 > 0 Then
                    NewRefStr = sLowLevel.Substring(P64 + " Ref ".Length - 1)
                    'See whether there is a dot and take off everything up to it
                    P64 = InStr(NewRefStr, ".")
                    ' A dot at the very first position (P64 = 1) is not removed.
                    If P64 > 1 Then
                        NewRefStr = NewRefStr.Substring(P64)
                    End If
                    ' Take off " >]"
                    NewRefStr = RemoveFromNew(NewRefStr, " >]")
                End If
            ElseIf (Not pFlexCentralDB) OrElse m2f.CentralDB <> "" Then
                ' An empty NewRefStr receives the reference generated from the mail. A given
                ' reference is passed into m2f.Reference and kept unchanged as the string.
                If NewRefStr = "" Then
                    RefInfo = m2f.Reference(True, "")
                    NewRefStr = TPBIToStr(RefInfo)
                Else
                    RefInfo = m2f.Reference(True, NewRefStr)
                End If
            End If

            LogValue("NewRefStr 2", NewRefStr)

            ' RemoveFromWhere is applied with " Ref " & FlexVoorloop() before anything is
            ' appended, so the reference text is built again from NewRefStr on every save.
            If REG.BrievenboekINI Or REG.AddProject2Subject Then
                m2f.MySubject = RemoveFromWhere(m2f.MySubject, " Ref " & FlexVoorloop(), False)

                If REG.AddProject2Subject Then ProjectSuffix = Project2Subject(m2f.ProjectDir, m2f.DirProject)
                ' Text is appended only when there is a reference or DirProject is set, and the
                ' combined reference and suffix are not blank.
                If (NewRefStr <> "" Or m2f.DirProject) And String.Concat(NewRefStr, ProjectSuffix).Trim() <> "" Then
                    'eerst ProjectSuffix erbij zodat dit bij shorten255 ook ingekort wordt
                    If REG.AddProject2Subject Then
                        ProjectSuffix = Project2Subject(m2f.ProjectDir, m2f.DirProject)

                        ' The suffix is counted before the subject is cut. For example, a
                        ' 250-character subject with a 7-character suffix totals 257, so the
                        ' subject is cut to 248 characters and the result is exactly 255.
                        m2f.MySubject = Shorten255(m2f.MySubject, NewsgPath & NewRefStr & ProjectSuffix) & NewsgPath & NewRefStr & ProjectSuffix
                    Else
                        m2f.MySubject = Shorten255(m2f.MySubject, NewsgPath & NewRefStr & Project2Subject(m2f.ProjectDir, False)) & NewsgPath & NewRefStr
                    End If
                End If

            End If

            LogValue("EMail.mySubject 1", m2f.MySubject)

            ' Without those settings the reference still goes at the end. The " >]" part and the
            ' earlier NewsgPath part are removed, and NewsgPath & NewRefStr are appended. The
            ' subject is replaced only when the result differs, ignoring case.
            If Not (REG.BrievenboekINI Or REG.AddProject2Subject) Then
                If NewRefStr <> "" Then 'Project referentie afzonderlijk onzichtbaar:
                    sLowLevel = m2f.MySubject
                    sLowLevel = RemoveFromNew(sLowLevel, " >]")
                    sLowLevel = RemoveFromWhere(sLowLevel, NewsgPath, False) & NewsgPath & NewRefStr

                    If StrComp(m2f.MySubject, sLowLevel, CompareMethod.Text) <> 0 Then
                        m2f.MySubject = sLowLevel
                        LogValue("EMail.mySubject 2 [changed into]", sLowLevel)

                        If StrComp(m2f.MySubject, sLowLevel, CompareMethod.Text) <> 0 Then
                            LogLog("Subject NOT CHANGED!")
                        End If
                    End If
                End If
            End If

            ' Any earlier " >]" part is always removed first. For internal mail (not a .msg file)
            ' with AddInternalDirToSubject, it is added back with the current folder. For example,
            ' "Plan" becomes "Plan >]D:\Files\Plan\".
            sLowLevel = RemoveFromNew(m2f.MySubject, " >]")

            If (Not PublicValues.LegacyBezig) And M2FRegSetting("AddInternalDirToSubject", False) And (Not m2f.IsMsgFile) _
                AndAlso InternalMail(m2f, False) Then
                sLowLevel = sLowLevel & " >]" & m2f.FilePath
            End If

            If StrComp(m2f.MySubject, sLowLevel, CompareMethod.Text) <> 0 Then
                m2f.MySubject = sLowLevel
                LogValue("EMail.mySubject 3 [changed into]", sLowLevel)
            End If

            ' FileRef is set only when there is a reference. Otherwise it keeps whatever the mail
            ' already held.
            If NewRefStr <> "" Then

                m2f.FileRef = NewsgPath & NewRefStr

            End If

            If Msg <> "" Then LogValue("f(low)", Msg)

            ' Without the database, but with RefDirUse and AddProject2Subject, the project folder
            ' takes the place of the reference in both the subject and FileRef. The subject is cut
            ' so the total stays within 255 characters.
            If m2f.ProjectDir <> "" And REG.RefDirUse And REG.AddProject2Subject And Not REG.UseDB Then
                If (Not pFlexCentralDB) OrElse m2f.CentralDB <> "" Then

                    OldDir = m2f.ProjectDir
                    If m2f.DirProject Then
                        OldDir = Project2Subject(OldDir, m2f.DirProject)
                    End If

                    m2f.MySubject = RemoveFromWhere(m2f.MySubject, NewsgPath, False)
                    m2f.MySubject = Shorten255(m2f.MySubject, NewsgPath & OldDir) & NewsgPath & OldDir
                    m2f.FileRef = NewsgPath & OldDir
                    LogValue("SInfo.Data.FileRef", m2f.FileRef)
                    LogValue("EMail.mySubject 4 [changed into]", m2f.MySubject)
                End If

            End If

            ' Stored info for the mail is deleted in every mode except Veel2File.
            If Not (Veel2FileBezig) Then delete_M2FInfo(m2f)

            'Make sure that mail which is not outgoing gets an archive ID and date:
            If (Not isUitMail(m2f, False)) AndAlso ((Not existsID(m2f)) Or
               (Not existsDate(m2f))) Then
                LogLog("Positie c")
                m2f.MakeArchiveID(False)
            End If

            Dim SavedCount As Integer

            ' A parent is never treated as being sent, so its Outlook subject is never rewritten
            ' here.
            If isParent Then
                m2f.ItemSending = False
            Else
                m2f.ItemSending = Meta.ItemSending
            End If

            ' For an item being sent, the rewritten subject is written to the Outlook item, so the
            ' outgoing mail carries the reference text.
            If m2f.ItemSending Then
                If m2f.OutlookSubject <> m2f.MySubject Then
                    m2f.OLItem.Subject = m2f.MySubject
                End If

            End If

            ' SaveAttsMail is always True here. Whether attachments are actually stored is
            ' controlled by SaveMailAtts below.
            m2f.SaveAsMsgMail = REG.SaveAsMsg
            m2f.SaveAttsMail = True
            m2f.Settings = ReadRegSettingsM2F()


            ' A parent takes OndwParent as its title. An item takes TitelMail when it is set,
            ' otherwise OndwMail.
            If isParent Then
                m2f.FileTitle = Meta.FCCommon.OndwParent
            Else
                m2f.FileTitle = Meta.FCCommon.OndwMail
                If Meta.FCCommon.TitelMail <> "" Then m2f.FileTitle = Meta.FCCommon.TitelMail
            End If

            ' Reference text is removed from the title, so file names built from it leave it out.
            If m2f.FileTitle.Contains(" Ref " & FlexVoorloop()) Then
                m2f.FileTitle = RemoveFromWhere(m2f.FileTitle, " Ref " & FlexVoorloop(), False)
            End If

            ' At most one rename applies: the item rename for a non-parent, or the parent rename
            ' for a parent.
            If Meta.FCCommon.NameMailChange And Not isParent Then
                LogLog("Meta.FCCommon.NameMailChange And (Not isParent)")
                m2f.ChangeName = True
                m2f.NewName = Meta.FCCommon.NameMailNew
            ElseIf Meta.FCCommon.NameParentChange And isParent Then
                LogLog("Meta.FCCommon.NameParentChange And isParent")
                m2f.ChangeName = True
                m2f.NewName = Meta.FCCommon.NameParentNew
            End If

            ' For mail that is not a .msg file, an empty sender or an empty recipient list is
            ' filled in. Each fill has its own Try, so a failure in one does not block the other
            ' or the save.
            If Not m2f.IsMsgFile Then
                Try
                    If (m2f.MySender = "") Then
                        m2f.MySender = GetSender_L(m2f)
                    End If
                Catch ex As Exception
                    LogError(ex, "Assign m2f.MySender")
                End Try
                Try
                    If (m2f.MyRecipients.Count = 0) Then
                        m2f.MyRecipients = OntvangersEMailWeergaveList(m2f, EMailWeergave.Beide, True, False, False)
                    End If
                Catch ex As Exception
                    LogError(ex, "Assign m2f.MyRecipients")
                End Try
            Else
                LogValue("m2f.IsMsgFile", "True")
                LogValue("m2f.MySender", m2f.MySender)
                LogValue("m2f.MyRecipients.Count", m2f.MyRecipients.Count.ToString())
            End If

            ' The date is formatted in ISO style only for the log. The date itself is stored on
            ' MyDateTime.
            m2f.MyDateTime = EMailDate(m2f)
            Dim MailDateStr As String = m2f.MyDateTime.ToString("yyyy-MM-ddTHH:mm:ss")

            LogValue("EmailDate", MailDateStr)
            LogLog("So far so good")
            ' CalcAttachmentList uses the save-attachments setting that matches the role (parent
            ' or item), and also gets the sending state.
            If isParent Then
                m2f.MyAttachments = CalcAttachmentList(m2f, LongToBool(Meta.FCCommon.SaveAttParent), m2f.ItemSending)
            Else
                m2f.MyAttachments = CalcAttachmentList(m2f, LongToBool(Meta.FCCommon.SaveAtt), m2f.ItemSending)
            End If
            ' Parent attachments go to AttParentPath with AttMailPath empty, and item attachments
            ' the other way round. When the setting is zero, the paths and SaveMailAtts keep
            ' whatever m2f already held.
            If isParent Then
                If Meta.FCCommon.SaveAttParent <> 0 Then
                    m2f.AttMailPath = "" 'mailParent gaat in MailProjectmap zelf
                    m2f.AttParentPath = Meta.FCCommon.AttParentPath
                    m2f.SaveMailAtts = True
                End If
            Else
                If Meta.FCCommon.SaveAtt <> 0 Then
                    m2f.AttMailPath = Meta.FCCommon.AttMailPath
                    m2f.AttParentPath = ""
                    m2f.SaveMailAtts = True
                End If
            End If
            SavedCount = 0

            m2f.FileName = ConstructFileNameParts(m2f, Meta, SavedCount)
            ' Database updates are skipped in the Veel2File and legacy modes.
            If (REG.UseDB) And (Not Veel2FileBezig) And (Not PublicValues.LegacyBezig) Then
                'DbRef in Subject is input for de DB
                If NewRefStr Like "" Then
                    ' With no reference, the error status is set only the first time, while
                    ' DBRefErrorShown is still False, and never with pFlexCentralDB. With a
                    ' reference, the record is updated and its result is only logged.
                    If DBRefErrorShown = False Then
                        DBRefErrorShown = True
                        If Not pFlexCentralDB Then
                            SetErrorStatus()
                        End If
                    End If
                Else
                    If Not PublicValues.LegacyBezig Then
                        Dim HHHRetVal As Boolean = UpdateDBRecord(NewRefStr, m2f, Meta)
                        LogValue("UpdateDBRecord", HHHRetVal.ToString())
                    End If
                End If

            End If

            LogValue("DontSaveMail", DontSaveMail.ToString())
            ' With DontSaveMail, only the mail data is written, and RetVal stays False.
            If DontSaveMail Then
                writeMailData(m2f)
            Else
                ' MsgReadonly defaults to "True" and is compared without regard to case.
                Dim PrimaryAttsReadOnly As Boolean = (GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS,
                                                                      "MsgReadonly", "True").ToLower() = "true")
                'm2f will now be saved at "New location"
                RetVal = M2FSave(Meta, m2f, PrimaryAttsReadOnly, bMsg)
            End If
            LogValue("stscr.CancelSaving (in Phase2PerItem)", StScr.CancelSaving.ToString())
            ' After each item, a cancel request from the status screen asks the user whether to go
            ' on. The request is reset first, so each request asks only once. Answering No sets
            ' m_AbortSaving, so every later item returns at once.
            If StScr.OnderbreekViaStatusScherm() Then
                If Not m_AbortSaving Then
                    StScr.ResetCancelSaving()
                    If MsgBox(LAN.ResString(53, ILang.ResStringType.RSMsgBoxes), MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        m_AbortSaving = True
                    End If
                End If
            End If
            ' The database is closed after each item whenever it is in use outside Veel2File mode.
            If (REG.UseDB) And (Not Veel2FileBezig) Then 'dan is er geen statusscherm
                CloseDataBase()
            End If
            Phase2PerItem = RetVal

        Catch ex As Exception
            ' RetVal can already be True here if M2FSave succeeded before a later step threw.
            LogError(ex, "Flow=" & Msg)
            LogValue("RetVal", RetVal.ToString())
            If PublicValues.LegacyBezig Then
                AddToLog("Serious file error in: " & OldFilename)
            End If
            Phase2PerItem = RetVal
        Finally
            LogMethodTrace(cFuncName, False)
        End Try

    End Function

    ''' <summary>
    ''' Wraps File.Move. Any failure, such as an existing target, a missing source or an access
    ''' error, gives False without logging.
    ''' </summary>
    Private Function TryMoveFile(ByRef MoveFrom As String, ByRef MoveTo As String) As Boolean
        Try
            File.Move(MoveFrom, MoveTo)
            Return True
        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Makes one delete attempt. FileInfo.Delete does nothing for a file that does not exist, so a
    ''' missing file also gives True. Errors are logged and give False.
    ''' </summary>
    Friend Function TryDeleteFile(ByRef File2Delete As String, Optional Force As Boolean = False) As Boolean

        Try
            Dim myFileInfo As FileInfo = New FileInfo(File2Delete)
            myFileInfo.Delete()

            Return True
        Catch ex As Exception
            LogError(ex, "TryDeleteFile 1")
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns whether the file is gone after at most Attempts tries. With Attempts of 0 or less
    ''' nothing is tried, and the result depends only on whether the file exists.
    ''' </summary>
    Friend Function TryDeleteFile(ByRef File2Delete As String, Attempts As Integer) As Boolean
        Try
            Dim HHHTeller As Integer

            HHHTeller = 0

            ' At most Attempts attempts. Each failure is logged by the other overload.
            While (File.Exists(File2Delete) And HHHTeller < Attempts)
                TryDeleteFile(File2Delete, False)
                HHHTeller = HHHTeller + 1
            End While

            Dim HHHlast As Boolean = File.Exists(File2Delete)

            If HHHlast Then
                LogLog("Legacy file '" & File2Delete & "' NOT deleted!")
            Else
                LogLog("Legacy file '" & File2Delete & "' deleted")
            End If

            Return (Not HHHlast)

        Catch ex As Exception
            LogError(ex, "TryDeleteFile 2")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keeps ShortenString whole when both strings fit in 255 characters. Otherwise it cuts
    ''' ShortenString so that the two together are 255. If ShortenBy alone is longer than 255, Left
    ''' gets a negative length and throws.
    ''' </summary>
    Private Function Shorten255(ByRef ShortenString As String, ByRef ShortenBy As String) As String

        Dim intOrigLength As Integer = Len(ShortenString) + Len(ShortenBy)
        If intOrigLength <= 255 Then
            Shorten255 = ShortenString
        Else
            Shorten255 = Left(ShortenString, 255 - Len(ShortenBy))
        End If

    End Function

    ''' <summary>
    ''' Takes the first non-empty value from: the sender address, then the sender name, the sender
    ''' e-mail address, the sent-on-behalf name, and finally the current user's address. Any
    ''' exception gives "", and the flow letters are logged.
    ''' </summary>
    Public Function GetSender(ByRef MyItem As M2F_Mail) As String

        'MyItem should be an M2F_mail containing what it should contain in standard situations = Nature of item
        Dim RetVal As String
        Dim Msg As String = "a"
        Try
            RetVal = MyItem.MySenderAddress()
            Msg = Msg & "b"
            LogValue("MyItem.SenderName", RetVal)
            If RetVal Like "" Then
                Msg = Msg & "c"
                RetVal = MyItem.oRDOMail.SenderName
            End If
            If RetVal Like "" Then
                Msg = Msg & "d"
                RetVal = MyItem.oRDOMail.SenderEmailAddress
            End If
            If RetVal Like "" Then
                Msg = Msg & "e"
                RetVal = MyItem.oRDOMail.SentOnBehalfOfName
            End If
            If RetVal Like "" Then
                Msg = Msg & "f"
                RetVal = GetSafeCurrentUser().Address
            End If
            LogValue("GetSender", RetVal)

            GetSender = RetVal
        Catch ex As Exception
            LogError(ex, "GetSender; Flow=" & Msg)
            GetSender = ""
        End Try
    End Function

    ''' <summary>
    ''' ByVal wrapper around GetSender, which takes its argument ByRef.
    ''' </summary>
    Public Function GetSender_L(MyItem As M2F_Mail) As String
        GetSender_L = GetSender(MyItem)

    End Function

    ''' <summary>
    ''' With a Content-ID: position 0 is inline only when the HTML shows it as an image, and any
    ''' other position is inline. Without a Content-ID: position 0 is a plain attachment, and any
    ''' other position is inline only when the file name has no dot.
    ''' </summary>
    Public Function IsInLine(ByRef Attach As Redemption.Attachment, Optional ByRef ff As Short = 0, Optional HTML As String = "") As Short
        'Is Attachment an InLineAttachment? (Attachment --> short)
        ' Returns: 0: is losse bijlage; 1: is inlineattachment, -1: kon het niet bepalen.

        LogMethodTrace("IsInLine", True)

        ' Returns the "could not decide" value before the error handler is set up.
        If Attach Is Nothing Then
            IsInLine = -1
            LogMethodTrace("IsInLine", False)
            Exit Function
        End If

        Dim testString As String

        ' From here on, any error jumps to errortrap1, which logs it and returns -1.
        On Error GoTo errortrap1

        'PR_ATTACH_CONTENT_ID
        testString = CStr(Attach.Fields(&H3712001E))

        ' A non-zero ff is taken as an open file number, and a description of the attachment is
        ' written to it.
        If ff <> 0 Then
            PrintLine(ff, "Attachment")
            PrintLine(ff, "==========")
            PrintLine(ff, "Content-ID = " & testString)
            PrintLine(ff, "AsText     = " & Left(Attach.AsText, 80))
            PrintLine(ff, "Class      = " & Attach.Class)
            PrintLine(ff, "DisplayName= " & Attach.DisplayName)
            PrintLine(ff, "FileName   = " & Attach.FileName)
            PrintLine(ff, "PathName   = " & Attach.PathName)
            PrintLine(ff, "Position   = " & Attach.Position)
            PrintLine(ff, "Size       = " & Attach.Size)
            PrintLine(ff, "Type       = " & Attach.Type)
            PrintLine(ff, "")

        End If

        ' Not Like "" means the Content-ID is non-empty.
        If Not testString Like "" Then
            If Attach.Position = 0 Then
                If IsHTMLImage(HTML, testString) Then
                    IsInLine = 1
                Else
                    IsInLine = 0
                End If
            Else
                IsInLine = 1
            End If

        Else
            ' Without a Content-ID, position 0 means a plain attachment.
            If Attach.Position = 0 Then 'Helemaal niet inline
                IsInLine = 0
            Else
                If (InStr(Attach.FileName, ".") = 0) Then 'geen filename, geen extensie.
                    IsInLine = 1
                Else
                    IsInLine = 0
                End If
            End If
        End If

        LogMethodTrace("IsInLine", False)
        Exit Function

errortrap1:
        Logger.ErrorR("IsInLine Error: " & Err.Description, Err.Number)

        IsInLine = -1
        LogMethodTrace("IsInLine", False)
        Exit Function
    End Function

    ''' <summary>
    ''' Returns True when the Content-ID is referenced as an image or a background in the HTML. An
    ''' empty body gives False. On an error the function exits without an assignment, so it returns
    ''' False.
    ''' </summary>
    Private Function IsHTMLImage(ByVal HTMLBody As String, CID As String) As Boolean

        Dim BodyPos As Integer
        Dim LastPos As Integer
        Dim StartTag As Integer

        If HTMLBody Like "" Then
            Return False
        End If

        On Error GoTo errortrap1

        ' Tries three forms of the reference, without regard to case: single-quoted 'cid:X',
        ' double-quoted "cid:X", and bare cid:X.
        BodyPos = InStr(1, HTMLBody, "'cid:" & CID & "'", vbTextCompare)
        If BodyPos = 0 Then BodyPos = InStr(1, HTMLBody, """cid:" & CID & """", vbTextCompare)
        If BodyPos = 0 Then BodyPos = InStr(1, HTMLBody, "cid:" & CID, vbTextCompare)

        If BodyPos = 0 Then Return False
        ' The guard keeps the Mid start position positive. For example, in <body
        ' background='cid:x'>, the 11 characters just before the quote are "background=", which
        ' gives True.
        If BodyPos >= 18 Then
            'Speciaal geval body-attach=background-picture
            If StrComp(Mid(HTMLBody, BodyPos - 11, 11), "background=", vbTextCompare) = 0 Then
                Return True
            End If

        End If

        ' Looks back from each match to the nearest "<" and accepts the match when that tag starts
        ' with "<img". It then moves to the next single-quoted match, or the next double-quoted
        ' one, and stops when there are none left.
        LastPos = BodyPos
        While LastPos <> 0 'Vanaf bodypos
            StartTag = InStrRev(HTMLBody, "<", LastPos, vbTextCompare)            'Vorige <
            If StartTag = 0 Then 'Geen HTML-struktuur
                Return False
            End If
            If StrComp(Mid(HTMLBody, StartTag, 4), "<img", vbTextCompare) = 0 Then Return True

            BodyPos = LastPos
            LastPos = InStr(LastPos + 5, HTMLBody, "'cid:" & CID & "'", vbTextCompare) 'Volgende cid-pointer
            If LastPos = 0 Then
                LastPos = BodyPos
                LastPos = InStr(LastPos + 5, HTMLBody, """cid:" & CID & """", vbTextCompare)
            End If

        End While

        Return False


' Exit Function here returns the default False.
errortrap1:
        Logger.ErrorR("IsHTMLImage: " & Err.Description, Err.Number)
        Exit Function


    End Function

    ''' <summary>
    ''' Saves an item from stored data. It reads that data, makes sure the folder exists, saves the
    ''' item and then deletes its registry entry. It returns True only when the saved file is found
    ''' afterwards. pPhase4Bezig is True for the whole call and is cleared in Finally.
    ''' </summary>
    Public Function Phase4(ByRef MyItem As M2F_Mail, Optional bMsg As Boolean = True, Optional ByRef RemoveMailFromOL As Boolean = False) As Boolean

        Const cFuncName As String = "Phase4"
        Dim Msg As String = "a"
        Dim Archive2Delete As String

        Try
            Dim PrimaryAttsReadOnly As Boolean
            Dim Meta As FCMeta

            LogMethodTrace(cFuncName, True)
            ' Same "MsgReadonly" rule as in Phase2PerItem. Meeting items override it below.
            PrimaryAttsReadOnly = (GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "MsgReadonly", "True").ToLower() = "true")
            Meta = New FCMeta

            pPhase4Bezig = True

            Dim tempObject As M2F_Mail = MyItem
            pDontSave = False

            Msg = Msg & "b"
            ' The archive ID made here is the registry entry name that is removed once the file is
            ' confirmed.
            Archive2Delete = tempObject.MakeArchiveID(False)

            Msg = Msg & "c"
            readMailData(MyItem, False)

            Msg = Msg & "d"
            tempObject.Settings = ReadRegSettingsM2F()
            Msg = Msg & "e"

            tempObject.ItemSending = False
            tempObject.MyDateTime = EMailDate(MyItem)
            Msg = Msg & "f"

            RemoveMailFromOL = MyItem.RemoveFromOL

            ' A missing folder is created first. The method gives up only when MakeDirectory
            ' fails.
            If Not Directory.Exists(tempObject.FilePath) Then
                Msg = Msg & "g"
                LogLog("Pad '" & tempObject.FilePath & "' proberen aan te maken in Phase4!")
                If MakeDirectory(tempObject.FilePath, "", "", False, False) = False Then
                    Msg = Msg & "h"
                    LogLog("Pad '" & tempObject.FilePath & "' bestaat niet meer in Phase4!")
                    Phase4 = False
                    Exit Function
                End If
            End If

            ' Meeting items are always saved with their primary attachments writable.
            If MyItem.M2F_ObjectType = M2F_Mail.ObjectType.OutlookMeeting Then
                PrimaryAttsReadOnly = False
            End If

            Msg = Msg & "i"
            M2FSave(Meta, MyItem, PrimaryAttsReadOnly, bMsg)

            ' The registry entry is deleted only when the expected file exists. If the file is not
            ' found, the entry stays and the method returns False.
            If File.Exists(tempObject.FilePath & GetFileName(MyItem, "")) Then
                Msg = Msg & "j"
                REG.DeleteUserSetting(REG.StrRegAppName, REG.StrRegInfoSection, Archive2Delete)
            Else
                Msg = Msg & "k"
                Logger.ErrorR("File niet gevonden (" & tempObject.FilePath & GetFileName(MyItem, "") & ")", -432)
                Phase4 = False
                Exit Function
            End If

            tempObject = Nothing
            Msg = Msg & "l"

            Phase4 = True

        Catch ex As Exception
            LogError(ex)
            Phase4 = False
        Finally
            pPhase4Bezig = False
            LogMethodTrace(cFuncName & " (" & Msg & ")", False)
        End Try

    End Function

    ''' <summary>
    ''' Example: PathName "D:\Root\Client\Letters" with RootName "D:\Root" gives "Client". At most
    ''' two leading backslashes are removed. A path with nothing after the root gives "".
    ''' </summary>
    Private Function GetSubDir(ByRef PathName As String, ByRef RootName As String) As String

        'Function: Haalt de Subdirstruktuur onder RootName
        'door van Pathname Rootname af te halen
        'Geeft terug de eerste subdirectory onder Rootname
        'Geeft "" indien ongeldig resultaat is.

        Dim HHHLPos As Short

        ' The root is assumed to be a prefix of PathName. Callers check this before the call.
        GetSubDir = Mid(PathName, Len(RootName) + 1)

        If GetSubDir Like "" Then Exit Function
        If Left(GetSubDir, 1) Like "\" Then GetSubDir = Mid(GetSubDir, 2)

        If GetSubDir Like "" Then Exit Function
        If Left(GetSubDir, 1) Like "\" Then GetSubDir = Mid(GetSubDir, 2)
        If GetSubDir Like "" Then GetSubDir = "" : Exit Function
        HHHLPos = InStr(GetSubDir, "\")
        If HHHLPos > 0 Then GetSubDir = Left(GetSubDir, HHHLPos - 1)

    End Function

    ''' <summary>
    ''' Copies the file name settings from REG and PublicValues into a new settings object. On an
    ''' error, the partly filled object is still returned.
    ''' </summary>
    Private Function ReadRegSettingsM2F() As M2F_Mail.SaveInfo_Settings

        Dim m2fsi_settings As M2F_Mail.SaveInfo_Settings
        m2fsi_settings = New M2F_Mail.SaveInfo_Settings
        Try
            With m2fsi_settings
                .DateInFileName = REG.DateInFilename
                .SignFrom = PublicValues.SignFrom
                .SignTo = PublicValues.SignTo
                .SignOpen = PublicValues.SignOpen
                .SignClose = PublicValues.SignClose
                .RenameAttachments = REG.HernoemAttachments
            End With

            ReadRegSettingsM2F = m2fsi_settings
        Catch ex As Exception
            LogError(ex, "ReadRegSettingsM2F")
            ReadRegSettingsM2F = m2fsi_settings
        End Try

    End Function

    ''' <summary>
    ''' Splits the name on "\". The first part, for example "C:", is kept as it is, and every later
    ''' part goes through FilterFileASCII. A name without any backslash is returned unchanged.
    ''' </summary>
    Public Function CleanFileName(ByRef FullName As String) As String
        Dim HHHSys1 As String
        Dim HHHParts() As String
        Dim HHHslashpos As Short
        HHHParts = Split(FullName, "\")
        ' One element means there is no backslash in the name.
        If UBound(HHHParts) - LBound(HHHParts) = 0 Then
            CleanFileName = FullName
        Else
            CleanFileName = (HHHParts(LBound(HHHParts)) & "\")
            'restant slashes
            For HHHslashpos = (LBound(HHHParts) + 1) To UBound(HHHParts)
                HHHSys1 = FilterFileASCII(HHHParts(HHHslashpos))
                ' "?" is removed only from the last part, the file name itself.
                If HHHslashpos = UBound(HHHParts) Then
                    If InStr(HHHSys1, "?") > 0 Then
                        LogLog("REMOVING '?' FROM FILENAMEPART!!")
                        HHHSys1 = MyReplace(HHHSys1, "?", "", CompareMethod.Binary)
                        LogValue("Parts(UBound(Parts))", HHHParts(UBound(HHHParts)))
                        LogValue("Cleaned", HHHSys1)
                    End If

                End If
                CleanFileName = CleanFileName & HHHSys1 & "\"
            Next HHHslashpos
            If Len(CleanFileName) > 0 Then CleanFileName = Left(CleanFileName, Len(CleanFileName) - 1)
        End If

    End Function

    ''' <summary>
    ''' Removes invalid characters separately from the file name and the folder, strips one emoji,
    ''' trims, and collapses double spaces once. It then joins the parts again with GetDir. On an
    ''' error the input is returned.
    ''' </summary>
    Friend Function CleanFullName(FullName As String) As String
        Try
            Dim FileName As String

            FileName = System.IO.Path.GetFileName(FullName)

            Dim PathName As String

            PathName = System.IO.Path.GetDirectoryName(FullName)
            Dim invalids As Char()

            Dim s As String = ""

            ' Removing all invalid filesystem names from the file part
            invalids = System.IO.Path.GetInvalidFileNameChars()
            For Each item As Char In invalids
                If FileName.Contains(item) Then
                    FileName = FileName.Replace(CStr(item), "")
                End If
            Next

            s = FileName

            invalids = System.IO.Path.GetInvalidPathChars()
            For Each item As Char In invalids
                If PathName.Contains(item) Then
                    PathName = PathName.Replace(CStr(item), "")
                End If
            Next
            'Prevent emojicons and dubbele spaties
            FileName = FileName.Replace("✨", "").Trim
            ' A single Replace pass turns three spaces into two, so runs longer than two are not
            ' fully collapsed.
            FileName = FileName.Replace("  ", " ")
            'en nu de pathname ervoor
            s = GetDir(PathName, True) & FileName
            Return s

        Catch ex As Exception
            LogError(ex, "CleanFullName")
            Return FullName
        End Try

    End Function

    ''' <summary>
    ''' Computes the name once and caches it. Double spaces are collapsed until none are left. On an
    ''' error it returns "" and leaves the cache untouched.
    ''' </summary>
    Public Function UserName() As String
        Try
            If m_GetUser = "" Then
                m_GetUser = FilterFileASCII(GetSafeCurrentUser().Name)
                ' The loop repeats until no double space remains, so "a    b" ends as "a b".
                While m_GetUser.Contains("  ")
                    m_GetUser = m_GetUser.Replace("  ", " ")
                End While
            End If
            LogValue("UserName", m_GetUser)
            Return m_GetUser
        Catch ex As Exception
            LogError(ex, "UserName")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the opening body tag up to and including its first "&gt;". For example,
    ''' "&lt;html&gt;&lt;body bgcolor=x&gt;&lt;p&gt;" gives "&lt;body bgcolor=x&gt;". If either part
    ''' is missing, it returns "".
    ''' </summary>
    Private Function ExtractBodyTag(ByRef HTMLText As String) As String

        On Error GoTo errortrap1
        Dim TagPos As Integer = InStr(1, HTMLText, "<body", vbTextCompare)
        If TagPos = 0 Then Return ""
        Dim BodyTag As String = Mid(HTMLText, TagPos)
        TagPos = InStr(BodyTag, ">")
        If TagPos = 0 Then Return ""
        ' The returned tag includes the closing ">".
        BodyTag = Left(BodyTag, TagPos)

        Return BodyTag

errortrap1:
        Logger.ErrorR("ExtractBodyTag: " & Err.Description, Err.Number)
        Return ""
    End Function

    ''' <summary>
    ''' Decides by body format. Unspecified gives ILUnknown, plain text gives ILIsAttachment, HTML
    ''' checks the flags, the Content-ID, the location and the disposition, and rich text checks the
    ''' attach method. Any other format throws, and the Catch turns that into ILError.
    ''' </summary>
    Friend Function IsInlineAttachmentM2F_Item(oAttach As Object, TheBodyFormat As Redemption.rdoBodyFormat,
                                               HTMLBody As String) As M2F_Attachment.InLineResult

        'Function decides whether to treat the attachment as a plain or as an inline attachment
        'Valid for Reports, Meetings and Mails
        Try

            If oAttach Is Nothing Then
                Return M2F_Attachment.InLineResult.ILUnknown
            End If

            ' Any exception inside this block, including one from reading Fields, is caught and
            ' gives ILError.
            Select Case TheBodyFormat

                Case Redemption.rdoBodyFormat.olFormatUnspecified
                    Return M2F_Attachment.InLineResult.ILUnknown

                Case Redemption.rdoBodyFormat.olFormatPlain
                    Return M2F_Attachment.InLineResult.ILIsAttachment

                Case Redemption.rdoBodyFormat.olFormatHTML

                    'PR_ATTACH_FLAGS
                    If oAttach.Fields(&H37140003) > 0 Then
                        ' Bit 4 of the flags selects the Content-ID and content-location checks.
                        ' Without it, only the content disposition is checked.
                        Dim lFlags As Long = CLng(oAttach.Fields(&H37140003))

                        'Neem cId alleen als Flag=ATT_MHTML_REF

                        If lFlags > 0 AndAlso (lFlags And 4) = 4 Then

                            If (oAttach.Fields(Redemption.MAPITags.PR_ATTACH_CONTENT_ID) IsNot Nothing) OrElse
                           (oAttach.Fields(Redemption.MAPITags.PR_ATTACH_CONTENT_ID) IsNot Nothing) Then
                                Dim sAttachCID As String =
                                    If(oAttach.Fields(Redemption.MAPITags.PR_ATTACH_CONTENT_ID) IsNot Nothing,
                                     oAttach.Fields(Redemption.MAPITags.PR_ATTACH_CONTENT_ID).ToString,
                                     oAttach.Fields(Redemption.MAPITags.PR_ATTACH_CONTENT_ID).ToString)

                                ' The Content-ID must appear in the HTML as it is, using a
                                ' case-sensitive Contains.
                                If HTMLBody <> "" Then
                                    If HTMLBody.Contains(sAttachCID) Then
                                        Return M2F_Attachment.InLineResult.ILIsInline
                                    End If
                                End If
                            End If

                            'PR_ATTACH_CONTENT_LOCATION (ANSI en Unicode)
                            If oAttach.Fields(&H3713001E) IsNot Nothing OrElse
                               oAttach.Fields(&H3713001F) IsNot Nothing Then
                                Return M2F_Attachment.InLineResult.ILIsInline
                            End If

                        Else
                            'PR_ATTACH_CONTENT_DISPOSITION (Unicode en ANSI)
                            ' Attachments with the content disposition "inline" are displayed inline.
                            If (oAttach.Fields(&H3716001F) IsNot Nothing AndAlso
                                oAttach.Fields(&H3716001F).ToString() = "inline") _
                                    OrElse
                               (oAttach.Fields(&H3716001E) IsNot Nothing AndAlso
                               oAttach.Fields(&H3716001E).ToString() = "inline") Then
                                Return M2F_Attachment.InLineResult.ILIsInline
                            End If

                        End If

                        ' A flagged attachment that has neither a matching Content-ID nor a
                        ' content location counts as a plain attachment.
                        Return M2F_Attachment.InLineResult.ILIsAttachment

                    Else

                        ' Without flags, only a disposition of exactly "inline" (case-sensitive)
                        ' makes the attachment inline.
                        If (oAttach.Fields(&H3716001F) IsNot Nothing _
                                AndAlso oAttach.Fields(&H3716001F).ToString() = "inline") OrElse
                         (oAttach.Fields(&H3716001E) IsNot Nothing _
                                AndAlso oAttach.Fields(&H3716001E).ToString() = "inline") Then
                            Return M2F_Attachment.InLineResult.ILIsInline
                        End If

                        Return M2F_Attachment.InLineResult.ILIsAttachment

                    End If

                Case Redemption.rdoBodyFormat.olFormatRichText
                    ' For rich text, only attach method 6 counts as inline. Zero or any other
                    ' value counts as a plain attachment.
                    If (oAttach.Fields(Redemption.MAPITags.PR_ATTACH_METHOD) > 0) Then
                        If (oAttach.Fields(Redemption.MAPITags.PR_ATTACH_METHOD) = 6) Then
                            Return M2F_Attachment.InLineResult.ILIsInline
                        Else
                            Return M2F_Attachment.InLineResult.ILIsAttachment
                        End If
                    Else
                        Return M2F_Attachment.InLineResult.ILIsAttachment
                    End If

                ' Any format not listed above throws, which gives ILError.
                Case Else
                    Throw New ArgumentOutOfRangeException()
            End Select

        Catch ex As Exception
            LogError(ex, "IsInlineAttachment (new)")
            Return M2F_Attachment.InLineResult.ILError
        End Try
    End Function


End Module
