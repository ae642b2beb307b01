' Runs one save-mail-to-file round and keeps the mail-profile facts that round needs. Mail2File
' resets an FCMeta, fills the module lists of accounts and stores once through
' LogAllStoresAndAccounts, and resolves an optional parent mail. It then passes the same FCMeta
' through the collect, interact and save steps in that order. LogAllStoresAndAccounts also decides
' whether a temporary PST store is added to or removed from the session, and records its ID in
' pSaveSentStoreID. Lookups such as GetValidAddress, IsExchangeAccount and DefaultAccountInfo give
' useful answers only after AllAccounts is filled, while Reclame and the cached date checks drive
' the nag messages shown around a save.
Imports Microsoft.Office.Interop
Imports mcInterface

Module M2FMain

    ''' <summary>
    ''' Reclame sets this after showing the tools-options tip, and the tip branch is skipped while
    ''' it stays True.
    ''' </summary>
    Public OLSession As Boolean
    ''' <summary>
    ''' LogAllStoresAndAccounts fills this with one entry per session store that could be read;
    ''' GetAccStore and RemoveMailToFileStore search it.
    ''' </summary>
    Public MyStores As New List(Of ActiveStore)
    ''' <summary>
    ''' Holds only accounts that yielded a non-empty SMTP address. Mail2File treats an empty list as
    ''' not yet initialized, so LogAllStoresAndAccounts runs again on each call while no account
    ''' qualifies.
    ''' </summary>
    Public AllAccounts As New List(Of ActiveAccount)
    ''' <summary>
    ''' File name of the temporary PST. It is matched against the end of store paths to find an open
    ''' copy, and it names both the template in the application folder and the copy in the Outlook
    ''' files folder.
    ''' </summary>
    Public Const M2FTempStore = "MailToFileTempStorage.pst"

    ''' <summary>
    ''' Cache flag and value for DefaultAccountInfo; once the flag is set, the stored text is
    ''' returned without scanning AllAccounts again.
    ''' </summary>
    Private m_WaardeBekend As Boolean = False
    Private m_AccInfo As String = ""

    ''' <summary>
    ''' Runs one complete save round and returns the FCMeta that carries the user's choices; the
    ''' caller reads FCOutput.Save and Cancel from it. Selectie and EMail describe what is being
    ''' saved, ParentMailID links an attachment to an earlier saved mail, and ItemSending is passed
    ''' on to the collect step. Any exception is shown in a message box and logged, and the partly
    ''' filled Meta is still returned.
    ''' </summary>
    Public Function Mail2File(ByRef Handle As Integer, Optional ByRef Selectie As Object = Nothing, Optional ByRef EMail As M2F_Mail = Nothing, Optional ByRef ParentMailID As String = "", Optional ByRef ItemSending As SendStatus = SendStatus.AlreadySent) As FCMeta
        Dim Meta As New FCMeta
        Try
            LogMethodTrace("Mail2File", True)
            ' Preset to not saved and cancelled, so a failure before EmptyFCMeta returns, through
            ' the Catch block, a result that reads as cancelled.
            Meta.FCOutput.Save = False
            Meta.FCOutput.Cancel = True

            Call ResetDBErrors()
            ' Accounts and stores are collected lazily on the first round; an empty list means
            ' that step has not run yet or found no account with an SMTP address.
            If AllAccounts.Count = 0 Then Call LogAllStoresAndAccounts()

            Call EmailBewerkingen.CompressUpdateAndRepair()

            ' Clears the folder, print and output fields the later steps read, which also turns
            ' the Cancel preset above back to False.
            Call EmptyFCMeta(Meta)

            '---- Owner van metascherm meegeven
            Meta.FCInput.OwnrHandle = Handle

            '---------------------------------------------------------------------------
            'Attachments van mails die bewaard zijn op basis van oude versie van MailToFile
            'hebben Parent-ID's, maar niet meer het mail-object van de Parent.
            'In deze gevallen is het voor
            '1- het vernieuwen van mails na verwijderen van attachments
            '2- het aanmaken van recovery-document veiligheidshalve
            'noodzakelijk om nogmaals de informatie van het mail object van de Parent op te halen.
            'Dit ParentMail-object is Nothing in alle andere gevallen dat geen
            'relatie wordt gelegd met een eerder bewaard bericht.

            Dim ParentMail As M2F_Mail = Nothing
            ' A failed lookup, for example of a deleted or moved parent, is not fatal: ParentMail
            ' becomes Nothing and the round continues as for a mail without a parent.
            If ParentMailID <> "" Then
                Try
                    ParentMail = New M2F_Mail
                    ParentMail.Make(FolderManipulation.getMAPI().GetItemFromID(ParentMailID), False)
                Catch ex As Exception
                    LogLog("Make Parent via GetItemFromID not succesful, parent may be deleted or moved")
                    ParentMail = Nothing
                End Try
            End If

            ' Order matters: Collect fills Meta from the selection, Interact shows it to the user
            ' in a window owned by Handle, and Bewaar acts on the result. The second Interact
            ' argument is True only when no M2F_Mail was passed.
            Call M2FMetaCollect.Collect(Meta, Selectie, EMail, ParentMail, ItemSending)
            ' Asks Reclame for the tip or time message to show with the metadata window; Reclame
            ' can return Nothing, and that is stored as is.
            Meta.FCInput.Nag = Reclame(, True)

            LogLog("metascherm krijgt als owner mee: " & Handle.ToString)
            Call M2FMetaInteract.Interact(Meta, (EMail Is Nothing), "")

            Logger.TimerReset()
            Call M2FMetaBewaar.Bewaar(Meta, Selectie, EMail, ParentMail)

            ' Only an actual save runs the mail counter check in Reclame, which may then show a
            ' nag.
            If Meta.FCOutput.Save Then Call Reclame(True)

            Mail2File = Meta
        Catch ex As Exception
            ' The resource message receives the exception HResult as its argument, and M2FSite()
            ' is appended in parentheses.
            MsgBox(LanReg.LAN.ResString(9, 4000, ex.HResult.ToString) & " (" & M2FSite() & ")", MsgBoxStyle.Exclamation, My.Application.Info.Title)
            LogError(ex)
            Mail2File = Meta
        Finally
            LogMethodTrace("Mail2File", False)
        End Try
    End Function

    ''' <summary>
    ''' Scans the trimmed subject from left to right and collects runs of digits and hyphens. Each
    ''' run that ends at another character is checked with CheckDossNr, and the first valid one is
    ''' returned. A subject shorter than seven characters returns an empty string at once. Example:
    ''' in 'Re: 1234567-12 x' the run '1234567-12' ends at the space and is returned unchanged.
    ''' </summary>
    Private Function ExtractDossierNr(ByRef SubjectStr As String) As String
        Dim strTemp As String = ""
        Dim strMailItem As String = Trim(SubjectStr)
        Dim intP As Short 'Positie
        Dim intW As Short 'waarde
        Dim strCheck As String
        If Len(strMailItem) < 7 Then
            ExtractDossierNr = ""
        Else
            For intP = 0 To CShort(Len(strMailItem) - 1)
                intW = Asc(Mid(strMailItem, intP + 1, 1))
                ' Character codes 48 to 57 are the digits 0 to 9, and 45 is the hyphen.
                If (intW >= 48 And intW <= 57) Or intW = 45 Then
                    strTemp = strTemp & Chr(intW)
                Else
                    strCheck = CheckDossNr(strTemp)
                    If Not strCheck Like "" Then
                        ExtractDossierNr = strCheck
                        Exit Function
                    Else
                        strTemp = ""
                    End If
                End If
            Next
            ' Handles a run that reaches the last character, because the loop only checks a run
            ' when a non-matching character follows it.
            strCheck = CheckDossNr(strTemp)
            If strCheck Like "" Then
                ExtractDossierNr = ""
                strTemp = ""
            Else
                ExtractDossierNr = strCheck
                strTemp = strCheck
            End If
            ExtractDossierNr = strTemp
        End If
    End Function

    ''' <summary>
    ''' Validates and trims one digit-and-hyphen run, returning an empty string when it does not
    ''' qualify. Without a hyphen, the run must have at least 7 characters and is cut to 10. With a
    ''' hyphen, at least seven characters must come before the first one. When fewer than two
    ''' characters follow the hyphen, the hyphen and its tail are dropped; otherwise the run is cut
    ''' to two characters after the hyphen. Examples: '123456-1' gives '', '12345678-' gives
    ''' '12345678', '1234567-123' gives '1234567-12', and '123456789012' gives '1234567890'.
    ''' </summary>
    Private Function CheckDossNr(ByRef DossNr As String) As String
        Dim strTemp As String = DossNr
        If Len(strTemp) > 0 Then
            Dim intPos As Short = InStr(strTemp, "-")
            If intPos > 0 Then
                If intPos < 8 Then
                    strTemp = ""
                ElseIf intPos > Len(strTemp) - 2 Then
                    strTemp = Left(strTemp, intPos - 1)
                    If Len(strTemp) < 7 Then
                        strTemp = ""
                    ElseIf Len(strTemp) > 10 Then
                        strTemp = Left(strTemp, 10)
                    End If
                Else
                    strTemp = Left(strTemp, intPos + 2)
                    ' With eleven or more characters before the hyphen the kept text is longer
                    ' than 13, and it is then cut to its first ten characters; for example
                    ' '12345678901234-56' gives '1234567890'.
                    If Len(strTemp) > 13 Then
                        intPos = InStr(strTemp, "-")
                        If intPos > 0 Then
                            If intPos >= 10 Then
                                strTemp = Left(strTemp, 10)
                            Else
                                strTemp = Right(strTemp, 13)
                            End If
                        Else
                            strTemp = Left(strTemp, 10)
                        End If
                    End If
                End If
            Else
                If Len(strTemp) < 7 Then
                    strTemp = ""
                ElseIf Len(strTemp) > 10 Then
                    strTemp = Left(strTemp, 10)
                End If
            End If
        Else
            strTemp = ""
        End If
        CheckDossNr = strTemp
    End Function

    ''' <summary>
    ''' Decides whether a nag or tip message is due, and either shows it directly through SScr or
    ''' returns it as a NagScreen for the caller to show. The flags select one mode, checked in this
    ''' order: ShowMessage, InitMailCounter, CheckAantalMails, CheckExtraFuncties. With none set, an
    ''' empty NagScreen is returned. The static variables keep their values between calls for the
    ''' life of the process, and an exception is logged and returns Nothing.
    ''' </summary>
    Friend Function Reclame(Optional ByRef CheckAantalMails As Boolean = False, Optional ByRef CheckExtraFuncties As Boolean = False, Optional ByRef ShowMessage As Boolean = False, Optional ByRef OHandle As Integer = 0, Optional ByRef InitMailCounter As Boolean = False) As NagScreen
        ' Mail counter value at which the last count check ran. Zero means not yet initialized,
        ' and the first check seeds it with the current counter minus one.
        Static LastMaxMessage As Integer
        ' Set when REG.TSet triggers the first time message, and cleared when REG.TimeIsUp
        ' triggers the follow-up message.
        Static TimeIsRunning As Boolean
        Dim HasNagged As Boolean
        Try
            LogMethodTrace("Reclame", True)

            Dim teller As Integer
            Dim RandomNr As Short
            Dim NagScreen As New NagScreen
            LogValue("REG.MailToFileLicense", REG.MailToFileLicense.ToString)
            LogValue("LAN.Language", LAN.Language.ToString)

            ' For these license values nothing is shown, and the function returns without
            ' assigning a result.
            If REG.MailToFileLicense = 2 ^ 17 Or REG.MailToFileLicense = 1 Or REG.MailToFileLicense = 0 Or REG.MailToFileLicense = 2 ^ 3 Or REG.MailToFileLicense = 128 Then Exit Function

            If ShowMessage Then
                SScr.lblRegister.Visible = True
                SScr.BovenDeStreep = LAN.ResString(56, ILang.ResStringType.RSMsgBoxes)
                SScr.lblLicensee.Text = LAN.ResString(56, ILang.ResStringType.RSMsgBoxes)
                SScr.OnderDeStreep = LAN.ResString(57, ILang.ResStringType.RSMsgBoxes)
                SScr.Display(clsInfoScreen.InfoDisplayType.DemoTimeScreen)
                Exit Function
            End If

            ' Only seeds the counter baseline, so that a later count check covers every mail
            ' counted since this point.
            If InitMailCounter And REG.MailToFileLicense = 4096 Then
                LogLog("InitMailCounter")
                If LastMaxMessage = 0 Then LastMaxMessage = REG.EmailCounter - 1
                Exit Function
            End If

            Dim strLast As String = ""
            If CheckAantalMails Then
                LogLog("CheckAantalMails")
                ' 2 ^ 12 equals 4096, the same value the InitMailCounter branch tests; any other
                ' license returns here without a message.
                If REG.MailToFileLicense <> 2 ^ 12 Then Exit Function

                teller = REG.EmailCounter
                If LastMaxMessage = 0 Then LastMaxMessage = teller - 1 'Initialisatie van de statische varibele die de laatste 'Message' nagescherm onthoudt

                ' With zero or one counted mail no message is considered, and LastMaxMessage keeps
                ' its value.
                If teller = 0 Or teller = 1 Then Exit Function

                ' Once the first date has passed, every counted save nags. Before that date, a nag
                ' is due only when a multiple of ten lies in the range since the last check.
                ' Example: LastMaxMessage 18 and counter 21 test 19, 20 and 21, and 20 triggers
                ' the nag.
                If Date1Elapsed() Then
                    LogValue("Date1Elapsed", "True")
                    HasNagged = True
                Else
                    LogValue("Date1Elapsed", "False")
                    LogValue("MCount", LastMaxMessage)
                    LogValue("Mails", teller)
                    For mMaal As Integer = LastMaxMessage + 1 To teller
                        If mMaal Mod 10 = 0 Then
                            HasNagged = True
                            Exit For
                        End If
                    Next
                End If
                ' Stored whether or not a nag is shown, so the next check only looks at counts
                ' above this one.
                LastMaxMessage = teller
                If HasNagged Then
                    SScr.lblRegister.Visible = True
                    RandomNr = RandomNumber(0, 2)
                    If teller <> 1 Then
                        If LAN.Language = 4 Then
                            strLast = "i"
                        Else
                            strLast = "s"
                        End If
                    End If
                    ' The count, a language-dependent suffix and a line break are joined with the
                    ' '%&^' marker and split back into the three resource arguments. The random
                    ' number picks one of the messages 119 to 121, and one of 122 to 124 below.
                    SScr.BovenDeStreep = LAN.ResString(CShort(119 + RandomNr), 4000, Split(teller & "%&^" & strLast & "%&^" & vbNewLine, "%&^"))
                    ' Only the middle variant gets M2FSite() appended.
                    If RandomNr = 1 Then
                        SScr.OnderDeStreep = LAN.ResString(CShort(122 + RandomNr), 4000) & " " & M2FSite()
                    Else
                        SScr.OnderDeStreep = LAN.ResString(CShort(122 + RandomNr), 4000)
                    End If

                    SScr.Display(clsInfoScreen.InfoDisplayType.DemoTimeScreen)
                End If
                Exit Function
            End If

            If CheckExtraFuncties Then
                ' Three cases, in priority order: a tip while the tools options are unseen, the
                ' start message when REG.TSet is raised, and the end message once REG.TimeIsUp
                ' turns True after that start. Only the first case requires license 2 ^ 12 and
                ' OLSession being False.
                LogLog("CheckExtraFuncties")
                'Als 1a-tie en 1b-tie afwezig zijn, maar ToolsOptions nog niet gezien:
                If REG.MailToFileLicense = 2 ^ 12 And Not REG.TOSeen And Not OLSession Then
                    LogLog("REG.HasSeenToolsOptions = False")
                    NagScreen.RegisterLbl = True
                    ' A random tip from 1 to 6 is used unless REG.Tip holds a value in that range,
                    ' which then fixes the tip; its text is resource 155 plus that number, that is
                    ' 156 to 161.
                    RandomNr = RandomNumber(1, 6)
                    If REG.Tip >= 1 And REG.Tip <= 6 Then
                        RandomNr = REG.Tip
                    End If
                    LogValue("Tip", RandomNr)
                    NagScreen.Line2 = LAN.ResString(154, 4000)
                    NagScreen.Line1 = LAN.ResString(155, 4000) & vbNewLine & LAN.ResString(CShort(155 + RandomNr), 4000)
                    NagScreen.Show = True
                    OLSession = True 'Om terugkomen op ToolsOptions in hetzelfde OLItem te voorkomen
                    Reclame = NagScreen
                    Exit Function
                ElseIf REG.TSet Then
                    TimeIsRunning = True
                    ' REG.TSet is cleared so the start message appears once, and TimeIsRunning
                    ' enables the follow-up branch for later calls.
                    REG.TSet = False
                    RandomNr = RandomNumber(0, 2)
                    NagScreen.RegisterLbl = False
                    NagScreen.Line1 = LAN.ResString(CShort(125 + RandomNr), 4000, vbNewLine)
                    NagScreen.Line2 = LAN.ResString(CShort(128 + RandomNr), 4000)
                    NagScreen.Show = True
                    Reclame = NagScreen
                    Exit Function
                ElseIf TimeIsRunning Then
                    LogValue("TimeIsRunning", "True")
                    ' Until REG.TimeIsUp is True, the returned NagScreen stays empty and
                    ' TimeIsRunning stays set, so later calls keep checking.
                    If REG.TimeIsUp Then
                        TimeIsRunning = False
                        RandomNr = RandomNumber(0, 2)
                        NagScreen.RegisterLbl = True
                        NagScreen.Line1 = LAN.ResString(CShort(131 + RandomNr), 4000, vbNewLine)
                        NagScreen.Line2 = LAN.ResString(CShort(134 + RandomNr), 4000, LAN.ResString(118, 4000))
                        NagScreen.Show = True
                    End If
                End If
            End If

            Reclame = NagScreen

        Catch ex As Exception
            LogError(ex)
            Reclame = Nothing
        Finally
            LogMethodTrace("Reclame", False)
        End Try
    End Function

    ''' <summary>
    ''' Returns True, after showing the end message, only for license 2 ^ 12 once the second fixed
    ''' date has passed. Any other license returns False without a check.
    ''' </summary>
    Friend Function EindDatumBereikt() As Boolean
        EindDatumBereikt = False
        If REG.MailToFileLicense = 2 ^ 12 Then
            If Date2Elapsed() Then
                Dim Boodschap As clsInfoScreen = SScr()
                Boodschap.lblRegister.Visible = True
                Boodschap.BovenDeStreep = LAN.ResString(152, 4000)
                Boodschap.OnderDeStreep = Trim(LAN.ResString(123, 4000)) & " " & M2FSite()
                Boodschap.Display(clsInfoScreen.InfoDisplayType.DemoTimeOver)
                EindDatumBereikt = True
            Else
                EindDatumBereikt = False
            End If
        End If
    End Function

    ''' <summary>
    ''' True only for license 2 ^ 12 after the first fixed date; the answer comes from the
    ''' once-computed Date1Elapsed value.
    ''' </summary>
    Friend Function LaatsteMaandIngegaan() As Boolean
        If REG.MailToFileLicense = 2 ^ 12 Then
            If Date1Elapsed() Then
                LaatsteMaandIngegaan = True
            Else
                LaatsteMaandIngegaan = False
            End If
        Else
            LaatsteMaandIngegaan = False
        End If
    End Function

    ''' <summary>
    ''' Returns a whole number from LowerBound to UpperBound inclusive. Rnd gives a value in [0, 1),
    ''' so for 0 to 2 the expression Int(3 * Rnd + 0) yields 0, 1 or 2. Randomize reseeds from the
    ''' system timer on each call, and the final range check falls back to LowerBound.
    ''' </summary>
    Private Function RandomNumber(ByRef LowerBound As Short, ByRef UpperBound As Short) As Short
        Dim intTemp As Short
        Randomize()
        intTemp = CShort(Int(((UpperBound - LowerBound) + 1) * Rnd() + LowerBound))
        If intTemp < LowerBound Or intTemp > UpperBound Then intTemp = LowerBound
        RandomNumber = intTemp
    End Function

    ''' <summary>
    ''' Cache for Date1Elapsed. The comparison with today's date is made once per process, so a
    ''' process that stays open across the date keeps its earlier answer.
    ''' </summary>
    Private m_Date1Elapsed As Boolean
    Private m_Date1Checked As Boolean
    'Eerste nagdatum...
    Private Const cDatum1 As Date = #6/6/2021#

    Private Function Date1Elapsed() As Boolean
        If Not m_Date1Checked Then
            If REG.MailToFileLicense <> 2 ^ 12 Then
                m_Date1Elapsed = False
            Else
                Dim CompareDate1 As String = cDatum1.ToString("yyyyMMdd")
                ' Both dates become fixed-width yyyyMMdd strings, whose character order matches
                ' date order, so the comparison is True only when today is strictly after the
                ' constant date.
                m_Date1Elapsed = CompareDate1 < Now.Date.ToString("yyyyMMdd")
            End If
            m_Date1Checked = True
        End If
        Date1Elapsed = m_Date1Elapsed
    End Function

    ''' <summary>
    ''' The same once-per-process cache as for the first date, here for the second fixed date used
    ''' by EindDatumBereikt.
    ''' </summary>
    Private m_Date2Elapsed As Boolean
    Private m_Date2Checked As Boolean
    'Tweede nagdatum
    Private Const cDatum2 As Date = #7/7/2021#

    Friend Function Date2Elapsed() As Boolean
        If Not m_Date2Checked Then
            If REG.MailToFileLicense <> 2 ^ 12 Then
                m_Date2Elapsed = False
            Else
                Dim CompareDate2 As String = cDatum2.ToString("yyyyMMdd")
                m_Date2Elapsed = CompareDate2 < Now.Date.ToString("yyyyMMdd")
            End If
            m_Date2Checked = True
        End If
        Date2Elapsed = m_Date2Elapsed
    End Function

    ''' <summary>
    ''' Returns 'Name (SMTP address)' for the first account in AllAccounts flagged as default, or
    ''' UserName() when none is flagged, and caches the answer for later calls. Because the fallback
    ''' is cached too, a call made before AllAccounts is filled keeps the UserName() result for the
    ''' rest of the process. After an exception, UserName() is returned without caching.
    ''' </summary>
    Public Function DefaultAccountInfo() As String
        Try
            LogMethodTrace("DefaultAccountInfo", True)
            If m_WaardeBekend Then
                DefaultAccountInfo = m_AccInfo
            Else
                For i As Integer = 0 To AllAccounts.Count - 1
                    If AllAccounts(i).IsDefaultAccount Then
                        m_AccInfo = AllAccounts(i).Name & " (" & AllAccounts(i).SMTPAddress & ")"
                        m_WaardeBekend = True
                        DefaultAccountInfo = m_AccInfo
                        Exit Function
                    End If
                Next
                m_AccInfo = UserName()
                m_WaardeBekend = True
                DefaultAccountInfo = m_AccInfo
            End If
        Catch ex As Exception
            LogError(ex)
            DefaultAccountInfo = UserName()
        Finally
            LogMethodTrace("DefaultAccountInfo: [" & m_AccInfo & "]", False)
        End Try
    End Function

    ''' <summary>
    ''' Formatteert FCMeta weer in z'n oornspronkelijke staat.
    ''' </summary>
    ''' <param name="Meta"></param>
    Private Sub EmptyFCMeta(ByVal Meta As FCMeta)
        ' ShowReFw and OneMail are reset here; Mail2File sets the owner handle and Nag afterwards
        ' on the same FCInput.
        With Meta.FCInput
            .ShowReFw = False
            .OneMail = False
        End With
        With Meta.FCCommon
            .MapCorr = ""
            .MapFldr = ""
            .MapKlPr = ""
            .RootCorr = ""
            .RootKlPr = ""
            .SaveInOL = 0
            .PrintMail = False
            .SaveInOLParent = 0
            .PrintParent = False
            .SaveParent = 0
            .SubCorr = ""
            .OndwMail = ""
            .OndwParent = ""
            .SubKlPr = ""
            .UseCorr = False
            .UseFldr = False
            .UseKlPr = False
        End With
        With Meta.FCOutput
            .Cancel = False
            .DontSave = False
            .Save = False
        End With
    End Sub

    'SubFldr is subfolder van Fldr3
    Public Function IsSubfolderOfDefaultFolder(ByVal SubFldr As Redemption.RDOFolder, ByVal defFldr As Redemption.rdoDefaultFolders, ByVal Store_ID As String) As Boolean
        ' Walks up from SubFldr through its parents, comparing each EntryID with that of the
        ' default folder defFldr in the store returned by GetStore. SubFldr itself and at most
        ' four ancestors are checked, so a deeper folder returns False. An unknown Store_ID makes
        ' GetStore fall back to the default store, and any error is logged and returns False.
        Try
            Dim Fldr3 As Redemption.RDOFolder
            Dim Dum As Redemption.RDOFolder
            Fldr3 = SubFldr
            Dum = GetStore(Store_ID).GetDefaultFolder(defFldr)
            For i As Integer = 1 To 5
                If MyCompareEntryIDs(Fldr3.EntryID, Dum.EntryID) Then
                    IsSubfolderOfDefaultFolder = True
                    Exit Function
                Else
                    Fldr3 = Fldr3.Parent
                End If
                ' Reaching the top of the folder tree, where Parent is Nothing, ends the search
                ' with False.
                If Fldr3 Is Nothing Then
                    IsSubfolderOfDefaultFolder = False
                    Exit Function
                End If
            Next
            IsSubfolderOfDefaultFolder = False
        Catch ex As Exception
            LogError(ex, "IsSubfolderOfDefaultFolder")
            IsSubfolderOfDefaultFolder = False
        End Try
    End Function

    'SubFldr is subfolder van Fldr3
    Public Function IsSubfolderOfDefaultFolder(ByVal SubFldr As Outlook.Folder, ByVal defFldr As Outlook.OlDefaultFolders, ByVal Store_ID As String) As Boolean
        ' Same walk for an Outlook folder. The Outlook enum value is cast numerically to the
        ' Redemption enum, so both enums must use the same number for the folder meant. Errors
        ' here return False without logging.
        Try
            Dim Fldr3 As Outlook.Folder
            Dim Dum As Redemption.RDOFolder
            Fldr3 = SubFldr
            Dum = GetStore(Store_ID).GetDefaultFolder(CType(defFldr, Redemption.rdoDefaultFolders))
            For i As Integer = 1 To 5
                If MyCompareEntryIDs(Fldr3.EntryID, Dum.EntryID) Then
                    IsSubfolderOfDefaultFolder = True
                    Exit Function
                Else
                    Fldr3 = Fldr3.Parent
                End If
                If Fldr3 Is Nothing Then
                    IsSubfolderOfDefaultFolder = False
                    Exit Function
                End If
            Next
            IsSubfolderOfDefaultFolder = False
        Catch ex As Exception
            IsSubfolderOfDefaultFolder = False
        End Try
    End Function

    ''' <summary>
    ''' Builds AllAccounts and MyStores from the Redemption session RDO_S and logs each account and
    ''' store. It then decides pUseMailToFileStorage, and whether the temporary PST store is added
    ''' or removed. Accounts come from the mail account order, and the first one is taken as the
    ''' default. Each account and each store is handled in its own Try, so an unreadable entry is
    ''' logged and skipped while the rest continue.
    ''' </summary>
    Public Sub LogAllStoresAndAccounts()
        Dim myStore As ActiveStore
        Dim myAccount As ActiveAccount
        Dim MyDefaultAccount As Redemption.RDOAccount
        Dim AddM2FStore As Boolean
        Try
            LogMethodTrace("LogAllStoresAndAccounts", True)
            myStore = Nothing

            'Log RDOSession
            LogValue("RDO_S.Stores.Count", RDO_S.Stores.Count.ToString)
            LogValue("RDO_S.Accounts.Count", RDO_S.Accounts.Count.ToString)
            LogValue("RDO_S.Profiles.Count", RDO_S.Profiles.Count.ToString)
            For itje As Integer = 1 To RDO_S.Profiles.Count
                LogValue("  Profile " & itje.ToString & " Name", RDO_S.Profiles.Item(itje))
            Next
            LogValue("  Current Profile", RDO_S.ProfileName)

            'Log ALL Accounts
            MyDefaultAccount = Nothing
            ' Starts True, and is cleared when a store whose path ends in the temporary PST name
            ' is already open, so that store is not added a second time.
            AddM2FStore = True
            For Each RAcc As Redemption.RDOAccount In RDO_S.Accounts.GetOrder(Redemption.rdoAccountCategory.acMail)
                myAccount = New ActiveAccount
                Try
                    myAccount.Name = GetName(RAcc)

                    'Default account zoeken
                    If MyDefaultAccount Is Nothing Then
                        ' The first account in GetOrder(acMail) order is marked as default;
                        ' LogDefaultAccount reads the same first entry.
                        MyDefaultAccount = RAcc
                        myAccount.IsDefaultAccount = True
                    Else
                        myAccount.IsDefaultAccount = False
                    End If

                    myAccount.AccountType = RAcc.AccountType.ToString
                    ' The enum type name is kept, and the account's own type string is appended in
                    ' parentheses when the two differ.
                    If myAccount.AccountType <> RAcc.AccountTypeStr Then myAccount.AccountType &= " (" & RAcc.AccountTypeStr & ")"

                    If RAcc.AccountType = Redemption.rdoAccountType.atHTTP Then myAccount.IsHotmail = True

                    myAccount.SMTPAddress = GetSMTPAddress(RAcc)

                    myAccount.IsExchange = RAcc.IsExchange
                    If myAccount.IsExchange Then
                        ' Exchange accounts take their cached state and user address from the
                        ' primary store. The OST path is read only for cached accounts, and a
                        ' failure to read it leaves StorePath empty.
                        myAccount.IsCached = RAcc.PrimaryStore.IsCached
                        myAccount.ExchangeName = RAcc.CurrentUser.Address
                        If myAccount.IsCached Then
                            Try
                                myAccount.StorePath = CType(RAcc, Redemption.RDOExchangeAccount).PrimaryStore.OstPath
                            Catch
                            End Try
                        End If
                    Else
                        ' Other accounts take the PST path of their delivery store, or its OST
                        ' path when that is empty.
                        myAccount.StorePath = RAccPath(RAcc)
                    End If

                    myAccount.ID = RAcc.ID

                    'store-gegevens ophalen
                    myAccount.StoreID = GetStoreID(RAcc)
                    ' The hash code is set only when a store ID was found; otherwise it stays 0.
                    If myAccount.StoreID <> "" Then myAccount.StoreIDHashcode = myAccount.StoreID.GetHashCode

                    ' Only accounts with an SMTP address enter AllAccounts. PST, LDAP, MAPI and
                    ' other account types always get an empty address from GetSMTPAddress, so they
                    ' are only logged.
                    If myAccount.SMTPAddress <> "" Then
                        AllAccounts.Add(myAccount)
                    Else
                        Try
                            LogLog(">RAccount: THIS ACCOUNT NOT ADDED TO LIST BECAUSE SMTP IS EMPTY")
                            LogValue("RAccount.Name (" & myAccount.ID.ToString & ")", myAccount.Name)
                            LogValue("  RAccount.AccountType", myAccount.AccountType)
                            LogValue("  RAccount.SMTPAddress", myAccount.SMTPAddress)
                            LogValue("  RAccount.IsDefaultAccount", myAccount.IsDefaultAccount.ToString)
                            LogValue("  RAccount.ID", myAccount.ID.ToString)
                            LogValue("  RAccount.IsHotmail", myAccount.IsHotmail.ToString)
                            LogValue("  RAccount.IsExchange", myAccount.IsExchange.ToString)
                            If myAccount.IsExchange Then
                                LogValue("  RAccount.ExchangeName", myAccount.ExchangeName)
                                LogValue("  RAccount.IsCached", myAccount.IsCached.ToString)
                            End If
                            LogValue("  RAccount.StorePath", myAccount.StorePath)
                            LogValue("  RAccount.StoreID", myAccount.StoreID)
                            LogValue("  RAccount.Hashcode", myAccount.StoreIDHashcode.ToString)
                        Catch ex As Exception
                            LogError(ex, "Log non-added account")
                        End Try
                    End If

                Catch ex As Exception
                    LogError(ex, "(Log 1 Single account)")
                End Try
                myAccount = Nothing
            Next RAcc

            'Log ALL Stores
            LogLog("----------------------STORES------------------------")
            Dim fase As String
            Dim oStore As Redemption.RDOStore = Nothing
            ' Stores are indexed from 1. fase collects one letter per finished step, so the error
            ' log shows how far a failing store got; for example, 'abcdefg' means reading EntryID
            ' failed.
            For i As Integer = 1 To RDO_S.Stores.Count
                fase = "a"
                Try
                    oStore = RDO_S.Stores.Item(i)
                    fase &= "b"
                    With oStore
                        myStore = New ActiveStore
                        fase &= "c"
                        myStore.StoreName = .Name
                        LogValue("RStore.Name (" & i.ToString & ")", myStore.StoreName)

                        fase &= "d"
                        myStore.StoreType = .StoreKind.ToString
                        LogValue("  RStore.Type", myStore.StoreType)
                        myStore.IsDefaultStore = .Default
                        LogValue("  RStore.IsDefaultStore", myStore.IsDefaultStore.ToString)

                        fase &= "e"
                        myStore.AccountName = GetAccountName(.StoreAccount)
                        LogValue("  RStore.Account.Name", myStore.AccountName)
                        fase &= "f"
                        Dim StoreAccID As Integer
                        ' AccountID stays at -1 when the account ID is missing or not numeric.
                        If Integer.TryParse(GetAccountID(.StoreAccount), StoreAccID) Then myStore.AccountID = StoreAccID
                        LogValue("  RStore.Account.ID", myStore.AccountID.ToString)

                        fase &= "g"
                        myStore.StoreID = .EntryID
                        ' A store without an EntryID takes the store ID of its IPM root folder; if
                        ' that also fails, the ID stays empty.
                        If myStore.StoreID = "" Then
                            fase &= "0"
                            LogLog("Voor aanroep IPMRootFolder")
                            Try
                                myStore.StoreID = .IPMRootFolder.StoreID
                                fase &= "1"
                            Catch ex1 As Exception
                                fase &= "2"
                            End Try
                            LogLog("Na aanroep IPMRootFolder")
                        End If
                        LogValue("  RStore.StoreID", myStore.StoreID)
                        fase &= "h"
                        ' String hash codes are only comparable with others computed in the same
                        ' process.
                        myStore.StoreIDHashcode = myStore.StoreID.GetHashCode
                        LogValue("  RStore.Hashcode", myStore.StoreIDHashcode.ToString)

                        'Account-info
                        If .StoreKind = Redemption.TxStoreKind.skHotmail _
                        OrElse .StoreKind = Redemption.TxStoreKind.skIMAP4 _
                        OrElse .StoreKind = Redemption.TxStoreKind.skEAS Then
                            ' Hotmail, IMAP4 and EAS stores are all flagged as IsHotmail.
                            fase &= "i"
                            myStore.IsHotmail = True
                        End If
                        LogValue("  RStore.IsHotmail", myStore.IsHotmail.ToString)

                        fase &= "j"
                        myStore.StorePath = GetStorePath(oStore)
                        LogValue("  RStore.StorePath", myStore.StorePath)

                        fase &= "k"
                        ' Recognizes an already open temporary PST by the end of its path,
                        ' compared in lower case, and records its ID as pSaveSentStoreID.
                        If myStore.StorePath <> "" _
                        AndAlso myStore.StorePath.ToLower.EndsWith(M2FTempStore.ToLower) Then
                            fase &= "l"
                            pSaveSentStoreID = myStore.StoreID
                            fase &= "m"
                            AddM2FStore = False
                        End If

                        ' AndAlso avoids reading IsExchange when the store has no account.
                        myStore.IsExchange = .StoreAccount IsNot Nothing AndAlso .StoreAccount.IsExchange
                        LogValue("  RStore.IsExchange", myStore.IsExchange.ToString)
                        fase &= "x"
                        ' Each Exchange detail is read in its own Try, so a property that cannot
                        ' be read is logged as '??' without losing the store.
                        If myStore.IsExchange Then
                            fase &= "z"
                            Try
                                myStore.AccountExchangeName = .StoreAccount.User.Address
                            Catch ex As Exception
                                fase &= "0"
                            End Try

                            LogValue("  RStore.Account.ExchangeName", myStore.AccountExchangeName)
                            Try
                                myStore.ExchangeIsCached = .IsCached
                                LogValue("  RStore.Account.ExchangeIsCached", myStore.ExchangeIsCached.ToString)
                            Catch ex As Exception
                                LogValue("  RStore.Account.ExchangeIsCached", "??")
                            End Try
                            fase &= "1"
                            Try
                                myStore.ExchangeIsArchive = .IsArchive
                                LogValue("  RStore.Account.ExchangeIsArchive", myStore.ExchangeIsArchive.ToString)
                            Catch ex As Exception
                                LogValue("  RStore.Account.ExchangeIsArchive", "??")
                            End Try
                        End If

                        ' A new ActiveStore's address is Nothing, which VB treats as equal to an
                        ' empty string, so this lookup runs for every store. A store without an
                        ' account yields an empty address, because GetSMTPAddress catches the
                        ' failure.
                        If myStore.AccountAddress = "" Then
                            fase &= "2"
                            myStore.AccountAddress = GetSMTPAddress(.StoreAccount)
                        End If
                    End With
                    LogValue("  RStore.Account.Address", myStore.AccountAddress)
                    MyStores.Add(myStore)
                    fase &= "3"
                Catch ex As Exception
                    LogError("Stores " & i.ToString & " (" & fase & ") error: " & ex.Message, ex.HResult)
                Finally
                    myStore = Nothing
                End Try
            Next

            'Log ALL Accounts
            LogLog("----------------------ACCOUNTS----------------------")
            ' A second pass over AllAccounts counts the accounts with an SMTP address and notes
            ' whether any Exchange account is not cached.
            Dim AccountMetSMTPAddress As Integer = 0
            Dim AllCached As Boolean = True
            For i As Integer = 0 To AllAccounts.Count - 1
                If AllAccounts(i).SMTPAddress <> "" Then
                    AccountMetSMTPAddress += 1
                    LogValue("RAccount.Name (" & (i + 1).ToString & ")", AllAccounts(i).Name)
                    LogValue("  RAccount.AccountType", AllAccounts(i).AccountType)
                    LogValue("  RAccount.SMTPAddress", AllAccounts(i).SMTPAddress)
                    LogValue("  RAccount.IsDefaultAccount", AllAccounts(i).IsDefaultAccount.ToString)
                    LogValue("  RAccount.ID", AllAccounts(i).ID.ToString)
                    LogValue("  RAccount.IsHotmail", AllAccounts(i).IsHotmail.ToString)
                    LogValue("  RAccount.IsExchange", AllAccounts(i).IsExchange.ToString)
                    If AllAccounts(i).IsExchange Then
                        LogValue("  RAccount.ExchangeName", AllAccounts(i).ExchangeName)
                        LogValue("  RAccount.IsCached", AllAccounts(i).IsCached.ToString)
                        If Not AllAccounts(i).IsCached Then AllCached = False
                        LogValue("  RAccount.IsArchive", AllAccounts(i).IsArchive.ToString)
                    End If
                    LogValue("  RAccount.StorePath", AllAccounts(i).StorePath)
                    LogValue("  RAccount.StoreID", AllAccounts(i).StoreID)
                    LogValue("  RAccount.Hashcode", AllAccounts(i).StoreIDHashcode.ToString)
                Else
                    LogValue("RAccount.Name (" & (i + 1).ToString & ")", AllAccounts(i).Name)
                    LogValue("  GeenSMTPAddress!", "true")
                End If
            Next
            LogLog("----------------------------------------------------")
            ' pUseMailToFileStorage is True only with a number of such accounts other than one and
            ' at least one non-cached Exchange account. Example: a POP3 account plus a non-cached
            ' Exchange account gives True, while a single non-cached Exchange account gives False.
            If AccountMetSMTPAddress = 1 Then
                pUseMailToFileStorage = False
            ElseIf AllCached = False Then
                pUseMailToFileStorage = True
            Else
                pUseMailToFileStorage = False
            End If

            LogValue("REG.ActionOnSend", REG.ActionOnSend.ToString)
            LogValue("pUseMailToFileStorage", pUseMailToFileStorage.ToString)

            ' The temporary store is kept only when both this setting and REG.ActionOnSend are on;
            ' otherwise an open one is removed and pSaveSentStoreID is cleared.
            If pUseMailToFileStorage And REG.ActionOnSend Then
                LogValue("Add_M2F_Pst", AddM2FStore.ToString)
                LogLog("Adding MailToFile store (if not yet added)")
                If AddM2FStore Then Call AddMailToFileStore()
            Else
                LogLog("Removing MailToFile store (if present)")
                Call RemoveMailToFileStore()
            End If

            LogValue("pSaveSentStoreID", pSaveSentStoreID)
            LogValue("Hashcode of pSaveSentStoreID", pSaveSentStoreID.GetHashCode.ToString)

        Catch ex As Exception
            LogError(ex)
        Finally
            LogMethodTrace("LogAllStoresAndAccounts", False)
        End Try
    End Sub

    ''' <summary>
    ''' Tries the Exchange user name, the account user name and the account name, in that order.
    ''' Each is in its own Try, so a failing property moves on to the next. A non-Exchange account
    ''' starts at the user name, and an empty string is returned when all fail.
    ''' </summary>
    Private Function GetName(ByVal RAcc As Redemption.RDOAccount) As String
        Try
            If RAcc.IsExchange Then
                GetName = RAcc.CurrentUser.Name
                Exit Function
            End If
        Catch eerste As Exception
        End Try
        Try
            GetName = RAcc.UserName
            Exit Function
        Catch tweede As Exception
        End Try
        Try
            GetName = RAcc.Name
            Exit Function
        Catch derde As Exception
        End Try
        GetName = ""
    End Function

    ''' <summary>
    ''' Returns the first non-empty value of account name, current user name and NT account name. A
    ''' failure at any step empties the value and the next step is tried, and a Nothing account
    ''' gives an empty string.
    ''' </summary>
    Private Function GetAccountName(ByVal RAcc As Redemption.RDOAccount) As String
        'Zet de naam zoals gebruikt in HomeVieuw van Outlook2007
        'Mail - user name
        'Non-Cache Exchange Server - naam van de Exchange mail box
        'Indien Exchange Mailbox dezelfde als Mail - user name
        Try
            If RAcc Is Nothing Then
                GetAccountName = ""
                Exit Function
            End If

            Dim RAccName As String = ""
            Try
                RAccName = RAcc.Name
            Catch
                RAccName = ""
            End Try
            Try
                If RAccName = "" Then RAccName = RAcc.CurrentUser.Name
            Catch
                RAccName = ""
            End Try
            Try
                If RAccName = "" Then RAccName = RAcc.CurrentUser.NTAccountName
            Catch
                RAccName = ""
            End Try
            GetAccountName = RAccName
        Catch ex As Exception
            LogError(ex, "GetAccountName")
            GetAccountName = ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the account ID converted to a string, or an empty string when the account is Nothing
    ''' or the ID cannot be read; the caller parses it back to Integer.
    ''' </summary>
    Private Function GetAccountID(ByVal RAcc As Redemption.RDOAccount) As String
        Dim RAccID As String
        GetAccountID = ""
        Try
            RAccID = RAcc.ID
            GetAccountID = RAccID
        Catch
            GetAccountID = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the name of the first account whose SMTP address equals MySMTPAddress, or DefaultVal
    ''' when none matches or an error occurs.
    ''' </summary>
    Private Function GetAccName(ByVal MySMTPAddress As String, ByVal DefaultVal As String, ByVal Accnts As List(Of ActiveAccount)) As String
        Try
            For Each Acc As ActiveAccount In Accnts
                If Acc.SMTPAddress = MySMTPAddress Then
                    Return Acc.Name
                End If
            Next
            Return DefaultVal
        Catch
            Return DefaultVal
        End Try
    End Function

    ''' <summary>
    ''' Finds an account's store by its SMTP address and fills in AccountAddress along the way. A
    ''' store with an empty address whose account name or store name equals the address, ignoring
    ''' case, gets that address, and the first store whose AccountAddress then matches is returned.
    ''' Example: a store named after the address, with no address yet, is assigned it and returned
    ''' in the same pass. An account without an address returns Nothing.
    ''' </summary>
    Private Function GetAccStore(ByVal Acc As ActiveAccount) As ActiveStore
        Try
            Dim Adres As String = Acc.SMTPAddress
            If Adres = "" Then
                Return Nothing
            End If
            For i As Integer = 0 To MyStores.Count - 1
                If StrComp(MyStores(i).AccountName, Adres, CompareMethod.Text) = 0 _
                AndAlso MyStores(i).AccountAddress = "" Then
                    MyStores(i).AccountAddress = Adres
                End If
                If StrComp(MyStores(i).StoreName, Adres, CompareMethod.Text) = 0 _
                AndAlso MyStores(i).AccountAddress = "" Then
                    MyStores(i).AccountAddress = Adres
                End If
                If StrComp(MyStores(i).AccountAddress, Adres, CompareMethod.Text) = 0 Then
                    Return MyStores(i)
                End If
            Next
            Return Nothing
        Catch ex As Exception
            LogError(ex, "GetAccStore")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' One store as read by LogAllStoresAndAccounts; AccountID stays -1 when the store's account ID
    ''' was absent or not numeric.
    ''' </summary>
    Friend Class ActiveStore
        Friend StoreName As String
        Friend StoreType As String
        Friend IsDefaultStore As Boolean
        Friend AccountName As String
        Friend AccountID As Integer = -1
        Friend AccountAddress As String
        Friend AccountExchangeName As String
        Friend StoreID As String
        Friend StoreIDHashcode As Integer
        Friend StorePath As String
        Friend IsExchange As Boolean
        Friend ExchangeIsCached As Boolean
        Friend ExchangeIsArchive As Boolean
        Friend IsHotmail As Boolean
    End Class

    ''' <summary>
    ''' One mail account as kept in AllAccounts; ID starts at -1 and is replaced by the Redemption
    ''' account ID.
    ''' </summary>
    Friend Class ActiveAccount
        Friend Name As String
        Friend ID As Integer = -1
        Friend AccountType As String
        Friend IsDefaultAccount As Boolean
        Friend SMTPAddress As String
        Friend IsExchange As Boolean
        Friend ExchangeName As String
        Friend IsCached As Boolean
        Friend IsArchive As Boolean
        Friend IsHotmail As Boolean
        Friend StorePath As String
        Friend StoreID As String
        Friend StoreIDHashcode As Integer
    End Class

    ''' <summary>
    ''' Returns the EntryID of the store an account delivers to, read from the property its account
    ''' type exposes. LDAP, MAPI, other and unknown types give an empty string, as does any failure,
    ''' which is logged.
    ''' </summary>
    Private Function GetStoreID(ByVal Accnt As Redemption.RDOAccount) As String
        Try
            Select Case Accnt.AccountType
                Case Redemption.rdoAccountType.atEAS
                    Return CType(Accnt, Redemption.RDOEASAccount).DeliverToStore.EntryID
                Case Redemption.rdoAccountType.atExchange
                    Return CType(Accnt, Redemption.RDOExchangeAccount).PrimaryStore.EntryID
                Case Redemption.rdoAccountType.atHTTP
                    Return CType(Accnt, Redemption.RDOHTTPAccount).Store.EntryID
                Case Redemption.rdoAccountType.atIMAP
                    Return CType(Accnt, Redemption.RDOIMAPAccount).Store.EntryID
                Case Redemption.rdoAccountType.atLDAP
                    Return ""
                Case Redemption.rdoAccountType.atMAPI
                    Return ""
                Case Redemption.rdoAccountType.atOther
                    Return ""
                Case Redemption.rdoAccountType.atPOP3
                    Return CType(Accnt, Redemption.RDOPOP3Account).DeliverToStore.EntryID
                Case Redemption.rdoAccountType.atPST
                    Return CType(Accnt, Redemption.RDOPSTAccount).Store.EntryID
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            LogError(ex, "GetStoreID")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the account's SMTP address through the property of its type: the Email property for
    ''' EAS and the user's SMTP address for Exchange. PST, LDAP, MAPI and other types give an empty
    ''' string, which keeps them out of AllAccounts. A Nothing account fails on AccountType and also
    ''' gives an empty string after logging.
    ''' </summary>
    Private Function GetSMTPAddress(ByVal Accnt As Redemption.RDOAccount) As String
        Try
            Select Case Accnt.AccountType
                Case Redemption.rdoAccountType.atEAS
                    Return CType(Accnt, Redemption.RDOEASAccount).Email
                Case Redemption.rdoAccountType.atExchange
                    Return CType(Accnt, Redemption.RDOExchangeAccount).User.SMTPAddress
                Case Redemption.rdoAccountType.atHTTP
                    Return CType(Accnt, Redemption.RDOHTTPAccount).SMTPAddress
                Case Redemption.rdoAccountType.atIMAP
                    Return CType(Accnt, Redemption.RDOIMAPAccount).SMTPAddress
                Case Redemption.rdoAccountType.atLDAP
                    Return ""
                Case Redemption.rdoAccountType.atMAPI
                    Return ""
                Case Redemption.rdoAccountType.atOther
                    Return ""
                Case Redemption.rdoAccountType.atPOP3
                    Return CType(Accnt, Redemption.RDOPOP3Account).SMTPAddress
                Case Redemption.rdoAccountType.atPST
                    Return ""
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            LogError(ex, "GetSMTPAddress")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Only EAS and Exchange accounts yield an OST path here; every other type gives an empty
    ''' string.
    ''' </summary>
    Private Function GetAccountPath(ByVal Accnt As Redemption.RDOAccount) As String
        Try
            If Accnt Is Nothing Then Return ""
            Select Case Accnt.AccountType
                Case Redemption.rdoAccountType.atEAS
                    Return CType(Accnt, Redemption.RDOEASAccount).OstPath
                Case Redemption.rdoAccountType.atExchange
                    Return CType(Accnt, Redemption.RDOExchangeAccount).PrimaryStore.OstPath
                Case Redemption.rdoAccountType.atHTTP
                    Return ""
                Case Redemption.rdoAccountType.atIMAP
                    Return ""
                Case Redemption.rdoAccountType.atLDAP
                    Return ""
                Case Redemption.rdoAccountType.atMAPI
                    Return ""
                Case Redemption.rdoAccountType.atOther
                    Return ""
                Case Redemption.rdoAccountType.atPOP3
                    Return ""
                Case Redemption.rdoAccountType.atPST
                    Return ""
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            LogError(ex, "GetAccountPath")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Tries the path sources in a fixed order and returns the first non-empty one. The order is
    ''' the OST path of a primary Exchange mailbox, that of a delegate mailbox read through the
    ''' public folders store type, that of either through the general Exchange store type, then the
    ''' PST path, and finally the OST path of the plain store. A cast or property that does not fit
    ''' the store throws, and the catch moves on to the next attempt. Only StoreKind is read outside
    ''' a Try, so a failure there reaches the caller.
    ''' </summary>
    Private Function GetStorePath(ByVal RStore As Redemption.RDOStore) As String
        Dim MyPath As String = ""
        Dim MyCase As String = "a"
        If RStore.StoreKind = Redemption.TxStoreKind.skPrimaryExchangeMailbox Then
            Try
                MyCase &= "b"
                MyPath = CType(RStore, Redemption.RDOExchangeMailboxStore).OstPath
            Catch ex As Exception
                MyCase &= "c"
                MyPath = ""
            End Try
        End If

        If MyPath <> "" Then
            Return MyPath
        End If

        If RStore.StoreKind = Redemption.TxStoreKind.skDelegateExchangeMailbox Then
            Try
                MyCase &= "d"
                MyPath = CType(RStore, Redemption.RDOExchangePublicFoldersStore).OstPath
            Catch ex As Exception
                MyCase &= "e"
                MyPath = ""
            End Try
        End If

        If MyPath <> "" Then
            Return MyPath
        End If

        If MyPath = "" AndAlso (RStore.StoreKind = Redemption.TxStoreKind.skPrimaryExchangeMailbox _
        Or RStore.StoreKind = Redemption.TxStoreKind.skDelegateExchangeMailbox) Then
            Try
                MyCase &= "f"
                MyPath = CType(RStore, Redemption.RDOExchangeStore).OstPath
            Catch ex As Exception
                MyCase &= "g"
                MyPath = ""
            End Try
        End If

        If MyPath <> "" Then
            Return MyPath
        End If

        Try
            MyCase &= "h"
            MyPath = CType(RStore, Redemption.RDOStore).pstpath
        Catch ex As Exception
            MyCase &= "i"
            MyPath = ""
        End Try

        If MyPath <> "" Then
            Return MyPath
        End If

        Try
            MyCase &= "j"
            If MyPath = "" Then MyPath = CType(RStore, Redemption.RDOStore).ostpath
        Catch ex As Exception
            MyCase &= "k"
            MyPath = ""
        End Try
        Return MyPath

    End Function

    ''' <summary>
    ''' Uses the PST path first and the OST path when that is empty; Like with an empty pattern
    ''' matches only the empty string.
    ''' </summary>
    Private Function RAccPath(ByVal RAcc As Redemption.RDOAccount) As String
        Dim MyRAccPath As String
        Try
            MyRAccPath = RAccPstPath(RAcc)
            If MyRAccPath Like "" Then MyRAccPath = RAccOstPath(RAcc)
            Return MyRAccPath
        Catch ex As Exception
            LogError(ex, "RAccPath")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string when the account has no delivery folder, which guards the
    ''' DeliverToStore access below; errors also give an empty string, without logging.
    ''' </summary>
    Private Function RAccPstPath(ByVal RAcc As Redemption.RDOAccount) As String
        Try
            If RAcc Is Nothing Then Return ""
            If Not ContainsDeliverToFolder(RAcc) Then Return ""
            Return RAcc.DeliverToStore.PstPath
        Catch
            Return ""
        End Try
    End Function

    Private Function RAccOstPath(ByVal RAcc As Redemption.RDOAccount) As String
        Try
            If RAcc Is Nothing Then Return ""
            If Not ContainsDeliverToFolder(RAcc) Then Return ""
            Return RAcc.DeliverToStore.OstPath
        Catch
            Return ""
        End Try
    End Function

    Private Function RAccName(ByVal RAcc As Redemption.RDOAccount) As String
        Try
            If RAcc Is Nothing Then Return ""
            If Not ContainsDeliverToFolder(RAcc) Then Return ""
            Return RAcc.DeliverToStore.Name
        Catch ex As Exception
            LogError(ex, "RAccName")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Uses the root folder's StoreID rather than the store EntryID; the result is empty when the
    ''' delivery folder or the root folder is missing.
    ''' </summary>
    Private Function RAccStoreID(ByVal RAcc As Redemption.RDOAccount) As String
        Try
            If RAcc Is Nothing Then Return ""
            If Not ContainsDeliverToFolder(RAcc) Then Return ""
            If RAcc.DeliverToStore.RootFolder Is Nothing Then Return ""
            Return RAcc.DeliverToStore.RootFolder.StoreID
        Catch ex As Exception
            LogError(ex, "RAccStoreID")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reports whether the account's delivery store is the default store; the result is False when
    ''' there is no delivery folder or reading fails.
    ''' </summary>
    Private Function RAccDefault(ByVal RAcc As Redemption.RDOAccount) As Boolean
        'hmmm, deze verandert evenals ActiveStore(j) telkens tussendoor bij wijziging E-mail-profiel
        Try
            If RAcc Is Nothing Then Return False
            If Not ContainsDeliverToFolder(RAcc) Then Return False
            Return RAcc.DeliverToStore.Default
        Catch ex As Exception
            LogError(ex, "RAccDefault")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True only when the delivery folder has a store with a non-empty EntryID.
    ''' </summary>
    Private Function ContainsStore_EntryID(ByVal RAcc As Redemption.RDOAccount) As Boolean
        Try
            If RAcc Is Nothing Then Return False
            If Not ContainsDeliverToFolder(RAcc) Then Return False
            If RAcc.DeliverToFolder.Store Is Nothing Then Return False
            If RAcc.DeliverToFolder.Store.EntryID = "" Then Return False
            Return True
        Catch ex As Exception
            LogError(ex, "ContainsStore_EntryID")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reading DeliverToFolder can throw as well as return Nothing; both count as having no
    ''' delivery folder, and each RAcc helper above checks this first.
    ''' </summary>
    Private Function ContainsDeliverToFolder(ByVal RAcc As Redemption.RDOAccount) As Boolean
        'In geval van Exchange-store de Exchange-store nog niet geactiveerd
        Try
            If RAcc.DeliverToFolder Is Nothing Then Return False
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps an Exchange address to its SMTP address. For Exchange accounts, the input is compared,
    ''' ignoring case, with ExchangeName (the current user address read in LogAllStoresAndAccounts),
    ''' and the account's SMTPAddress is returned on a match. For other accounts a match returns the
    ''' input itself, and with no match or on an error the input is returned unchanged.
    ''' </summary>
    Public Function GetValidAddress(ByVal MailAddress As String) As String
        Try
            For i As Integer = 0 To AllAccounts.Count - 1
                If AllAccounts(i).IsExchange Then
                    If StrComp(AllAccounts(i).ExchangeName, MailAddress, CompareMethod.Text) = 0 Then
                        Return AllAccounts(i).SMTPAddress
                    End If
                Else
                    If StrComp(AllAccounts(i).SMTPAddress, MailAddress, CompareMethod.Text) = 0 Then Return MailAddress
                End If
            Next
            Return MailAddress
        Catch ex As Exception
            LogError(ex, "GetValidAddress")
            Return MailAddress
        End Try
    End Function

    ''' <summary>
    ''' Returns the session store with exactly this EntryID. When none matches or the search fails,
    ''' the default store is returned instead, or Nothing if that lookup fails too.
    ''' </summary>
    Public Function GetStore(ByVal Store_ID As String) As Redemption.RDOStore
        Try
            For intS As Integer = 1 To RDO_S.Stores.Count
                If RDO_S.Stores.Item(intS).EntryID = Store_ID Then
                    Return RDO_S.Stores.Item(intS)
                End If
            Next
            Dim aantal As Integer = RDO_S.Stores.Count
            Return GetDefaultStore()
        Catch ex As Exception
            LogError(ex, "GetStore")
            Return GetDefaultStore()
        End Try
    End Function

    Public Function GetDefaultStore() As Redemption.RDOStore
        Try
            Return RDO_S.Stores.DefaultStore
        Catch ex As Exception
            LogError(ex, "GetDefaultStore")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Logs the SMTP address of the first account in mail order, the same account
    ''' LogAllStoresAndAccounts marks as default.
    ''' </summary>
    Public Sub LogDefaultAccount()
        Try
            Dim MyAcc As String = RDO_S.Accounts.GetOrder(Redemption.rdoAccountCategory.acMail).Item(1).CurrentUser.SMTPAddress
            LogValue("Redemption Default Account", MyAcc)
        Catch ex As Exception
            LogLog("Redemption Default Account could not be determined")
        End Try
    End Sub

    ''' <summary>
    ''' Returns IsExchange of the first account whose SMTP address equals the input, ignoring case;
    ''' empty or unknown addresses give False.
    ''' </summary>
    Friend Function IsExchangeAccount(ByVal AccountAddress As String) As Boolean
        Try
            If AccountAddress = "" Then Return False
            Dim sc As Integer
            For sc = 0 To AllAccounts.Count - 1
                If StrComp(AllAccounts(sc).SMTPAddress, AccountAddress, CompareMethod.Text) = 0 Then
                    Return AllAccounts(sc).IsExchange
                End If
            Next
            Return False
        Catch ex As Exception
            LogError(ex, "IsExchangeAccount")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when any Exchange account with this SMTP address, compared ignoring case, is not
    ''' cached.
    ''' </summary>
    Friend Function IsNonCachedExchangeAccount(ByVal MailAddress As String) As Boolean
        Try
            For sc As Integer = 0 To AllAccounts.Count - 1
                If AllAccounts(sc).IsExchange _
                        AndAlso StrComp(AllAccounts(sc).SMTPAddress, MailAddress, CompareMethod.Text) = 0 _
                        AndAlso Not AllAccounts(sc).IsCached Then Return True
            Next
            Return False
        Catch ex As Exception
            LogError(ex, "IsNonCachedExchangeAccount")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens the temporary PST in the session and records its store ID in pSaveSentStoreID. The
    ''' target folder is the first existing one of Documents\Outlook Files, the local application
    ''' data Outlook folder and the profile's Local Settings path; Documents\Outlook Files is
    ''' created when none exists. The PST is copied from the application folder only when no copy is
    ''' there yet, so an existing file and its contents are reused.
    ''' </summary>
    Friend Sub AddMailToFileStore()
        Try
            Dim OutlookFilesFld As String = GetDir(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), True) & "Outlook Files"
            If Not IO.Directory.Exists(OutlookFilesFld) Then OutlookFilesFld = GetDir(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), True) & "Microsoft\Outlook"
            If Not IO.Directory.Exists(OutlookFilesFld) Then OutlookFilesFld = GetDir(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), True) & "Local Settings\Application Data\Outlook"
            If Not IO.Directory.Exists(OutlookFilesFld) Then
                OutlookFilesFld = GetDir(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), True) & "Outlook Files"
                If Not IO.Directory.CreateDirectory(OutlookFilesFld).Exists Then
                    ' These failures are logged with their own codes, -660 and -661, and leave the
                    ' session unchanged.
                    LogError("Directory '" & OutlookFilesFld & "' could not be created. Cannot add MailToFileTempStore", -660)
                    Exit Sub
                End If
            End If
            OutlookFilesFld = GetDir(OutlookFilesFld, True)

            'If not yet existent, copy 'MailToFileTempStorage.pst' from application path to 'Outlook Files' directory!:
            Dim S1 As String = OutlookFilesFld & M2FTempStore
            If Not IO.File.Exists(S1) Then
                Dim S2 As String = AppDomain.CurrentDomain.BaseDirectory & M2FTempStore
                If Not IO.File.Exists(S2) Then
                    LogError("File '" & S2 & "' not found. Cannot added MailToFileTempStore", -661)
                    Exit Sub
                End If
                IO.File.Copy(S2, S1)
            End If

            ' pSaveSentStoreID comes from the IPM root folder of the newly added store; an empty
            ' value is logged as not added.
            pSaveSentStoreID = RDO_S.Stores.AddPSTStore(S1).IPMRootFolder.StoreID
            If pSaveSentStoreID <> "" Then
                LogLog(">> MailToFileStore added")
            Else
                LogLog(">> MailToFileStore NOT added!!")
            End If
        Catch ex As Exception
            LogError(ex, "AddMailToFileStore")
        End Try

    End Sub

    ''' <summary>
    ''' Removes the first MyStores entry whose path ends in the temporary PST name, both from the
    ''' session and from MyStores. Exit Sub right after RemoveAt keeps the index loop from running
    ''' on the shortened list. pSaveSentStoreID is cleared whether or not such a store was found,
    ''' unless an error occurs.
    ''' </summary>
    Friend Sub RemoveMailToFileStore()
        Try
            Dim storeID As String = ""
            For i As Integer = 0 To MyStores.Count - 1
                If MyStores(i).StorePath <> "" AndAlso MyStores(i).StorePath.EndsWith(M2FTempStore) Then
                    storeID = MyStores(i).StoreID
                    For Each Store As Redemption.RDOStore In RDO_S.Stores
                        If Store.EntryID = storeID Then
                            Store.Remove()
                            MyStores.RemoveAt(i)
                            pSaveSentStoreID = ""
                            LogLog(">> MailToFileStore removed")
                            Exit Sub
                        End If
                    Next
                End If
            Next
            pSaveSentStoreID = ""
        Catch ex As Exception
            LogError(ex, "RemoveMailToFileStore")
        End Try
    End Sub

    ''' <summary>
    ''' Releases an M2F_Mail in a fixed order: first its inner objects, then a full garbage
    ''' collection, then Dispose, and finally the caller's variable is set to Nothing through ByRef.
    ''' </summary>
    Friend Sub KillM2F_Mail(ByRef EMail As M2F_Mail)
        Try
            If EMail IsNot Nothing Then
                EMail.KillAllObjects()
            End If
            CollectGarbage()
            If EMail IsNot Nothing Then EMail.Dispose()
            EMail = Nothing
        Catch ex As Exception
            LogError(ex, "KillM2F_Item")
        End Try
    End Sub

    ''' <summary>
    ''' Releases the COM wrapper and clears the caller's reference. A Nothing or non-COM argument
    ''' makes ReleaseComObject throw, which is ignored, so obj keeps its value.
    ''' </summary>
    Friend Sub KillObject(ByRef obj As Object, Optional ByVal DoGarbage As Boolean = False)
        Try
            Try
                System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
                obj = Nothing
            Catch e As Exception
                'obj was kennelijk niet gevuld
            End Try
            If DoGarbage Then CollectGarbage()
        Catch ex As Exception
            LogError(ex, "KillObject [Object]")
        End Try
    End Sub

    ''' <summary>
    ''' The typed overloads return early for Nothing, which also skips the optional collection.
    ''' After release, other variables that hold the same wrapper may no longer be usable.
    ''' </summary>
    Friend Sub KillObject(ByRef MIObject As Outlook.MailItem, Optional ByVal DoGarbage As Boolean = False)
        Try
            Try
                If MIObject Is Nothing Then Exit Sub
                System.Runtime.InteropServices.Marshal.ReleaseComObject(MIObject)
                MIObject = Nothing
            Catch e As Exception
                'obj was kennelijk niet gevuld
            End Try
            If DoGarbage Then CollectGarbage()
        Catch ex As Exception
            LogError(ex, "KillObject [olMail]")
        End Try
    End Sub

    Friend Sub KillObject(ByRef RIObject As Outlook.ReportItem, Optional ByVal DoGarbage As Boolean = False)
        Try
            Try
                If RIObject Is Nothing Then Exit Sub
                System.Runtime.InteropServices.Marshal.ReleaseComObject(RIObject)
                RIObject = Nothing
            Catch e As Exception
                'obj was kennelijk niet gevuld
            End Try
            If DoGarbage Then CollectGarbage()
        Catch ex As Exception
            LogError(ex, "KillObject [Report]")
        End Try
    End Sub

    Friend Sub KillObject(ByRef MeetObject As Outlook.MeetingItem, Optional ByVal DoGarbage As Boolean = False)
        Try
            Try
                If MeetObject Is Nothing Then Exit Sub
                System.Runtime.InteropServices.Marshal.ReleaseComObject(MeetObject)
                MeetObject = Nothing
            Catch e As Exception
                'obj was kennelijk niet gevuld
            End Try
            If DoGarbage Then CollectGarbage()
        Catch ex As Exception
            LogError(ex, "KillObject [Meeting]")
        End Try
    End Sub

    Friend Sub KillObject(ByRef RDOObject As Redemption.RDOMail, Optional ByVal DoGarbage As Boolean = False)
        Try
            Try
                If RDOObject Is Nothing Then Exit Sub
                System.Runtime.InteropServices.Marshal.ReleaseComObject(RDOObject)
                RDOObject = Nothing
            Catch e As Exception
                'obj was kennelijk niet gevuld
            End Try
            If DoGarbage Then CollectGarbage()
        Catch ex As Exception
            LogError(ex, "KillObject [RDO]")
        End Try
    End Sub

    ''' <summary>
    ''' The second Collect reclaims objects whose finalizers ran during WaitForPendingFinalizers,
    ''' which frees released COM wrappers; DoEvents then processes pending window messages on this
    ''' thread.
    ''' </summary>
    Friend Sub CollectGarbage()
        Try
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            System.GC.Collect()
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            LogError(ex, "CollectGarbage")
        End Try
    End Sub

    ''' <summary>
    ''' Reading Saved throws when the underlying item is gone, and that exception is the signal; a
    ''' Nothing argument also gives False.
    ''' </summary>
    Friend Function ItemStillExists(m2f As M2F_Mail) As Boolean
        'Vraag gesteld nadat is teruggekeerd vanuit de BackUpCheck().
        'In dat geval kan het mailbericht intussen verwijderd zijn.
        Try
            Dim Dummy As Boolean = m2f.Saved
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rejects empty strings, strings starting with '/o' in any case, and strings lacking '@' or
    ''' '.'; the MailAddress constructor then rejects the rest by throwing. Example: a string with
    ''' '@' but no dot is refused before parsing.
    ''' </summary>
    Friend Function IsValidEmailFormat(ByVal s As String) As Boolean
        Try
            If s = "" Then Return False
            If s.ToLower.StartsWith("/o") Then Return False
            If Not (s.Contains("@") And s.Contains(".")) Then Return False
            Dim Dummy As New System.Net.Mail.MailAddress(s)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Mail2File uses AlreadySent when the caller passes no status.
    ''' </summary>
    Public Enum SendStatus
        AlreadySent
        NormalSent
        BackupSent
    End Enum

    ''' <summary>
    ''' Saves only items whose Saved flag is False. When the Outlook save throws, the same mail is
    ''' saved through its Redemption object instead, and a failure there is logged with Extra as
    ''' context.
    ''' </summary>
    Friend Sub SaveMailItem(ByRef m2f As M2F_Mail, ByVal Extra As String)
        Try
            If m2f.OLItem.Saved Then
                LogLog("[MailItem NOT saved because Saved=True / " & Extra & "]")
            Else
                Try
                    m2f.OLItem.Save()
                    LogLog("[MailItem saved 2 / " & Extra & "]")
                Catch e1 As Exception
                    m2f.oRDOMail.SaveAs("", 4)
                    LogLog("[MailItem saved via RDO 2 / " & Extra & "]")
                End Try
            End If
        Catch ex As Exception
            LogError(ex, "[SaveMailItem 2 / " & Extra & "]")
        End Try
    End Sub

    ''' <summary>
    ''' Same Saved check as SaveMailItem but without a Redemption fallback, so a failing save is
    ''' only logged.
    ''' </summary>
    Friend Sub SaveReportItem(ByRef OLItem As Outlook.ReportItem, ByVal Extra As String)
        Try
            If OLItem.Saved Then
                LogLog("[ReportItem NOT saved because Saved=True / " & Extra & "]")
            Else
                OLItem.Save()
                LogLog("[ReportItem saved / " & Extra & "]")
            End If
        Catch ex As Exception
            LogError(ex, "[ReportMailItem / " & Extra & "]")
        End Try
    End Sub

    ''' <summary>
    ''' Meeting items follow the same rule as report items: skipped when already saved, and only
    ''' logged when the save fails.
    ''' </summary>
    Friend Sub SaveMeetingItem(ByRef OLItem As Outlook.MeetingItem, ByVal Extra As String)
        Try
            If OLItem.Saved Then
                LogLog("[MeetingItem NOT saved because Saved=True / " & Extra & "]")
            Else
                OLItem.Save()
                LogLog("[MeetingItem saved / " & Extra & "]")
            End If
        Catch ex As Exception
            LogError(ex, "[MeetingItem / " & Extra & "]")
        End Try
    End Sub

End Module
