' Runs the add-in's life cycle inside Outlook. RunStartup fixes language and XML settings, checks
' bitness and licence, and calls AddinConnect, which registers the temp sent-mail folder and works
' off items left in it; it then tracks open explorers and inspectors in lists held by
' PublicValues.MainAddIn. At run time, RunItemSend, RunItemAdd, RunNewInspector and M2FClick hand
' mail items to Mail2File or Phase4 for filing, matching each item to a registry record by a
' stored ID or a subject/receiver search. Shared busy flags keep these handlers from running
' inside each other. AddInDisconnect closes inspectors and releases objects through
' OutlookAfsluiten and ZetVanAllesUit. Many methods append letters to a local flow string and log
' it on exit, which shows how far a call got.
Imports System.Windows.Forms
Imports System.Threading
Imports System.Globalization
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports M2FRoutines
Imports System.Text


Module AddInCode
    ''' <summary>
    ''' Read only in RunNewInspector, where True makes MakeNewIInsp run in startup mode and skip the
    ''' parent-mail lookup; nothing in this module sets it.
    ''' </summary>
    Friend pStartupRunning As Boolean = False 'ThisAddin_Startup is running when Outlook is started

    ''' <summary>
    ''' The order of steps matters: language and registry fixes come before DetermineLanguage, and
    ''' AddinConnect comes before the explorer count. The update check, auto-archive and interactor
    ''' only run when explorers are open. All steps share one Try, so any exception that escapes a
    ''' step shows its raw message and skips every step after it.
    ''' </summary>
    Friend Sub RunStartup()
        ' Only explorers with a non-Nothing CommandBars are counted. Zero means Outlook was opened
        ' without a main window, for example for a double-clicked .msg file. That case turns off
        ' the update check, auto-archive and the interactor, and sends the first inspector down
        ' the single-message path.
        Dim NumOfExplorers As Integer = 0
        Try
            PublicValues.InitRegEnLan()
            MailToFilePad.pSpecialLogDir = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "LogFolder") 'i.v.m. Startup-logging

            ' Both checks may copy a value from the .DEFAULT user hive into the current user's
            ' settings. They run before DetermineLanguage so that the language is chosen from the
            ' corrected values.
            CheckLanguage()
            CheckSaveXml()

            If LanReg.LAN IsNot Nothing Then
                LanReg.LAN.DetermineLanguage() 'needed in ResStrings during startup just before and after Connect
            End If

            ' SignTo and SignFrom are read with False. A result of "?" is replaced by a fixed
            ' default ("^" for pSignTo, "_" for pSignFrom), so after this block neither global
            ' holds "?".
            PublicValues.pSignTo = PublicValues.SignTo(False) 'global variable
            PublicValues.pSignFrom = PublicValues.SignFrom(False) 'global variable


            If PublicValues.pSignTo = "?" Then
                PublicValues.pSignTo = "^" 'global 
            End If

            If PublicValues.pSignFrom = "?" Then
                PublicValues.pSignFrom = "_" 'global variable
            End If

            Dim MyM2F_MailMeta As mcInterface.FCMeta
            ' NoSave can only switch pDontSave on; when the setting is absent or false the field
            ' keeps the value it already had.
            If INIRegistryLib.M2FRegSetting("NoSave") Then PublicValues.pDontSave = True
            ' When SkipBitness is "true" (case-insensitive), pBitnessCheck becomes True without
            ' any test. Otherwise DoBitnessCheck runs and RDO_S.ProfileName is read as a probe. If
            ' the read succeeds, pBitnessCheck is set to True, overriding what DoBitnessCheck
            ' returned, so only an exception leaves it False. The exception is logged.
            If INIRegistryLib.GetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "SkipBitness").ToLower = "true" Then
                PublicValues.pBitnessCheck = True
            Else
                Try
                    '64-bits experiments (because RDO_S object is necessary for displayname and secondary returnfolders)
                    PublicValues.pBitnessCheck = M2F_Controller.DoBitnessCheck(PublicValues.MainAddIn.MyOutlookBitness)
                    Dim zz As String = FolderManipulation.RDO_S.ProfileName
                    PublicValues.pBitnessCheck = True
                Catch ex As System.Exception
                    PublicValues.pBitnessCheck = False
                    PublicValues.LogError(ex, "Bitness Check")
                End Try
            End If

            ' Store and account logging uses the RDO session, so it runs only when the bitness
            ' check passed.
            If PublicValues.pBitnessCheck Then
                Call M2FMain.LogAllStoresAndAccounts()
            End If

            M2FMain.LogDefaultAccount() 'inclusief pDefaultAccountInfo

            PublicValues.LogValue("DefAcntInfo", M2FMain.DefaultAccountInfo())
            ' MaxLoops defaults to "10" when the Settings key is absent.
            PublicValues.pMaxLoops = LanReg.REG.RegINIValue(IReg.RegKey.Settings, "MaxLoops", "10")
            PublicValues.LogValue("GetOLExplorers.Count", PublicValues.MainAddIn.GetOLExplorers(False).Count.ToString)

            ' AddinConnect catches and logs its own exceptions and returns early on failure, so
            ' RunStartup carries on with the explorer count even if the connect did not finish.
            Call AddinConnect()
            If INIRegistryLib.M2FRegHasValues(INIRegistryLib.M2FRegType.MailToFile_EMAIL_INFO) Then
                PublicValues.LogLog("Er staan WEL keys in EMAIL_INFO")
            Else
                PublicValues.LogLog("Er staan GEEN keys in EMAIL_INFO")
            End If

            ' Outlook collections are 1-based, hence the loop from 1 to Count. The CommandBars
            ' filter here is the same as in the loop near the end that registers explorers, so
            ' both loops see the same explorers.
            For explctr As Integer = 1 To PublicValues.MainAddIn.OLInstance.Explorers.Count
                If PublicValues.MainAddIn.OLInstance.Explorers.Item(explctr).CommandBars IsNot Nothing Then
                    PublicValues.LogLog("Found explorer no. " & explctr.ToString & " [" & PublicValues.MainAddIn.OLInstance.Explorers.Item(explctr).Caption & "]")
                    NumOfExplorers += 1
                End If
            Next

            PublicValues.LogValue("ExplCount", NumOfExplorers.ToString)

            Update.REGCheckUpdate()

            If PublicValues.pBitnessCheck Then
                If FolderManipulation.RDO_S Is Nothing Then
                    MsgBox(LanReg.LAN.ResString(43, ILang.ResStringType.RSErrors), MsgBoxStyle.Critical, "MailToFile > RDO Object")
                End If
            End If
            'only when started without opened Window
            If NumOfExplorers > 0 Then
                ' The update and statistics request goes out only with at least one explorer open
                ' and when UpdateChecked reports no check yet. SkipLog is switched off in Finally,
                ' so logging resumes even when GetUpdateInfo throws; the empty Catch ignores any
                ' such error.
                If Not Update.UpdateChecked() Then
                    Dim DefaultAccountInfo As String = M2FMain.DefaultAccountInfo()
                    PublicValues.LogValue("Statistics", "True")
                    Try
                        PublicValues.SkipLog = True
                        Update.GetUpdateInfo(PublicValues.CurrentAppVersion(), DefaultAccountInfo, "")
                        If LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.XLFullVersion Or LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.XLMTFTrial Or LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.XLVNTrial Then
                            ' CheckUpdate is set only for the three listed licence types. Its
                            ' value is the four-digit year followed by the quarter digit. The
                            ' quarter is the first character of (Month+2)/3: month 1 gives 3/3 =
                            ' "1", month 5 gives 2.33… → "2", month 12 gives 4.66… → "4". Taking
                            ' only the first character means the culture's decimal separator never
                            ' reaches the value.
                            INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "CheckUpdate", Format(Now, "yyyy") & ((Now.Month + 2) / 3).ToString.Substring(0, 1), Microsoft.Win32.RegistryValueKind.String)
                        End If
                    Catch
                    Finally
                        PublicValues.SkipLog = False
                    End Try
                Else 'Update Seen
                    PublicValues.LogValue("Statistics", "False-1")
                End If 'Update.UpdateChecked()
            Else 'NumOfExplorers = 0
                PublicValues.LogValue("Statistics", "False-2")
            End If 'NumOfExplorers>0


            Dim NumOfInspectors As Integer = 0

            ' GetOLInspectors(False) may be Nothing; the count then stays 0 and the caption loop
            ' below does not run.
            If PublicValues.MainAddIn.GetOLInspectors(False) IsNot Nothing Then NumOfInspectors = PublicValues.MainAddIn.GetOLInspectors(False).Count
            LogInspectors()
            Dim InspectCaptions As String = ""
            For i17 As Integer = 1 To NumOfInspectors
                InspectCaptions &= PublicValues.MainAddIn.GetOLInspectors(False).Item(i17).Caption & ";"
            Next
            PublicValues.LogValue("Inspector Captions", InspectCaptions)

            'bepaal op basis van aantal inspectors of we ons in het startup-proces bevinden
            If NumOfInspectors > 0 Then
                If NumOfExplorers = 0 Then
                    PublicValues.LogLog("No Explorer and 1 or more Inspectors! Doubleclicked on msg file")
                Else
                    PublicValues.LogLog("Inspector during startup, possibly recovering from Outlook crash")
                End If
                ' DoEvents lets pending window messages be handled before the inspectors are read.
                Application.DoEvents()
                If NumOfExplorers = 0 Then 'dan slechts 1 Inspector (vanwege dubbelklik op msg bestand)
                    PublicValues.pSingleMsgFile = True
                    RunNewInspector(PublicValues.MainAddIn.GetOLInspectors(False).Item(1), 0, 0, Nothing, True, False)
                Else 'meer dan 0 Explorer(s)
                    For ctr As Integer = 1 To NumOfInspectors
                        RunNewInspector(PublicValues.MainAddIn.GetOLInspectors(False).Item(ctr), 0, 0, Nothing, False, True)
                    Next
                End If
            Else
                PublicValues.LogLog("Inspector was started from outside Outlook")
            End If

            If LanReg.REG.UseDB Then
                Call DatabaseController.DBE()
            End If

            'check of AutoArchive automatisch aangezet moet worden
            Dim bAAS As Boolean = False
            If NumOfExplorers > 0 Then
                If INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AutoArchive").ToLower = "true" Then
                    If AutoArchive.GetAASettings.Substring(0, 1) = "1" Then
                        bAAS = True
                    End If
                End If
            End If

            M2FLib.SetResiliencyEtc()
            PublicValues.LogLog("Resiliency Etc set.")

            Dim iaa As Integer = 0
            Dim mtfs As PublicValues.CopyStyle = PublicValues.CopyStyle.CopyPaste
            Dim InteracOutput As String = ""
            ' The meta object is prepared even without explorers, but it is only passed to
            ' RunInteractorNET when an explorer window exists.
            MyM2F_MailMeta = ManyToFile.InitMeta(iaa, mtfs, InteracOutput)
            If NumOfExplorers > 0 Then
                Dim DuringStartup As Boolean = False
                Dim olObject As M2F_Mail = Nothing
                InteropForms.RunInteractorNET(MyM2F_MailMeta, DuringStartup, olObject, "", True)
            End If

            'Reset ribbon icons of opened  explorer(s) to REG.RegLicense value 
            'any opened inspector has same ribbon
            ShowRibbonControls()
            LogOLIInspectors()

            'add explorer window to hwndlist
            For explctr As Integer = 1 To PublicValues.MainAddIn.OLInstance.Explorers.Count
                If PublicValues.MainAddIn.OLInstance.Explorers.Item(explctr).CommandBars IsNot Nothing Then
                    PublicValues.LogLog("Adding explorer no. " & explctr.ToString)
                    ExplorerAddToIExpl(PublicValues.MainAddIn.OLInstance.Explorers(explctr))
                End If
            Next

            'start the AutoSave Timer
            If bAAS Then
                If PublicValues.MainAddIn.GetOLActiveIExplorers(False).Count > 0 Then
                    PublicValues.MainAddIn.GetOLActiveIExplorers(False).Item(0).TimerStarted = True 'default startoption
                    PublicValues.pAutoArchiveAutoSwitch = True
                End If
            End If

            PublicValues.LogValue("pLogString", PublicValues.pLogString)
            PublicValues.LogValue("MailToFile Bitness", PublicValues.pOutlookBitness.ToString)

            ' Runs last, once folders, settings and explorers are set up.
            Call SaveProcedures.MoveAllFromTempToDestination()

        Catch exRSG As System.Exception
            MsgBox(exRSG.Message, MsgBoxStyle.Critical)
        End Try

    End Sub 'RunStartup

    ''' <summary>
    ''' Runs during startup. It checks that OLInstance is an Outlook Application, warns about
    ''' licence expiry, cleans up the ConfigKey value, registers handlers and the temp folder, logs
    ''' add-ins, reads OneDrive and central-database settings, checks drives and decides SaveAsXml.
    ''' With explorers open it also does one pass over the temp folder. Exceptions are logged and
    ''' end the method, and Finally always writes the trace end.
    ''' </summary>
    Friend Sub AddinConnect()
        Try
            Dim a As Integer
            ' a is the warning window in days, from DaysTillExp with a default of 7. It is used in
            ' both directions around the licence expiry date.
            a = CInt(INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "DaysTillExp", "7"))
            ' OLInstance.Class must be olApplication; otherwise the method logs, shows a message
            ' and returns before any handlers are registered.
            If CInt(PublicValues.MainAddIn.OLInstance.Class) <> Microsoft.Office.Interop.Outlook.OlObjectClass.olApplication Then
                PublicValues.LogError("AddInConnect: Class is not Outlook", -7)
                MsgBox("Systemerror JU 1784: The add-in was started, but no reference to Outlook was supplied!")
                Exit Sub
            End If

            PublicValues.LogMethodTrace("AddInConnect", True)

            ' DetermineLanguage runs a second time here, after the language fixes in RunStartup.
            LanReg.LAN.DetermineLanguage() 'run again, because needed in ResStrings during startup after Connect

            Dim ConfigKey As String
            If LanReg.REG.LicenseHasEndDate Then
                Dim DaysLeft As Long
                ' DaysLeft is whole days from now to expiry, and the two branches do not overlap.
                ' With a = 7: a DaysLeft of -3 lies in -7 < d < 0, so resource 21 shows that the
                ' licence has expired. A DaysLeft of 5 lies in 0 ≤ d ≤ 7, so resource 44 announces
                ' the coming expiry. -7 or lower, or 8 and up, shows nothing. ExpDate is formatted
                ' in the UI language culture.
                DaysLeft = DateDiff(DateInterval.Day, Now, LanReg.REG.LicenseExpiryDate)
                Dim ExpDate As String = LanReg.REG.LicenseExpiryDate.ToString("d MMMM yyyy", New CultureInfo(LanguageModule.LanguageUICode))
                If DaysLeft > -a And DaysLeft < 0 Then
                    MsgBox(LanReg.LAN.ResString(21, ILang.ResStringType.RSMsgBoxes, ExpDate), vbInformation, "MailToFileXL")
                ElseIf DaysLeft <= a And DaysLeft >= 0 Then
                    MsgBox(LanReg.LAN.ResString(44, ILang.ResStringType.RSMsgBoxes, ExpDate), vbInformation, "MailToFileXL")
                End If
            End If

            'performs unregister on 64bit Reg-define when ConfigKey<>"" (changes occur in ValidateLicense)
            ConfigKey = LanReg.REG.ConfigKey
            ' An empty ConfigKey is left alone. Otherwise it is deleted depending on the current
            ' licence: for XLVNTrial when it equals the XLMTFTrial or XLFullVersion licence
            ' string, and for XLFullVersion when it equals the XLMTFTrial string. For XLMTFTrial
            ' it is kept. For any other licence it is deleted unconditionally.
            Select Case ConfigKey
                Case ""
                Case Else
                    Select Case LanReg.REG.MailToFileLicense
                        Case M2FRoutines.M2FLicense.TMailToFileLicense.XLVNTrial
                            If ConfigKey = LanReg.REG.LicenseString(M2FRoutines.M2FLicense.TMailToFileLicense.XLMTFTrial) Then
                                INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "ConfigKey")
                            End If
                            If ConfigKey = LanReg.REG.LicenseString(M2FRoutines.M2FLicense.TMailToFileLicense.XLFullVersion) Then
                                INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "ConfigKey")
                            End If
                        Case M2FRoutines.M2FLicense.TMailToFileLicense.XLFullVersion
                            If ConfigKey = LanReg.REG.LicenseString(M2FRoutines.M2FLicense.TMailToFileLicense.XLMTFTrial) Then
                                INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "ConfigKey")
                            End If
                        Case M2FRoutines.M2FLicense.TMailToFileLicense.XLMTFTrial
                        Case Else
                            INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "ConfigKey")
                    End Select
            End Select

            ' Register_Event_Handlers may itself call Register_M2FTemp when the Outbox has items.
            ' With ActionOnSend on and explorers open, the temp folder can then be registered
            ' twice in one connect.
            Call Register_Event_Handlers()


            ' And does not short-circuit, so GetOLExplorers is read even when ActionOnSend is
            ' False.
            If LanReg.REG.ActionOnSend And PublicValues.MainAddIn.GetOLExplorers(False).Count > 0 Then
                Call Register_M2FTemp(False)
            End If

            PublicValues.LogLog("MailToFile is geladen")

            LogAddins()

            ' The OneDrive lookup has its own Try, so a failure only logs and leaves
            ' pOneDriveFolder unchanged. OneDriveCount (default 3) is passed straight to
            ' getOneDriveFolderPath.
            Try
                Dim rf As New ReadFolder
                Dim OneDriveCount As Integer = CInt(INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "OneDriveCount", "3"))
                PublicValues.LogValue("OneDriveCount", OneDriveCount.ToString)
                PublicValues.pOneDriveFolder = rf.getOneDriveFolderPath(OneDriveCount)
                PublicValues.LogValue("OneDriveFolder", PublicValues.pOneDriveFolder)
            Catch ex As System.Exception
                PublicValues.LogError(ex, "ReadFolder class error")
            End Try

            Try
                ' pFlexCentralDB is True only for the text "true" in any case. Any other value,
                ' including an empty one, gives False.
                PublicValues.pFlexCentralDB = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "FlexCentralDB").ToLower = "true"
                PublicValues.LogValue("FlexCentralDB", PublicValues.pFlexCentralDB.ToString)
                PublicValues.pFlexDBConfigFile = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "FlexDBConfigFile", "")
                PublicValues.LogValue("FlexDBConfigFile", PublicValues.pFlexDBConfigFile)
            Catch ex As System.Exception
                PublicValues.LogError(ex, "FlexCentralDB error")
            End Try

            ' The drive list is built from the three root folders and the shortcut folder, plus an
            ' empty fifth argument, and then checked.
            Dim MyDrives As List(Of String) = LocalNetwork.DriveList(LanReg.REG.RootKlPr,
                                                                     LanReg.REG.RootCorr,
                                                                     LanReg.REG.RootFldr,
                                                                     LanReg.REG.ShortcutFolder,
                                                                     "")
            LocalNetwork.CheckDrives(MyDrives)
            If LanReg.REG IsNot Nothing Then
                PublicValues.pSaveAsXml = PublicValues.SaveAsXml()
                PublicValues.LogLog("SaveAsXml = " & PublicValues.pSaveAsXml.ToString)

                ' SaveAsXml is turned off again when the Outlook version is 9 or lower. The user
                ' gets resource 93 and the downgrade is logged.
                If PublicValues.pSaveAsXml Then
                    If PublicValues.GetOLVersion <= 9 Then
                        MsgBox(LanReg.LAN.ResString(93, ILang.ResStringType.RSMsgBoxes),
                           vbExclamation, "MailToFileXL")
                        PublicValues.pSaveAsXml = False
                        PublicValues.LogLog("SaveAsXml = " & PublicValues.pSaveAsXml.ToString & " na usermessage")
                    End If
                End If
            Else
                PublicValues.LogError("REG Is Nothing!!", -11)
            End If

            ' With explorers open the temp folder gets one pass: ProcessUntilEmpty is False and no
            ' messages are shown. ProcessLeftOvers then reports to the user how many items are
            ' still in it, but keeps them (DeleteItems False). The count therefore covers only
            ' what this single pass left behind.
            If PublicValues.MainAddIn.GetOLExplorers(False).Count <> 0 Then 'a non-completed registration is redone in _M2F_ItemAdd

                M2FLib.SetReadingPaneCompose()

                PublicValues.pLocalTempDir = M2FMetaCollect.GetTmpSavedir()

                PublicValues.pUserSettingsDir = M2FMetaCollect.GetUserSettingsDir()
                SaveProcedures.CheckUserSettings()

                ProcessFolder(PublicValues.MainAddIn.GetOLMailTempFolder(), ProcessUntilEmpty:=False, bMsg:=False, Slowdown:=False)

                ProcessLeftOvers(PublicValues.MainAddIn.GetOLMailTempFolder, Melding:=True, DeleteItems:=False)

                CheckReg_EmailInfo(PublicValues.MainAddIn.GetOLMailTempFolder)
            End If

        Catch exRSC As Exception
            PublicValues.LogError("AddInConnect error: " & exRSC.Message, exRSC.HResult)
            Exit Sub
        Finally
            PublicValues.LogMethodTrace("AddInConnect", False)
        End Try


    End Sub
    ''' <summary>
    ''' Shutdown path. The Logger guard allows for a logger that has already gone. The
    ''' active-explorer list is passed True only when it exists. OutlookAfsluiten does the actual
    ''' release before the logger is destroyed. Every exception is swallowed so Outlook can still
    ''' close.
    ''' </summary>
    Friend Sub AddInDisconnect()
        Try

            If PublicValues.Logger IsNot Nothing Then PublicValues.LogMethodTrace("AddInDisconnect", True)
            If PublicValues.Logger IsNot Nothing Then PublicValues.LogLog("After closing screen/before close_outlook")

            If PublicValues.MainAddIn.GetOLActiveIExplorers(False) IsNot Nothing Then
                PublicValues.MainAddIn.GetOLActiveIExplorers(True)
            End If


            Call OutlookAfsluiten()


            PublicValues.DestroyLogger("addindisconnect")
            If PublicValues.MainAddIn.GetOLInspectors(False, False) IsNot Nothing Then
                PublicValues.MainAddIn.GetOLInspectors(True, False)
            End If

        Catch exRSG As System.Exception
            'ignore error
        End Try
    End Sub


    ''' <summary>
    ''' A failure to initialise the status screen is logged instead of thrown.
    ''' </summary>
    Private Sub LoadForms()
        Try
            PublicValues.StScr.Initialize()
        Catch ex As System.Exception
            PublicValues.LogError(ex, "LoadForms > StatusScreen.Initialize")
        End Try
    End Sub

    Private Sub UnloadForms()
        PublicValues.DestroyStScr()
    End Sub


    ''' <summary>
    ''' Looks up the default Outbox of the default store. When it holds items, and ActionOnSend is
    ''' on with explorers open, the temp folder is registered. Finally always calls
    ''' GetOLInspectors(False, True), whether the lookup failed, threw or found nothing.
    ''' </summary>
    Private Sub Register_Event_Handlers()
        Try
            PublicValues.LogMethodTrace("Register_Event_Handlers", True)
            If FolderManipulation.GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox, "", True) Is Nothing Then
                PublicValues.LogError("GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox) Is Nothing !!", -1)
            Else
                If FolderManipulation.GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox, "", True).Items.Count > 0 Then
                    PublicValues.LogLog("Outbox.Items.Count>0")
                    If LanReg.REG.ActionOnSend And PublicValues.MainAddIn.GetOLExplorers(False).Count > 0 Then
                        Call Register_M2FTemp(False)
                    End If
                Else
                    PublicValues.LogLog("Outbox.Items.Count=0")
                End If
            End If

        Catch exc As Exception
            PublicValues.LogError(exc)
        Finally
            PublicValues.MainAddIn.GetOLInspectors(False, True) 'Inspectors (removing) handled in Outlook_NewInspector
            PublicValues.LogMethodTrace("Register_Event_Handlers", False)
        End Try
    End Sub
    ''' <summary>
    ''' Finds the temp subfolder under the Sent Items of the store named by pSaveSentStoreID. When
    ''' it is missing, AddMailToFileStore runs and the lookup is tried once more. The folder is
    ''' stored through GetOLMailTempFolder, and m2fTempRegistered records whether that store call
    ''' left a folder. Only then are the folder's Items handed to GetOLMailToArchiveItems. The flow
    ''' string shows the path: "abdefg" when found at once, "abcdefg" after adding the store; an
    ''' early exit with no explorers logs just "a".
    ''' </summary>
    Friend Sub Register_M2FTemp(UserMsg As Boolean)
        Dim flow As String = "a"
        Try
            PublicValues.LogMethodTrace("Register_M2FTemp", True)
            PublicValues.LogValue("UserMsg", UserMsg.ToString)
            If PublicValues.MainAddIn.GetOLExplorers(False).Count = 0 Then Exit Sub 'No matter with M2F_Temp
            Dim LocTempFldr As Microsoft.Office.Interop.Outlook.MAPIFolder
            LocTempFldr = FolderManipulation.AllocFolder2("MailToFile_temp", FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail, PublicValues.pSaveSentStoreID, True))
            flow &= "b"
            ' A Nothing result from the first lookup is the only trigger for creating the store.
            ' If the second lookup is still Nothing, m2fTempRegistered ends False and no Items are
            ' handed on.
            If LocTempFldr Is Nothing Then
                Call M2FMain.AddMailToFileStore()
                flow &= "c"
                LocTempFldr = FolderManipulation.AllocFolder2("MailToFile_temp", FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail, PublicValues.pSaveSentStoreID, True))
            End If
            PublicValues.MainAddIn.GetOLMailTempFolder(False, LocTempFldr)
            flow &= "d"
            PublicValues.m2fTempRegistered = PublicValues.MainAddIn.GetOLMailTempFolder IsNot Nothing
            PublicValues.LogValue("m2fTempRegistered", PublicValues.m2fTempRegistered.ToString)
            If PublicValues.m2fTempRegistered Then
                PublicValues.MainAddIn.GetOLMailToArchiveItems(False, PublicValues.MainAddIn.GetOLMailTempFolder.Items)
                flow &= "e"
                PublicValues.LogValue("OLMailToArchiveItems.Count", PublicValues.MainAddIn.GetOLMailToArchiveItems(False).Count)
            End If
            flow &= "f"
            flow &= "g"
        Catch ex7 As Exception
            ' Resource 27 is shown only when the caller asked for a user message; the error is
            ' logged either way.
            If UserMsg Then
                MsgBox(LanReg.LAN.ResString(27, ILang.ResStringType.RSCommon), vbExclamation + vbOKOnly, "MailToFileXL")
                PublicValues.LogLog("User message: " & LanReg.LAN.ResString(27, ILang.ResStringType.RSCommon))
            End If
            PublicValues.LogError(ex7)
        Finally
            PublicValues.LogMethodTrace("Register_M2FTemp (" & flow & ")", False)
        End Try
    End Sub

    ''' <summary>
    ''' Works through the folder from last to first, so lower indexes stay valid if items disappear
    ''' while being processed. OLI_List keeps every EntryID handed to ProcessObject, across all
    ''' passes. Without ProcessUntilEmpty there is one pass. With it, passes repeat while the folder
    ''' still held items at the start of the pass, up to MaxProcess (default 10) passes.
    ''' </summary>
    Friend Sub ProcessFolder(ByRef fol As Microsoft.Office.Interop.Outlook.MAPIFolder, Optional ProcessUntilEmpty As Boolean = False,
                                 Optional bMsg As Boolean = True,
                                 Optional Slowdown As Boolean = False)
        Dim OLMailItem As Object = Nothing
        Try
            PublicValues.LogMethodTrace("ProcessFolder", True)
            Dim ItemCount As Integer
            Dim OLI_List As List(Of String)
            If fol Is Nothing Then
                PublicValues.LogLog("No folder present to process", CLogger.LogCommandType.ValueTrace_Command)
                Exit Sub
            Else
                Dim LoopCount As Integer = 1
                OLI_List = New List(Of String)
                Dim EntryID As String
                Do
                    ItemCount = fol.Items.Count
                    PublicValues.LogValue("Loop " & LoopCount.ToString & " - ProcessFolder->fol.Items.Count", ItemCount.ToString)
                    For ctr As Integer = ItemCount To 1 Step -1
                        OLMailItem = fol.Items(ctr)
                        EntryID = TryCast(OLMailItem, Microsoft.Office.Interop.Outlook.MailItem).EntryID
                        ' An item seen before is not processed again, so one that cannot be filed,
                        ' for example because its save was cancelled, is not retried. When it is
                        ' the only item left, the pass ends and ProcessUntilEmpty is cleared so
                        ' the Do loop stops too.
                        If OLI_List.Contains(EntryID) Then
                            'Prevent loops (possibly caused by cancelling save)
                            If ItemCount = 1 Then
                                ProcessUntilEmpty = False
                                Exit For
                            Else
                                Continue For
                            End If
                        Else
                            OLI_List.Add(EntryID)
                        End If
                        ProcessObject(OLMailItem, bMsg, Slowdown)
                    Next ctr 'top to bottom
                    ' Worked example with two items that stay in the folder: pass 1 processes both
                    ' and ItemCount is 2, so LoopCount becomes 2. Later passes skip both as
                    ' already seen. After pass 10 LoopCount is 11, which fails the While test. A
                    ' folder found empty at the start of a pass exits at once.
                    If ProcessUntilEmpty Then
                        If ItemCount > 0 Then
                            LoopCount += 1
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop While LoopCount <= CInt(LanReg.REG.RegINIValue(IReg.RegKey.Settings, "MaxProcess", "10"))
            End If

        Catch ex As Exception
            PublicValues.LogError(ex)
        Finally
            If OLMailItem IsNot Nothing Then OLMailItem = Nothing
            PublicValues.LogMethodTrace("ProcessFolder", False)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when the item is mail, its ID is in the registry, an M2F_Mail can be
    ''' built, an ID exists (or is recovered by SearchRegistry) and Phase4 succeeds. Non-mail, an
    ''' unknown ID, a failed Make, a missing ID, a Phase4 failure or any exception give False.
    ''' aRemoveFromOL reports back whether the item should leave Outlook, and RunItemAdd uses the
    ''' result to decide whether to sweep the temp folder.
    ''' </summary>
    Friend Function ProcessObject(ByRef Obj As Object, Optional bMsg As Boolean = True, Optional Slowdown As Boolean = False, Optional ByRef aRemoveFromOL As Boolean = False) As Boolean
        Dim oldID As Long
        Dim MyItem As M2F_Mail
        Try
            PublicValues.LogMethodTrace("ProcessObject", True)
            Dim Retval As Boolean = True
            If Not ControleModule.IsEmail(Obj) Then 'Controle of voorwaarden opslaan vervuld zijn
                PublicValues.LogValue("IsEmail(Obj)", "False")
                Return False
            Else
                PublicValues.LogValue("IsEmail(Obj)", "True")
            End If

            ' SlowdownTime is in milliseconds (default 1000). DoEvents before and after the sleep
            ' keeps the UI responsive while waiting.
            If Slowdown Then
                Application.DoEvents()
                Thread.Sleep(CLng(LanReg.REG.RegINIValue(IReg.RegKey.Settings, "SlowdownTime", "1000")))
                Application.DoEvents()
                PublicValues.LogLog("After slowdown")
            End If

            PublicValues.LogValue("OLMail_getID(Obj)", UserPropsModule.OLMail_getID(Obj).ToString)
            If ExternalDataModule.InReg(UserPropsModule.OLMail_getID(Obj)) Then
                PublicValues.LogValue("InReg(OLMail_getID(Obj))", "True")

                MyItem = New M2F_Mail
                If Not MyItem.Make(Obj, False) Then
                    PublicValues.LogLog("Maken M2F-Item mislukt!")
                    Return False
                End If

                ' An item without the ID user property gets one from SearchRegistry, which returns
                ' -1 when no record matches. existsID is checked right after, so an item that is
                ' still unidentified stops here.
                If Not UserPropsModule.OLMail_existsID(Obj) Then
                    PublicValues.LogLog("OLMail_existsID(Obj) = False --> Search Registry")
                    'In this part the UserProps are handled
                    oldID = SearchRegistry(MyItem)
                    PublicValues.LogValue("OldID", oldID)
                    UserPropsModule.addID(MyItem, oldID)
                End If
                If Not UserPropsModule.existsID(MyItem) Then
                    PublicValues.LogLog("--> (OLMail_)existsID = FALSE!")
                    Return False
                End If

                PublicValues.LogValue("OLMail_existsID(Obj)", "True")
                PublicValues.LogValue("getID(M2FItem)", UserPropsModule.getID(MyItem).ToString)

                Dim bRemove As Boolean = False
                ' Phase4 does the filing and sets bRemove. On failure, aRemoveFromOL still takes
                ' the item's RemoveFromOL value before False is returned.
                If FCBewaar.Phase4(MyItem, bMsg, bRemove) Then
                    If bRemove Then
                        aRemoveFromOL = True
                    End If
                Else
                    aRemoveFromOL = MyItem.RemoveFromOL
                    MyItem = Nothing
                    Application.DoEvents()
                    Return False
                End If
                ' aRemoveFromOL is taken from MyItem.RemoveFromOL here, replacing any True set
                ' from bRemove just above.
                aRemoveFromOL = MyItem.RemoveFromOL
                MyItem = Nothing
            Else
                PublicValues.LogValue("InReg(OLMail_getID(Obj))", "False")
                PublicValues.LogLog("[Object not found in Registry. Made by other (Exchange) user using same account?]")
                Retval = False
            End If
            Return Retval
        Catch exGID As System.Exception
            PublicValues.LogError(exGID)
            Return False
        Finally
            PublicValues.LogMethodTrace("ProcessObject", False)
        End Try
    End Function

    ''' <summary>
    ''' A Nothing or empty folder returns True with no message. Otherwise the message is built from
    ''' resource 38 for exactly one item, or resource 39 with the count (3 items gives resource 39
    ''' with 3). Resource 71 is added with the Sent Items folder name, a backslash and the temp
    ''' folder name. IIf evaluates both resource strings before choosing one.
    ''' </summary>
    Friend Function ProcessLeftOvers(fol As Microsoft.Office.Interop.Outlook.MAPIFolder, Optional Melding As Boolean = False, Optional DeleteItems As Boolean = False) As Boolean
        Try
            PublicValues.LogMethodTrace("ProcessLeftOvers", True)
            If fol Is Nothing Then Return True
            'Opvangen eventuele achtergebleven mailitems in m2f_temp
            Dim aant As Integer = fol.Items.Count
            PublicValues.LogValue("Aantal Items in M2F_Temp", aant)
            If aant = 0 Then Return True
            Dim Welke As Microsoft.Office.Interop.Outlook.MAPIFolder
            Dim psg As String
            Welke = FolderManipulation.GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail, "", True)
            psg = CType(IIf(aant = 1, LanReg.LAN.ResString(38, ILang.ResStringType.RSMsgBoxes), LanReg.LAN.ResString(39, ILang.ResStringType.RSMsgBoxes, aant)), String)
            psg &= vbCrLf & LanReg.LAN.ResString(71, ILang.ResStringType.RSMsgBoxes, Welke.Name & "\" & fol.Name)
            Welke = Nothing
            If Melding Then
                MsgBox(psg, MsgBoxStyle.OkOnly, "MailToFileXL")
                PublicValues.LogLog("De gebruiker heeft een melding gekregen!")
            End If
            ' Items are deleted from last to first, each in its own Try, so one failed delete does
            ' not stop the rest. The method still returns True when deletes fail.
            If DeleteItems Then
                For aan As Integer = aant To 1 Step -1
                    Try
                        fol.Items(aan).delete()
                    Catch ex As Exception
                        'do nothing
                    End Try
                Next
            End If
            Return True
        Catch exRslt As System.Exception
            PublicValues.LogError(exRslt)
            Return False
        Finally
            PublicValues.LogMethodTrace("ProcessLeftOvers", False)
        End Try
    End Function

    ''' <summary>
    ''' Writes log lines only: whether ActionOnSend is on and whether the temp folder exists and
    ''' holds items. No state is changed.
    ''' </summary>
    Private Sub CheckReg_EmailInfo(ByRef OLMailTempFolder As Microsoft.Office.Interop.Outlook.MAPIFolder)
        'Geen gebruikersinfo maar technische informatie
        Try
            PublicValues.LogMethodTrace("CheckReg_EmailInfo", True)
            If LanReg.REG.ActionOnSend Then
                If OLMailTempFolder IsNot Nothing Then
                    If OLMailTempFolder.Items.Count > 0 Then
                        PublicValues.LogLog("Er staan mailitems in de Temp-folder!")
                    Else
                        PublicValues.LogLog("Er staan GEEN mailitems in de Temp-folder!")
                    End If
                Else
                    PublicValues.LogLog("Me.OLMailTempFolder Is Nothing!")
                End If
            Else
                PublicValues.LogLog("ActionOnSend=False")
            End If
        Catch rfe As Exception
            PublicValues.LogError(rfe)
        Finally
            PublicValues.LogMethodTrace("CheckReg_EmailInfo", False)
        End Try
    End Sub

    ''' <summary>
    ''' Shutdown order: log inspectors; if a filing action is busy, switch on debug checking; remove
    ''' the store for shareware; close and save every inspector; release the tracked inspectors,
    ''' then the wider set of objects in ZetVanAllesUit; destroy the view-column manager; release
    ''' explorers; unregister MainAddIn. Each step that can fail has its own Try, so a later step
    ''' still runs when an earlier one throws.
    ''' </summary>
    Friend Sub OutlookAfsluiten()
        Try
            PublicValues.LogMethodTrace("CloseOutlook", True)
            LogOLIInspectors()
            If PublicValues.MailToFileBezig Then
                PublicValues.LogLog("MailToFileBusy = True")
                PublicValues.SetCheckDebugMode()
                PublicValues.LogLog("Ready")
            End If
            Try
                ' The store is removed on close only under the HTMTShareware licence; errors are
                ' ignored.
                If LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.HTMTShareware Then
                    Call M2FMain.RemoveMailToFileStore()
                End If
            Catch ex As System.Exception
                'do nothing
            End Try
            Try
                Call CloseAllOpenInspectors(Outlook.OlInspectorClose.olSave)
            Catch ex As System.Exception
                'perhaps dialogbox open, still close Outlook...
            End Try
            Try
                PublicValues.MainAddIn.GetOLActiveIInspectors(True)
            Catch ex As System.Exception
                'do nothing
            End Try
            Call ZetVanAllesUit()
            ViewColumnManagement.DestroyOVC()
            Try
                PublicValues.MainAddIn.GetOLExplorers(True)
            Catch ex As System.Exception
                'do nothing
            End Try
            PublicValues.LogLog("unregister mainaddinn.")
            Try
                Call PublicValues.Logged_Unregister_Object(PublicValues.MainAddIn, "Main AddIn")
                PublicValues.LogLog("ready unregistering mainaddinn.")
            Catch ex As System.Exception
                PublicValues.LogError("error unregistering mainaddinn", -100)
            End Try
        Catch exco As Exception
            PublicValues.LogError(exco)
        Finally
            PublicValues.LogMethodTrace("CloseOutlook", False)
        End Try
    End Sub

    ''' <summary>
    ''' Closes from the highest index down, because closing an inspector removes it from Outlook's
    ''' Inspectors collection and shifts the later indexes. Each close has its own Try, so one
    ''' failing inspector does not keep the others open.
    ''' </summary>
    Private Sub CloseAllOpenInspectors(ByVal TheSaveMode As Microsoft.Office.Interop.Outlook.OlInspectorClose)
        Try
            Dim ctr As Integer
            PublicValues.LogMethodTrace("CloseAllOpenInspectors", True)
            For ctr = PublicValues.MainAddIn.OLInstance.Inspectors.Count To 1 Step -1
                PublicValues.LogLog("Closing inspector (nr " & CStr(ctr) & ") " & PublicValues.MainAddIn.OLInstance.Inspectors.Item(ctr).Caption)
                Try
                    DirectCast(PublicValues.MainAddIn.OLInstance.Inspectors.Item(ctr), Microsoft.Office.Interop.Outlook._Inspector).Close(TheSaveMode)
                Catch ex As System.Exception
                    PublicValues.LogError(ex, "CloseAllOpenInspectors " & ctr.ToString)
                End Try
            Next ctr
        Catch exco1 As Exception
            PublicValues.LogError(exco1)
        Finally
            PublicValues.LogMethodTrace("CloseAllOpenInspectors", False)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves a backslash path of folder names. The first segment is matched with Like against
    ''' InName (giving the default Inbox) or OutName (giving the default Sent Items); any other
    ''' first segment, or a path without a backslash, gives Nothing. Each later segment is looked up
    ''' under the previous folder. Example: "In\A\B" with InName "In" resolves Inbox, then A under
    ''' Inbox, then B under A, and returns B.
    ''' </summary>
    Private Function GetOLFolder(ByVal SearchPath As String, ByVal InName As String,
                                 ByVal OutName As String) As Microsoft.Office.Interop.Outlook.MAPIFolder
        Try
            Dim NewSearchFolder As String, BasisFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
            Dim l As Integer
            BasisFolder = Nothing
            l = InStr(SearchPath, "\")
            If l = 0 Then Return Nothing
            NewSearchFolder = Left(SearchPath, l - 1)
            If NewSearchFolder Like InName Then
                BasisFolder = FolderManipulation.GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox, "", True)
            ElseIf NewSearchFolder Like OutName Then
                BasisFolder = FolderManipulation.GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail, "", True)
            Else
                Return Nothing
            End If
            If BasisFolder Is Nothing Then
                PublicValues.LogError("Basis Outlook folder object '" & NewSearchFolder & "' kon niet aangemaakt worden!", -1)
                Return Nothing
            End If
            ' l is the backslash position in the remaining text. When it reaches 0 the last
            ' segment is the target folder, and the While test ends the walk after that lookup.
            While l > 0
                SearchPath = Mid(SearchPath, l + 1)
                l = InStr(SearchPath, "\")
                If l = 0 Then                     ' uiteindelijk betreft het de eindmap
                    NewSearchFolder = SearchPath
                Else
                    NewSearchFolder = Left(SearchPath, l - 1)
                End If
                BasisFolder = FolderManipulation.allocFolder(NewSearchFolder, BasisFolder, False)
            End While
            Return BasisFolder
        Catch exGOF As System.Exception
            PublicValues.LogError(exGOF, "GetOLFolder")
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Searches depth-first using Like, so *, ?, # and [ in Foldername act as wildcards. Each
    ''' subfolder's name is tested before the search goes down into it, and the first match in that
    ''' order is returned. Setting tmpFolder to Nothing in Finally does not change the value already
    ''' being returned.
    ''' </summary>
    Private Function SearchOLFolder(ByVal Foldername As String, ByVal SearchFolder As Outlook.MAPIFolder) As Outlook.MAPIFolder
        Dim tmpFolder As Outlook.MAPIFolder
        tmpFolder = Nothing
        Try
            'search for FindName folder in this folder and all subfolders
            If SearchFolder.Name Like Foldername Then
                'found it
                Return SearchFolder
            End If
            'Check for subfolders
            For ctr As Long = 1 To SearchFolder.Folders.Count
                tmpFolder = SearchFolder.Folders(ctr)
                If tmpFolder.Name Like Foldername Then
                    'Found it within a subfolder
                    Return tmpFolder
                End If
                'check for a subfolder within this folder
                tmpFolder = SearchOLFolder(Foldername, tmpFolder)
                If tmpFolder IsNot Nothing Then
                    Return tmpFolder
                End If
            Next
            'It was not in this folder of any subfolder
            Return Nothing
        Catch exSOF As System.Exception
            PublicValues.LogError(exSOF, "SearchOLFolder")
            Return Nothing
        Finally
            tmpFolder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Scans registry records from the highest number (EmailCounter) down to 0 and returns the
    ''' first record number whose stored FileTitle plus FileRef equals the subject and whose
    ''' receivers match. A record missing from the registry returns StrRegDefReply and is skipped.
    ''' Example: with EmailCounter 5, records 5, 4 and 3 are read; a match at 3 returns 3. No match
    ''' or an exception returns -1, which ProcessObject passes to addID.
    ''' </summary>
    Private Function SearchRegistry(ByRef MyItem As M2F_Mail) As Long

        Dim SearchNr As Long
        Dim SearchInfo As M2F_Mail.SaveInformation
        Dim Info As String
        Dim strTitel As String
        Dim strEailAdr As String
        Dim ToegangsTitel As Boolean
        Dim Rec0Gelijk As Boolean
        Dim rcvList As List(Of String)
        Try
            PublicValues.LogMethodTrace("SearchRegistry", True)
            strEailAdr = MyItem.MySenderAddress()
            ' strTitel is assigned twice, and the subject from MySubject is the value used in the
            ' comparison below.
            strTitel = MyItem.MySenderName()
            strTitel = MyItem.MySubject
            rcvList = EmailBewerkingen.OntvangersEMailWeergaveList(MyItem, EmailBewerkingen.EMailWeergave.Naam)
            PublicValues.LogValue("REG.EmailCounter", LanReg.REG.EmailCounter)
            PublicValues.LogValue("olSubject", strTitel)
            For SearchNr = LanReg.REG.EmailCounter To 0 Step -1
                Info = LanReg.REG.GetUserSetting(LanReg.REG.StrRegAppName,
                        LanReg.REG.StrRegInfoSection,
                        CStr(SearchNr),
                        PublicValues.StrRegDefReply)
                If Not Info = PublicValues.StrRegDefReply Then
                    SearchInfo = Conversions.Str2SaveInformation(Info)
                    'Controle ID
                    Dim InReg As String = SearchInfo.Data.FileTitle & SearchInfo.Data.FileRef
                    PublicValues.LogValue("strSubject", InReg)
                    PublicValues.LogValue("sInfo.Data.Receivers(0)", SearchInfo.Data.Receivers(0))
                    ' The stored title is compared with the current subject as literal text.
                    ' Characters such as *, ?, # and [ have no special meaning.
                    ToegangsTitel = (InReg = strTitel)
                    ' The List overload is used, so receivers must agree in count and order,
                    ' compared case-insensitively by display name.
                    Rec0Gelijk = CompareReceivers(SearchInfo.Data.Receivers, rcvList)

                    PublicValues.LogValue("TitleGelijk", ToegangsTitel.ToString)
                    PublicValues.LogValue("Rcv0Gelijk", Rec0Gelijk.ToString)

                    ' On a match the record number is stored on the item as the ArchNr user
                    ' property, together with a date-time property holding Now, before returning.
                    If ToegangsTitel And Rec0Gelijk Then
                        MyItem.UserProperties.Add(UserPropsModule.UserProp_ArchNr, Microsoft.Office.Interop.Outlook.OlUserPropertyType.olNumber)
                        MyItem.UserProperties(UserPropsModule.UserProp_ArchNr).Value = SearchNr
                        MyItem.UserProperties.Add(DateString, Microsoft.Office.Interop.Outlook.OlUserPropertyType.olDateTime)
                        MyItem.UserProperties(DateString).Value = Now
                        Return SearchNr
                    End If
                End If 'Not InfoGEN = StrRegDefReply
            Next
            Return -1

        Catch ex As Exception
            PublicValues.LogError(ex)
            Return -1 'meaning errornr
        Finally
            PublicValues.LogMethodTrace("SearchRegistry", False)
        End Try

    End Function

    ''' <summary>
    ''' Releases objects in a fixed order: inspector list, temp folder, handle list, property
    ''' reader, RDO session, screens and LanReg, then the archive-items list. Steps that can fail
    ''' are wrapped so later ones still run. Upper-case letters in flow mark a caught failure: the
    ''' normal trace is "abce1fgh", and "abce1fgZh" means only the LanReg destroy failed.
    ''' </summary>
    Private Sub ZetVanAllesUit()
        Dim flow As String = "a"
        Try
            Try
                PublicValues.MainAddIn.GetOLInspectors(True, False)
            Catch ex As System.Exception
                'do nothing
            End Try
            flow &= "b"
            Try
                PublicValues.MainAddIn.GetOLMailTempFolder(True, Nothing)
            Catch ex As System.Exception
                flow &= "X"
            End Try
            flow &= "c"
            Try
                PublicValues.ClearTheHandles()
            Catch ex As System.Exception
                'do nothing
            End Try
            flow &= "e"
            Try
                DSO21Properties.PropReaderDestroy()
                flow &= "1"
                FolderManipulation.DestroyRDO_S()
            Catch ex1 As System.Exception
                flow &= "Y"
            End Try
            flow &= "f"
            Try
                PublicValues.DestroySScr()
                PublicValues.DestroyStScr()
                flow &= "g"
                PublicValues.DestroyLanReg()
            Catch ex2 As System.Exception
                flow &= "Z"
            End Try
            flow &= "h"

            PublicValues.MainAddIn.GetOLMailToArchiveItems(True)
        Catch exClose As Exception
            PublicValues.LogError(exClose, "ZetVanAllesUit (" & flow & ")")
        End Try
    End Sub

    ''' <summary>
    ''' Compares two arrays by length, then element by element, case-insensitively. AddNr lines up
    ''' arrays with different lower bounds: bounds 0..2 against 1..3 give AddNr 1, so Recv1(0) is
    ''' compared with Recv2(1). A non-zero StrComp means the names differ. Reaching the error label
    ''' logs the error and leaves the Boolean default, False.
    ''' </summary>
    Private Function CompareReceivers(ByVal Recv1() As String, ByVal Recv2() As String) As Boolean
        Dim i As Integer, AddNr As Integer

        If UBound(Recv1) - LBound(Recv1) <> UBound(Recv2) - LBound(Recv2) Then
            Return False
        Else
            On Error GoTo Err_CompareReceivers
            AddNr = LBound(Recv2) - LBound(Recv1)
            For i = LBound(Recv1) To UBound(Recv1)
                If StrComp(Recv1(i), Recv2(i + AddNr), vbTextCompare) Then
                    Return False
                Else
                    Continue For
                End If
            Next
            Return True
        End If
Err_CompareReceivers:
        PublicValues.LogError("CompareReceivers: " & Err.Description, Err.Number)
        Exit Function
    End Function

    ''' <summary>
    ''' Counts are compared first: the array's element count (UBound-LBound+1) must equal the list's
    ''' Count. i indexes the array and j walks the list from 0. Order matters: {"alpha","beta"}
    ''' matches ["ALPHA","Beta"] but not ["beta","alpha"]. Any exception is logged and gives False.
    ''' </summary>
    Private Function CompareReceivers(ByVal Recv1() As String, ByVal Recv2 As List(Of String)) As Boolean
        Try
            If UBound(Recv1) - LBound(Recv1) + 1 <> Recv2.Count Then
                Return False
            Else
                Dim j As Integer = 0
                For i = LBound(Recv1) To UBound(Recv1)
                    If i > (Recv2.Count - 1) Then
                        Return False
                    End If
                    If StrComp(Recv1(i), Recv2(j), vbTextCompare) Then
                        Return False
                    Else
                        j += 1
                        Continue For
                    End If
                Next
                Return True
            End If
        Catch ex As System.Exception
            PublicValues.LogError(ex, "CompareReceivers")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Wraps the explorer in an IExplorer and places it in the 0-based active-explorer list.
    ''' Searching from the end, the first entry with RemoveThis set is replaced in place; without
    ''' one the new entry is appended. ExplorerID is always the slot index. Example: with three
    ''' entries and entry 1 marked, slot 1 is reused with ExplorerID 1; with none marked, the entry
    ''' is appended at index 3 with ExplorerID 3.
    ''' </summary>
    Friend Sub ExplorerAddToIExpl(NewExplorer As Microsoft.Office.Interop.Outlook.Explorer)
        Dim flow As String = "a"
        Dim FirstNullPtrIndex As Integer = -1
        Dim hWndExpl As Integer
        Try
            PublicValues.LogMethodTrace("ExplorerAddToIExpl", True)
            If NewExplorer Is Nothing Then
                PublicValues.LogError("ExplorerAddToIExpl > NewExplorer Is Nothing", 345345)
                Exit Sub
            End If
            Dim newOLIExplorer As New IExplorer
            newOLIExplorer.ThisExplorer = NewExplorer
            For ctr As Integer = PublicValues.MainAddIn.GetOLActiveIExplorers(False).Count - 1 To 0 Step -1
                flow &= "f"
                If PublicValues.MainAddIn.GetOLActiveIExplorers(False).Item(ctr) IsNot Nothing Then
                    flow &= "g"
                    If PublicValues.MainAddIn.GetOLActiveIExplorers(False).Item(ctr).RemoveThis Then
                        flow &= "h"
                        PublicValues.LogLog("Explorer " & ctr.ToString & " will be replaced with new explorer")
                        PublicValues.MainAddIn.GetOLActiveIExplorers(False).Item(ctr) = Nothing
                        FirstNullPtrIndex = ctr
                        Exit For
                    End If
                End If
            Next
            ' Hwnd comes from GetSafeExplorerHandle and is set after the slot is chosen, on
            ' whichever entry was filled.
            hWndExpl = InteropForms.GetSafeExplorerHandle(NewExplorer)
            PublicValues.LogValue("hWndExp (Safe)", hWndExpl.ToString)
            If FirstNullPtrIndex >= 0 Then 'frontshift
                flow &= "i"
                PublicValues.MainAddIn.GetOLActiveIExplorers(False).Item(FirstNullPtrIndex) = newOLIExplorer
                PublicValues.MainAddIn.GetOLActiveIExplorers(False).Item(FirstNullPtrIndex).ExplorerID = FirstNullPtrIndex
                PublicValues.MainAddIn.GetOLActiveIExplorers(False).Item(FirstNullPtrIndex).Hwnd = hWndExpl
            Else 'backshift
                flow &= "j"
                PublicValues.MainAddIn.GetOLActiveIExplorers(False).Add(newOLIExplorer)
                PublicValues.MainAddIn.GetOLActiveIExplorers(False).Item(PublicValues.MainAddIn.GetOLActiveIExplorers(False).Count - 1).ExplorerID = PublicValues.MainAddIn.GetOLActiveIExplorers(False).Count - 1
                PublicValues.MainAddIn.GetOLActiveIExplorers(False).Item(PublicValues.MainAddIn.GetOLActiveIExplorers(False).Count - 1).Hwnd = hWndExpl
            End If
            flow &= "l"
        Catch ex As Exception
            PublicValues.LogError(ex)
        Finally
            PublicValues.LogMethodTrace("ExplorerAddToIExpl (" & flow & ")", False)
        End Try
    End Sub

    ''' <summary>
    ''' When an item's SaveSentMessageFolder is the temp folder (compared by EntryID), it is pointed
    ''' back at the default Sent Items, so the sent copy no longer lands in the temp folder. For an
    ''' M2F_Mail, DefaultSaveSentMessageFolder is updated as well. For a raw late-bound object, a
    ''' failed assignment only adds "2" to flow. DefSentMessFoldName is used for logging only, and a
    ''' failed read leaves it empty with "C" in flow.
    ''' </summary>
    Public Sub SetSaveSentMessageFolder(Optional ByRef EMail As M2F_Mail = Nothing, Optional ByRef MailObject As Object = Nothing)
        Dim flow As String = "a"
        Try
            PublicValues.LogMethodTrace("SetSaveSentMessageFolder", True)
            Dim DefSentMessFoldName As String = ""
            Try
                DefSentMessFoldName = FolderManipulation.GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail, "", True).FolderPath
                flow &= "b"
            Catch ex As System.Exception
                flow &= "C"
                'onderdrukken
            End Try
            If EMail IsNot Nothing Then
                flow &= "d"
                If EMail.SaveSentMessageFolder IsNot Nothing Then
                    flow &= "e"
                    If M2FLib.MyCompareEntryIDs(EMail.SaveSentMessageFolder.EntryID, PublicValues.MainAddIn.GetOLMailTempFolder.EntryID) Then
                        flow &= "f"
                        PublicValues.LogValue("De nieuwe SaveSentMessageFolder (1)", DefSentMessFoldName)
                        EMail.SaveSentMessageFolder = FolderManipulation.GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail, "", True)
                        EMail.DefaultSaveSentMessageFolder = EMail.SaveSentMessageFolder
                        flow &= "g"
                    End If
                End If
            ElseIf MailObject IsNot Nothing Then
                flow &= "h"
                If M2FLib.MyCompareEntryIDs(MailObject.SaveSentMessageFolder.EntryID, PublicValues.MainAddIn.GetOLMailTempFolder.EntryID) Then
                    flow &= "i"
                    PublicValues.LogValue("De nieuwe SaveSentMessageFolder (2)", DefSentMessFoldName)
                    Try
                        flow &= "1"
                        MailObject.SaveSentMessageFolder = FolderManipulation.GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail, "", True)
                    Catch exSSMF As System.Exception
                        flow &= "2"
                        'do nothing
                    End Try
                    flow &= "j"
                End If
            End If
            flow &= "k"
        Catch ex As Exception
            PublicValues.LogError(ex)
        Finally
            PublicValues.LogMethodTrace("SetSaveSentMessageFolder (" & flow & ")", False)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the item first unless DontSave is set; a failed save is logged but does not stop the
    ''' build. Returns Nothing when Make fails or an exception occurs.
    ''' </summary>
    Friend Function Make_M2F_Mail(oItem As Object, Optional DontSave As Boolean = False) As M2F_Mail
        Try
            If Not DontSave Then
                Try
                    oItem.Save()
                Catch ex As System.Exception
                    PublicValues.LogError(ex, "Save object before 'make new m2f_mail'")
                End Try
            End If
            Dim MyItem As New M2F_Mail


            If MyItem.Make(oItem, DontSave) Then
                Return MyItem
            Else
                Return Nothing
            End If
        Catch ex As System.Exception
            PublicValues.LogError(ex, "Make_M2F_Mail")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes one semicolon-separated line per Inbox item, under a header line. The old file is
    ''' deleted first, because the writer opens in append mode. Any exception during the loop, such
    ''' as an Inbox item that does not convert to MailItem, ends in a message box before anything is
    ''' written.
    ''' </summary>
    Friend Sub ListConversations()
        Try
            Dim OLFolder As Outlook.Folder = CType(FolderManipulation.GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox, "", True), Outlook.Folder)
            Dim outstr As String = "ConvID;ConvIndex;ConvTopic;Sender;Subject;Received" & vbCrLf
            Dim filenm As String = "C:\temp\ListConvInbox.txt"
            For Each mystuff As Outlook.MailItem In OLFolder.Items
                outstr &= mystuff.ConversationID & ";" & mystuff.ConversationIndex & ";" & mystuff.ConversationTopic & ";" & mystuff.Sender.Name & ";" & mystuff.Subject & ";" & mystuff.ReceivedTime.ToString & vbCrLf
            Next
            If System.IO.File.Exists(filenm) Then
                System.IO.File.Delete(filenm)
            End If
            Dim mystreamwr As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(filenm, True)
            mystreamwr.Write(outstr)
            mystreamwr.Close()
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "List Conversations")
        End Try
    End Sub


    ''' <summary>
    ''' True for the whole of RunItemSend and reset in its Finally. MakeNewIInsp reads it to take
    ''' the parent mail from the explorer selection when an inspector opens during a send.
    ''' </summary>
    Private m_ItemSendRunning As Boolean = False


    ''' <summary>
    ''' The result is the send-cancel flag logged as "Cancel": True stops the send. Early returns of
    ''' False let the mail go without filing: CocoSec on Outlook above 12, a Nothing item, batch or
    ''' auto-add busy, inline send with compose-in-pane disabled, meeting items, shareware in its
    ''' last month, and ActionOnSend off. The main path finds the tracked inspector, works out a
    ''' parent mail, calls Mail2File with BackupSent, and uses its Cancel as the result.
    ''' </summary>
    Friend Function RunItemSend(ByRef MyItem As Object) As Boolean
        ' Static, so the value survives between sends. It becomes True for every non-shareware
        ' licence and, under shareware, once TOSeen is set.
        Static DemoActionOnSend As Boolean
        Dim flow As String = "a"
        Dim Retval As Boolean = False
        Dim PreviousWindowHandle As Integer = 0
        Dim ReFwParent As M2F_Mail = Nothing
        Try
            ' The save runs before any other step, and a failed save is only logged.
            MyItem.save
        Catch ex As System.Exception
            PublicValues.LogError(ex, "itemsend item save")
        End Try


        Try

            PublicValues.LogMethodTrace("RunItemSend", True)
            WindowAPICalls.ListOpenOLWindows()
            PublicValues.LogValue("REG.ActionOnSend", LanReg.REG.ActionOnSend.ToString)

            m_ItemSendRunning = True 'Disables EventHandlers during procedure execution

            Dim wndTitle As String = ""
            If LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.CocoSec AndAlso PublicValues.GetOLVersion > 12 Then
                Return False
            End If
            flow &= "b"

            If MyItem Is Nothing Then Return False

            flow &= "c"
            ' While a batch action or an automatic item-add runs, sends are not touched, which
            ' keeps those handlers from running inside each other.
            If PublicValues.Veel2FileBezig Or PublicValues.AutoItemAddBezig Then Return False

            Dim NoInspector As Boolean = False
            Dim CurInspIndex As Integer = -1
            ' Raised for the rest of the send and cleared in Finally, also on the early returns
            ' below.
            PublicValues.MailToFileBezig = True
            flow &= "e"
            PublicValues.Logger.TimerReset()
            'Save current Windowtitle, used in currinsp function
            flow &= "f"
            Try
                PreviousWindowHandle = APIs.GetForegroundWindow.ToInt32
            Catch ex As System.Exception
                PreviousWindowHandle = 0
            End Try
            flow &= "g"
            PublicValues.LogValue("GetForegroundWindow", WindowAPICalls.LogHandle(PreviousWindowHandle))


            Dim PreSelWinTit As String, HndlToCompare As Integer
            If PreviousWindowHandle = 0 Then
                'If launched from Outlook, then this window is the Outlook window
                'In this scenario the ItemSend procedure will be Inspector-delegated 
                wndTitle = MyItem.subject
            Else
                flow &= "h"
                PreSelWinTit = WindowAPICalls.WindowTitle(PreviousWindowHandle)
                wndTitle = MyItem.subject

                HndlToCompare = PreviousWindowHandle
                PublicValues.LogValue("WindowTitle(hWnd)", PreSelWinTit)
                PublicValues.LogValue("MyItem.subject", wndTitle)
                ' Or does not short-circuit, so EnableCrash = "true" forces the check even when
                ' compose in the reading pane is enabled. A foreground window titled exactly like
                ' the active explorer's caption (case-insensitive) means an inline reply is being
                ' sent; it is then not handled and the send goes ahead.
                If Not M2FLib.GetReadingPaneCompose Or INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "EnableCrash").ToLower = "true" Then
                    If StrComp(PreSelWinTit, PublicValues.MainAddIn.Application.ActiveExplorer.Caption, vbTextCompare) = 0 Then
                        PublicValues.LogLog("ReadingPaneCompose not enabled and also sending from inline mail > no mailtofile")
                        'So if ReadingPane/InlineCompose is enabled, than enable sending from inline mail
                        Return False
                    End If
                End If
                ' The foreground window is taken to be the sending inspector only if its title
                ' contains the subject (case-sensitive). Example: title "Re: Budget - Message"
                ' with subject "Re: Budget" keeps the handle. A title like "Calendar" makes the
                ' code look the window up by the inspector's caption, and a different handle sets
                ' NoInspector True.
                If InStr(1, PreSelWinTit, wndTitle, vbBinaryCompare) < 1 Then
                    PublicValues.LogValue("hWnd (voor)", WindowAPICalls.LogHandle(PreviousWindowHandle))
                    PreviousWindowHandle = WindowAPICalls.GetWindowHandle(MyItem.GetInspector.Caption)
                    PublicValues.LogValue("hWnd (na)", WindowAPICalls.LogHandle(PreviousWindowHandle))
                End If

                flow &= "i"
                NoInspector = (PreviousWindowHandle <> HndlToCompare)
            End If
            flow &= "j"

            PublicValues.LogValue("NoInspector", NoInspector.ToString)

            ' A False from CheckAutoArchive returns True here, which cancels the send.
            If Not AutoArchive.CheckAutoArchive Then
                Return True
            End If

            If ControleModule.IsMeetingItem(MyItem) Then
                flow &= "k"
                Return False
            End If

            flow &= "l"
            'CurInsIndex= Inspector waarin SendMail zijn oorsprong vindt
            CurInspIndex = GetCurrentIInsp(PreviousWindowHandle, MyItem)
            PublicValues.LogValue("CurrentIInsp", CurInspIndex.ToString)
            flow &= "m"
            If LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.HTMTShareware Then
                flow &= "n"
                If M2FMain.LaatsteMaandIngegaan() Then
                    flow &= "o"
                    PublicValues.LogLog("Laatste maand ingegaan")
                    Return False
                Else
                    If LanReg.REG.TOSeen Then
                        DemoActionOnSend = True
                    End If
                End If
            Else
                flow &= "p"
                DemoActionOnSend = True
            End If
            PublicValues.LogValue("DemoActionOnSend", DemoActionOnSend.ToString)
            PublicValues.LogValue("m2fTempRegistered", PublicValues.m2fTempRegistered.ToString)
            ' With ActionOnSend off the method returns False, so the send is not cancelled.
            If Not LanReg.REG.ActionOnSend Then
                Return Retval
            End If
            If LanReg.REG.ActionOnSend Or Not DemoActionOnSend Then
                flow &= "q"
                ' If the temp folder was not registered at startup, one more registration is tried
                ' here. A failure is logged and leaves m2fTempRegistered False.
                If Not PublicValues.m2fTempRegistered Then
                    Try
                        flow &= "1"
                        PublicValues.MainAddIn.GetOLMailTempFolder(False,
                            FolderManipulation.AllocFolder2("MailToFile_temp",
                                                            FolderManipulation.GetMAPIDefaultFolder(
                                                             Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail, PublicValues.pSaveSentStoreID, False)))
                        flow &= "2"
                        PublicValues.m2fTempRegistered = PublicValues.MainAddIn.GetOLMailTempFolder IsNot Nothing
                        PublicValues.LogValue("m2fTempRegistered (after registering)", PublicValues.m2fTempRegistered.ToString)
                    Catch exReg As System.Exception
                        PublicValues.LogError(exReg, "ItemSend > alsnog registreren")
                    End Try
                End If

                ' Without the temp folder, the user chooses between OK and Cancel on resource 36.
                ' Cancel sets Retval True and stops the send; OK lets it go unfiled.
                If LanReg.REG.ActionOnSend And Not PublicValues.m2fTempRegistered Then
                    flow &= "r"
                    PublicValues.LogLog("User message: '" & LanReg.LAN.ResString(36, ILang.ResStringType.RSCommon) & "'")
                    Retval = MsgBox(LanReg.LAN.ResString(36, ILang.ResStringType.RSCommon), MsgBoxStyle.Critical + MsgBoxStyle.OkCancel, "MailToFileXL") = MsgBoxResult.Cancel
                ElseIf ControleModule.IsEmail(MyItem) Or ControleModule.IsMeetingItem(MyItem) Then
                    flow &= "s"

                    ' Once the end date is reached, nothing is filed and the send goes ahead.
                    If Not M2FMain.EindDatumBereikt() Then
                        flow &= "t"
                        Dim TheIInsp As IInsp = Nothing
                        DemoActionOnSend = True
                        PublicValues.Logger.Value("CurrentIInsp (1)", CurInspIndex.ToString)
                        If CurInspIndex >= 0 Then
                            flow &= "u"
                            TheIInsp = PublicValues.MainAddIn.GetOLActiveIInspectors(False).Item(CurInspIndex)
                            ' A tracked inspector with no explorer window at all is flagged as a
                            ' fax and left unfiled.
                            If PublicValues.MainAddIn.OLInstance.Explorers.Count = 0 Then
                                PublicValues.LogLog("No Explorer found, is probably a fax")
                                TheIInsp.IsFax = True
                                Return False
                            End If

                            Try
                                ' An unsaved CV_Item is saved first. Errors at either level are
                                ' logged and do not block the send.
                                If TheIInsp.CV_Item IsNot Nothing Then
                                    flow &= "0"
                                    If TheIInsp.CV_Item.OLItem.Saved Then
                                        'saved
                                    Else
                                        Try
                                            TheIInsp.CV_Item.OLItem.Save()
                                        Catch ex As System.Exception
                                            PublicValues.LogError(ex, "TheIInsp.CV_Item.OLItem.Save()")
                                        End Try
                                    End If
                                End If
                            Catch ex As System.Exception
                                PublicValues.LogError(ex, "Saving OLItem")
                            End Try

                            flow &= "w"
                            ' LatestBody keeps the body as it is just before filing.
                            TheIInsp.CV_Item.LatestBody = TheIInsp.CV_Item.Body

                            ' wndTitle holds the subject read from MyItem above. It is copied onto
                            ' CV_Item when they differ, so filing uses the subject of the item
                            ' actually being sent.
                            If wndTitle <> TheIInsp.CV_Item.MySubject Then TheIInsp.CV_Item.MySubject = wndTitle

                            With TheIInsp
                                ' With a stored parent EntryID, GetM2FParent rebuilds the parent
                                ' mail. Without one, an already sent CV_Item serves as its own
                                ' parent.
                                If .ParentEntryID <> "" Then
                                    ReFwParent = InspectorControl.GetM2FParent(.CV_Item, .ParentHandle, .ParentType, .ParentHandle, False, False, .ParentEntryID)
                                End If
                            End With
                            If ReFwParent Is Nothing Then
                                flow &= "x"
                                Try
                                    If TheIInsp.CV_Item.Sent Then
                                        ReFwParent = TheIInsp.CV_Item
                                    End If
                                Catch ex As System.Exception
                                    PublicValues.LogError(ex, "ReFwParent = CV_Item")
                                    flow &= "X"
                                End Try
                            Else
                                flow &= "4"
                            End If
                            If ReFwParent IsNot Nothing Then
                                flow &= "z"
                                Try
                                    ' A parent whose folder cannot be read, or reads as Nothing,
                                    ' is dropped, and its Saved state is logged first.
                                    If ReFwParent.ParentMAPIFolder Is Nothing Then
                                        PublicValues.LogLog("mReFwParent Nothing gemaakt (1)")
                                        LogMailItemSaved(ReFwParent, "ISP1")
                                        ReFwParent = Nothing
                                    End If
                                Catch exMRFP As System.Exception
                                    PublicValues.LogLog("mReFwParent Nothing gemaakt (2)")
                                    LogMailItemSaved(ReFwParent, "ISP2")
                                    ReFwParent = Nothing
                                End Try
                            End If

                            ' A parent that sits in the Outbox or Drafts of its own store is
                            ' dropped, first by object identity and then by FolderPath text. The
                            ' path checks are wrapped so that any error there never blocks the
                            ' send.
                            If ReFwParent IsNot Nothing Then
                                If ReFwParent.ParentMAPIFolder Is FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderOutbox, ReFwParent.ParentMAPIFolder.StoreID, False) Then
                                    flow &= "1"
                                    LogMailItemSaved(ReFwParent, "ISP3")
                                    ReFwParent = Nothing
                                    PublicValues.LogLog("mReFwParent = Nothing(folder Is Outbox)")
                                ElseIf ReFwParent.ParentMAPIFolder Is FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderDrafts, ReFwParent.ParentMAPIFolder.StoreID, False) Then
                                    flow &= "2"
                                    LogMailItemSaved(ReFwParent, "ISP4")
                                    ReFwParent = Nothing
                                    PublicValues.LogLog("TheIInsp.ReFwParent = Nothing (folder Is Drafts)")
                                End If
                                Try
                                    If ReFwParent.ParentMAPIFolder.FolderPath = FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderOutbox, ReFwParent.ParentMAPIFolder.StoreID, False).FolderPath Then
                                        flow &= "3"
                                        LogMailItemSaved(ReFwParent, "ISP5")
                                        ReFwParent = Nothing
                                        PublicValues.LogLog("mReFwParent = Nothing(folderpath = Outbox)")
                                    ElseIf ReFwParent.ParentMAPIFolder.FolderPath = FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderDrafts, ReFwParent.ParentMAPIFolder.StoreID, False).FolderPath Then
                                        flow &= "4"
                                        LogMailItemSaved(ReFwParent, "ISP6")
                                        ReFwParent = Nothing
                                        PublicValues.LogLog("mReFwParent = Nothing (folderpath = Drafts)")
                                    End If
                                Catch exf As Exception
                                    'dit is controle en mag de eigenlijke verzending niet tegenhouden
                                End Try
                            End If
                            PublicValues.LogValue("CurrentIInsp (3)", CurInspIndex.ToString)

                            ' Earlier filing info is removed from CV_Item and NewMail is set, so
                            ' Mail2File handles the sent mail as a new message.
                            If TheIInsp.CV_Item Is Nothing Then
                                PublicValues.LogError("TheIInsp.CV_Item Is Nothing!", -991)
                            Else
                                UserPropsModule.delete_M2FInfo(TheIInsp.CV_Item)
                            End If
                            TheIInsp.CV_Item.NewMail = True


                            ' The if-part is only for logging-purposes
                            Dim OldSenderAddress As String = TheIInsp.CV_Item.MySenderAddress
                            Dim NewSenderAddress As String = TheIInsp.CV_Item.MySenderAddress(True, True) ' exclsmtp:=True, Force:=True
                            If OldSenderAddress <> NewSenderAddress Then
                                PublicValues.LogLog("Sender address changed from '" & OldSenderAddress & "' to '" & NewSenderAddress & "'")
                            Else
                                PublicValues.LogValue("Sender Address", OldSenderAddress)
                            End If

                            Try
                                PublicValues.LogValue("SentOnBehalfOfName", TheIInsp.CV_Item.SentOnBehalfOfName)
                                PublicValues.LogValue("SendUsingAccount", TheIInsp.CV_Item.OLItem.SendUsingAccount.SmtpAddress)
                            Catch ex As System.Exception
                                PublicValues.LogError(ex, "Account logging")
                            End Try

                            Dim MType As M2FMain.SendStatus
                            MType = M2FMain.SendStatus.BackupSent
                            Dim NullPnt As Object = Nothing
                            Dim MyMeta As mcInterface.FCMeta

                            ' Mail2File receives the window handle found above, no selection, the
                            ' inspector's item and its parent EntryID. Its FCOutput.Cancel becomes
                            ' the method's result.
                            MyMeta = M2FMain.Mail2File(PreviousWindowHandle, NullPnt, TheIInsp.CV_Item, TheIInsp.ParentEntryID, MType)

                            Retval = MyMeta.FCOutput.Cancel
                            PublicValues.LogValue("MType.ItemSending", MyMeta.ItemSending.ToString)
                            PublicValues.LogValue("MailToFile interact Cancel", Retval)
                            ' Three outcomes. Cancel points SaveSentMessageFolder back at Sent
                            ' Items. Save needs no more work. DontSave restores OLItem.Subject
                            ' from MySubject(True) when they differ.
                            If Retval Then
                                PublicValues.LogLog("M2FResult=Cancel")
                                flow &= "6"
                                SetSaveSentMessageFolder(EMail:=TheIInsp.CV_Item)
                            Else
                                flow &= "7"
                                If MyMeta.FCOutput.Save Then
                                    PublicValues.LogLog("M2FResult=Save")
                                Else
                                    PublicValues.LogLog("M2FResult=DontSave")
                                    If TheIInsp.CV_Item.OLItem.Subject <> TheIInsp.CV_Item.MySubject(True) Then
                                        TheIInsp.CV_Item.OLItem.Subject = TheIInsp.CV_Item.MySubject(True)
                                    End If
                                End If
                            End If

                            ' The Saved state is logged before and after the final save ("ISC1",
                            ' "ISC2"). DoEvents then lets Outlook handle pending messages before
                            ' the recovery list is processed.
                            LogMailItemSaved(TheIInsp.CV_Item, "ISC1")

                            Try
                                TheIInsp.CV_Item.OLItem.Save()
                            Catch ex As System.Exception
                                PublicValues.LogError(ex, "Trying to save child mail object")
                            End Try
                            LogMailItemSaved(TheIInsp.CV_Item, "ISC2")
                            System.Windows.Forms.Application.DoEvents()
                            Call SaveProcedures.ProcessRecoveryList()
                        End If
                    End If
                Else
                    ' Items that are neither e-mail nor meeting only get the SaveSentMessageFolder
                    ' redirect, on the late-bound object.
                    flow &= "9"
                    SetSaveSentMessageFolder(MailObject:=MyItem)
                End If
            End If
            Return Retval
        Catch ex As Exception
            PublicValues.LogError(ex)
            Return False
        Finally
            ' Both flags are cleared here, so every return path, including exceptions, releases
            ' them.
            m_ItemSendRunning = False
            PublicValues.MailToFileBezig = False
            PublicValues.LogValue("Cancel", Retval.ToString)
            PublicValues.LogMethodTrace("RunItemSend (" & flow & ")", False)
        End Try
    End Function

    ''' <summary>
    ''' Finds the account whose DeliveryStore has the given StoreID (compared with
    ''' MyCompareEntryIDs). No match or an error returns Nothing.
    ''' </summary>
    Private Function FindStore(StoreID As String) As Microsoft.Office.Interop.Outlook.Store
        Try
            For Each oAccount As Microsoft.Office.Interop.Outlook.Account In PublicValues.MainAddIn.Application.Session.Accounts
                If M2FLib.MyCompareEntryIDs(oAccount.DeliveryStore.StoreID, StoreID) Then
                    Return oAccount.DeliveryStore 'Account is found because the DeliveryStore(Folder).StoreID is equal to the StoreID
                End If
            Next
            Return Nothing
        Catch ex As System.Exception
            PublicValues.LogError(ex, "FindStore")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Restrict first narrows the folder to items whose ConversationTopic equals strTopic exactly;
    ''' for "Budget" the filter is [ConversationTopic] = "Budget". The first of those with exactly
    ''' the same ConversationIndex string is returned, otherwise Nothing.
    ''' </summary>
    Private Function GetOLItemFromFldr(Fldr As Microsoft.Office.Interop.Outlook.MAPIFolder,
                                       strIndex As String, strTopic As String) As Microsoft.Office.Interop.Outlook.MailItem
        Try
            Dim strSearch As String = "[ConversationTopic] = """ & strTopic & """"

            For Each myMailItem As Microsoft.Office.Interop.Outlook.MailItem In Fldr.Items.Restrict(strSearch)
                If myMailItem.ConversationIndex = strIndex Then
                    Return myMailItem
                End If
            Next

            Return Nothing
        Catch ex As System.Exception
            PublicValues.LogError(ex, "GetOLItemFromFldr")
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Same filter as GetOLItemFromFldr, applied to the default folder of FolderType in every store
    ''' in turn. The first match in store order wins, and any error returns Nothing.
    ''' </summary>
    Private Function GetOLItemFromAllStores(FolderType As Microsoft.Office.Interop.Outlook.OlDefaultFolders, strIndex As String, strTopic As String) As Microsoft.Office.Interop.Outlook.MailItem
        Try
            Dim strSearch As String = "[ConversationTopic] = """ & strTopic & """"

            For Each myStore As Microsoft.Office.Interop.Outlook.Store In FolderManipulation.getMAPI.Stores
                Dim myItems As Microsoft.Office.Interop.Outlook.Items = myStore.GetDefaultFolder(FolderType).Items.Restrict(strSearch)

                For Each MyItem As Microsoft.Office.Interop.Outlook.MailItem In myItems
                    If MyItem.ConversationIndex = strIndex Then
                        Return MyItem
                    End If
                Next
            Next

            Return Nothing
        Catch ex As System.Exception
            PublicValues.LogError(ex, "GetOLItemFromAllStores")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs when an item is added to the temp folder. With no explorers, no item, or a batch or
    ''' auto-add running, nothing happens. Slowdown is on whenever SlowdownTime is set to anything
    ''' but "-1".
    ''' </summary>
    Friend Sub RunItemAdd(MyItem As Object)
        Try
            PublicValues.LogMethodTrace("RunItemAdd", True)
            If PublicValues.MainAddIn.GetOLExplorers(False) Is Nothing Then Exit Sub

            If PublicValues.MainAddIn.GetOLExplorers(False).Count = 0 Then Exit Sub
            If MyItem Is Nothing Then Exit Sub

            If PublicValues.Veel2FileBezig Or PublicValues.AutoItemAddBezig Then Exit Sub
            PublicValues.LogValue("MyItem Is Nothing", CStr(MyItem Is Nothing))
            PublicValues.LogValue("Me.OLMailTempFolder.Items.Count", PublicValues.MainAddIn.GetOLMailTempFolder.Items.Count)
            Dim Slowdown As Boolean = CStr(INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "SlowdownTime", "-1")) <> "-1"

            PublicValues.Logger.TimerReset()
            ' Only when the new item itself was filed is the rest of the folder swept. The sweep
            ' repeats until the folder is empty, up to MaxProcess passes, with messages. Whatever
            ' remains is then deleted without a message, since Melding keeps its default of False.
            If ProcessObject(MyItem, Slowdown:=Slowdown) Then
                ProcessFolder(PublicValues.MainAddIn.GetOLMailTempFolder, ProcessUntilEmpty:=True, bMsg:=True, Slowdown:=Slowdown)
                ProcessLeftOvers(PublicValues.MainAddIn.GetOLMailTempFolder, DeleteItems:=True)
            Else
                Exit Sub
            End If

        Catch ex1 As Exception
            ' The error message goes to the user only while logging is on; the error is logged
            ' either way. Finally hides the status screen on every path.
            If PublicValues.Logger.LoggerOn Then
                MsgBox("Error in RunItemAdd!" & vbCrLf & LanReg.LAN.ResString(53, ILang.ResStringType.RSErrors), MsgBoxStyle.Critical, "MailToFileXL")
            End If
            PublicValues.LogError(ex1)
        Finally
            PublicValues.StScr.Verberg()
            PublicValues.LogMethodTrace("RunItemAdd", False)
        End Try
    End Sub

    Friend Sub RunItemRemove()
        PublicValues.LogLog("OLMailToArchiveItems_ItemRemove event triggered from MailToFile_Temp folder")
    End Sub

    ''' <summary>
    ''' Tracks a newly opened inspector. DuringStartup returns at once. A non-.msg inspector clears
    ''' pSingleMsgFile. Batch runs are skipped, and only mail, report and meeting-request items go
    ''' on. A ParentMailHandle of -99 saves the item first. MakeNewIInsp runs in startup mode for a
    ''' .msg inspector or while pStartupRunning is set, and the result is added to the active list.
    ''' </summary>
    Friend Sub RunNewInspector(ByRef NewInspector As Microsoft.Office.Interop.Outlook.Inspector,
                           NewInpectorHandle As Integer,
                           ParentMailHandle As Integer, Optional MyMail As M2F_Mail = Nothing,
                           Optional MsgInspector As Boolean = False, Optional DuringStartup As Boolean = False)
        Dim flow As String = "a"
        Try
            PublicValues.LogMethodTrace("RunNewInspector", True)

            If DuringStartup Then
                PublicValues.LogValue("DuringStartup", DuringStartup.ToString & " - exiting...")
                Exit Sub
            End If
            If Not MsgInspector Then
                If PublicValues.pSingleMsgFile Then
                    PublicValues.pSingleMsgFile = False 'so inline inspectors perform userproperties
                End If 'PublicValues.pSingleMsgFile

            End If


            If PublicValues.Veel2FileBezig Then
                flow &= "b"
                PublicValues.LogLog("Exiting Outlook_NewInspector (ManyToFile is running)")
                Exit Sub
            End If
            flow &= "c"

            ' Class is read late-bound from CurrentItem; any other item class, such as an
            ' appointment or contact, ends the method without tracking.
            Dim iType As Integer = NewInspector.CurrentItem.Class
            PublicValues.LogValue("NewInspector.CurrentItem.Class", iType.ToString)

            If iType = Outlook.OlObjectClass.olMail Or
                iType = Outlook.OlObjectClass.olReport Or
                iType = Outlook.OlObjectClass.olMeetingRequest Then
            Else
                Exit Sub
            End If

            Try
                If ParentMailHandle = -99 Then
                    PublicValues.LogLog("Trying to save Inspector.CurrentItem")
                    NewInspector.CurrentItem.save
                End If
            Catch ex As System.Exception
                PublicValues.LogError(ex, "Trying to save Inspector.CurrentItem")
            End Try

            Dim NewInsp As IInsp = MakeNewIInsp(NewInspector, NewInpectorHandle, ParentMailHandle, DuringStartup:=DuringStartup Or MsgInspector Or pStartupRunning)

            If NewInsp Is Nothing Then Exit Sub
            ' ParentHandle is set to ParentMailHandle after MakeNewIInsp, replacing any handle
            ' MakeNewIInsp worked out.
            NewInsp.ParentHandle = ParentMailHandle
            PublicValues.MainAddIn.GetOLActiveIInspectors.Add(NewInsp)

            LogOLIInspectors() 'alleen logging
        Catch exRTO As Exception
            PublicValues.LogError(exRTO.Message & " (" & flow & ")", exRTO.HResult)
        Finally
            PublicValues.LogMethodTrace("RunNewInspector", False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the index of the tracked inspector behind a send, or -1. Pass 1 accepts an exact
    ''' window-handle match. Pass 2 also accepts a matching conversation index, or failing that
    ''' topic, but only for inspectors whose handle is still 0; such an inspector then takes on
    ''' ActiveWindowHandle. Example: handles [100, 0], active handle 200, and entry 1 matches by
    ''' index: entry 1 gets handle 200 and 1 is returned.
    ''' </summary>
    Public Function GetCurrentIInsp(ActiveWindowHandle As Integer, oMailItem As Object) As Integer
        Dim flow As String = "a"
        Dim TheIInsp As IInsp = Nothing
        Try
            PublicValues.LogMethodTrace("GetCurrentIInsp", True)
            PublicValues.LogValue("ActiveWindowHandle", WindowAPICalls.LogHandle(ActiveWindowHandle))
            For Ctr As Integer = 0 To PublicValues.MainAddIn.GetOLActiveIInspectors.Count - 1
                flow &= "b"
                TheIInsp = PublicValues.MainAddIn.GetOLActiveIInspectors.Item(Ctr)
                If TheIInsp IsNot Nothing Then
                    'SCENARIO 1: de Windowtitle geldt
                    flow &= "c"
                    If TheIInsp.InspectorHandle = ActiveWindowHandle Then
                        PublicValues.LogValue("bijpassende inspector gevonden Caption[1]", TheIInsp.InspectorObject.Caption)
                        Return Ctr
                    Else
                        Continue For
                    End If
                Else
                    PublicValues.LogLog("!! OLActiveIInspectors[1](" & Ctr.ToString & ") Is Nothing !!")
                End If
            Next

            'SCENARIO 2: via conversation index or topic
            For Ctr As Integer = 0 To PublicValues.MainAddIn.GetOLActiveIInspectors.Count - 1
                flow &= "d"
                TheIInsp = PublicValues.MainAddIn.GetOLActiveIInspectors.Item(Ctr)
                If TheIInsp IsNot Nothing Then
                    flow &= "e"
                    PublicValues.LogValue("TheIInsp.InspHandleString[2]", TheIInsp.InspectorHandle.ToString)

                    If TheIInsp.InspectorHandle = ActiveWindowHandle Then
                        PublicValues.LogValue("Huidige Inspector Caption[2]", TheIInsp.InspectorObject.Caption)
                        Return Ctr
                    End If

                    flow &= "f"
                    If InspectorControl.CompareConversationIndices(TheIInsp, oMailItem) Then
                        If TheIInsp.InspectorHandle = 0 Then
                            PublicValues.LogValue("bijpassende inspector gevonden, via convers_indices, caption[2]", TheIInsp.InspectorObject.Caption)
                            TheIInsp.InspectorHandle = ActiveWindowHandle
                            Return Ctr
                        End If
                    End If


                    flow &= "g"
                    If InspectorControl.CompareConversationTopics(TheIInsp, oMailItem) Then
                        If TheIInsp.InspectorHandle = 0 Then
                            PublicValues.LogValue("bijpassende inspector gevonden, via convers_topic, caption[2]", TheIInsp.InspectorObject.Caption)
                            TheIInsp.InspectorHandle = ActiveWindowHandle
                            Return Ctr
                        End If
                    End If


                    flow &= "h"
                Else
                    PublicValues.LogLog("!! OLActiveIInspectors[2](" & Ctr.ToString & ") Is Nothing !!")
                End If
            Next

            flow &= "i"
            Return -1
        Catch ex As System.Exception
            PublicValues.LogError(ex)
            Return -1
        Finally
            If TheIInsp IsNot Nothing Then TheIInsp = Nothing
            PublicValues.LogMethodTrace("GetCurrentIInsp (Flow= " & flow & ") ", False)
        End Try
    End Function

    ''' <summary>
    ''' First looks for the inspector holding this very M2F_Mail with the same SavedArchiveID; that
    ''' hit also sets pIsSaved. A negative SavedArchiveID stops there with Nothing. Otherwise any
    ''' inspector whose item has the same SavedArchiveID is accepted.
    ''' </summary>
    Friend Function GetInsp(MyItem As M2F_Mail) As Microsoft.Office.Interop.Outlook.Inspector
        Try

            For Idx As Integer = 0 To PublicValues.MainAddIn.GetOLActiveIInspectors.Count - 1
                If PublicValues.MainAddIn.GetOLActiveIInspectors.Item(Idx) IsNot Nothing Then
                    If PublicValues.MainAddIn.GetOLActiveIInspectors.Item(Idx).CV_Item Is MyItem AndAlso PublicValues.MainAddIn.GetOLActiveIInspectors.Item(Idx).CV_Item.SavedArchiveID = MyItem.SavedArchiveID Then
                        PublicValues.pIsSaved = True
                        Return PublicValues.MainAddIn.GetOLActiveIInspectors.Item(Idx).InspectorObject
                    End If
                End If
            Next
            Dim ArchID As Integer = MyItem.SavedArchiveID
            If ArchID < 0 Then
                Return Nothing
            End If
            For Idx2 As Integer = 0 To PublicValues.MainAddIn.GetOLActiveIInspectors.Count - 1
                If PublicValues.MainAddIn.GetOLActiveIInspectors.Item(Idx2) IsNot Nothing AndAlso PublicValues.MainAddIn.GetOLActiveIInspectors.Item(Idx2).CV_Item IsNot Nothing Then
                    If PublicValues.MainAddIn.GetOLActiveIInspectors.Item(Idx2).CV_Item.SavedArchiveID = ArchID Then
                        PublicValues.LogLog("Op basis van de ArchivedID kon (met GetInsp) een inspector gevonden worden bij dit item")
                        Return PublicValues.MainAddIn.GetOLActiveIInspectors.Item(Idx2).InspectorObject
                    End If
                End If
            Next
            PublicValues.LogLog("Er kon (met GetInsp) geen inspector gevonden worden bij dit item!!")
            Return Nothing
        Catch ex As System.Exception
            PublicValues.LogError(ex, "GetInsp")
            Return Nothing
        End Try
    End Function

    ' Makes a new Inspector type and sets it IInsp "object"
    Friend Function MakeNewIInsp(NewInspector As Microsoft.Office.Interop.Outlook.Inspector,
                               NewInspectorHandle As Integer,
                               PreviousWindowHandle As Integer, Optional NoParent As Boolean = False,
                               Optional DuringStartup As Boolean = False) As IInsp
        ' NewMail is True only for an item that is neither sent nor stored (empty EntryID). A
        ' parent is looked up only when NoParent is not set, PreviousWindowHandle is not -99,
        ' startup mode is off, the item is not a meeting, and the licence is XLMTFTrial, HTMTLite,
        ' HTMTOLLite or HTMTShareware. During a send the parent is the first item of the active
        ' explorer's selection. Otherwise, for an item that is not a .msg file, GetM2FParent
        ' supplies the parent.
        Dim flow As String = "a"
        Try
            PublicValues.LogMethodTrace("MakeNewIInsp", True)
            PublicValues.LogValue("DuringStartup", DuringStartup.ToString)

            flow = flow & "d"
            Dim NewM2FInsp As New IInsp
            With NewM2FInsp
                flow = flow & "e"
                .InspectorObject = NewInspector

                flow = flow & "f"
                .CV_Item = .MyIInspItem(NewInspector, True)
                flow = flow & "g"


                'DoEvents is here for the Toggle Inline Response screen collapsion
                Application.DoEvents()
                .InspectorCaption = NewInspector.Caption
                .InspectorHandle = NewInspectorHandle
                flow = flow & "h"

                If .CV_Item Is Nothing Then
                    flow = flow & "1"
                    PublicValues.LogError(".CV_Item Is Nothing In NewInspector", -380)
                Else
                    flow = flow & "2"
                    .CV_Item.NewMail = (.CV_Item.Sent = False And .CV_Item.EntryID = "")
                    flow = flow & "i"
                    PublicValues.LogValue("IsMsgFile", .CV_Item.IsMsgFile.ToString)
                    .ItemEntryID = .CV_Item.EntryID
                End If
                .ParentEntryID = ""

                ' NoParent is the only case in this group that writes ParentHandle (0); the -99
                ' and startup cases leave it unchanged.
                If NoParent Or PreviousWindowHandle = -99 Or DuringStartup Then
                    flow = flow & "3"
                    If NoParent Then .ParentHandle = 0
                Else
                    If ControleModule.IsMeetingItem(.CV_Item) Then
                        flow &= "x"
                        .ParentHandle = 0
                    Else
                        flow = flow & "4"
                        ' Not (...) sends every licence outside the four listed to the branch that
                        ' does no parent lookup (flow "5").
                        If Not (LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.XLMTFTrial Or
                            LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.HTMTLite Or
                            LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.HTMTOLLite Or
                            LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.HTMTShareware) Then
                            flow = flow & "5"
                        Else
                            flow = flow & "6"
                            If m_ItemSendRunning Then
                                If PublicValues.MainAddIn.OLInstance.ActiveExplorer.Selection IsNot Nothing Then
                                    Try
                                        flow = flow & "j"
                                        .ParentType = IInsp.ParentTypes.ParentTypeExplorer

                                        .ParentHandle = PreviousWindowHandle
                                        Try
                                            ' Selection.Item(1) is 1-based; a first item that is
                                            ' not a MailItem makes the cast throw, which is logged
                                            ' and leaves ParentEntryID empty.
                                            .ParentEntryID = CType(PublicValues.MainAddIn.OLInstance.ActiveExplorer.Selection.Item(1), Microsoft.Office.Interop.Outlook.MailItem).EntryID
                                        Catch ex3 As System.Exception
                                            PublicValues.LogError(ex3, "CType(MainAddIn.OLInstance.ActiveExplorer.Selection.Item(1), Outlook.MailItem)")
                                        End Try
                                        flow = flow & "k"
                                    Catch ex1 As System.Exception
                                        flow = flow & "M"
                                        PublicValues.LogError(ex1, "PotentialParent: " & ex1.Message)
                                    End Try
                                End If
                            Else
                                If .CV_Item Is Nothing Then
                                    flow = flow & "n"
                                Else
                                    If .CV_Item.IsMsgFile Then
                                        .ParentEntryID = ""
                                        flow = flow & "x"
                                    Else
                                        flow = flow & "o"
                                        Dim ptPrtType As IInsp.ParentTypes = IInsp.ParentTypes.ParentTypeUnknown
                                        Dim ptPrtHandle As Integer = -1
                                        Dim ptPrtEntryID As String = ""
                                        InspectorControl.GetM2FParent(.CV_Item, PreviousWindowHandle, ptPrtType, ptPrtHandle, False, True, ptPrtEntryID)
                                        .ParentType = ptPrtType
                                        .ParentHandle = ptPrtHandle
                                        .ParentEntryID = ptPrtEntryID
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If


            End With
            flow = flow & "7"

            If NewM2FInsp.ParentEntryID = "" Then
                PublicValues.LogLog("Deze mail heeft (voorlopig) GEEN parent-mail")
            Else
                PublicValues.LogLog("Deze mail heeft WEL parent-mail")
            End If

            With NewM2FInsp
                ' The caption is read again because it can change after DoEvents. A non-zero text
                ' comparison means it changed, and the stored caption is updated.
                If StrComp(.InspectorCaption, NewInspector.Caption, CompareMethod.Text) Then
                    flow = flow & "s"
                    PublicValues.LogLog("Caption changed from '" & .InspectorCaption & "' into '" & NewInspector.Caption & "'")
                    .InspectorCaption = NewInspector.Caption
                End If
            End With

            flow = flow & "t"
            Return NewM2FInsp
        Catch ex As System.Exception
            PublicValues.LogError(ex)
            Return Nothing
        Finally
            PublicValues.LogMethodTrace("MakeNewIInsp (" & flow & ")", False)
        End Try
    End Function

    ''' <summary>
    ''' "-1" stands for a missing value. A pending SetLang, first from SETTINGS and then from
    ''' USER_SETTINGS, is written to Lang and deleted, so it applies once. A user without Lang
    ''' inherits the .DEFAULT value. With neither, Lang becomes "1". Example: .DEFAULT "2" with no
    ''' user Lang and no SetLang writes "2"; a user Lang of "3" with SetLang "4" writes "4".
    ''' </summary>
    Private Sub CheckLanguage()
        Try
            Dim RegLangChk1 As String, RegLangChk2 As String,
                 RegLangChk_U As String
            RegLangChk1 = LocalNetwork.GetRegKeyValue(".DEFAULT\Software\MailToFile\SETTINGS", "Lang",
                                                     LocalNetwork.HKeys_Enum.Users, "-1")
            RegLangChk2 = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "Lang", "-1")
            PublicValues.LogValue("Lang in .DEFAULT", RegLangChk1)
            PublicValues.LogValue("Lang in SETTINGS", RegLangChk2)
            RegLangChk_U = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "SetLang", "-1")
            If RegLangChk_U <> "-1" Then
                RegLangChk2 = RegLangChk_U
                INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "Lang", RegLangChk_U, Microsoft.Win32.RegistryValueKind.String)
                INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "SetLang")
            Else
                RegLangChk_U = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "SetLang", "-1")
                If RegLangChk_U <> "-1" Then
                    RegLangChk2 = RegLangChk_U
                    INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "Lang", RegLangChk_U, Microsoft.Win32.RegistryValueKind.String)
                    INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "SetLang")
                End If
            End If

            If RegLangChk2 = "-1" And RegLangChk1 <> "-1" Then
                PublicValues.LogLog("Language copied from Users to CurrentUser (onetime action)")
                RegLangChk2 = RegLangChk1
                INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "Lang", RegLangChk2, Microsoft.Win32.RegistryValueKind.String)
            End If
            ' Only the local copy of the .DEFAULT value changes here; the registry is not written.
            If RegLangChk2 <> "-1" And RegLangChk1 <> "-1" Then
                If RegLangChk2 <> RegLangChk1 Then
                    RegLangChk1 = RegLangChk2 '(.default version is overruled by the user setting)
                End If
            End If


            If RegLangChk2 = "-1" Then
                INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "Lang", "1", Microsoft.Win32.RegistryValueKind.String)
                PublicValues.LogLog("Language set to " & PublicValues.M2FLanguage(True))
            End If
        Catch exLC As System.Exception
            PublicValues.LogError(exLC, "CheckLanguage")
        End Try

    End Sub

    ''' <summary>
    ''' SaveXml is copied from the .DEFAULT hive only when the current user has no value of their
    ''' own, so an existing user setting is never overwritten.
    ''' </summary>
    Private Sub CheckSaveXml()
        Try

            Dim RegSaveXML As String
            RegSaveXML = LocalNetwork.GetRegKeyValue(".DEFAULT\Software\MailToFile\SETTINGS", "SaveXml",
                                                     LocalNetwork.HKeys_Enum.Users, "-1")
            If INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "SaveXml", "-1") = "-1" AndAlso RegSaveXML <> "-1" Then
                PublicValues.LogLog("SaveXml registry value onetime correction!")
                INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "SaveXml", RegSaveXML, Microsoft.Win32.RegistryValueKind.String)
            End If
        Catch exSx As System.Exception
            PublicValues.LogError(exSx, "CheckSaveXml")
        End Try
    End Sub

    ''' <summary>
    ''' Each line starts with the add-in's description, so sorting orders the log alphabetically by
    ''' description. The lines are numbered from 01 with two digits.
    ''' </summary>
    Friend Sub LogAddins()
        Try
            Dim addins As Microsoft.Office.Core.COMAddIns = PublicValues.MainAddIn.OLInstance.COMAddIns
            Dim slogaddins As New List(Of String)
            PublicValues.LogLog("ADDINS:")
            For addctr As Integer = 1 To addins.Count
                slogaddins.Add(addins.Item(addctr).Description & IIf(addins.Item(addctr).Connect, " [ENABLED", " [DISABLED") & "; PROGID = " & addins.Item(addctr).ProgId & "]")
            Next
            slogaddins.Sort()
            For addctr As Integer = 0 To slogaddins.Count - 1
                PublicValues.LogLog(" " & (addctr + 1).ToString("00") & " " & slogaddins.Item(addctr))
            Next
        Catch ex As System.Exception
            PublicValues.LogError(ex, "LogAddins")
        End Try
    End Sub


    ''' <summary>
    ''' Files the current explorer selection. Nothing is filed from an Outbox (resource 8). An empty
    ''' selection or a single item that is not mail, report or meeting shows resource 22, and a
    ''' single post item shows resource 92. A single item is built into an M2F_Mail and saved after
    ''' filing. Several items go to Mail2File as one selection, with AlreadySent status, after the
    ''' licence limits below.
    ''' </summary>
    Public Sub M2FClick()
        Dim flow As String = "a"
        Dim MyM2F_Mail As New M2F_Mail
        Try
            PublicValues.LogMethodTrace("M2FClick", True)
            If Not AutoArchive.CheckAutoArchive Then
                Return
            End If
            If LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.CocoSec And PublicValues.GetOLVersion > 12 Then
                PublicValues.LogLog("[Easyware met OL>2007!!]")
                flow = flow & "b"
                Return
            End If

            If PublicValues.Veel2FileBezig Then
                PublicValues.LogLog("(VeelToFile bezig)")
                flow = flow & "d"
                Return
            End If

            PublicValues.Logger.TimerReset()

            Dim psg As String = LanReg.LAN.ResString(8, ILang.ResStringType.RSMsgBoxes)
            Dim bContinue As Boolean

            Dim myExpl As Microsoft.Office.Interop.Outlook.Explorer = PublicValues.MainAddIn.OLInstance.ActiveExplorer
            Dim myfolder As Microsoft.Office.Interop.Outlook.MAPIFolder = myExpl.CurrentFolder
            Dim myselection As Object = myExpl.Selection
            Dim sStoreID As String = myfolder.StoreID

            'check on outbox
            If Not FolderManipulation.MAPIDefaultFolderExists(sStoreID, Outlook.OlDefaultFolders.olFolderOutbox) Then
                bContinue = True
            Else
                ' When the current folder's store has an Outbox, filing is allowed only if the
                ' folder is not that Outbox, compared by EntryID.
                bContinue = Not M2FLib.MyCompareEntryIDs(myfolder.EntryID, FolderManipulation.GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox, sStoreID, True).EntryID)
            End If
            PublicValues.LogValue("bContinue", bContinue.ToString)
            If bContinue = False Then
                PublicValues.LogLog("bContinue=False, Msg To user")
                MsgBox(psg, MsgBoxStyle.OkOnly, "MailToFileXL")
                flow = flow & "g"
                Return
            Else
                PublicValues.LogLog("Voor 'ExpCount = SelectionCount(OLActiveIExplorers(ExplID).ThisExplorer.Selection)'")
            End If
            Dim ExpCount As Integer = myselection.count
            PublicValues.LogLog("Na 'ExpCount = SelectionCount(OLActiveIExplorers(ExplID).ThisExplorer.Selection)'")
            If ExpCount = 0 Then
                'if no e-mail is selected
                flow = flow & "h"
                PublicValues.LogLog("Na 'If OLActiveIExplorers(ExplID).ThisExplorer.Selection Is Nothing Then' (True)")
                MsgBox(LanReg.LAN.ResString(22, ILang.ResStringType.RSMsgBoxes),
                            MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "MailToFileXL")
            End If
            If ExpCount > 0 Then
                If ExpCount = 1 Then
                    If ControleModule.IsPostItem(myselection.Item(1)) Then
                        ' The split gives three line-break strings, which are passed to resource
                        ' 92 as its arguments.
                        MsgBox(LanReg.LAN.ResString(92, ILang.ResStringType.RSMsgBoxes, Split(vbCrLf & vbCrLf & "%&^" & vbCrLf & "%&^" & vbCrLf, "%&^")), MsgBoxStyle.Exclamation, "MailToFileXL")
                        ExpCount = 0
                    ElseIf Not (ControleModule.IsEmail(myselection.Item(1)) Or ControleModule.IsReport(myselection.Item(1)) Or ControleModule.IsMeetingItem(myselection.Item(1))) Then
                        flow = flow & "i"
                        MsgBox(LanReg.LAN.ResString(22, ILang.ResStringType.RSMsgBoxes),
                                      MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "MailToFileXL")
                        ExpCount = 0
                    End If
                End If
            End If
            If ExpCount = 0 Then Return

            If ExpCount > 1 Then
                flow = flow & "j"
                PublicValues.LogValue("ExpSelection.Count <> 1", "True")
                Dim COMAddedLegacySaveAs As Boolean = INIRegistryLib.GetM2FINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "LegacySaveAs", "False").ToLower = "true"

                ' And binds tighter than Or. Shareware, or XLVNTrial without LegacySaveAs, is
                ' limited to 3 items (5 selected shows resource 24). XLFullVersion, or XLVNTrial
                ' with LegacySaveAs, is limited to 50 (60 shows resource 25, 30 goes on). Other
                ' licences have no limit here.
                If (LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.HTMTShareware Or LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.XLVNTrial And COMAddedLegacySaveAs = False) And ExpCount > 3 Then
                    MsgBox(LanReg.LAN.ResString(24, ILang.ResStringType.RSMsgBoxes),
                        MsgBoxStyle.Information, "MailToFileXL")
                ElseIf (LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.XLFullVersion Or LanReg.REG.MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.XLVNTrial And COMAddedLegacySaveAs = True) And ExpCount > 50 Then
                    MsgBox(LanReg.LAN.ResString(25, ILang.ResStringType.RSMsgBoxes),
                        MsgBoxStyle.Information, "MailToFileXL")
                Else
                    bContinue = False
                    ' A multi-selection goes on if at least one item is mail, report or meeting;
                    ' the whole selection is then passed to Mail2File.
                    For prectr As Integer = 1 To CInt(myselection.Count)
                        If ControleModule.IsEmail(myselection.Item(prectr)) Then
                            bContinue = True
                            Exit For
                        Else
                            If ControleModule.IsReport(myselection.Item(prectr)) Then
                                bContinue = True
                                Exit For
                            Else
                                If ControleModule.IsMeetingItem(myselection.Item(prectr)) Then
                                    bContinue = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If bContinue Then
                        PublicValues.MailToFileBezig = True
                        Call M2FMain.Mail2File(0, myselection, Nothing, "", M2FMain.SendStatus.AlreadySent)
                        PublicValues.MailToFileBezig = False
                        Call SaveProcedures.ProcessRecoveryList()
                    Else
                        MsgBox(LanReg.LAN.ResString(22, ILang.ResStringType.RSMsgBoxes),
                                  MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "MailToFileXL")
                    End If
                    flow = flow & "k"
                End If
            Else
                Try
                    If MyM2F_Mail.Make(myselection.Item(1), False) Then
                        PublicValues.MailToFileBezig = True 'Om NewItem uit te schakelen
                        flow = flow & "m"
                        Call M2FMain.Mail2File(0, Nothing, MyM2F_Mail, "", M2FMain.SendStatus.AlreadySent)
                        PublicValues.MailToFileBezig = False
                        PublicValues.LogValue("Na Mail2File()", "True")
                    End If
                    LogMailItemSaved(MyM2F_Mail, "MC")
                    Call MyM2F_Mail.Save(False, True)

                Catch ex As System.Exception
                    PublicValues.LogError(ex, "MyItem.Make(ExpSel.Item(1))")
                End Try
                flow = flow & "n"
                Call SaveProcedures.ProcessRecoveryList()
            End If


            ' Releases the mail wrapper and the COM references in their own Try, so a failure here
            ' is logged with the flow letters and never reaches the outer message.
            Try
                flow = flow & "o"
                flow = flow & "p"
                M2FMain.KillM2F_Mail(MyM2F_Mail)
                flow = flow & "q"
                MyM2F_Mail = Nothing
                flow = flow & "r"
                M2FMain.KillObject(myselection, True)
                flow = flow & "s"
                If myselection IsNot Nothing Then
                    myselection = Nothing
                End If
                flow = flow & "t"
                If myfolder IsNot Nothing Then
                    myfolder = Nothing
                End If
                flow = flow & "u"
                If myExpl IsNot Nothing Then
                    myExpl = Nothing
                End If
                flow = flow & "v"
            Catch ex1 As System.Exception
                PublicValues.LogError(ex1, "Trying to set objects to Nothing, flow =" & flow)
            End Try

        Catch ex As System.Exception
            MsgBox(LanReg.LAN.ResString(7, ILang.ResStringType.RSMsgBoxes), MsgBoxStyle.Critical, LanReg.REG.StrRegAppName)
            PublicValues.LogError(ex)
        Finally
            ' The status screen stays up while a batch run is active. The busy flag is cleared
            ' here as well, so the early returns above cannot leave it set.
            If PublicValues.Veel2FileBezig = False Then
                PublicValues.StScr.Verberg()
            End If
            PublicValues.MailToFileBezig = False
            PublicValues.LogMethodTrace("M2FClick (flow=" & flow & ")", False)
        End Try

    End Sub

    ''' <summary>
    ''' Removes only the first tracked inspector whose InspectorHandle equals the given handle; an
    ''' unknown handle changes nothing.
    ''' </summary>
    Friend Sub UpdateList(IInspHandle As Integer)
        Try
            Dim CurrInspIndex As Integer = -1
            For Ctr As Integer = 0 To PublicValues.MainAddIn.GetOLActiveIInspectors.Count - 1
                If PublicValues.MainAddIn.GetOLActiveIInspectors.Item(Ctr) IsNot Nothing Then
                    If PublicValues.MainAddIn.GetOLActiveIInspectors.Item(Ctr).InspectorHandle = IInspHandle Then
                        CurrInspIndex = Ctr
                        Exit For
                    End If
                End If
            Next
            If CurrInspIndex >= 0 Then
                PublicValues.LogLog("Removing from list of IInsp at " & CurrInspIndex.ToString)
                PublicValues.MainAddIn.GetOLActiveIInspectors.RemoveAt(CurrInspIndex)
            End If
        Catch ex As System.Exception
            PublicValues.LogError(ex, "UpdateList")
        End Try
    End Sub

    ''' <summary>
    ''' Needs at least one explorer and a ribbon reference. It switches to the built-in mail tab and
    ''' invalidates the three add-in controls, so Office asks their callbacks again for the current
    ''' licence state.
    ''' </summary>
    Friend Sub ShowRibbonControls()
        Dim flow As String = "a"
        Try
            PublicValues.LogMethodTrace("ShowRibbonControls", True)
            If PublicValues.MainAddIn.OLInstance.Explorers Is Nothing Then Exit Sub
            flow &= "b"
            If PublicValues.MainAddIn.OLInstance.Explorers.Count > 0 Then
                flow &= "c"
                If PublicValues.pRibbon IsNot Nothing Then
                    flow &= "d"
                    PublicValues.LogLog("Fixing Ribbon Menu Caption")
                    flow &= "e"
                    PublicValues.pRibbon.ActivateTabMso("TabMail")
                    flow &= "f"
                    PublicValues.pRibbon.InvalidateControl("M2F_More")
                    flow &= "g"
                    PublicValues.pRibbon.InvalidateControl("M2F_Open")
                    PublicValues.pRibbon.InvalidateControl("M2F_Drop")
                Else
                    flow &= "h"
                    PublicValues.LogLog("pRibbon is still Nothing!")
                End If
            Else
                flow &= "i"
                PublicValues.LogLog("No Explorers found!")
            End If


        Catch eX As Exception
            PublicValues.LogError(eX)
        Finally
            PublicValues.LogMethodTrace("ShowRibbonControls (" & flow & ")", False)
        End Try

    End Sub

    Friend Sub LogInspectors()
        Try
            Dim NumOfInspector As Integer
            If PublicValues.MainAddIn.GetOLInspectors(False, False) Is Nothing Then
                NumOfInspector = 0
            Else
                NumOfInspector = PublicValues.MainAddIn.GetOLInspectors(False, False).Count
            End If
            PublicValues.LogValue("Number of Inspectors", NumOfInspector.ToString)
        Catch ex As System.Exception
            PublicValues.LogError(ex, "LogInspectors")
        End Try
    End Sub

    ''' <summary>
    ''' Holds the mail created by CreateInspector, so the item stays referenced at module level
    ''' after the method returns.
    ''' </summary>
    Public HiddenOLMailItem As Microsoft.Office.Interop.Outlook.MailItem

    ''' <summary>
    ''' Creates a new mail item whose subject is a fixed prefix plus a random suffix, and adds an
    ''' inspector for it. Inspectors.Add does not display the window. Both Try levels only log or
    ''' ignore failures.
    ''' </summary>
    Friend Sub CreateInspector()
        Try
            Try
                HiddenOLMailItem = CType(PublicValues.MainAddIn.OLInstance.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem), Microsoft.Office.Interop.Outlook.MailItem)
                HiddenOLMailItem.Subject = "system mailtofile invisible mailitem " & RandomString()
                PublicValues.MainAddIn.OLInstance.Inspectors.Add(HiddenOLMailItem)
            Catch ex As System.Exception
                PublicValues.LogError(ex, "CreateInspector")
            End Try
        Catch ex2 As System.Exception
            'hopefully nothing
        End Try
    End Sub
    ''' <summary>
    ''' The length is drawn from Random.Next(0, 61), whose upper bound is exclusive, so it runs from
    ''' 0 to 60 characters and can be empty. Each character comes from the 62 letters and digits. An
    ''' exception returns the whole character set instead.
    ''' </summary>
    Public Function RandomString() As Object

        Dim validc As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"
        Try
            Dim Range As Random = New Random()
            Dim builder As New StringBuilder()
            Dim j As Integer
            Dim ctr As Integer
            For ctr = 1 To Range.Next(0, 61)
                j = Range.Next(0, validc.Length)
                builder.Append(validc.Substring(j, 1))
            Next
            Return builder.ToString
        Catch ex As Exception
            PublicValues.LogError(ex, "RandomString")
            Return validc
        End Try
    End Function

    ''' <summary>
    ''' First gathers the captions of open windows. Each Outlook inspector is then logged with its
    ''' Saved state and whether its caption is among those windows; "True" is padded to five
    ''' characters to line up with "False". An unsaved inspector whose caption is not found is
    ''' saved, but only when the window list is not empty. Values from the previous round are logged
    ''' again when a read fails.
    ''' </summary>
    Friend Sub LogOLIInspectors()
        Dim flow As String = "a"
        Try
            PublicValues.LogMethodTrace("LogOLIInspectors", True)
            PublicValues.LogLog("Outlook Inspectors:")
            Dim OL_List As New List(Of String)
            For Each iwnd As OpenWindows.SingleWindow In OpenWindows.GetOpenWindows
                OL_List.Add(iwnd.sCaption)
            Next
            With PublicValues.MainAddIn
                Dim Opened As String = ""
                Dim Visible As String = ""
                Dim Cpt As String = ""
                flow &= "b"
                For ctr As Integer = 1 To .GetOLInspectors(False, False).Count
                    Try
                        Opened = .GetOLInspectors(False, False).Item(ctr).CurrentItem.Saved.ToString
                        flow &= "c"
                        If Opened.Length = 4 Then Opened &= " "
                        Cpt = .GetOLInspectors(False, False).Item(ctr).Caption.Trim
                        Visible = OL_List.Contains(Cpt).ToString
                        If Visible.Length = 4 Then Visible &= " "
                        flow &= "d"
                    Catch ex As System.Exception
                        flow &= "E"
                        'do nothing
                    End Try
                    PublicValues.LogLog(ctr.ToString & " Saved=" & Opened & " Visible=" & Visible & " Caption=" & Cpt)
                    flow &= "f"
                    Try
                        If OL_List.Count > 0 Then
                            flow &= "g"
                            If Not OL_List.Contains(Cpt) Then
                                flow &= "h"
                                If Not .GetOLInspectors(False, False).Item(ctr).CurrentItem.Saved Then
                                    Try
                                        flow &= "i"
                                        PublicValues.LogLog("Trying to save invisible inspector")
                                        .GetOLInspectors(False, False).Item(ctr).CurrentItem.Save()
                                        flow &= "j"
                                    Catch ex As System.Exception
                                        flow &= "K"
                                        'do nothing
                                    End Try


                                End If
                            End If
                        End If
                    Catch ex As System.Exception
                        flow &= "L"
                        'do nothing
                    End Try
                    flow &= "m"
                Next ctr
                PublicValues.LogLog("MailToFile IInspectors:")
                flow &= "n"
                For ctr As Integer = 0 To .GetOLActiveIInspectors.Count - 1
                    Try
                        flow &= "o"
                        Opened = .GetOLActiveIInspectors.Item(ctr).InspectorObject.CurrentItem.Saved.ToString
                        If Opened.Length = 4 Then Opened &= " "
                        Cpt = .GetOLActiveIInspectors.Item(ctr).InspectorObject.Caption.Trim
                        flow &= "p"
                    Catch ex As System.Exception
                        flow &= "Q"
                        'do nothing
                    End Try
                    flow &= "r"
                    PublicValues.LogLog((ctr + 1).ToString & " Saved=" & Opened & "               Caption=" & Cpt)
                Next ctr
            End With
            flow = flow & "s"
        Catch exLII As Exception
            flow = flow & "T"
            PublicValues.LogError(exLII)
        Finally
            PublicValues.LogMethodTrace("LogOLIInspectors (" & flow & ")", False)
        End Try
    End Sub

    ''' <summary>
    ''' Items opened from .msg files are not logged. Otherwise the Saved flag is read from the
    ''' Outlook object matching the wrapper's type: mail, report or meeting.
    ''' </summary>
    Friend Sub LogMailItemSaved(ByRef MyMail As M2F_Mail, ExtraInfo As String)
        Try
            If MyMail.IsMsgFile Then

            Else
                Select Case MyMail.M2F_ObjectType
                    Case M2F_Mail.ObjectType.OutlookEmail
                        If MyMail IsNot Nothing Then
                            PublicValues.LogLog("== " & ExtraInfo & " MailItem.Saved=" & MyMail.OLItem.Saved.ToString & " Subject=" & MyMail.MySubject)
                        End If
                    Case M2F_Mail.ObjectType.OutlookReport
                        If MyMail IsNot Nothing Then
                            PublicValues.LogLog("== " & ExtraInfo & " MailItem.Saved=" & MyMail.OLReport.Saved.ToString & " Subject=" & MyMail.MySubject)
                        End If
                    Case M2F_Mail.ObjectType.OutlookMeeting
                        If MyMail IsNot Nothing Then
                            PublicValues.LogLog("== " & ExtraInfo & " MailItem.Saved=" & MyMail.OLMeeting.Saved.ToString & " Subject=" & MyMail.MySubject)
                        End If
                End Select
            End If
        Catch ex As System.Exception
            PublicValues.LogError(ex, "LogMailItemSaved")
        End Try
    End Sub

    ''' <summary>
    ''' Failures adding the handle are logged, not thrown.
    ''' </summary>
    Friend Sub Add2Handles(hWnd As Integer)
        Try
            PublicValues.OLHandles.AddToHandles(hWnd)
        Catch ex As System.Exception
            PublicValues.LogError(ex, "Add2Handles")
        End Try
    End Sub

End Module
