' Gathers the settings, default folders and subject texts needed to save a mail or a selection of
' mails, filling an FCMeta record (its FCInput and FCCommon parts) and, when one is given, the
' M2F_Mail that wraps the mail. Collect drives the work: it reads values through REG and the
' setting helpers, checks the root folders, finds a previous folder from subject markers, user
' properties or GetPrevious, and cuts it down to the first subfolder under each root. The
' parameter functions below turn REG mode strings into the integer flags Collect stores. Each one
' either returns a value the user set or a fixed one, depending on the mode. MovedOrDeleted
' decides whether a parent mail still counts. The folder helpers build and create per-user
' directories and fall back when that fails.
#Region "Imports"

Imports MailToFile365.BasicFunctions
Imports MailToFile365.EmailBewerkingen
Imports MailToFile365.M2FLib
Imports MailToFile365.LanguagePack
Imports MailToFile365.M2FMain
Imports MailToFile365.MailToFilePad
Imports MailToFile365.M2FNewVersion
Imports MailToFile365.mcInterface
Imports MailToFile365.M2F_Mail
Imports MailToFile365.Conversions
Imports MailToFile365.StringManipulations
Imports Microsoft.Office.Interop

Imports System.IO

#End Region

Module M2FMetaCollect

#Region "Collect"

    ''' <summary>
    ''' Fills Meta and, when present, m2f for one mail (Selectie is Nothing) or for a selection
    ''' whose first item stands for all. All parameters are ByRef, so clearing m2fParent here also
    ''' clears the caller's reference. Flow collects one letter or digit per branch taken, and that
    ''' trace is logged at the end or when an exception stops the run.
    ''' </summary>
    Public Sub Collect(ByRef Meta As FCMeta, ByRef Selectie As Object, ByRef m2f As M2F_Mail, ByRef m2fParent As M2F_Mail, ByRef ItemSendingStatus As M2FMain.SendStatus)
        Dim Flow As String = ""
        Try
            LogMethodTrace("Collect", True)

            Dim PDirectory As String = ""
            ' This is computed before m2fParent may be cleared below, so it keeps the parent's
            ' original state. A missing parent counts as moved or deleted.
            Dim ParentMovedOrDeleted As Boolean = IIf(m2fParent IsNot Nothing, MovedOrDeleted(m2fParent), True)

            ' Every status except AlreadySent marks the item as being sent.
            Meta.ItemSending = (ItemSendingStatus <> SendStatus.AlreadySent)
            If m2f IsNot Nothing Then
                m2f.ItemSending = (ItemSendingStatus <> SendStatus.AlreadySent)
            End If

            With Meta.FCInput
                .FormTitl = My.Application.Info.Title & " " & MakeFormTitle()
                If m2f IsNot Nothing Then
                    m2f.FormTitle = "MailToFile " & MakeFormTitle()
                End If

                If m2fParent IsNot Nothing Then
                    ' A parent that is in Deleted Items, has no folder, or failed the check is
                    ' dropped, and every later parent-dependent step then treats the mail as
                    ' having no parent.
                    If ParentMovedOrDeleted Then
                        m2fParent = Nothing
                    End If
                    ' This is reached only when a parent was passed in. If none was passed,
                    ' ShowReFw keeps whatever value FCInput already had.
                    .ShowReFw = IIf(m2fParent IsNot Nothing And Not ParentMovedOrDeleted, True, False)
                    ' A parent loaded from a .msg file never offers the reply/forward option.
                    If m2fParent IsNot Nothing AndAlso m2fParent.IsMsgFile Then .ShowReFw = False
                End If

                .ShowAtt = REG.ShowAtt
                .OneMail = (Selectie Is Nothing)

                If m2f IsNot Nothing Then
                    m2f.OneMail = (Selectie Is Nothing)
                    m2f.UseSimpleSave = PublicValues.UseSimpleSave
                    m2f.UseEasy = PublicValues.UseEasyVersie
                End If
                .UseSS = PublicValues.UseSimpleSave
                .UseEasy = PublicValues.UseEasyVersie
                .UseSmart = PublicValues.UseSmartVersie
                ' Smart mode takes precedence: it switches off both SimpleSave and Easy. For
                ' example, Smart and Easy both on ends as Smart only.
                If .UseSmart Then
                    .UseSS = False
                    .UseEasy = False
                End If
                If .UseEasy Then
                    .UseSmart = False
                End If

                If m2f IsNot Nothing Then
                    m2f.UseFSDlg = REG.SSFileOpenDialog
                End If
                .UseFSDlg = REG.SSFileOpenDialog

                If m2f IsNot Nothing Then
                    m2f.TitleDeleteSubdir = String2Bool(REG.RegINIValue(IReg.RegKey.Settings, "TitleDeleteSubdir", "False"))
                    m2f.TitleDeleteText = REG.RegINIValue(IReg.RegKey.Settings, "TitleDeleteText", "")
                    m2f.TitleDeleteMinLen = REG.RegINIValue(IReg.RegKey.Settings, "TitleMinLength", "3")
                    ' TitleMinLength is stored as a string and converted on assignment. Values
                    ' below 1, such as "0" or "-2", are raised to 1.
                    If m2f.TitleDeleteMinLen < 1 Then m2f.TitleDeleteMinLen = 1
                End If

                ' These are the same three title settings as for m2f, copied into FCInput so the
                ' form gets them even when there is no m2f.
                .TDelSubdir = String2Bool(REG.RegINIValue(IReg.RegKey.Settings, "TitleDeleteSubdir", "False"))
                .TDelText = REG.RegINIValue(IReg.RegKey.Settings, "TitleDeleteText", "")
                .TDelMinLen = REG.RegINIValue(IReg.RegKey.Settings, "TitleMinLength", "3")
                If .TDelMinLen < 1 Then .TDelMinLen = 1
            End With ' Meta.FCInput

            With Meta.FCCommon

                ' create default directories:
                Dim Dir2 As String = GetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "Dir2Connection", "-1", Nothing)
                ' "-1" is the default returned when the setting is absent, and it is turned into
                ' an empty connection string. VoorstelDomein is given the parent when there is
                ' one, otherwise the mail itself.
                If Dir2 = "-1" Then Dir2 = ""
                If m2fParent IsNot Nothing Then
                    .MapCorr = VoorstelDomein(m2fParent, REG.RootCorr, Dir2)
                Else
                    .MapCorr = VoorstelDomein(m2f, REG.RootCorr, Dir2)
                End If
                .MapFldr = REG.RootFldr
                Dim Dir1 As String = GetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "Dir1Connection", "-1", Nothing)
                If Dir1 = "-1" Then Dir1 = ""
                If m2fParent IsNot Nothing Then
                    .MapKlPr = VoorstelDomein(m2fParent, REG.RootKlPr, Dir1)
                Else
                    .MapKlPr = VoorstelDomein(m2f, REG.RootKlPr, Dir1)
                End If

                Flow = "a"
                If m2f IsNot Nothing Then
                    ' m2f receives the raw REG roots. The drive check below applies only to the
                    ' FCCommon copies.
                    m2f.RootDirectory1 = REG.RootKlPr
                    m2f.RootDirectory2 = REG.RootCorr
                    m2f.RootDirectory3 = REG.RootFldr
                End If

                ' Only the first three characters, such as "D:\", are checked for existence. A
                ' root shorter than three characters or on a missing drive is replaced by
                ' FirstFixedDrive().
                If REG.RootCorr.Length >= 3 AndAlso Directory.Exists(REG.RootCorr.Substring(0, 3)) Then
                    .RootCorr = REG.RootCorr
                Else
                    .RootCorr = FirstFixedDrive()
                End If
                If REG.RootKlPr.Length >= 3 AndAlso Directory.Exists(REG.RootKlPr.Substring(0, 3)) Then
                    .RootKlPr = REG.RootKlPr
                Else
                    .RootKlPr = FirstFixedDrive()
                End If
                If REG.RootFldr.Length >= 3 AndAlso Directory.Exists(REG.RootFldr.Substring(0, 3)) Then
                    .RootFldr = REG.RootFldr
                Else
                    .RootFldr = FirstFixedDrive()
                End If
                LogValue(".RootKlPr (radiobtn1)", .RootKlPr)
                LogValue(".RootCorr (radiobtn2)", .RootCorr)
                LogValue(".RootFldr (radiobtn4)", .RootFldr)
                LogValue(".RootPrev", .RootPrev)
                LogValue("Selectie Is Nothing", Bool2String(Selectie Is Nothing))
                ' Single-mail path: it tries the subject marker, then the archive user property on
                ' the parent, then on the mail, each step only while RootPrev is still empty.
                If Selectie Is Nothing Then
                    If M2FRegSetting("AddInternalDirToSubject", False) Then
                        If m2f IsNot Nothing Then
                            m2f.RootPrevious = GetFromNew(m2f.MySubject(True), " >]")
                            .RootPrev = GetFromNew(m2f.MySubject(True), " >]")
                        End If
                        Flow &= "1"
                        ' Like with an empty pattern matches only an empty string, so the parent
                        ' subject is tried only when the mail's own subject gave nothing.
                        If .RootPrev Like "" AndAlso m2fParent IsNot Nothing Then
                            .RootPrev = GetFromNew(m2fParent.MySubject(True), " >]")
                            Flow &= "2"
                        End If
                    End If
                    If .RootPrev = "" AndAlso M2FRegSetting("AddDirToColumn", False) Then
                        If .RootPrev = "" AndAlso m2fParent IsNot Nothing AndAlso
                                m2fParent.UserProperties.Find(UserProp_ArchOK) IsNot Nothing Then
                            PDirectory = m2fParent.UserProperties(UserProp_ArchOK).Value
                            ' The value is used from its 13th character on, so the first 12
                            ' characters are skipped. A 15-character value gives its last 3, and
                            ' 12 characters or fewer leave RootPrev empty.
                            If Len(PDirectory) > 12 Then .RootPrev = Mid(PDirectory, 13)
                            Flow &= "5"
                        End If
                        Flow &= "3"
                        If .RootPrev = "" AndAlso m2f IsNot Nothing Then
                            If Not m2f.UserProperties.Find(UserProp_ArchOK) Is Nothing Then
                                PDirectory = m2f.UserProperties(UserProp_ArchOK).Value
                                If Len(PDirectory) > 12 Then .RootPrev = Mid(PDirectory, 13)
                            End If
                            ' This runs whether or not a property was found, so m2f.RootPrevious
                            ' is synced to RootPrev, which may be empty.
                            m2f.RootPrevious = .RootPrev
                        End If
                    End If
                Else
                    Try
                        ' Selection path: only Selectie.item(1), the first item of the 1-based
                        ' collection, is wrapped to find the previous folder. A failure is logged
                        ' and RootPrev stays empty.
                        Dim FirstMail As New M2F_Mail
                        If FirstMail.Make(Selectie.item(1), False) Then
                            .RootPrev = GetPrevious(FirstMail)
                        End If
                        FirstMail = Nothing
                    Catch ex As Exception
                        LogError(ex, "Collect > FirstMail")
                    End Try
                    Flow &= "6"
                End If
                Flow &= "b"

                If .RootPrev = "" Then
                    Flow &= "1"
                    ' Both flags are evaluated with And, not AndAlso. The parent's previous folder
                    ' is used only for a mail that InternalMail accepts and only when GetPrevious
                    ' returns something non-empty.
                    If M2FRegSetting("AddInternalDirToSubject", False) And
                        M2FRegSetting("AddDirToColumn", False) Then
                        Flow &= "2"
                        If m2fParent IsNot Nothing Then
                            Flow &= "3"
                            If InternalMail(m2f, True) Then
                                Flow &= "4"
                                Dim Corr As String
                                Corr = GetPrevious(m2fParent)
                                If Corr Like "" Then
                                Else
                                    Flow &= "5"
                                    .RootPrev = Corr
                                End If
                            End If
                        End If
                    End If
                End If

                ' This is the last fallback through m2f. For an internal parent the mail's own
                ' history is used, otherwise the parent's. The result is normalised with GetDir
                ' and copied to RootPrev.
                If .RootPrev = "" AndAlso m2f IsNot Nothing AndAlso m2f.RootPrevious = "" Then 'Bug Fix 20100419
                    If m2fParent IsNot Nothing Then
                        If InternalMail(m2fParent, False) Then
                            m2f.RootPrevious = GetPrevious(m2f)
                        Else
                            m2f.RootPrevious = GetPrevious(m2fParent)
                        End If
                    Else
                        m2f.RootPrevious = GetPrevious(m2f)
                    End If

                    m2f.RootPrevious = GetDir(m2f.RootPrevious, False)
                    LogValue("m2f.RootPrevious", m2f.RootPrevious)
                    .RootPrev = m2f.RootPrevious
                End If

                If m2f IsNot Nothing Then
                    m2f.MidDirectory1 = REG.MidDirKlValue
                    m2f.MidDirectory2 = REG.MidDirCrValue

                    ' SaveInOL and SaveInOLParent are recomputed unconditionally further down, so
                    ' these assignments matter only for the order of calls.
                    .SaveInOL = GetSaveInOLValue()
                    .SaveInOLParent = SaveInOLParentValue()
                    ' License values 2 and 128 never save the parent. For other licenses,
                    ' SaveOrigValue decides, and the SaveParent setting (default True) can still
                    ' veto it.
                    If REG.MailToFileLicense = 2 Or
                            REG.MailToFileLicense = 128 Then
                        m2f.SaveAsMsgParent = False
                    Else
                        m2f.SaveAsMsgParent = IntToBool(SaveOrigValue(m2fParent))
                        If Not M2FRegSetting("SaveParent", True) Then
                            m2f.SaveAsMsgParent = False
                        End If
                    End If
                    m2f.SaveAsMsgMail = IntToBool(1)

                    .PrintMail = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "PrintMail", "False")
                    .PrintParent = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "PrintParent", "False")

                    ' These compare the license value directly. Any value other than 4096 or 4
                    ' leaves both False.
                    m2f.IsDemo = REG.MailToFileLicense = 4096
                    m2f.IsEasy = REG.MailToFileLicense = 4

                    m2f.SaveAttsMail = GetSaveAttValue()
                    ' While SaveParentAtts equals its default, the parent follows the mail's
                    ' attachment setting. Otherwise it has its own setting.
                    If REG.SaveParentAtts Like REG.SaveParentAttsValueDefault Then
                        m2f.SaveAttsParent = GetSaveAttValue()
                    Else
                        m2f.SaveAttsParent = SaveAttParentValue()
                    End If

                    m2f.Sub2Directory1 = ""
                    ' The subject is stripped of its " >]" and " Ref " parts and cut to
                    ' MaxSubLength characters. FCCommon.OndwMail is later replaced by
                    ' GetSubject(m2f), so the final FCCommon value comes from that call.
                    .OndwMail = m2f.MySubject(True)
                    .OndwMail = RemoveFromNew(.OndwMail, " >]")
                    .OndwMail = RemoveFromNew(.OndwMail, " Ref ")
                    .OndwMail = Left(.OndwMail, REG.MaxSubLength)
                    ' The parent subject is filled only when the reply/forward option is shown,
                    ' and it is also cut to MaxSubLength.
                    If Not Meta.FCInput.ShowReFw Then .OndwParent = "" Else .OndwParent = Left$(GetSubject(m2fParent), REG.MaxSubLength)
                    m2f.Sub1Directory1 = ""
                    m2f.FavoritesDirectory = GetShortcutFolder()
                    m2f.DefaultFavDirectory = REG.ShortcutFolderValueDefault

                    If m2f.UseEasy And m2f.IsEasy Then
                        m2f.ShowReFw = False
                    End If
                    ' Exactly one of the three directory options is active. Easy or SimpleSave
                    ' selects the third, and every other mode selects the first.
                    If m2f.UseEasy Or m2f.UseSimpleSave Then
                        m2f.UseDirectory1 = False
                        m2f.UseDirectory2 = False
                        m2f.UseDirectory3 = True
                    Else
                        m2f.UseDirectory1 = True
                        m2f.UseDirectory2 = False
                        m2f.UseDirectory3 = False
                    End If

                    .InitRadio = CInt(REG.InitialSelection)

                    m2f.AttsDiffPath = String2Bool(CStr(M2FRegSetting("AttachmentFolders", False)))

                    ' NamesChange determines if the default filenames must be formatted
                    ' according to strings defined in the .ini-file
                    .NamesChange = False
                    ' The value set just above controls this branch. When names change, the mail's
                    ' name comes from its recipients (outgoing mail, or a reply to a live parent)
                    ' or from its sender, and the parent's name comes from the parent's sender.
                    m2f.NamesChange = .NamesChange
                    If m2f.NamesChange Then
                        If m2fParent Is Nothing Or MovedOrDeleted(m2fParent) Then
                            ' Laat m2f.NameMailNew de waarde van GetFromFormat houden (door de e-mail "van" bepaald)
                            ' maar m2f.NameParentNew is nu niet van belang
                            If isUitMail(m2f, False) Then
                                m2f.NameMailNew = GetToFormat(m2f)
                                .NameMailNew = m2f.NameMailNew
                            Else
                                m2f.NameMailNew = GetFromFormat(m2f)
                                .NameMailNew = m2f.NameMailNew
                            End If
                        Else
                            m2f.NameMailNew = GetToFormat(m2f)
                            m2f.NameParentNew = GetFromFormat(m2fParent)
                            .NameMailNew = m2f.NameMailNew
                            .NameParentNew = m2f.NameParentNew
                        End If
                    Else
                        m2f.NameMailNew = ""
                        m2f.NameParentNew = ""
                        .NameMailNew = m2f.NameMailNew
                        .NameParentNew = m2f.NameParentNew
                    End If

                End If ' m2f IsNot Nothing

                ' If every earlier source gave nothing, GetPrevious(m2f) is the final try. The
                ' GetDir call that follows normalises the result of every path.
                If .RootPrev Like "" Then
                    ' Need a shortcut
                    If m2f IsNot Nothing Then .RootPrev = GetPrevious(m2f)
                    Flow &= "c"

                End If
                .RootPrev = GetDir(.RootPrev, False)
                LogValue(".RootPrev", .RootPrev)
                LogValue(".MapKlPr [1]", .MapKlPr)
                LogValue(".MapCorr [1]", .MapCorr)
                ' RootPrev is split into the first folder below each root, and only for a map that
                ' is still empty. For example, root "D:\Clients" and RootPrev
                ' "D:\Clients\Acme\2020\" give "\Acme\2020\", then "Acme\2020\", then "Acme". The
                ' prefix test ignores case.
                If .RootPrev <> "" Then
                    ' Dir bestaat uit alleen mapnamen (relatief t.o.v. root)
                    ' .MapKlPr en .MapCorr worden overschreven!
                    Flow &= "A"
                    If .MapKlPr = "" Then
                        Flow &= "B"
                        If .RootPrev.ToLower.StartsWith(.RootKlPr.ToLower) Then
                            Flow &= "C"
                            .MapKlPr = (.RootPrev.Substring(.RootKlPr.Length))
                            If .MapKlPr <> "" Then
                                If .MapKlPr.StartsWith("\") Then .MapKlPr = .MapKlPr.Substring(1)
                                If .MapKlPr.Contains("\") Then
                                    Flow &= "D"
                                    .MapKlPr = .MapKlPr.Substring(0, .MapKlPr.IndexOf("\"))
                                End If

                            End If
                        End If
                        LogValue(".MapKlPr [2]", .MapKlPr)
                    End If
                    Flow &= "E"
                    If .MapCorr = "" Then
                        Flow &= "F"
                        If .RootPrev.ToLower.StartsWith(.RootCorr.ToLower) Then
                            Flow &= "G"
                            .MapCorr = (.RootPrev.Substring(.RootCorr.Length))
                            If .MapCorr <> "" Then
                                If .MapCorr.StartsWith("\") Then .MapCorr = .MapCorr.Substring(1)
                                If .MapCorr.Contains("\") Then
                                    Flow &= "H"
                                    .MapCorr = .MapCorr.Substring(0, .MapCorr.IndexOf("\"))
                                End If
                            End If
                        End If
                        LogValue(".MapCorr [2]", .MapCorr)
                    End If
                    Flow &= "I"
                End If

                .MidDirKl = REG.MidDirKlValue
                .MidDirCr = REG.MidDirCrValue

                .SaveInOL = GetSaveInOLValue()
                .SaveInOLParent = SaveInOLParentValue()
                ' Unlike the m2f branch, the FCCommon branch also turns off parent saving when
                ' ConfigKey equals ConfigKeyValue2, using a binary comparison.
                If REG.MailToFileLicense = 2 Or
                        REG.MailToFileLicense = 128 Or
                        StrComp(REG.ConfigKey, REG.ConfigKeyValue2) = 0 Then
                    .SaveParent = BoolToInt(False)
                Else
                    ' Without m2f, SaveParent keeps its earlier value unless the SaveParent
                    ' setting vetoes it.
                    If m2f IsNot Nothing Then .SaveParent = SaveOrigValue(m2fParent)
                    If Not M2FRegSetting("SaveParent", True) Then
                        .SaveParent = BoolToInt(False)
                    End If
                End If

                Flow &= "d"

                .SaveMail = IIf(True, 1, 0)
                .PrintMail = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "PrintMail", "False")
                .PrintParent = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "PrintParent", "False")

                .IsDemo = REG.MailToFileLicense = 4096
                .IsEasy = REG.MailToFileLicense = 4

                .SaveAtt = GetSaveAttValue()
                If REG.SaveParentAtts Like REG.SaveParentAttsValueDefault Then
                    .SaveAttParent = GetSaveAttValue()
                Else
                    .SaveAttParent = SaveAttParentValue()
                End If

                Flow &= "e"

                .SubCorr = ""

                If m2f IsNot Nothing Then .OndwMail = GetSubject(m2f)

                Flow &= "f"

                ' When ShowReFw is off, OndwParent is cleared. When it is on but there is no
                ' parent, OndwParent is left unchanged.
                If Not Meta.FCInput.ShowReFw Then .OndwParent = "" Else If m2fParent IsNot Nothing Then .OndwParent = GetSubject(m2fParent)

                Flow &= "g"

                .SubKlPr = ""
                .FavDir = GetShortcutFolder()
                .FavDefault = REG.ShortcutFolderValueDefault
                ' This runs after the parent subject was taken, so it only hides the reply/forward
                ' option and leaves OndwParent as set.
                If Meta.FCInput.UseEasy And .IsEasy Then
                    Meta.FCInput.ShowReFw = False
                End If

                Flow &= "h"

                ' The FCInput flags here have already had the Smart precedence applied, so Smart
                ' mode always selects the first directory.
                If Meta.FCInput.UseEasy Or Meta.FCInput.UseSS Then
                    .UseKlPr = False
                    .UseCorr = False
                    .UseFldr = True
                Else
                    .UseKlPr = True
                    .UseCorr = False
                    .UseFldr = False
                End If

                .InitRadio = REG.InitialSelection
                Flow &= "i"
                .AttFolders = M2FRegSetting("AttachmentFolders", False)

            End With ' Meta.FCCommon
            ' On a normal run the whole trace, such as "a1b..." for a single mail with the subject
            ' marker setting on, is logged here.
            LogValue("Flow", Flow)
        Catch ex As Exception
            ' On an exception the trace is logged as well, so the last character shows the last
            ' branch reached before the failure.
            LogError(ex, "")
            LogValue("Flow", Flow)
        Finally
            LogMethodTrace("Collect", False)
        End Try ' Collect

    End Sub

#End Region

#Region "MovedorDeleted"


    ''' <summary>
    ''' Returns True when the mail is missing, has no parent folder, or sits in the default Deleted
    ''' Items folder (compared by reference with Is). Any exception is logged and also counts as
    ''' moved or deleted, so callers then ignore the mail.
    ''' </summary>
    Function MovedOrDeleted(ByRef SomeMail As M2F_Mail) As Boolean
        Try
            If SomeMail Is Nothing Then
                Return True
            ElseIf SomeMail.ParentMAPIFolder Is Nothing Then
                Return True
            ElseIf SomeMail.ParentMAPIFolder Is GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems, "", True) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            LogError(ex, "MovedOrDeleted")
            Return True
        End Try
    End Function

#End Region

#Region "Makeformtitle"
    ''' <summary>
    ''' Builds the edition text added to the form title from the license value and, for values 2 and
    ''' 4, from a case-insensitive match of ConfigKey. Caption resource 153 is added in parentheses
    ''' for some combinations. An unlisted license value gives an empty string, so the title is only
    ''' the application name followed by a space.
    ''' </summary>
    Private Function MakeFormTitle() As String
        Dim FT As String
        Select Case REG.MailToFileLicense
            Case 0, 1, 131072
                FT = "Full"
            Case 4
                If StrComp(REG.ConfigKey, REG.ConfigKeyValue1, CompareMethod.Text) = 0 Then
                    FT = "Full (" & LAN().ResString(153, ILang.ResStringType.RSCaptions, Nothing) & ")"
                ElseIf StrComp(REG.ConfigKey, REG.ConfigKeyValue3, CompareMethod.Text) = 0 Then
                    FT = "Easy"
                Else
                    FT = "SaveAs"
                End If
            Case 2
                If StrComp(REG.ConfigKey, REG.ConfigKeyValue1, CompareMethod.Text) = 0 Then
                    FT = "Full (" & LAN().ResString(153, ILang.ResStringType.RSCaptions, Nothing) & ")"
                ElseIf StrComp(REG.ConfigKey, REG.ConfigKeyValue3, CompareMethod.Text) = 0 Then
                    FT = "Easy (" & LAN().ResString(153, ILang.ResStringType.RSCaptions, Nothing) & ")"
                Else
                    FT = "SaveAs"
                End If
            Case 4096
                FT = "Demo (" & LAN().ResString(153, ILang.ResStringType.RSCaptions, Nothing) & ")"
            Case Else
                FT = ""
        End Select
        Return FT
    End Function
#End Region

#Region "Parametervalues"

    ''' <summary>
    ''' Reads Key from the SETTINGS section of the company setting store under "MailToFile".
    ''' DefaultValue is returned by GetCompanySetting when the key is absent.
    ''' </summary>
    Function GetINISettingValue(ByRef Key As String, Optional ByRef DefaultValue As String = "") As String
        Return REG.GetCompanySetting("MailToFile", "SETTINGS", Key, DefaultValue)
    End Function

    ''' <summary>
    ''' Same as GetINISettingValue, but reads from the DEBUG section.
    ''' </summary>
    Function GetINIDebugValue(ByRef Key As String, Optional ByRef DefaultValue As String = "") As String
        Return REG.GetCompanySetting("MailToFile", "DEBUG", Key, DefaultValue)
    End Function

    ''' <summary>
    ''' Works as a one-shot flag: it returns True once after ConfigKeyChanged was set and resets it,
    ''' so later calls return False until the flag is set again.
    ''' </summary>
    Private Function ReloadMIScreen() As Boolean
        ' Bug-fix 20080206
        ' der nach dem Optionsme118.formular bei Neustart in der selben Session
        ' wurden die bearbeitungs Buttons nicht automatic updatet
        ' Seit die Property ConfigKeyChanged im REG Objekt existiert
        If REG.ConfigKeyChanged Then
            REG.ConfigKeyChanged = False
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' In mode BehoudenValue1 the user's stored choice BewaarInOutlook is returned. In any other
    ''' mode the value is fixed by whether Behouden matches BehoudenValue2. On error, BehoudenValue2
    ''' converted to an integer is returned.
    ''' </summary>
    Friend Function GetSaveInOLValue() As Integer
        Try
            If REG.Behouden Like REG.BehoudenValue1 Then
                Return REG.BewaarInOutlook
            Else
                Return BoolToInt(REG.Behouden Like REG.BehoudenValue2)
            End If
        Catch ex As Exception
            LogError(ex, "GetSaveInOLValue")
            Return CInt(REG.BehoudenValue2)
        End Try
    End Function

    ''' <summary>
    ''' Stores the value only in mode BehoudenValue1, the mode in which GetSaveInOLValue reads it
    ''' back. In every other mode the call is silently ignored.
    ''' </summary>
    Friend Sub SetSaveInOLValue(ByVal SetValue As Integer)
        Try
            If REG.Behouden Like REG.BehoudenValue1 Then
                REG.BewaarInOutlook = SetValue
            Else
                ' Deze moet niet instelbaar zijn. Zie GetSaveInOLValue.
            End If
        Catch ex As Exception
            LogError(ex, "SetSaveInOLValue")
        End Try
    End Sub

    ''' <summary>
    ''' Attachment counterpart of GetSaveInOLValue. AttachmentsOpslaanValue1 returns the stored
    ''' SaveAtt, another mode returns whether it matches Value2, and an error returns Value3 as an
    ''' integer.
    ''' </summary>
    Friend Function GetSaveAttValue() As Integer
        Try
            If REG.AttachmentsOpslaan Like REG.AttachmentsOpslaanValue1 Then
                Return BoolToLong(REG.SaveAtt)
            Else
                Return BoolToLong(REG.AttachmentsOpslaan Like REG.AttachmentsOpslaanValue2)
            End If
        Catch ex As Exception
            LogError(ex, "GetSaveAttValue")
            Return CInt(REG.AttachmentsOpslaanValue3)
        End Try
    End Function
    ''' <summary>
    ''' Writes SaveAtt only in mode AttachmentsOpslaanValue1, which is the only mode in which
    ''' GetSaveAttValue reads SaveAtt.
    ''' </summary>
    Friend Sub SetSaveAttValue(ByVal SetValue As Integer)
        Try
            If REG.AttachmentsOpslaan Like REG.AttachmentsOpslaanValue1 Then
                REG.SaveAtt = LongToBool(SetValue)
            Else
                ' Deze moet niet instelbaar zijn. Zie GetSaveInOLValue.
            End If
        Catch ex As Exception
            LogError(ex, "SetSaveAttValue")
        End Try
    End Sub
    ''' <summary>
    ''' The default parent mode follows the mail's own GetSaveInOLValue. BehoudParentValue1 uses the
    ''' stored parent choice, and any other mode is fixed by a match with BehoudParentValue2.
    ''' </summary>
    Public Function SaveInOLParentValue() As Integer
        If REG.BehoudParent Like REG.BehoudParentValueDefault Then
            Return GetSaveInOLValue()
        Else
            If REG.BehoudParent Like REG.BehoudParentValue1 Then
                Return REG.BewaarParentInOutlook
            Else
                Return BoolToInt(REG.BehoudParent Like REG.BehoudParentValue2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Collect calls this only when SaveParentAtts differs from its default. Value1 returns the
    ''' stored SaveAttParent, and other modes return whether the mode matches Value2.
    ''' </summary>
    Public Function SaveAttParentValue() As Integer
        If REG.SaveParentAtts Like REG.SaveParentAttsValue1 Then
            Return BoolToLong(REG.SaveAttParent)
        Else
            Return BoolToLong(REG.SaveParentAtts Like REG.SaveParentAttsValue2)
        End If
    End Function

    ''' <summary>
    ''' The checks run in order, and the first that applies returns False: no parent, parent moved
    ''' or deleted, sender domain known, M2F info already present. Only after these does the ReFw
    ''' mode decide. For example, a known sender domain ends with Flow "ab".
    ''' </summary>
    Private Function SaveOrigValue(ByRef parent As M2F_Mail) As Integer
        Dim Flow As String = ""
        Try
            If parent Is Nothing Then Return BoolToInt(False)
            Flow &= "a"
            'Toegevoegd:
            ' 1. Als parent niet meer bestaat, geen vraag stellen.

            If MovedOrDeleted(parent) Then
                Return BoolToInt(False)
            End If

            Flow &= "b"
            'Toegevoegd:
            ' 3. Als sender uit hetzelfde domein komt, geen vraag stellen.
            ' Niet als e-mail eerder is besproken, d.w.z. m2fInfo of 
            '   m2f.SaveInOutlookParent niet is opgeslagen.
            '   Het eerste is buiten de functie te checken, het tweede
            '   moet gemarkeerd worden en door de functie geanalyseerd
            '   (dit laatste met name bij de Search-lijst. In de "vraag"-lijst
            '   komt dit niet voor dacht ik)


            If parent.SenderDomainKnown() Then Return BoolToInt(False) ' Bug Fix 20100319
            Flow &= "c"
            If existsM2FInfo(parent) Then Return BoolToInt(False)
            Flow &= "d"
            'Toegevoegd:
            ' 2. Als parent een Ondw is, niet in Outlook bewaren als namelijk
            '   alle andere emails niet in Outlook worden bewaard
            If REG.ReFw Like REG.ReFwValue1 Then
                ' In mode ReFwValue1 the user's stored BewaarReFw is returned. Any other mode is
                ' fixed by whether ReFw matches ReFwValue2.
                Return REG.BewaarReFw ' De parent wordt niet in Outlook bewaard
            Else
                Flow &= "e"
                Return BoolToInt(REG.ReFw Like REG.ReFwValue2)
            End If

        Catch ex As Exception
            LogError(ex, "SaveOrigValue")
            ' parent is ByRef, so an error here also clears the caller's parent reference.
            parent = Nothing
            Return BoolToInt(False)
        Finally
            ' Finally also runs after each early Return, so the trace is always logged.
            LogValue("SaveOrigValue flow", Flow)
        End Try
    End Function

    ''' <summary>
    ''' Uses the configured shortcut folder when GetDir gives a non-empty result. Otherwise it
    ''' builds "Shortcuts\" under the user's M2F path, tries to create it, and saves it back to
    ''' REG.ShortcutFolder so later calls reuse it.
    ''' </summary>
    Friend Function GetShortcutFolder() As String

        Dim ShortcutDir As String
        Try
            ShortcutDir = GetDir(REG.ShortcutFolder, True)
            If ShortcutDir = "" Then
                ShortcutDir = UserM2FPath(False, True, TheMyDocsPath())
                ShortcutDir = GetDir(ShortcutDir, True) & "Shortcuts\"
                If My.Computer.FileSystem.DirectoryExists(ShortcutDir) = False Then
                    Try
                        My.Computer.FileSystem.CreateDirectory(ShortcutDir)
                    Catch ex As Exception
                        ' A creation failure is only logged. The path is still stored and returned
                        ' even though it may not exist.
                        LogError(ex, "Create directory '" & ShortcutDir & "'")
                    End Try
                End If
                LogValue("ShortcutDir [created]", ShortcutDir)

                REG.ShortcutFolder = ShortcutDir
            End If

            Return ShortcutDir
        Catch ex As Exception
            LogError(ex, "GetShortcutFolder")
            ' Any other error falls back to the user's Favorites folder.
            Return GetDir(System.Environment.GetFolderPath(Environment.SpecialFolder.Favorites), True)
        End Try
    End Function

    ''' <summary>
    ''' Uses the TempSaveFolder setting, or "mailtofile.tmp" under %temp% when it is empty,
    ''' normalises it with GetDir, and creates it if it is missing. An empty string is returned only
    ''' when an unexpected exception occurs.
    ''' </summary>
    Friend Function GetTmpSavedir() As String
        Dim TmpSavedir As String = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "TempSaveFolder", "")

        Try
            If TmpSavedir = "" Then
                TmpSavedir = GetDir(System.Environment.ExpandEnvironmentVariables("%temp%"), True) & "mailtofile.tmp"
            End If
            TmpSavedir = GetDir(TmpSavedir, True)
            If My.Computer.FileSystem.DirectoryExists(TmpSavedir) = False Then
                Try
                    My.Computer.FileSystem.CreateDirectory(TmpSavedir)
                Catch ex As Exception
                    LogError(ex, "Create directory '" & TmpSavedir & "'")
                    ' create in MydocsPath
                    TmpSavedir = GetDir(UserM2FPath(False, True, TheMyDocsPath), True) & "Tmp\"
                End Try
            End If

            LogValue("Temp folder", TmpSavedir)
            Return TmpSavedir
        Catch exTmp As Exception
            LogError(exTmp, "GetTmpSavedir '" & TmpSavedir & "'")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns "SavedFiles\" under the user's M2F path and creates it if needed. An empty string
    ''' means creation or path building failed, so callers must check for it.
    ''' </summary>
    Friend Function GetSavedFilesDir() As String
        Dim SavedFilesDir As String = ""
        Try
            SavedFilesDir = UserM2FPath(False, True, TheMyDocsPath)
            SavedFilesDir = GetDir(SavedFilesDir, True) & "SavedFiles\"
            If My.Computer.FileSystem.DirectoryExists(SavedFilesDir) = False Then
                Try
                    My.Computer.FileSystem.CreateDirectory(SavedFilesDir)
                Catch ex As Exception
                    LogError(ex, "Create directory '" & SavedFilesDir & "'")
                    SavedFilesDir = ""
                End Try
            End If

            Return SavedFilesDir
        Catch exTmp As Exception
            LogError(exTmp, "GetTmpSavedir '" & SavedFilesDir & "'")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetSavedFilesDir, using "UserSettings\". An empty string is returned when
    ''' the folder cannot be created or the path cannot be built.
    ''' </summary>
    Friend Function GetUserSettingsDir() As String
        Dim UserSettingsDir As String = ""
        Try
            UserSettingsDir = UserM2FPath(False, True, TheMyDocsPath)
            UserSettingsDir = GetDir(UserSettingsDir, True) & "UserSettings\"
            If My.Computer.FileSystem.DirectoryExists(UserSettingsDir) = False Then
                Try
                    My.Computer.FileSystem.CreateDirectory(UserSettingsDir)
                Catch ex As Exception
                    LogError(ex, "Create directory '" & UserSettingsDir & "'")
                    UserSettingsDir = ""
                End Try
            End If

            Return UserSettingsDir
        Catch exTmp As Exception
            LogError(exTmp, "GetUserSettingsDir '" & UserSettingsDir & "'")
            Return ""
        End Try
    End Function
#End Region

End Module
