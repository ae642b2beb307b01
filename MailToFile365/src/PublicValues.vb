' Shared global state and helpers for the add-in. It holds busy flags for long-running operations,
' separator, extension and length constants, and singletons created on first use (external
' functions, info and status screens, window-handle pool, MCI interface), each with a matching
' Destroy routine that clears it. Localized labels are read once from LanReg.LAN resource strings
' and cached, and Windows and Outlook version and language are worked out from the registry with
' the running Outlook instance as a fallback. The Log* wrappers forward to the shared Logger and
' do nothing until InitLogger has created it, or while SkipLog is set. SaveXml ties EF, the
' in-memory list of saved file names and the index-file name helpers together.
Option Strict Off
Option Explicit On
Option Infer On

Imports System.Text
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports Microsoft.VisualStudio.Tools.Applications.Runtime

Module PublicValues

    'Klaarzetten voor i18n/l10n
    Public Enum CopyStyle
        CutPaste
        CopyPaste
    End Enum
    Public Structure FileFilter

        ' The type of file displayed in the save file dialog
        Public description As String

        ' The extension of the save file dialog
        Public Extension As String
    End Structure

#Const Debugging = True
    Public RunCollect As Boolean = True
    Public Const InteropFormsDefault As Boolean = True

    ''' <summary>
    ''' Win32 ANSI entry point that writes the name of a language identifier into a caller-supplied
    ''' string buffer of nSize characters and returns the number of characters written.
    ''' </summary>
    Private Declare Function VerLanguageName Lib "kernel32" _
     Alias "VerLanguageNameA" (wLang As Integer, szLang As String, nSize As Integer) As Integer

    ''' <summary>
    ''' Busy flags are set and cleared by other code while an operation runs. In this module,
    ''' LegacyBezig sends SaveXml down the legacy branch, which records files in memory instead of
    ''' writing index files.
    ''' </summary>
    Public Veel2FileBezig As Boolean
    Public LegacyBezig As Boolean = False

    ''' <summary>
    ''' Stays Nothing until InitLogger runs and again after DestroyLogger. Every logging wrapper
    ''' checks it first, so messages logged before initialization are dropped without error.
    ''' </summary>
    Public Logger As CLogger
    ''' <summary>
    ''' When True, every logging wrapper returns at once without destroying Logger, which silences
    ''' logging only temporarily.
    ''' </summary>
    Friend SkipLog As Boolean = False

    ''' <summary>
    ''' Backing fields for the accessors MCI, OLHandles, EF, StScr and SScr. Each is created on the
    ''' first call and set back to Nothing by its Destroy routine, so the next call builds a fresh
    ''' instance.
    ''' </summary>
    Private _MCI As mcInterface
    Private m_OLHandles As HwndPool = Nothing
    Private _EF As ExternalFunctions
    Private m_sts As clsStatusScreen
    Private m_nfs As clsInfoScreen

    ''' <summary>
    ''' Caches for the version lookups. An empty string or zero means not yet known, so a lookup
    ''' that fails and yields empty or zero is tried again on the next call.
    ''' </summary>
    Private m_WindowsVersion As String
    Private msc_OutlookVersion As String
    Private msi_OutlookVersion As Short
    Private m_GetOLVersion4Reg As String = ""

    Public Const Date_Day As String = "d"
    Public Const Date_Month As String = "M"
    Public Const Date_Year As String = "y"
    Public Const Date_Hour As String = "h"
    Public Const Date_Minute As String = "m"
    Public Const Date_Second As String = "s"
    ''' <summary>
    ''' The concatenation evaluates to the pattern "d-M-y h.m.s": day, month and year separated by
    ''' dashes, then a space, then hour, minute and second separated by dots.
    ''' </summary>
    Public Const Date_Default_Format As String = Date_Day _
                                                 & "-" _
                                                 & Date_Month _
                                                 & "-" _
                                                 & Date_Year _
                                                 & " " _
                                                 & Date_Hour _
                                                 & "." _
                                                 & Date_Minute _
                                                 & "." _
                                                 & Date_Second

    Public pAutoArchiveBezig As Boolean = False
    Public pAutoArchiveAgain As Boolean = False
    Public pAutoArchiveInterrupted As Boolean = False
    Public pAutoArchiveAutoSwitch As Boolean = False
    Public AutoItemAddBezig As Boolean
    Public AutoItemAddStop As Boolean               'Nodig om aan te geven dat AutoItemAdd gestopt mag worden
    Public AutoArchiveItems As Boolean
    Public AutoItemsWait As Boolean
    ''' <summary>
    ''' The three DB message flags make each database error message show only once; ResetDBErrors
    ''' clears all three so the messages can appear again.
    ''' </summary>
    Public DBErrorMsgShown As Boolean               'Foutmelding dat DB niet gevonden wordt, slechts 1 keer tonen
    Public DBRefErrorShown As Boolean               'Foutmelding dat de DB niet aanwezig is als referentie, slechts 1 keer tonen
    Public DBFileMsgShown As Boolean                'Foutmelding dat de DB niet inlees kan worden, is het wel een valide DB, slechts 1 keer tonen
    Public Const DefaultVoorloop As String = "JU"

    Public Const StrGebruikerBedrijf As String = "Example Company"

    Public Const DefaultDBpath As String = "F:\JU\BB database\sysadresdata.mdb"

    Public Const ImagineDBPath As String = "F:\huisstyl\data\imagine\Cmstoev.mdb"

    Public Const StrEMailAddByOutlook As String = "(E-mail)"
    Public Const StrEMailTwoAddByOutlook As String = "(E-mail 2)"
    Public Const StrEMailThreeAddByOutlook As String = "(E-mail 3)"

    Public Const StrBedrijf As String = "Example Company bv"

    ''' <summary>
    ''' Quote and delimiter characters used when structured values are joined into one string. A
    ''' value that contains the delimiter itself would split at the wrong place when read back.
    ''' </summary>
    Public Const StructQuoteString As String = "^"
    Public Const StructDelimiterString As String = ","
    Public Const RegistryDelimiterString As String = "#$%&"

    ''' <summary>
    ''' Registry value names under which the parser settings are stored; they are names to look up,
    ''' not the settings themselves.
    ''' </summary>
    Public Const StrRegDelimiterToken As String = "DelimiterToken"
    Public Const StrRegMandatoryTokens As String = "MandatoryTokens"
    Public Const StrRegInfoTokens As String = "InfoTokens"
    Public Const StrRegTokensListDelimiter As String = "TokenListDelimiter"
    Public Const StrRegInputDelimiters As String = "InputDelimiter"
    Public Const StrRegOutputDelimiter As String = "OutputDelimiter"
    Public Const StrRegDetectionType As String = "DetectionType"

    ''' <summary>
    ''' Each Value/ValueIsKnown pair is a lazy cache: the getter reads the resource string only
    ''' while the IsKnown flag is False, then sets the flag and returns the cached text from then
    ''' on.
    ''' </summary>
    Private ValueDefaultParserType As String
    Private ValueIsKnownDefaultParserType As Boolean ' Label has not yet been read

    Private ValueStrRegDefReply As String
    Private ValueIsKnownStrRegDefReply As Boolean ' Label has not yet been read

    Public Const EmailSeparator As String = ";"
    Public Const AttachmentsSeparator As String = ";"
    Public Const RecipientsSeparator As String = ";"

    Public Const UNCSep As String = ";"

    ''' <summary>
    ''' Separates entries of the most-recently-used list when it is stored as one string;
    ''' MRUListMaxItems is the limit on the number of entries.
    ''' </summary>
    Public Const MRUListSeparator As String = "|" ' Internal use only
    Public MRUListMaxItems As Integer

    Private ValueAttachmentsAvailable As String
    Private ValueIsKnownAttachmentsAvailable As Boolean ' Label has not yet been read
    Private ValueReceivedSender As String
    Private ValueIsKnownReceivedSender As Boolean ' Label has not yet been read

    Private ValueSentReceiver As String
    Private ValueIsKnownSentReceiver As Boolean ' Label has not yet been read

    Public Const StrArchivingFolderName As String = "SysMailToFilearchief"

    Public Const MaxPath As Short = 225
    Public Const MaxSubLen As Short = 40

    Public Const ExtensieM2F As String = "m2f"
    Public Const ExtensieTXT As String = "txt"
    Public Const ExtensiePDF As String = "pdf"
    Public Const ExtensieRTF As String = "rtf"
    Public Const ExtensieHTM As String = "htm"
    Public Const ExtensieLOG As String = "log"
    Public Const ExtensieZIP As String = "zip"


    ''' <summary>
    ''' Multi-character separators join several saved fields into one string. Because each is a
    ''' sequence of several symbols, ordinary text is unlikely to split by accident, but a field
    ''' containing the exact sequence would still break parsing.
    ''' </summary>
    Public Const SaveInformationSepString As String = "#$%^"
    Public Const SaveOptionsSepString As String = ";"
    Public Const AttachIOSepString As String = "~%~"
    Public Const FileNamePartsSepString As String = "*$&#"
    Public Const FNPReceiversSepString As String = "@*&%"
    Public Const FileNameSepString As String = "%&*~"

    ''' <summary>
    ''' The older and current names of the temporary folder; both are kept so a folder with either
    ''' name can be recognized.
    ''' </summary>
    Public Const M2FTempMapNaamOud As String = "M2F Temp"
    Public Const M2FTempMapNaam As String = "MailToFile_temp"

    Public Const MaxFullnameLen As Short = 240
    Public Const MaxPathLen As Short = 195

    Public pSignTo As String
    Public pSignFrom As String

    Public pDontSave As Boolean
    Public pItemSendBezig As Boolean = False
    ''' <summary>
    ''' Declared with upper bound 26, so it has 27 entries (indexes 0 through 26).
    ''' UNCLensAlreadyRead records that the array has been filled.
    ''' </summary>
    Public UNCLens(26) As Integer
    Public UNCLensAlreadyRead As Boolean

    Public pSaveAsXml As Boolean
    Public pPhase4Bezig As Boolean
    Public pOverridePrompt As Boolean = False

    Public pOneDriveFolder As String = "" 'Leeg bij geen OneDrive, anders OneDrive base folder
    Public pIsSaved As Boolean = False
    Public pFlexCentralDB As Boolean
    Public pFlexDBConfigFile As String
    Public pResetMsgs As Boolean = True
    Public pShowLegacyErrMsg As Boolean = True
    Public pDragDropScreen As Boolean = False
    Public pSaveSentStoreID As String = ""
    Public pUseMailToFileStorage As Boolean = False
    Public pTimerSet As Boolean = False
    Public pHour As Integer = -1
    Public LegacyAttachmnts As Boolean
    Public pLegacyFast As Boolean

    Public pLegacyCheckFiles As Boolean = False
    Public pWordCaption As String = "Word"
    Public pLocalTempDir As String = ""
    Public pUserSettingsDir As String = ""
    Public pFirstFixedDrive As String = ""
    ''' <summary>
    ''' Pipe-terminated list of bare file names (no folder) saved during a legacy run, for example
    ''' "a.msg|b.msg|". InitSavedList empties it, AddToSavedList appends to it and AlreadySaved
    ''' searches it.
    ''' </summary>
    Private FilesDoneList As String

    Public PropTagNum As String
    Public PropTagNum2 As String

    Public gWW As String

    Public InpectorClosing As Boolean

    Public m2fTempRegistered As Boolean

    Public UnreadMails As Object    'Unread mails counter

    Public UseSimpleFldbrws As Boolean 'Callback texts for native Browse dialog

    Public pLogInfo As String
    Public ExternalCall As Boolean
    Public BusyM2F As Boolean

    Public Const AppTitle As String = "MailToFile"
    Public SaveAsError As String
    Public pMaxLoops As Integer = 10
    Public pLatestEntryID As String = ""
    Public pRibbon As Microsoft.Office.Core.IRibbonUI
    Public pSingleMsgFile As Boolean = False
    ''' <summary>
    ''' Module-level initializers run when the module is first touched, so the settings store read
    ''' here must already be usable by then. String2Bool turns the stored text into a Boolean, and
    ''' "False" applies when the setting is absent.
    ''' </summary>
    Public pContinueMany2File As Boolean = String2Bool(INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "ContinueManyToFile", "False"))

    Public pBitnessCheck As Boolean = False
    Public pControlsEnabled As Boolean = False
    ''' <summary>
    ''' Starts as OB_Unknown, together with placeholder version strings "??", until other code fills
    ''' in the detected values.
    ''' </summary>
    Public pOutlookBitness As M2F_Controller.OutlookBitness = M2F_Controller.OutlookBitness.OB_Unknown
    Public pVersionOL As String = "??"
    Public pVersionM2F As String = "??"
    Public pBitnessWarning As String = ""
    Public pLogString As String = ""
    ''' <summary>
    ''' Read once when the module loads, defaulting to "True" when no setting exists. A later change
    ''' to the setting is not seen until the module is loaded again.
    ''' </summary>
    Public pAlwaysSaveMailItem As Boolean = String2Bool(INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AlwaysSaveMailItem", "True"))
    Public pAlwaysSaveOverride As Boolean = False
    ''' <summary>
    ''' Reads resource 4, trims it and prefixes a single space, so a resource text "abc" gives "
    ''' abc". The value is cached on the first call, so a later change of LAN language is not
    ''' reflected.
    ''' </summary>
    Public Function AttachmentsAvailable() As String
        If Not ValueIsKnownAttachmentsAvailable Then
            ValueAttachmentsAvailable = " " & Trim(LanReg.LAN.ResString(4, ILang.ResStringType.RSConstants))
            ValueIsKnownAttachmentsAvailable = True
        End If
        Return ValueAttachmentsAvailable
    End Function ' getter

    ''' <summary>
    ''' Resource 5 is trimmed and padded with one space on each side. Like without wildcards matches
    ''' only the exact text, so when the resource is the placeholder "¯" the padded " ¯ " is
    ''' replaced by " « ". The result is cached after the first call.
    ''' </summary>
    Public Function ReceivedSender() As String
        If Not ValueIsKnownReceivedSender Then
            ValueReceivedSender = " " & Trim(LanReg.LAN.ResString(5, ILang.ResStringType.RSConstants)) & " "
            If ValueReceivedSender Like " ¯ " Then ValueReceivedSender = " « "
            ValueIsKnownReceivedSender = True
        End If
        Return ValueReceivedSender
    End Function ' getter

    ''' <summary>
    ''' Same pattern as ReceivedSender, using resource 6 and replacing the placeholder with " » ".
    ''' </summary>
    Public Function SentReceiver() As String
        If Not ValueIsKnownSentReceiver Then
            ValueSentReceiver = " " & Trim(LanReg.LAN.ResString(6, ILang.ResStringType.RSConstants)) & " "
            If ValueSentReceiver Like " ¯ " Then ValueSentReceiver = " » "
            ValueIsKnownSentReceiver = True
        End If
        Return ValueSentReceiver
    End Function ' getter

    ''' <summary>
    ''' Resource 7 is cached untrimmed and without padding, unlike the sender and receiver labels.
    ''' </summary>
    Public Function StrRegDefReply() As String
        If Not ValueIsKnownStrRegDefReply Then
            ValueStrRegDefReply = LanReg.LAN.ResString(7, ILang.ResStringType.RSConstants)
            ValueIsKnownStrRegDefReply = True
        End If
        Return ValueStrRegDefReply
    End Function ' getter

    ''' <summary>
    ''' Caches resource 11 as the default parser type name, on the same read-once pattern.
    ''' </summary>
    Public Function DefaultParserType() As String
        If Not ValueIsKnownDefaultParserType Then
            ValueDefaultParserType = LanReg.LAN.ResString(11, ILang.ResStringType.RSConstants)
            ValueIsKnownDefaultParserType = True
        End If
        Return ValueDefaultParserType
    End Function

    ''' <summary>
    ''' The caller's variable is passed ByRef straight through to Unregister_Object. Afterwards the
    ''' log records the given name with the text "Nothing".
    ''' </summary>
    Public Sub Logged_Unregister_Object(ByRef Obj As Object, ByVal ObjName As String)
        Unregister_Object(Obj)
        LogValue(ObjName, "Nothing")
    End Sub

    ''' <summary>
    ''' The three edition checks compare LanReg.REG.ConfigKey case-insensitively with
    ''' ConfigKeyValue2, 3 or 4. None of them has a Try, so calling one while LanReg.REG is Nothing
    ''' throws to the caller.
    ''' </summary>
    Public Function UseSimpleSave() As Boolean
        Return StrComp(LanReg.REG.ConfigKey, LanReg.REG.ConfigKeyValue2, CompareMethod.Text) = 0
    End Function

    Public Function UseEasyVersie() As Boolean
        Return StrComp(LanReg.REG.ConfigKey, LanReg.REG.ConfigKeyValue3, CompareMethod.Text) = 0
    End Function

    Public Function UseSmartVersie() As Boolean
        Return StrComp(LanReg.REG.ConfigKey, LanReg.REG.ConfigKeyValue4, CompareMethod.Text) = 0
    End Function

    Public MailToFileBezig As Boolean

    ''' <summary>
    ''' Clears all three show-once DB message flags.
    ''' </summary>
    Public Sub ResetDBErrors()
        DBErrorMsgShown = False
        DBRefErrorShown = False
        DBFileMsgShown = False
    End Sub


    ''' <summary>
    ''' Returns at once if a Logger already exists, so repeated calls are harmless. Flow collects
    ''' one letter per completed step; for example, "Flow=abc" in the error log means the failure
    ''' came while adding the Windows install language or the Outlook details.
    ''' </summary>
    Public Sub InitLogger()
        Dim Flow As String = ""
        Dim StartUpMsg As String = ""
        Dim ConfigPath As String = ""
        Dim WaarMyDocs As String = ""
        Try
            If Not Logger Is Nothing Then Exit Sub
            WaarMyDocs = MailToFilePad.TheMyDocsPath()
            ' Without LanReg.REG, debug mode is treated as off when choosing the path. ConfigPath
            ' only appears in the log text here.
            If LanReg.REG Is Nothing Then
                ConfigPath = MailToFilePad.UserM2FPath(False, False, WaarMyDocs)
            Else
                ConfigPath = MailToFilePad.UserM2FPath(False, LanReg.REG.DebugMode, WaarMyDocs)
            End If
            Logger = New CLogger
            ' If the first CLogger reports a creation error, the path is worked out again with
            ' debug mode on and an empty documents path, and a second CLogger is created.
            If CBool(Logger.CreationError) Then
                Logger = Nothing
                ConfigPath = MailToFilePad.UserM2FPath(False, True, "")
                Logger = New CLogger
            End If

            Flow &= "a"
            ' Substring from the last space keeps the final word of ThisVersion together with its
            ' leading space. If ThisVersion has no space, LastIndexOf gives -1, Substring throws,
            ' and the Catch logs with Flow "a".
            StartUpMsg = "MailToFile Version " _
                         & CurrentAppVersion() _
                         & " " _
                         & M2FLanguage(True).ToUpper _
                         & MainAddIn.ThisVersion.Substring(MainAddIn.ThisVersion.LastIndexOf(" ")) _
                         & " - " _
                         & M2FLicense()

            Flow &= "b"
            StartUpMsg &= " - Windows " _
                                & CurrentWindowsVersion()

            Flow &= "c"
            ' Arguments request the decimal language id in brackets; a registry value "0409"
            ' becomes "[1033]".
            StartUpMsg &= " " _
                                & WindowsInstallLanguage(False, True, True)

            Flow &= "d"
            StartUpMsg &= " - Outlook " _
                         & CurrentOutlookVersion(, True) _
                         & " " _
                         & OutlookLanguageID(True)

            Flow &= "e"
            LogLog(StartUpMsg)


            LogLog("Config location: " & ConfigPath)
            LogLog("Logger switched on!")
            If Logger.Flushing Then LogLog("Flushing switched on") Else LogLog("Flushing switched off")
        Catch ex As Exception
            ' On failure the partly built StartUpMsg is still logged with the config location,
            ' provided the Logger exists by then.
            LogError("InitLogger: " & Err.Description & ". Flow=" & Flow, Err.Number)
            StartUpMsg &= " - Config location " & ConfigPath
            LogLog(StartUpMsg)
        End Try
    End Sub

    ''' <summary>
    ''' The closing line is logged before Close so that it ends up in the file. Afterwards Logger is
    ''' Nothing, so later log calls do nothing and InitLogger can create a new logger.
    ''' </summary>
    Public Sub DestroyLogger(Optional Waar As String = "addindisconnect")
        Try
            LogLog("Closing logfile, this time inside " & Waar)
            If Not Logger Is Nothing Then Logger.Close()
            Logger = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Missing LAN or REG objects are only reported through the log, with number 13, which is lost
    ''' if the logger is not yet running. Any exception is swallowed.
    ''' </summary>
    Public Sub InitRegEnLan()
        Try
            If LanReg.LAN Is Nothing Then LogError("LAN Is Nothing!", 13)
            If LanReg.REG Is Nothing Then LogError("REG Is Nothing!", 13)
            CheckDebugMode()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Works only when the user setting CheckDebugMode is true. On the first run SaveDebugMode is
    ''' empty and simply receives the current mode. Later runs compare it with LanReg.REG.DebugMode;
    ''' on a difference the code shows a message, stores the new mode and appends an entry such as
    ''' "&lt;yyyyMMdd-hhmmss&gt;-True" to DebugChanges, separated from earlier entries by
    ''' semicolons.
    ''' </summary>
    Public Sub CheckDebugMode()
        Try
            If LanReg.REG Is Nothing Then Exit Sub
            If String2Bool(INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "CheckDebugMode", "false")) Then
                LogLog("calling CheckDebugMode...")
                If INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "SaveDebugMode", "") Like "" Then
                    SetCheckDebugMode()
                Else
                    ' SetCheckDebugMode stores the mode with CStr, as "True" or "False", so CBool
                    ' can read it back here. Any other stored text throws and is logged by the
                    ' Catch.
                    If LanReg.REG.DebugMode <> CBool(INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "SaveDebugMode", "")) Then
                        MsgBox("DebugMode is gewijzigd t.o.v. vorige sessie." & vbCrLf & _
                               "Huidige waarde = " & CStr(LanReg.REG.DebugMode), vbExclamation)
                        SetCheckDebugMode()
                        Dim Changes As String = Format(Now, "yyyyMMdd-hhmmss-") & CStr(LanReg.REG.DebugMode)
                        If INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "DebugChanges", "") Like "" Then
                            INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "DebugChanges", Changes, RegistryValueKind.String)
                        Else
                            INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "DebugChanges", INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "DebugChanges", "") & ";" & Changes, RegistryValueKind.String)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex, "CheckDebugMode")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the mode only while CheckDebugMode is enabled. A missing LanReg.REG raises an
    ''' exception that is logged, not thrown.
    ''' </summary>
    Public Sub SetCheckDebugMode()
        Try
            If String2Bool(INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "CheckDebugMode", "false")) Then
                INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "SaveDebugMode", CStr(LanReg.REG.DebugMode), RegistryValueKind.String)
            End If
        Catch ex As Exception
            LogError(ex, "SetCheckDebugMode")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Outlook version for internal use
    ''' </summary>
    ''' <param name="FullVersion">Used for the LogInit, show the complete version string</param>
    ''' <returns>
    '''   msOL Outlook version string
    '''   -   1 for Outlook 97
    '''   -   8 for Outlook 98
    '''   9 for Outlook 2000
    '''  10 for Outlook 2002
    '''  11 for Outlook 2003
    '''  12 for Outlook 2007
    '''  14 for Outlook 2010
    '''  15 for Outlook 2013
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Private Function cGetOLVersion(Optional ByVal FullVersion As Boolean = False) As String
        Try
            Dim OLVersion As String = GetOLVersionRegistry(FullVersion)
            If OLVersion = "" Then OLVersion = GetOLVersionMainAddin()
            Return OLVersion
        Catch ex As Exception
            LogError(ex, "cGetOLVersion")
            Return "0"
        End Try
    End Function

    ''' <summary>
    ''' CShort of an empty or dotted string throws, and the Catch turns that into 0, so callers get
    ''' 0 whenever no plain major number was found.
    ''' </summary>
    Private Function iGetOLVersion() As Short
        Try
            iGetOLVersion = CShort(cGetOLVersion())
        Catch ex As Exception
            LogError(ex, "iGetOLVersion")
            iGetOLVersion = 0
        End Try
    End Function

    ''' <summary>
    ''' Cached after the first non-empty result; an exception clears the cache so the next call
    ''' tries again.
    ''' </summary>
    Public Function WindowsVersion() As String
        Try
            If m_WindowsVersion = "" Then m_WindowsVersion = GetWindowsVersion()
            Return m_WindowsVersion
        Catch ex As Exception
            LogError(ex, "WindowsVersion")
            m_WindowsVersion = ""
            Return m_WindowsVersion
        End Try
    End Function
    ''' <summary>
    ''' FullVersion requests bypass the cache and read the registry on every call; only the short
    ''' major version is cached.
    ''' </summary>
    Public Function OutlookVersion(Optional ByVal FullVersion As Boolean = False) As String
        Try
            If FullVersion Then
                Return cGetOLVersion(True)
            End If
            If msc_OutlookVersion = "" Then msc_OutlookVersion = cGetOLVersion()
            Return msc_OutlookVersion
        Catch ex As Exception
            LogError(ex, "OutlookVersion")
            msc_OutlookVersion = ""
            Return msc_OutlookVersion
        End Try
    End Function


    ''' <summary>
    ''' For a Short, comparing with Nothing tests for 0, so a lookup that yields 0 is repeated on
    ''' each call instead of being cached.
    ''' </summary>
    Public Function GetOLVersion() As Short
        Try
            If msi_OutlookVersion = Nothing Then msi_OutlookVersion = iGetOLVersion()
            Return msi_OutlookVersion
        Catch ex As Exception
            LogError(ex, "GetOLVersion")
            msi_OutlookVersion = 0
            Return msi_OutlookVersion
        End Try
    End Function

    ''' <summary>
    ''' With FullVersion, the Outlook folder from App Paths is used to read the file version of
    ''' outlook.exe, which is returned unchanged. Otherwise a ProgID such as
    ''' "Outlook.Application.16" becomes "16", and an instance version such as "16.0.1" becomes
    ''' "16". A value without a dot that is not a ProgID makes Substring throw, so "" is returned.
    ''' </summary>
    Private Function GetOLVersionRegistry(Optional ByVal FullVersion As Boolean = False) As String
        Try
            Dim cOLVersion As String = ""
            If FullVersion Then
                cOLVersion = INIRegistryLib.GetRegistryValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\Outlook.exe", "Path", "")
                If cOLVersion <> "" Then cOLVersion = FileDirLib.GetFileVersion(GetDir(cOLVersion, True) & "outlook.exe")
            End If
            If cOLVersion = "" Then
                cOLVersion = INIRegistryLib.GetRegistryValue(RegistryHive.ClassesRoot, "Outlook.Application\CurVer", "", "")
                If cOLVersion = "" Then cOLVersion = INIRegistryLib.GetRegistryValue(RegistryHive.LocalMachine, "SOFTWARE\Classes\Outlook.Application\CurVer", "", "")
                If cOLVersion = "" Then cOLVersion = MainAddIn.OLInstance.Version
                If cOLVersion <> "" Then
                    If cOLVersion.StartsWith("Outlook.Application") Then
                        cOLVersion = cOLVersion.Substring(cOLVersion.LastIndexOf(".") + 1)
                    Else
                        cOLVersion = cOLVersion.Substring(0, cOLVersion.IndexOf("."))
                    End If
                End If
            End If
            Return cOLVersion
        Catch ex As Exception
            LogError(ex, "GetOLVersionRegistry")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Keeps the text before the first dot, so "16.0.1" becomes "16". A dot in first position, or
    ''' no dot at all, leaves the string unchanged, and a missing MainAddIn gives "".
    ''' </summary>
    Private Function GetOLVersionMainAddin() As String
        Try
            Dim cOLVersion As String = ""
            If Not MainAddIn Is Nothing Then
                cOLVersion = MainAddIn.OLInstance.Version
                Dim iLoc As Short = InStr(cOLVersion, ".")
                If iLoc > 1 Then cOLVersion = Left(cOLVersion, iLoc - 1)
            End If
            Return cOLVersion
        Catch ex As Exception
            LogError(ex, "GetOLVersionMainAddin")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Appends ".0" to the major version, so 16 gives "16.0", the form used in Office registry
    ''' paths. It is cached after the first call, including the value "0.0" when no version was
    ''' found.
    ''' </summary>
    Friend Function GetOLVersion4Reg() As String
        Try
            If m_GetOLVersion4Reg <> "" Then
                Return m_GetOLVersion4Reg
            End If
            m_GetOLVersion4Reg = GetOLVersion.ToString & ".0"
            Return m_GetOLVersion4Reg
        Catch ex As Exception
            LogError(ex, "GetOLVersion4Reg")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Calls RegOutlookVersion to get the value from the registry and set it up in Office format.
    ''' </summary>
    ''' <returns>Office format version of the registered Microsoft Office Outlook version.</returns>
    Public Function CurrentOutlookVersion(Optional ByVal Official As Boolean = False, Optional ByVal FullVersion As Boolean = False) As String
        Try
            Dim cOLVersion As Object = RegOutlookVersion(Official)
            If Official Then Return cOLVersion.ToString
            Select Case cOLVersion
                Case "9"
                    cOLVersion = "00"
                Case "10"
                    cOLVersion = "02"
                Case "11"
                    cOLVersion = "03"
                Case "12"
                    cOLVersion = "07"
                Case "14"
                    cOLVersion = "10"
                Case "15"
                    cOLVersion = "13"
                Case "16"
                    cOLVersion = "16"
                Case Else
                    cOLVersion = cOLVersion.ToString.Chars("00")
            End Select
            CurrentOutlookVersion = "OL20" & cOLVersion
            If FullVersion Then CurrentOutlookVersion &= " (" & GetOLVersionRegistry(True) & ")"
        Catch ex As Exception
            LogError(ex, "CurrentOutlookVersion")
            Return "OL??"
        End Try
    End Function
    ''' <summary>
    ''' Returns the registered Microsoft Office Outlook version
    ''' </summary>
    ''' <returns>
    '''   msOL Outlook version string
    '''     -   1 for Outlook 97
    '''     -   8 for Outlook 98
    '''     -   9 for Outlook 2000
    '''   -  10 for Outlook 2002
    '''   -  11 for Outlook 2003
    '''   -  12 for Outlook 2007
    '''   -  14 for Outlook 2010
    '''   -  15 for Outlook 2013
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Function RegOutlookVersion(Optional ByVal Official As Boolean = False) As String
        Try
            Static cOLVersion As String = ""
            Dim iLoc As Short = Nothing
            If cOLVersion Like "" Then
                cOLVersion = INIRegistryLib.GetAnyRegValue(Registry.ClassesRoot, "Outlook.Application\CurVer", "", "")
                If cOLVersion Like "" Or cOLVersion.ToLower.Contains("error") Then
                    cOLVersion = INIRegistryLib.GetAnyRegValue(Registry.ClassesRoot, "CLSID\{0006F03A-0000-0000-C000-000000000046}\ProgID", "", "")
                End If
                If Not cOLVersion Like "" Then
                    If Left(cOLVersion, Len("Outlook.Application.")) Like "Outlook.Application." Then
                        cOLVersion = Mid(cOLVersion, Len("Outlook.Application.") + 1)
                    End If
                    iLoc = InStr(cOLVersion, ".")
                    If iLoc > 0 Then
                        cOLVersion = Left(cOLVersion, iLoc - 1)   'Alleen het versie nummer voor de punt
                    End If
                End If
            End If

            ' The Official form appends ".0", so "16" becomes "16.0", and an unknown version
            ' becomes "00.0".
            If Official Then
                If cOLVersion Like "" Then Return "00.0" Else Return cOLVersion & ".0"
            End If

            Return cOLVersion
        Catch ex As Exception
            LogError(ex, "RegOutlookVersion")
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Maps the numeric Lang setting to a two-letter code. The default "-1" means no setting and
    ''' gives "--", and any unlisted number gives "??". Without SkipPre the code is prefixed, so "1"
    ''' gives "M2Fen". InitLogger passes True and upper-cases the result, giving "EN".
    ''' </summary>
    Public Function M2FLanguage(Optional SkipPre As Boolean = False) As String
        Try
            Dim lang As String = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "Lang", "-1")
            Select Case lang
                Case "0"
                    lang = "nl"
                Case "1"
                    lang = "en"
                Case "2"
                    lang = "de"
                Case "3"
                    lang = "fr"
                Case "4"
                    lang = "pl"
                Case "-1"
                    lang = "--"
                Case Else
                    lang = "??"
            End Select

            If SkipPre Then
                Return lang
            Else
                Return "M2F" & lang
            End If
        Catch ex As Exception
            LogError(ex, "M2FLanguage")
            Return "??"
        End Try
    End Function

    ''' <summary>
    ''' The InstallLanguage registry value holds hex text, which is converted to decimal: "0409"
    ''' gives "1033", or "[1033]" with Brackets. When the value is missing, bShort gives "0" or
    ''' "[0]", and otherwise the fixed text "[Language Not Found]" is returned whatever Brackets
    ''' says.
    ''' </summary>
    Public Function WindowsInstallLanguage(Optional ByVal bShort As Boolean = False, Optional ByVal LCID As Boolean = False, Optional ByVal Brackets As Boolean = False) As String
        Try
            Dim tSaveMe As String = INIRegistryLib.GetRegistryValue(RegistryHive.LocalMachine, "SYSTEM\CurrentControlSet\Control\Nls\Language", "InstallLanguage", "-1")
            If tSaveMe = "-1" Then
                If bShort Then
                    If Brackets Then
                        Return "[0]"
                    Else
                        Return "0"
                    End If
                Else
                    Return "[Language Not Found]"
                End If
            Else
                If Brackets Then
                    Return "[" & CStr(Hex2Lng(tSaveMe)) & "]"
                Else
                    Return CStr(Hex2Lng(tSaveMe))
                End If
            End If
        Catch ex As Exception
            LogError(ex, "WindowsInstallLanguage")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Works from the rightmost character with multipliers 1, 16, 256 and so on, treating any
    ''' non-hex character as 0; for example "1A" gives 10 + 16 = 26. The Short arithmetic holds
    ''' values only up to 7FFF, so a larger fourth digit or any fifth digit throws OverflowException
    ''' to the caller.
    ''' </summary>
    Private Function Hex2Lng(ByVal sHex As String) As Integer
        Dim iLen As Short, iMultiply As Short, sChar As String, iVal As Short, lTemp As Integer
        For iLen = Len(sHex) To 1 Step -1
            If iMultiply = 0 Then iMultiply = 1 Else iMultiply = iMultiply * 16
            sChar = Mid(sHex, iLen, 1)
            If Asc(sChar) >= Asc("0") And Asc(sChar) <= Asc("9") Then
                iVal = CShort(sChar)
            ElseIf Asc(sChar) >= Asc("a") And Asc(sChar) <= Asc("f") Then
                iVal = Asc(sChar) - Asc("a") + 10
            ElseIf Asc(sChar) >= Asc("A") And Asc(sChar) <= Asc("F") Then
                iVal = Asc(sChar) - Asc("A") + 10
            Else
                iVal = 0
            End If
            lTemp = lTemp + (iVal * iMultiply)
        Next
        Hex2Lng = lTemp
    End Function

    ''' <summary>
    ''' Hex pads single-digit results to two digits, so 10 gives "0A" and 255 gives "FF". Longer
    ''' results are kept whole, so 4096 gives "1000".
    ''' </summary>
    Public Function Hex2Str(ByVal oHex As Object) As String
        'MSDN vb6: Return a string of two hexadecimal digits
        Dim res As String = Hex(oHex)
        If res.Length = 0 Then res = "0" & res
        If res.Length = 1 Then res = "0" & res
        Return res
    End Function

    ''' <summary>
    ''' Save the MailItem in Xml format
    ''' </summary>
    ''' <param name="FullName">Full name (incl. path) of the mail item</param>
    ''' <param name="Props">Standard properties of the mail item</param>
    ''' <param name="PropsAlreadySet">EF already contains the PropTags</param>
    ''' <remarks>Called by 'PublicRoutines.SaveMsgFile'</remarks>
    Public Sub SaveXml(ByVal FullName As String, ByRef Props As DSO21Properties.PropertiesToUpdate, Optional ByVal PropsAlreadySet As Boolean = False)
        If pSaveAsXml = False Then Exit Sub
        Try
            LogMethodTrace("SaveXml", True)
            Dim sFN As String = FullName
            If Not (PropsAlreadySet) Then If Not EFSetProps(sFN, Props) Then Exit Sub
            ' sH becomes the folder including its trailing backslash; GZFound uses it in fast
            ' legacy mode to decide whether that folder still needs legacy handling.
            Dim sH As String = FullName
            Dim sPosSlash As Integer = InStrRev(sH, "\")
            If sPosSlash = 0 Then
                sH = FullName 'kan nooit gebeuren
            Else
                sH = Left(FullName, sPosSlash)
            End If
            ' The legacy branch runs when not in fast mode, or when in fast mode and GZFound
            ' reports false for the folder.
            If LegacyBezig And ((Not pLegacyFast) Or (pLegacyFast And Not GZFound(sH))) Then
                ' The duplicate check compares bare file names without regard to case, so the same
                ' name saved into two folders is recorded only once.
                If AlreadySaved(FullName) Then
                    LogLog("File already saved, not added to Legacy.xml: " & FullName)
                Else
                    ' The file name is added to the list only when the legacy save reports
                    ' success, so a failed file is not marked as done and can be tried again.
                    ' EF.LastError is checked in both cases.
                    If EF.LegacyRunning AndAlso EF.SaveAsXmlLegacy Then
                        AddToSavedList(FullName)
                        LogLog("SaveXmlLegacy > Saved in memory!")
                        LogValue(FullName, FullName)
                    End If
                    If EF.LastError <> "" Then
                        LogError("SaveXML > error: " & EF.LastError, -48)
                    End If
                End If
                Exit Sub
            End If

            Dim PathName As String = StringManipulations.RemoveFromWhereRev(FullName, "\", False)
            Dim IndexName As String = MailToFileXmlDirFullname(PathName)
            LogValue("SaveXml > Subdir", PathName)
            LogValue("SaveXml > mailtofile.xml.gz", IndexName)
            ' WriteSubdirs runs only when no destination name is set and no index file exists.
            ' MailToFileXmlDirFullname returns "" for a missing folder, and File.Exists("") is
            ' False, so a missing folder also leads to WriteSubdirs.
            If (Props.GP_DestinationName = "") AndAlso (Not IO.File.Exists(IndexName)) Then
                LogLog("SaveXml > voor 'EF.WriteSubdirs'")
                If Not EF.WriteSubdirs(PathName, "") Then
                    LogError(EF.LastError, -13)
                End If
            End If
            EF.LoadProps(Props, FullName)
            If Not EF.SaveFileAsXml("") Then
                LogError("SaveXml > SaveAsXml: " & EF.LastError, -2)
            End If
            LogLog("SaveXml >   na 'EF.SaveAsXml'")
        Catch ex As Exception
            LogError(ex)
        Finally
            LogMethodTrace("SaveXml", False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the name of the per-folder mail index file. It returns "" when the folder does not
    ''' exist, the same result as an error, so callers cannot tell the two cases apart.
    ''' </summary>
    Public Function MailToFileXmlMailFullname(ByVal DirName As String) As String
        Dim _FullName As String

        Try
            _FullName = GetDir(DirName, True)
            If IO.Directory.Exists(_FullName) = False Then
                Return ""
            End If

            _FullName = _FullName & "mailtofileindex.xml.gz"

            Return _FullName

        Catch ex As Exception

            LogError(ex, "MailToFileXmlMailFullname")
            Return ""

        End Try
    End Function

    ''' <summary>
    ''' Same pattern as MailToFileXmlMailFullname, but for the folder index file that SaveXml checks
    ''' before calling WriteSubdirs.
    ''' </summary>
    Public Function MailToFileXmlDirFullname(ByVal DirName As String) As String
        Dim _FullName As String

        Try
            _FullName = GetDir(DirName, True)
            If IO.Directory.Exists(_FullName) = False Then
                Return ""
            End If

            _FullName = _FullName & "mailtofiledir.xml.gz"

            Return _FullName

        Catch ex As Exception

            LogError(ex, "MailToFileXmlDirFullname")
            Return ""

        End Try
    End Function

    ''' <summary>
    ''' Should be called before a legacy run so that names saved in an earlier run are not taken as
    ''' already done.
    ''' </summary>
    Public Sub InitSavedList()
        FilesDoneList = ""
    End Sub

    ''' <summary>
    ''' Stores only the part after the last backslash, followed by "|", so "C:\a\b.msg" adds
    ''' "b.msg|". Case is kept here, and AlreadySaved lower-cases both sides when comparing.
    ''' </summary>
    Private Sub AddToSavedList(ByVal FullName As String)
        Dim iLoc As Short = InStrRev(FullName, "\")
        If iLoc = 0 Then
            FilesDoneList &= FullName & "|"
        Else
            Dim FileName As String = Mid(FullName, iLoc + 1)
            FilesDoneList &= FileName & "|"
        End If
    End Sub

    ''' <summary>
    ''' An empty list means nothing is saved yet. Otherwise the code searches, without regard to
    ''' case, for the bare file name followed by "|", the same form that AddToSavedList writes.
    ''' </summary>
    Private Function AlreadySaved(ByRef FullName As String) As Boolean
        If FilesDoneList Like "" Then
            Return False
        End If
        Dim iLoc As Short = InStrRev(FullName, "\")
        If iLoc = 0 Then
            Return InStr(LCase(FilesDoneList), LCase(FullName & "|")) > 0
        Else
            Dim FileName As String = Mid(FullName, iLoc + 1)
            Return InStr(LCase(FilesDoneList), LCase(FileName & "|")) > 0
        End If
    End Function

    ''' <summary>
    ''' FromSign is used as start of an email address if no email address is available
    ''' </summary>
    ''' <param name="ReturnDefault">When true, the hard-coded default value is returned
    ''' when False/Default, the value from registry is returned</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SignFrom(Optional ByVal ReturnDefault As Boolean = False) As String
        If ReturnDefault Then Return "«" Else Return INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "SignFrom", "«") '<
    End Function
    ''' <summary>
    ''' ToSign is used as end of an email address if no email address is available
    ''' </summary>
    ''' <param name="ReturnDefault">When true, the hard-coded default value is returned
    ''' when False/Default, the value from registry is returned</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SignTo(Optional ByVal ReturnDefault As Boolean = False) As String
        If ReturnDefault Then Return "»" Else Return INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "SignTo", "»") '>
    End Function
    ''' <summary>
    ''' OpenSign is used as delimiter prefix for the part of a name if no first or last name is available
    ''' </summary>
    ''' <param name="ReturnDefault"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SignOpen(Optional ByVal ReturnDefault As Boolean = False) As String
        If ReturnDefault Then Return "[" Else Return INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "SignOpen", "[")
    End Function
    ''' <summary>
    ''' CloseSign is used as delimiter suffix for the part of a name if no first or last name is available
    ''' </summary>
    ''' <param name="ReturnDefault"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SignClose(Optional ByVal ReturnDefault As Boolean = False) As String
        If ReturnDefault Then Return "]" Else Return INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "SignClose", "]")
    End Function

    ''' <summary>
    ''' The two LogValue calls record the session state for diagnosis before Offline is returned.
    ''' Any exception, for example while the RDO session is unavailable, is treated as online
    ''' (False).
    ''' </summary>
    Public Function IsOffline() As Boolean
        Try
            LogValue("RDO_S.Offline", FolderManipulation.RDO_S.Offline.ToString)
            LogValue("RDO_S.ExchangeConnectionMode", FolderManipulation.RDO_S.ExchangeConnectionMode.ToString)
            Return FolderManipulation.RDO_S.Offline

        Catch ex As Exception
            LogError(ex, "IsOffline")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the CurrentAppVersion
    ''' </summary>
    ''' <returns>Number examplified by "1.1.20" for CurrentAppVersion 1.1.20.0</returns>
    ''' <remarks></remarks>
    Public Function CurrentAppVersion() As String
        With My.Application.Info.Version
            Return CStr(.Major) & "." & _
                    CStr(.Minor) & "." & _
                    CStr(.Build)
        End With
    End Function


    ''' <summary>
    ''' The function knows three different ways to show a folderbrowse dialog:
    ''' -   The legacy method, created for Windows XP and before
    '''-   The simple new method
    '''-   The new method in Vista and later
    ''' </summary>
    ''' <returns>1 for legacy, 2 for vista, 3 for seven / simple</returns>
    ''' <remarks></remarks>
    Public Function FolderBrowseInfo() As String
        If Environment.OSVersion.Version.Major < 6 Then
            'Then use the legacy one for XP
            Return "1"
        Else
            'Use the simple one for Vista and above
            If UseSimpleFldbrws = True Then
                Return "3"
            Else
                Return "2"
            End If
        End If
    End Function

    ''' <summary>
    ''' Used for tracking what the FileOpenEvent did, only for debugging. Use 'lxb' to show the log-entries.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FileOpenCounter() As String
        Return "FO:" & INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "FOECounter", "0")
    End Function

    ''' <summary>
    ''' Reads the SaveXml setting, default False. The Finally block writes the closing trace even on
    ''' the early Returns.
    ''' </summary>
    Public Function SaveAsXml() As Boolean
        Try
            LogMethodTrace("SaveAsXml", True)
            If INIRegistryLib.M2FRegSetting("SaveXml", False) Then
                LogValue("RegSetting('SaveXml')", "True")
                Return True
            Else
                LogValue("RegSetting('SaveXml')", "False")
                Return False
            End If
        Catch ex As Exception
            LogError(ex, "SaveAsXml")
            Return False
        Finally
            LogMethodTrace("SaveAsXml", False)
        End Try
    End Function

    ''' <summary>
    ''' Reads the setting on every call, defaulting to 500, but the Static flag logs the value only
    ''' the first time. Text that is not a number makes CInt throw, and nothing here catches it.
    ''' </summary>
    Public Function GetTimeDifference() As Integer
        Static bLogTimeDifference As Boolean
        Dim res As Integer = CInt(INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "TimeDifference", "500"))
        If Not bLogTimeDifference Then
            LogValue("TimeDifference", CStr(res))
            bLogTimeDifference = True
        End If
        Return res
    End Function
    ''' <summary>
    ''' Returns the registered Microsoft Office Outlook language
    ''' </summary>
    ''' <param name="bShort">True = Returns a one- or two-digit (short) LCID for the registered language</param>
    ''' <returns>Either the short LCID or the full LCID</returns>
    ''' <remarks></remarks>
    Public Function OutlookLanguage(Optional ByVal bShort As Boolean = False, _
                                     Optional ByVal Brackets As Boolean = False) As String
        Try
            Dim OutlookVersion As String = RegOutlookVersion(False)
            If OutlookVersion Like "" Then Return "0"
            OutlookVersion = RegOutlookVersion(True)
            Dim sSaveMe As String
            Dim lngSaveMe As Integer = CInt(INIRegistryLib.GetAnyRegValue(Registry.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Office\" & OutlookVersion & "\Common\LanguageResources", "SKULanguage", -1))
            If lngSaveMe <= 0 Then lngSaveMe = CInt(INIRegistryLib.GetAnyRegValue(Registry.LocalMachine, "SOFTWARE\Microsoft\Office\" & OutlookVersion & "\Common\LanguageResources", "SKULanguage", -1))
            If lngSaveMe <= 0 Then lngSaveMe = CInt(INIRegistryLib.GetAnyRegValue(Registry.LocalMachine, "SOFTWARE\Microsoft\Office\" & OutlookVersion & "\Common\LanguageResources", "InstallLanguage", -1))
            If lngSaveMe <= 0 Then lngSaveMe = ReadUIs(OutlookVersion, True)
            If lngSaveMe <= 0 Then Return "0"

            sSaveMe = CStr(lngSaveMe)
            If Brackets Then sSaveMe = "[" & sSaveMe & "]"
            Return sSaveMe
        Catch ex As Exception
            LogError(ex, "OutlookLanguage")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Asks the running Outlook for its UI language id. If that throws, for example with no
    ''' instance available, it falls back to the registry-based OutlookLanguage with the same
    ''' Brackets choice.
    ''' </summary>
    Friend Function OutlookLanguageID(Optional ByVal Brackets As Boolean = False) As String
        Try
            Dim iLanguage As Integer = MainAddIn.OLInstance.LanguageSettings(Microsoft.Office.Core.MsoAppLanguageID.msoLanguageIDUI)
            If Brackets Then Return "[" & iLanguage.ToString & "]" Else Return iLanguage.ToString
        Catch ex As Exception
            LogError(ex, "OutlookLanguageID (now trying old function)")
            Return OutlookLanguage(True, Brackets)
        End Try
    End Function

    ''' <summary>
    ''' An empty machine name makes OpenRemoteBaseKey open the local machine's hive. The value names
    ''' under InstalledUIs are language ids; ReturnFirstInstance stops at the first one, otherwise
    ''' the last is kept. A missing key or a name that is not a number ends in the Catch and returns
    ''' -1.
    ''' </summary>
    Private Function ReadUIs(ByVal OutlookVersion As String, Optional ByVal ReturnFirstInstance As Boolean = False) As Integer
        Try
            Dim result As String = "-1"
            Using skuLanguageResources = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, "").OpenSubKey("SOFTWARE\Microsoft\Office\" & OutlookVersion & "\Common\LanguageResources\InstalledUIs\")
                For Each SKULanguage As String In skuLanguageResources.GetValueNames
                    result = SKULanguage
                    If ReturnFirstInstance Then Exit For
                Next
            End Using
            Return CInt(result)
        Catch ex As Exception
            LogError(ex, "ReadUIs")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' This procedure pauses until "Pause" seconds have passed.
    ''' </summary>
    ''' <param name="Pause">The number of seconds that have to pass first. "Pause" should be a Single expression. Fractions of seconds are possible.</param>
    Public Sub Wait(ByRef Pause As Single)
        Dim Start As Single
        Start = DateAndTime.Timer
        Do While DateAndTime.Timer < (Start + Pause)
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Returns FullName unchanged when no AllowedChars setting exists or the name contains no
    ''' backslash. Otherwise every segment between backslashes is filtered. With the setting "abc",
    ''' "C:\ab-x\cab!.msg" becomes "C:\ab\cab.msg": the first segment keeps its colon, and the last
    ''' keeps its ".msg" extension.
    ''' </summary>
    Public Function ApplyAllowedChars(ByRef FullName As String) As String
        Try
            Dim sAllowed As String = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AllowedChars", "")
            Dim sSaveMe As String = FullName
            If sAllowed = "" Then Return FullName

            sAllowed = LCase(sAllowed)

            If InStr(sSaveMe, "\") > 0 Then
                Dim aFile() As String = Split(sSaveMe, "\")
                sSaveMe = ""
                For iLoop As Integer = LBound(aFile) To UBound(aFile)
                    sSaveMe &= RemoveChars(aFile(iLoop), sAllowed, iLoop = LBound(aFile), iLoop = UBound(aFile)) & "\"
                Next
                sSaveMe = Left(sSaveMe, Len(sSaveMe) - 1)
            End If

            Return sSaveMe
        Catch ex As Exception
            LogError(ex, "ApplyAllowedChars")
            Return FullName
        End Try
    End Function

    ''' <summary>
    ''' Digits, dot and space are always kept, plus a colon in the root segment. Other characters
    ''' are kept only if their lower-case form occurs in sAllowed, which the caller has already
    ''' lower-cased, and kept characters retain their original case. A ".msg" extension is set aside
    ''' and added back, so filtering cannot remove it. Any runtime error returns the input
    ''' unchanged.
    ''' </summary>
    Private Function RemoveChars(ByRef sInput As String, ByRef sAllowed As String, ByRef RootPath As Boolean, ByRef IsFilename As Boolean) As String
        Dim myAllowed As String = "0123456789. "
        If RootPath Then myAllowed &= ":" ' in case of full directory(-path) input, 'RootPath = True' should be used.
        On Error GoTo ErrorHandler

        Dim sSaveMe As String = sInput
        If IsFilename And Right(LCase(sSaveMe), 4) Like ".msg" Then
            sSaveMe = Left(sSaveMe, Len(sSaveMe) - 4) ' removes the extension
        End If
        RemoveChars = ""
        For i As Short = 1 To Len(sSaveMe)
            If InStr(myAllowed, Mid(LCase(sSaveMe), i, 1)) > 0 Then
                RemoveChars &= Mid(sSaveMe, i, 1)
            ElseIf InStr(sAllowed, Mid(LCase(sSaveMe), i, 1)) > 0 Then
                RemoveChars &= Mid(sSaveMe, i, 1)
            End If
        Next
        If IsFilename And Right(LCase(sInput), 4) Like ".msg" Then RemoveChars &= Right(sInput, 4) ' restores the extension
        Exit Function
ErrorHandler:
        LogError("RemoveChars: " & Err.Description, Err.Number)
        Return sInput
    End Function

    ''' <summary>
    ''' Creates the info screen on first use. If creation throws, the current field is returned,
    ''' which may be Nothing.
    ''' </summary>
    Public Function SScr() As clsInfoScreen
        Try
            If m_nfs Is Nothing Then m_nfs = New clsInfoScreen
            Return m_nfs
        Catch ex As Exception
            LogError(ex, "SScr")
            Return m_nfs
        End Try
    End Function

    ''' <summary>
    ''' Clears the field even when Close throws, so the next SScr call creates a new screen.
    ''' </summary>
    Public Sub DestroySScr()
        Try
            If Not m_nfs Is Nothing Then
                m_nfs.Close()
                m_nfs = Nothing
            End If
        Catch ex As Exception
            m_nfs = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Unlike SScr, it returns Nothing when creating the status screen fails.
    ''' </summary>
    Public Function StScr() As clsStatusScreen
        Try
            If m_sts Is Nothing Then m_sts = New clsStatusScreen
            Return m_sts
        Catch ex As Exception
            LogError(ex, "New clsStatusScreen")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as DestroySScr: the reference is dropped even if Close fails.
    ''' </summary>
    Public Sub DestroyStScr()
        Try
            If Not m_sts Is Nothing Then
                m_sts.Close()
                m_sts = Nothing
            End If
        Catch ex As Exception
            m_sts = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Appends the quarter number to the four-digit year, so month 5 gives "&lt;year&gt;2".
    ''' </summary>
    Friend Function YearQuarterNow() As String
        Dim iMonth As Integer = Now.Month
        Dim _Year As String = Now.ToString("yyyy")

        If iMonth >= 1 And iMonth <= 3 Then
            Return _Year & "1"
        ElseIf iMonth >= 4 And iMonth <= 6 Then
            Return _Year & "2"
        ElseIf iMonth >= 7 And iMonth <= 9 Then
            Return _Year & "3"
        ElseIf iMonth >= 9 And iMonth <= 12 Then
            Return _Year & "4"
        Else
            Return _Year & "?"
        End If
    End Function

    ''' <summary>
    ''' True only for a non-empty string made only of the characters 0 to 9: "0123" passes, while
    ''' "12a" and "" fail.
    ''' </summary>
    Friend Function ValidUpdateString(ByVal UpdateString As String) As Boolean
        If UpdateString = "" Then
            Return False
        End If
        For Each Back In UpdateString
            If Back < "0" Or Back > "9" Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Destroys LAN before REG and returns False if either throws. Labels already cached by the
    ''' lazy getters keep their values afterwards.
    ''' </summary>
    Friend Function DestroyLanReg() As Boolean
        Try
            DestroyLAN()
            DestroyREG()
            Return True
        Catch ex As Exception
            LogError(ex, "DestroyLanReg")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates the ExternalFunctions object once and reuses it. If construction throws, Nothing is
    ''' returned, so member calls such as those in SaveXml then fail inside their caller's Try.
    ''' </summary>
    Public Function EF() As ExternalFunctions
        Try
            If _EF Is Nothing Then _EF = New ExternalFunctions
            Return _EF
        Catch ex As Exception
            LogError(ex, "EF")
            Return Nothing
        End Try
    End Function

    Public Function MCI() As mcInterface
        Try
            If _MCI Is Nothing Then _MCI = New mcInterface
            Return _MCI
        Catch ex As Exception
            LogError(ex, "MCI")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only drops the reference, and the next MCI call creates a new interface object.
    ''' </summary>
    Public Sub DestroyMCI()
        Try
            If Not _MCI Is Nothing Then
                _MCI = Nothing
            End If
        Catch ex As Exception
            LogError(ex, "DestroyMCI")
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing exception logs FunctionName with code -666. Otherwise the exception message is
    ''' logged with its HResult, prefixed by FunctionName when one is given. Like every wrapper
    ''' here, exceptions raised by logging are swallowed.
    ''' </summary>
    Public Sub LogError(ByVal exc As Exception, Optional ByVal FunctionName As String = "")
        Try
            If Logger Is Nothing Then Exit Sub
            If SkipLog Then Exit Sub
            If exc Is Nothing Then
                Logger.ErrorR(FunctionName, -666)
            ElseIf FunctionName = "" Then
                Logger.ErrorR(exc.Message, exc.HResult)
            Else
                Logger.ErrorR(FunctionName & ": " & exc.Message, exc.HResult)
            End If
        Catch ex As Exception
            'Do not log when logging itself causes an exception
        End Try
    End Sub

    Public Sub LogError(ByVal ErrorMsg As String, ByVal ErrNr As Integer)
        Try
            If Logger Is Nothing Then Exit Sub
            If SkipLog Then Exit Sub
            Logger.ErrorR(ErrorMsg, ErrNr)
        Catch ex As Exception
            'Do not log when logging itself causes an exception
        End Try
    End Sub

    ''' <summary>
    ''' Start True marks entry and False marks exit; callers such as SaveXml pair them in a
    ''' Try/Finally so that the exit is always logged.
    ''' </summary>
    Public Sub LogMethodTrace(ByVal ProcName As String, Optional ByVal Start As Boolean = True)
        Try
            If Logger Is Nothing Then Exit Sub
            If SkipLog Then Exit Sub

            Logger.MethodTrace(ProcName, Start)
        Catch ex As Exception
            'Do not log when logging itself causes an exception
        End Try
    End Sub

    Public Sub LogLog(ByVal Message As String, Optional ByRef CommandType As CLogger.LogCommandType = CLogger.LogCommandType.StandardLog_Command)
        Try
            If Logger Is Nothing Then Exit Sub
            If SkipLog Then Exit Sub
            Logger.Log(Message, CommandType)
        Catch ex As Exception
            'Do not log when logging itself causes an exception
        End Try
    End Sub

    Public Sub LogValue(ByVal Variabele As String, ByVal Waarde As String)
        Try
            If Logger Is Nothing Then Exit Sub
            If SkipLog Then Exit Sub
            Logger.Value(Variabele, Waarde)
        Catch ex As Exception
            'Do not log when logging itself causes an exception
        End Try
    End Sub

    ''' <summary>
    ''' Logs the string hash code in brackets instead of the ID itself, so entries can be matched
    ''' within one log. String.GetHashCode values are not guaranteed to match between processes or
    ''' platforms.
    ''' </summary>
    Friend Sub LogStoreID(ByVal ID As String, Optional ByVal IDName As String = "StoreID", Optional ByVal bFull As Boolean = False)
        Try
            If ID = "" Then
                LogValue("Hashcode of " & IDName, "")
            Else
                LogValue("Hashcode of " & IDName, "[" & ID.GetHashCode.ToString & "]")
            End If
        Catch ex As Exception
            LogError(ex, "LogStoreID")
        End Try
    End Sub


    Public Function PSTCopy() As Boolean
        Return INIRegistryLib.M2FRegSetting("CopyPST", False)
    End Function

    ''' <summary>
    ''' Round-trips the text through UTF-16 bytes with Encoding.Unicode, whose default fallback
    ''' replaces any unpaired surrogate with U+FFFD. Empty input returns "" at once.
    ''' </summary>
    Friend Function ConvertToUnicode(ByVal sInput As String) As String
        Try
            If sInput = "" Then Return ""

            ' Convert input to byte array.
            Dim unicodeBytes As Byte() = Encoding.Unicode.GetBytes(sInput)

            Return Encoding.Unicode.GetString(unicodeBytes)

        Catch ex As Exception
            LogError(ex, "ConvertToUnicode")
            Return sInput
        End Try
    End Function

    ''' <summary>
    ''' Appends one quoted pair, so Add2Log("A", "1") adds "'A'='1';". Nothing in this module clears
    ''' pLogString.
    ''' </summary>
    Friend Sub Add2Log(ByVal KeyName As String, ByVal KeyValue As String)
        pLogString &= "'" & KeyName & "'='" & KeyValue & "';"
    End Sub

    ''' <summary>
    ''' Creates the window-handle pool once and reuses it, returning Nothing only if construction
    ''' throws.
    ''' </summary>
    Friend Function OLHandles() As HwndPool
        Try
            If m_OLHandles Is Nothing Then m_OLHandles = New HwndPool
            Return m_OLHandles
        Catch ex As Exception
            LogError(ex, "OLHandles")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' If the pool was never created, the call on Nothing throws and the empty Catch swallows it,
    ''' so nothing happens.
    ''' </summary>
    Friend Sub ClearTheHandles()
        Try
            m_OLHandles.ClearHandles()
        Catch ex As Exception

        End Try
    End Sub

End Module
