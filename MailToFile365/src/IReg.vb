' Declares the stored-setting vocabulary of class IReg. For each setting, a read-only IDString
' property returns the literal name the setting goes under, ValueN properties return its permitted
' texts, and a ValueDefault property returns its default text. Every property except
' ConfigKeyValueDefault returns a literal or another property of the same setting, and reads or
' writes no field; ConfigKeyValueDefault chooses its result from MailToFileLicense. Private
' ClassVar fields hold settings in typed form, ValueIsKnown Booleans share their suffixes, and
' m_License fields keep license expiry state. Values leave the properties as text, so putting one
' into its typed field needs a conversion, such as "31" to the Integer 31.
Option Explicit On

Imports Microsoft.Win32

Partial Public Class IReg

#Region " Declares & Vars"
    ' General
    Private Const ExtensieINI = "ini"


    ''' <summary>
    ''' Declared Long. ConfigKeyValueDefault compares MailToFileLicense against values as large as
    ''' 131072, which is beyond the Short range.
    ''' </summary>
    Dim ClassVarMailToFileLicense As Long

    ''' <summary>
    ''' Where the properties below offer a "True"/"False" pair, the matching ClassVar field is
    ''' Boolean, as AllowClientRoot, CheckZip and UseDB show. Numeric defaults such as LogReader's
    ''' "31" go with Integer fields. Path and free-text settings use String fields, which start as
    ''' Nothing rather than a zero-length string until they are assigned.
    ''' </summary>
    Dim ClassVarLogReader As Integer
    Dim ClassVarAllowClientRoot As Boolean
    Dim ClassVarHernoemAttachments As Boolean
    Dim ClassVarAttPostFix As Boolean
    ''' <summary>
    ''' String, because ConfigKey's permitted texts are the words MailToFile, SaveAs, Easy and Smart
    ''' rather than a flag. The ConfigKeyChanged field next to it is a Boolean over "True"/"False".
    ''' </summary>
    Dim ClassVarConfigKey As String
    Dim ClassVarConfigKeyChanged As Boolean
    Dim ClassVarCheckZip As Boolean
    Dim ClassVarForceError As Boolean
    ''' <summary>
    ''' Integer. LanguageValue1 to LanguageValue5 are the digit strings "0" to "4", so a converted
    ''' language value lies in 0 to 4 when it comes from those properties.
    ''' </summary>
    Dim ClassVarLanguage As Integer
    ''' <summary>
    ''' Integer whose default text is "100" (MaxBodyLinesValueDefault), which converts to 100.
    ''' </summary>
    Dim ClassVarMaxBodyLines As Integer
    Dim ClassVarEWImportMap As String
    Dim ClassVarEWImportNaam As String
    Dim ClassVarEWImportStart As String
    Dim ClassVarSubOut As String
    Dim ClassVarSubIn As String
    Dim ClassVarTrashSubIn As String
    Dim ClassVarTrashSubOut As String
    Dim ClassVarMailToTrash As Boolean
    Dim ClassVarMailMove As Boolean
    Dim ClassVarIniFileLocation As String
    ''' <summary>
    ''' Integer, although its setting's key text is "FileSaveAsDialog". The default "1" converts to
    ''' 1.
    ''' </summary>
    Dim ClassVarFCBladeren As Integer
    ''' <summary>
    ''' Holds the whole semicolon-separated list as one String. It is not split into parts at this
    ''' level.
    ''' </summary>
    Dim ClassVarUNCPathLengths As String
    ''' <summary>
    ''' The FOE fields are Integers whose defaults come as digit strings. For example,
    ''' FOEFormWidthValueDefault "12645" converts to 12645 and FOEFormTopValueDefault "0" converts
    ''' to 0.
    ''' </summary>
    Dim ClassVarFOEMinWidth As Integer
    Dim ClassVarFOEFormWidth As Integer
    Dim ClassVarFOEFormHeight As Integer
    Dim ClassVarFOEFormTop As Integer
    Dim ClassVarFOEFormLeft As Integer
    Dim ClassVarFOEDirWdth As Integer
    Dim ClassVarFOEDrvWdth As Integer
    Dim ClassVarFOECol1Wdth As Integer
    Dim ClassVarFOECol2Wdth As Integer
    Dim ClassVarFOECol3Wdth As Integer
    Dim ClassVarFOECol4Wdth As Integer
    Dim ClassVarFOECol5Wdth As Integer
    Dim ClassVarFileToOpen As String
    Dim ClassVarOutlookStarting As Boolean
    Dim ClassVarFileMetHwnd As String
    Dim ClassVarEmailCounter As Integer
    ''' <summary>
    ''' Integer rather than Boolean, to match the "1"/"0" value pair of BewaarReFw. The two
    ''' Outlook-related Bewaar fields below follow the same pattern.
    ''' </summary>
    Dim ClassVarBewaarReFw As Integer
    Dim ClassVarBewaarInOutlook As Integer
    Dim ClassVarBewaarParentInOutlook As Integer
    Dim ClassVarAttachmentsOpslaan As String
    Dim ClassVarSaveParentAtts As String
    Dim ClassVarDebugMode As Boolean
    Dim ClassVarAttsInfo As Boolean
    Dim ClassVarReplaceMsgs As Boolean
    Dim ClassVarQLogging As Boolean
    Dim ClassVarQLogPath As String
    Dim ClassVarSSFileOpenDialog As Boolean
    Dim ClassVarCheckUpdate As String
    Dim ClassVarMapKlPrNames As String
    Dim ClassVarMapCorrNames As String
    Dim ClassVarEmailFolder As String
    Dim ClassVarMAPIFolder As String
    Dim ClassVarSavedMAPI As String
    Dim ClassVarStdKnopZichtbaar As Boolean
    Dim ClassVarUseDB As Boolean
    Dim ClassVarBrievenboekINI As Boolean
    Dim ClassVarContinueLegacy As Boolean
    Dim ClassVarAddProject2Subject As Boolean
    Dim ClassVarVoorloop As String
    Dim ClassVarGebruikJaar As String
    Dim ClassVarGebruikAchterRef As String
    Dim ClassVarDBPath As String
    Dim ClassVarFlexDB As String
    Dim ClassVarShortcutFolder As String
    Dim ClassVarInitialSelection As String
    Dim ClassVarDotNET_URL As String
    Dim ClassVarAutoDirectories As String
    Dim ClassVarAutoOLSubFolderIn As String
    Dim ClassVarAutoOLSubFolderOut As String
    Dim ClassVarDBIDColumn As String
    Dim ClassVarBBKlantDirDBVeld As String
    Dim ClassVarBBKlantSubdirDBVeld As String
    Dim ClassVarBBCorrDirDBVeld As String
    Dim ClassVarBBCorrSubdirDBVeld As String
    Dim ClassVarBBVoorloopSeparator As String
    Dim ClassVarBBJaarnummerSeparator As String
    Dim ClassVarBBRestartAtNewYear As String
    Dim ClassVarDBTable As String
    Dim ClassVarBehouden As String
    Dim ClassVarBehoudParent As String
    Dim ClassVarPrintMail As String
    Dim ClassVarPrintParent As String
    Dim ClassVarReFw As String
    Dim ClassVarRootCorr As String
    Dim ClassVarRootCorrValueDefault As String
    Dim ClassVarRootKlPr As String
    Dim ClassVarRootKlPrValueDefault As String
    Dim ClassVarRootFldr As String
    Dim ClassVarRootFldrValueDefault As String
    Dim ClassVarInkorten As Integer
    Dim ClassVarJaNeeVraag As Integer
    Dim ClassVarMidDirKl As String
    Dim ClassVarMidDirKlValueDefault As String
    Dim ClassVarMidDirCr As String
    Dim ClassVarMidDirCrValueDefault As String
    Dim ClassVarKlPrFldrTekstvak As String
    Dim ClassVarActionOnSend As Boolean
    Dim ClassVarDateInFilename As Boolean
    Dim ClassVarTOSeen As Boolean
    ''' <summary>
    ''' The only Short among the ClassVar fields, so any value assigned to it must fit in -32768 to
    ''' 32767.
    ''' </summary>
    Dim ClassVarTip As Short
    Dim ClassVarDateFirst As Boolean
    Dim ClassVarNoDefaultDir As Boolean
    Dim ClassVarNoSuggestionDir As Boolean
    Dim ClassVarMaxSubLength As Integer
    Dim ClassVarMRUList As String
    Dim ClassVarRecoveryList As String
    Dim ClassVarSecurityScripting As Boolean
    Dim ClassVarSecurityExe As Boolean
    Dim ClassVarAutoEndSubdirUse As Boolean
    Dim ClassVarAutoEndSubProjectdirUse As Boolean
    Dim ClassVarRefDirUse As Boolean
    Dim ClassVarAddM2FInfo As Boolean
    Dim ClassVarSubForPathIn As String
    Dim ClassVarSubForPathOut As String
    Dim ClassVarRefRootDir As String
    Dim ClassVarRefRootSubdirLevel As Integer
    Dim ClassVarAlsoSaveAs As Boolean
    Dim ClassVarSaveAtt As Boolean
    Dim ClassVarSaveAttParent As Boolean
    Dim ClassVarPrintMailYN As Boolean
    Dim ClassVarPrintParentYN As Boolean
    Dim ClassVarShowLanguage As Boolean
    Dim ClassVarShowAtt As Boolean
    Dim ClassVarLblCorr As String
    Dim ClassVarLblKlPr As String
    Dim ClassVarLblFldr As String
    Dim ClassVarSSHght As Integer
    Dim ClassVarStrRegUsrStgsLoc As String
    Dim ClassVarFileOpenActivate As Boolean     ' FOE form instelling
    Dim ClassVarFileOpenExtended As Boolean     ' FOE form instelling
    Dim ClassVarDisableItemCloseEvt As Boolean
    Dim ClassVarMaxReceivers As Integer
    Dim ClassVarUsePrefix As Boolean
    Dim ClassVarPrefixDate As String
    Dim ClassVarPrefixInBeforeSubject As String
    Dim ClassVarPrefixOutBeforeSubject As String
    Dim ClassVarPrefixEmailBeforeDate As String
    Dim ClassVarPrefixEmailAfterDate As String
    Dim ClassVarPrefixAttBeforeDate As String
    Dim ClassVarPrefixAttAfterDate As String
    Dim ClassVarRegINaam As String
    Dim ClassVarRegRCode As String
    Dim ClassVarTekenVan As String
    Dim ClassVarTekenAan As String
    Dim ClassVarTekenOpen As String
    Dim ClassVarTekenSluit As String
    Dim ClassVarSaveAsMsg As Boolean
    Dim ClassVarSaveAsTxt As Boolean

    ''' <summary>
    ''' Each of these Booleans repeats the suffix of a ClassVar field, such as ValueIsKnownLanguage
    ''' for ClassVarLanguage. Like every Boolean field in .NET, all of them start False when an
    ''' instance is created.
    ''' </summary>
    Dim ValueIsKnownMailToFileLicense As Boolean
    Dim ValueIsKnownLogReader As Boolean
    Dim ValueIsKnownAllowClientRoot As Boolean
    Dim ValueIsKnownHernoemAttachments As Boolean
    ''' <summary>
    ''' The lowercase k does not matter: Visual Basic identifiers are case-insensitive, so any
    ''' reference spelled ValueIsKnownAttPostFix resolves to this same field.
    ''' </summary>
    Dim ValueIskNownAttPostFix As Boolean
    Dim ValueIsKnownConfigKey As Boolean
    Dim ValueIsKnownConfigKeyChanged As Boolean
    Dim ValueIsKnownCheckZip As Boolean
    Dim ValueIsKnownForceError As Boolean
    Dim ValueIsKnownLanguage As Boolean
    Dim ValueIsKnownMaxBodyLines As Boolean
    Dim ValueIsKnownEWImportMap As Boolean
    Dim ValueIsKnownEWImportNaam As Boolean
    Dim ValueIsKnownEWImportStart As Boolean
    Dim ValueIsKnownSubOut As Boolean
    Dim ValueIsKnownSubIn As Boolean
    Dim ValueIsKnownTrashSubIn As Boolean
    Dim ValueIsKnownTrashSubOut As Boolean
    Dim ValueIsKnownMailToTrash As Boolean
    Dim ValueIsKnownMailMove As Boolean
    Dim ValueIsKnownIniFileLocation As Boolean
    Dim ValueIsKnownFCBladeren As Boolean
    Dim ValueIsKnownUNCPathLengths As Boolean
    Dim ValueIsKnownFOEMinWidth As Boolean
    Dim ValueIsKnownFOEFormWidth As Boolean
    Dim ValueIsKnownFOEFormHeight As Boolean
    Dim ValueIsKnownFOEFormTop As Boolean
    Dim ValueIsKnownFOEFormLeft As Boolean
    Dim ValueIsKnownFOEDirWdth As Boolean
    Dim ValueIsKnownFOEDrvWdth As Boolean
    Dim ValueIsKnownFOECol1Wdth As Boolean
    Dim ValueIsKnownFOECol2Wdth As Boolean
    Dim ValueIsKnownFOECol3Wdth As Boolean
    Dim ValueIsKnownFOECol4Wdth As Boolean
    Dim ValueIsKnownFOECol5Wdth As Boolean
    Dim ValueIsKnownFileToOpen As Boolean
    Dim ValueIsKnownOutlookStarting As Boolean
    Dim ValueIsKnownFileMetHwnd As Boolean
    Dim ValueIsKnownEmailCounter As Boolean
    Dim ValueIsKnownBewaarReFw As Boolean
    Dim ValueIsKnownBewaarInOutlook As Boolean
    Dim ValueIsKnownBewaarParentInOutlook As Boolean
    Dim ValueIsKnownAttachmentsOpslaan As Boolean
    Dim ValueIsKnownSaveParentAtts As Boolean
    Dim ValueIsKnownDebugMode As Boolean
    Dim ValueIsKnownAttsInfo As Boolean
    Dim ValueIsKnownReplaceMsgs As Boolean
    Dim ValueIsKnownQLogging As Boolean
    Dim ValueIsKnownQLogPath As Boolean
    Dim ValueIsKnownSSFileOpenDialog As Boolean
    Dim ValueIsKnownCheckUpdate As Boolean
    Dim ValueIsKnownMapKlPrNames As Boolean
    Dim ValueIsKnownMapCorrNames As Boolean
    Dim ValueIsKnownEmailFolder As Boolean
    Dim ValueIsKnownMAPIFolder As Boolean
    Dim ValueIsKnownSavedMAPI As Boolean
    Dim ValueIsKnownStdKnopZichtbaar As Boolean
    Dim ValueIsKnownUseDB As Boolean
    Dim ValueIsKnownBrievenboekINI As Boolean
    Dim ValueIsKnownContinueLegacy As Boolean
    Dim ValueIsKnownAddProject2Subject As Boolean
    Dim ValueIsKnownVoorloop As Boolean
    Dim ValueIsKnownGebruikJaar As Boolean
    Dim ValueIsKnownGebruikAchterRef As Boolean
    Dim ValueIsKnownDBPath As Boolean
    Dim ValueIsKnownFlexDB As Boolean
    Dim ValueIsKnownShortcutFolder As Boolean
    Dim ValueIsKnownInitialSelection As Boolean
    Dim ValueIsKnownDotNET_URL As Boolean
    Dim ValueIsKnownAutoDirectories As Boolean
    Dim ValueIsKnownAutoOLSubFolderIn As Boolean
    Dim ValueIsKnownAutoOLSubFolderOut As Boolean
    Dim ValueIsKnownDBIDColumn As Boolean
    Dim ValueIsKnownBBKlantDirDBVeld As Boolean
    Dim ValueIsKnownBBKlantSubdirDBVeld As Boolean
    Dim ValueIsKnownBBCorrDirDBVeld As Boolean
    Dim ValueIsKnownBBCorrSubdirDBVeld As Boolean
    Dim ValueIsKnownBBVoorloopSeparator As Boolean
    Dim ValueIsKnownBBJaarnummerSeparator As Boolean
    Dim ValueIsKnownBBRestartAtNewYear As Boolean
    Dim ValueIsKnownDBTable As Boolean
    Dim ValueIsKnownBehouden As Boolean
    Dim ValueIsKnownBehoudParent As Boolean
    Dim ValueIsKnownPrintMail As Boolean
    Dim ValueIsKnownPrintParent As Boolean
    Dim ValueIsKnownReFw As Boolean
    Dim ValueIsKnownRootCorr As Boolean
    Dim ValueIsKnownRootCorrValueDefault As Boolean
    Dim ValueIsKnownRootKlPr As Boolean
    Dim ValueIsKnownRootKlPrValueDefault As Boolean
    Dim ValueIsKnownRootFldr As Boolean
    Dim ValueIsKnownRootFldrValueDefault As Boolean
    Dim ValueIsKnownInkorten As Boolean
    Dim ValueIsKnownJaNeeVraag As Boolean
    Dim ValueIsKnownMidDirKl As Boolean
    Dim ValueIsKnownMidDirKlValueDefault As Boolean
    Dim ValueIsKnownMidDirCr As Boolean
    Dim ValueIsKnownMidDirCrValueDefault As Boolean
    Dim ValueIsKnownKlPrFldrTekstvak As Boolean
    Dim ValueIsKnownKlPrFldrTekstvakValueDefault As Boolean
    Dim ValueIsKnownActionOnSend As Boolean
    Dim ValueIsKnownDateInFilename As Boolean
    Dim ValueIsKnownTOSeen As Boolean
    Dim ValueIsKnownTip As Boolean
    Dim ValueIsKnownDateFirst As Boolean
    Dim ValueIsKnownNoDefaultDir As Boolean
    Dim ValueIsKnownNoSuggestionDir As Boolean
    Dim ValueIsKnownMaxSubLength As Boolean
    Dim ValueIsKnownMRUList As Boolean
    Dim ValueIsKnownRecoveryList As Boolean
    Dim ValueIsKnownSecurityScripting As Boolean
    Dim ValueIsKnownSecurityExe As Boolean
    Dim ValueIsKnownAutoEndSubdirUse As Boolean
    Dim ValueIsKnownAutoEndSubProjectdirUse As Boolean
    Dim ValueIsKnownRefDirUse As Boolean
    Dim ValueIsKnownAddM2FInfo As Boolean
    Dim ValueIsKnownSubForPathIn As Boolean
    Dim ValueIsKnownSubForPathOut As Boolean
    Dim ValueIsKnownRefRootDir As Boolean
    Dim ValueIsKnownRefRootSubdirLevel As Boolean
    Dim ValueIsKnownAlsoSaveAs As Boolean
    Dim ValueIsKnownSaveAtt As Boolean
    Dim ValueIsKnownSaveAttParent As Boolean
    Dim ValueIsKnownPrintMailYN As Boolean
    Dim ValueIsKnownPrintParentYN As Boolean
    Dim ValueIsKnownShowLanguage As Boolean
    Dim ValueIsKnownShowAtt As Boolean
    Dim ValueIsKnownLblCorr As Boolean
    Dim ValueIsKnownLblKlPr As Boolean
    Dim ValueIsKnownLblFldr As Boolean
    Dim ValueIsKnownSSHght As Boolean
    Dim ValueIsKnownStrRegUsrStgsLoc As Boolean
    Dim ValueIsKnownFileOpenActivate As Boolean
    Dim ValueIsKnownFileOpenExtended As Boolean
    Dim ValueIsKnownDisableItemCloseEvt As Boolean
    Dim ValueIsKnownMaxReceivers As Boolean
    Dim ValueIsKnownUsePrefix As Boolean
    Dim ValueIsKnownPrefixDate As Boolean
    Dim ValueIsKnownPrefixInBeforeSubject As Boolean
    Dim ValueIsKnownPrefixOutBeforeSubject As Boolean
    Dim ValueIsKnownPrefixEmailBeforeDate As Boolean
    Dim ValueIsKnownPrefixEmailAfterDate As Boolean
    Dim ValueIsKnownPrefixAttBeforeDate As Boolean
    Dim ValueIsKnownPrefixAttAfterDate As Boolean
    Dim ValueIsKnownRegINaam As Boolean
    Dim ValueIsKnownRegRCode As Boolean
    Dim ValueIsKnownTekenVan As Boolean
    Dim ValueIsKnownTekenAan As Boolean
    Dim ValueIsKnownTekenOpen As Boolean
    Dim ValueIsKnownTekenSluit As Boolean
    Dim ValueIsKnownSaveAsMsg As Boolean
    Dim ValueIsKnownSaveAsTxt As Boolean

#End Region

#Region " Common Public Routines - General"
    ''' <summary>
    ''' Short holds years up to 32767, so a four-digit year fits.
    ''' </summary>
    Private m_LicenseExpiryYear As Short

    ''' <summary>
    ''' Starts at DateTime.MinValue until it is assigned, because DateTime is a value type and
    ''' cannot be Nothing.
    ''' </summary>
    Private m_LicenseExpiryDate As System.DateTime

    ''' <summary>
    ''' Starts False, so before any assignment the license is not marked expired.
    ''' </summary>
    Private m_LicenseIsExpired As Boolean

    Private m_LicenseHasEndDate As Boolean          ' Vaste licenties kunnen een einddatum hebben

    Private m_RestartTimer As Boolean

    Private m_TSet As Boolean
#End Region

#Region " Static Variables"

    ''' <summary>
    ''' This property and every IDString property below return a fixed literal. Anything that
    ''' matches on the returned text depends on its exact spelling, and renaming the property
    ''' changes nothing that gets stored.
    ''' </summary>
    Public ReadOnly Property LogReaderIDString As String
        Get
            Dim Value As String
            Value = "LogReader"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' Numeric defaults are returned as text. Converting "31" to the Integer ClassVarLogReader
    ''' gives 31.
    ''' </summary>
    Public ReadOnly Property LogReaderValueDefault As String
        Get
            Dim Value As String
            Value = "31"
            Return Value
        End Get
    End Property

#End Region

#Region "Niet-lokaliseerbare ID Strings voor cel-gewijs waardes Booleans"

    ''' <summary>
    ''' The key text here is the same as the property's stem. Several settings below return key text
    ''' that differs from their property names.
    ''' </summary>
    Public ReadOnly Property HernoemAttachmentsIDString As String
        Get
            Dim IDString As String
            IDString = "HernoemAttachments"
            Return IDString
        End Get
    End Property

    ''' <summary>
    ''' Value1 and Value2 give the two permitted texts. Here Value1 is "True", but the order differs
    ''' between settings: AttPostFix and OutlookStarting put "False" in Value1.
    ''' </summary>
    Public ReadOnly Property HernoemAttachmentsValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property HernoemAttachmentsValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Returns whatever HernoemAttachmentsValue1 returns, so the default is "True". Editing
    ''' Value1's literal also changes this default.
    ''' </summary>
    Public ReadOnly Property HernoemAttachmentsValueDefault As String
        Get
            Dim Value As String
            Value = HernoemAttachmentsValue1
            Return Value
        End Get
    End Property

#End Region

#Region "Interface keuzes"

    ''' <summary>
    ''' The returned text, KlantRootToegestaan, does not contain the stem AllowClientRoot, so
    ''' searching stored data for the property name will not find this setting.
    ''' </summary>
    Public ReadOnly Property AllowClientRootIDString As String
        Get
            Dim Value As String
            Value = "KlantRootToegestaan"
            Return Value
        End Get
    End Property

    Public ReadOnly Property AllowClientRootValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property AllowClientRootValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through AllowClientRootValue1 to "True".
    ''' </summary>
    Public ReadOnly Property AllowClientRootValueDefault As String
        Get
            Dim Value As String
            Value = AllowClientRootValue1
            Return Value
        End Get
    End Property

#End Region

#Region "Bewaarinstellingen"

    ''' <summary>
    ''' The key text spells out AttachmentPostFix, while the property and its field use AttPostFix.
    ''' </summary>
    Public ReadOnly Property AttPostFixIDString As String
        Get
            Dim Value As String
            Value = "AttachmentPostFix"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' Reversed from most pairs: Value1 is "False" here and Value2 is "True". Code that treats
    ''' Value1 as the "on" text would get the wrong result for this setting.
    ''' </summary>
    Public ReadOnly Property AttPostFixValue1 As String
        Get
            Dim Value1 As String
            Value1 = "False"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property AttPostFixValue2 As String
        Get
            Dim Value2 As String
            Value2 = "True"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' AttPostFixValueDefault resolves to AttPostFixValue1, which is "False". Converted to Boolean,
    ''' that gives False.
    ''' </summary>
    Public ReadOnly Property AttPostFixValueDefault As String
        Get
            Dim Value As String
            Value = AttPostFixValue1
            Return Value
        End Get
    End Property

#End Region

#Region "Update Value variables"

    Public ReadOnly Property ConfigKeyIDString As String
        Get
            Dim Value As String
            Value = "ConfigKey"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' The four ConfigKey texts are compared as strings, so their exact spelling and case are part
    ''' of the contract for any code that matches on them.
    ''' </summary>
    Public ReadOnly Property ConfigKeyValue1 As String
        Get
            Dim Value1 As String
            Value1 = "MailToFile"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property ConfigKeyValue2 As String
        Get
            Dim Value2 As String
            Value2 = "SaveAs"
            Return Value2
        End Get
    End Property

    Public ReadOnly Property ConfigKeyValue3 As String
        Get
            Dim Value3 As String
            Value3 = "Easy"
            Return Value3
        End Get
    End Property

    ''' <summary>
    ''' ConfigKeyValueDefault below never selects this value. It is one of the permitted texts but
    ''' is never a default.
    ''' </summary>
    Public ReadOnly Property ConfigKeyValue4 As String
        Get
            Dim Value4 As String
            Value4 = "Smart"
            Return Value4
        End Get
    End Property

    ''' <summary>
    ''' This is the only default that depends on object state rather than literals. It is evaluated
    ''' on each call, so its result follows the current value of MailToFileLicense.
    ''' </summary>
    Public ReadOnly Property ConfigKeyValueDefault As String
        Get
            Dim Value As String
            ' Select Case tests MailToFileLicense for exact equality with each listed number. The
            ' numbers are not treated as ranges or bit masks.
            Select Case MailToFileLicense
                ' Any one of these five exact values gives ConfigKeyValue1. For example, a license
                ' value of 8 gives "MailToFile", and so does 131072.
                Case 0, 1, 8, 128, 131072
                    Value = ConfigKeyValue1
                ' Only the exact value 2 gives ConfigKeyValue2, "SaveAs".
                Case 2
                    Value = ConfigKeyValue2
                ' Any other value gives "Easy", including 3, 4, 16 and negative numbers. Because
                ' of this Case Else branch, Value is assigned on every path and the property never
                ' returns Nothing.
                Case Else
                    Value = ConfigKeyValue3
            End Select
            Return Value
        End Get
    End Property

    Public ReadOnly Property ConfigKeyChangedIDString As String
        Get
            Dim Value As String
            Value = "ConfigKeyChanged"
            Return Value
        End Get
    End Property

    Public ReadOnly Property ConfigKeyChangedValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property ConfigKeyChangedValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through ConfigKeyChangedValue2 to "False".
    ''' </summary>
    Public ReadOnly Property ConfigKeyChangedValueDefault As String
        Get
            Dim Value As String
            Value = ConfigKeyChangedValue2
            Return Value
        End Get
    End Property

#End Region

#Region " Static Variables"
    ''' <summary>
    ''' The key text is ZipCheck, with the word order reversed from the property name CheckZip.
    ''' </summary>
    Public ReadOnly Property CheckZipIDString As String
        Get
            Dim Value As String
            Value = "ZipCheck"
            Return Value
        End Get
    End Property

    Public ReadOnly Property CheckZipValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property CheckZipValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through CheckZipValue2 to "False", so the default converts to False.
    ''' </summary>
    Public ReadOnly Property CheckZipValueDefault As String
        Get
            Dim Value As String
            Value = CheckZipValue2
            Return Value
        End Get
    End Property

    Public ReadOnly Property ForceErrorIDString As String
        Get
            Dim Value As String
            Value = "ForceError"
            Return Value
        End Get
    End Property

    Public ReadOnly Property ForceErrorValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property ForceErrorValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through ForceErrorValue2 to "False".
    ''' </summary>
    Public ReadOnly Property ForceErrorValueDefault As String
        Get
            Dim Value As String
            Value = ForceErrorValue2
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' The key text is the short form Lang, not the full property stem Language.
    ''' </summary>
    Public ReadOnly Property LanguageIDString As String
        Get
            Dim Value As String
            Value = "Lang"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' LanguageValueN returns N minus one as text. For example, LanguageValue3 gives "2", which
    ''' converts to the Integer 2 for ClassVarLanguage.
    ''' </summary>
    Public ReadOnly Property LanguageValue1 As String
        Get
            Dim Value1 As String
            Value1 = "0"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property LanguageValue2 As String
        Get
            Dim Value2 As String
            Value2 = "1"
            Return Value2
        End Get
    End Property

    Public ReadOnly Property LanguageValue3 As String
        Get
            Dim Value3 As String
            Value3 = "2"
            Return Value3
        End Get
    End Property

    Public ReadOnly Property LanguageValue4 As String
        Get
            Dim Value4 As String
            Value4 = "3"
            Return Value4
        End Get
    End Property

    Public ReadOnly Property LanguageValue5 As String
        Get
            Dim Value5 As String
            Value5 = "4"
            Return Value5
        End Get
    End Property

    ''' <summary>
    ''' Resolves through LanguageValue1 to "0".
    ''' </summary>
    Public ReadOnly Property LanguageValueDefault As String
        Get
            Dim Value As String
            Value = LanguageValue1
            Return Value
        End Get
    End Property

#End Region

#Region " EasyWayImportbestand"

    Public ReadOnly Property MaxBodyLinesIDString As String
        Get
            Dim Value As String
            Value = "MaxBodyLines"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' "100" as text. It converts to 100 for the Integer field ClassVarMaxBodyLines.
    ''' </summary>
    Public ReadOnly Property MaxBodyLinesValueDefault As String
        Get
            Dim Value As String
            Value = "100"
            Return Value
        End Get
    End Property

    Public ReadOnly Property EWImportMapIDString As String
        Get
            Dim Value As String
            Value = "ImportMap"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' This default has no trailing backslash, unlike QLogPathValueDefault. Joining a name to it
    ''' needs a separator.
    ''' </summary>
    Public ReadOnly Property EWImportMapValueDefault As String
        Get
            Dim Value As String
            Value = "C:\EASYIMP"
            Return Value
        End Get
    End Property

    Public ReadOnly Property EWImportNaamIDString As String
        Get
            Dim Value As String
            Value = "ImportNaam"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' A plain concatenation of this default with the EWImportMap default, without a separator,
    ''' would give C:\EASYIMPMAIL.IMP. Inserting "\" gives C:\EASYIMP\MAIL.IMP.
    ''' </summary>
    Public ReadOnly Property EWImportNaamValueDefault As String
        Get
            Dim Value As String
            Value = "MAIL.IMP"
            Return Value
        End Get
    End Property

    Public ReadOnly Property EWImportStartIDString As String
        Get
            Dim Value As String
            Value = "ImportStart"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' Returns a zero-length String, not Nothing, so string members can be called on the result
    ''' without a null check.
    ''' </summary>
    Public ReadOnly Property EWImportStartValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property

#End Region

#Region "Oude Outlook mappenstructuur"

    ''' <summary>
    ''' The key text is SentItemsSubMap, and the In counterpart below uses InboxSubMap. Neither key
    ''' text contains the property stem.
    ''' </summary>
    Public ReadOnly Property SubOutIDString As String
        Get
            Dim IDString As String
            IDString = "SentItemsSubMap"
            Return IDString
        End Get
    End Property

    ''' <summary>
    ''' Like the other sub-folder defaults in this region, this returns a zero-length String rather
    ''' than Nothing.
    ''' </summary>
    Public ReadOnly Property SubOutValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property

    Public ReadOnly Property SubInIDString As String
        Get
            Dim IDString As String
            IDString = "InboxSubMap"
            Return IDString
        End Get
    End Property

    Public ReadOnly Property SubInValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' The key text starts with PrullenBak and ends with In. Its Out counterpart below ends with
    ''' Uit, so the Out key cannot be built from this key by swapping In for Out.
    ''' </summary>
    Public ReadOnly Property TrashSubInIDString As String
        Get
            Dim IDString As String
            IDString = "PrullenBakSubIn"
            Return IDString
        End Get
    End Property

    Public ReadOnly Property TrashSubInValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property

    Public ReadOnly Property TrashSubOutIDString As String
        Get
            Dim IDString As String
            ' Ends in Uit, not Out, even though the property is named TrashSubOut.
            IDString = "PrullenBakSubUit"
            Return IDString
        End Get
    End Property

    Public ReadOnly Property TrashSubOutValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property

    Public ReadOnly Property MailToTrashIDString As String
        Get
            Dim Value As String
            Value = "MailToTrash"
            Return Value
        End Get
    End Property

    Public ReadOnly Property MailToTrashValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property MailToTrashValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through MailToTrashValue2 to "False".
    ''' </summary>
    Public ReadOnly Property MailToTrashValueDefault As String
        Get
            Dim Value As String
            Value = MailToTrashValue2
            Return Value
        End Get
    End Property

    Public ReadOnly Property MailMoveIDString As String
        Get
            Dim Value As String
            Value = "MailMove"
            Return Value
        End Get
    End Property

    Public ReadOnly Property MailMoveValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property MailMoveValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through MailMoveValue2 to "False".
    ''' </summary>
    Public ReadOnly Property MailMoveValueDefault As String
        Get
            Dim Value As String
            Value = MailMoveValue2
            Return Value
        End Get
    End Property

#End Region

#Region "Datastructuur ini parameters in FileSaveAs Dialog"

    Public ReadOnly Property IniFileLocationIDString As String
        Get
            Dim Value As String
            Value = "IniFileLocation"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' A zero-length String. The paired field ClassVarIniFileLocation starts as Nothing until
    ''' assigned, so the field and this default are not equal by reference before then.
    ''' </summary>
    Public ReadOnly Property IniFileLocationValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' The key text is FileSaveAsDialog, which does not resemble the property stem FCBladeren.
    ''' </summary>
    Public ReadOnly Property FCBladerenIDString As String
        Get
            Dim Value As String
            Value = "FileSaveAsDialog"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' "1" as text. It converts to 1 for the Integer field ClassVarFCBladeren.
    ''' </summary>
    Public ReadOnly Property FCBladerenValueDefault As String
        Get
            Dim Value As String
            Value = "1"
            Return Value
        End Get
    End Property

    Public ReadOnly Property UNCPathLengthsIDString As String
        Get
            Dim Value As String
            Value = "UNCPathLengths"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' Has 26 semicolon-separated letter=number entries, one for each letter a to z in order.
    ''' Letters a to e are set to 3 and f to z to 10, so splitting on ";" and then on "=" gives
    ''' pairs such as ("c", "3") and ("k", "10").
    ''' </summary>
    Public ReadOnly Property UNCPathLengthsValueDefault As String
        Get
            Dim Value As String
            Value = "a=3;b=3;c=3;d=3;e=3;f=10;g=10;h=10;i=10;j=10;k=10;l=10;m=10;n=10;o=10;p=10;q=10;r=10;s=10;t=10;u=10;v=10;w=10;x=10;y=10;z=10"
            Return Value
        End Get
    End Property

#End Region

#Region " FileOpenFormType"

    Public ReadOnly Property FOEMinWidthIDString As String
        Get
            Dim Value As String
            Value = "FOEMinWidth"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' "660" as text. It converts to 660 for ClassVarFOEMinWidth.
    ''' </summary>
    Public ReadOnly Property FOEMinWidthValueDefault As String
        Get
            Dim Value As String
            Value = "660"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' The key text is FOEWidth, without the word Form that appears in the property name. The
    ''' Height, Top and Left keys below drop it in the same way.
    ''' </summary>
    Public ReadOnly Property FOEFormWidthIDString As String
        Get
            Dim Value As String
            Value = "FOEWidth"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' "12645" as text. It converts to 12645 for ClassVarFOEFormWidth.
    ''' </summary>
    Public ReadOnly Property FOEFormWidthValueDefault As String
        Get
            Dim Value As String
            Value = "12645"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOEFormHeightIDString As String
        Get
            Dim Value As String
            Value = "FOEHeight"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' "9795" as text. It converts to 9795 for ClassVarFOEFormHeight.
    ''' </summary>
    Public ReadOnly Property FOEFormHeightValueDefault As String
        Get
            Dim Value As String
            Value = "9795"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOEFormTopIDString As String
        Get
            Dim Value As String
            Value = "FOETop"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' Top and Left both default to "0", so the default position converts to (0, 0).
    ''' </summary>
    Public ReadOnly Property FOEFormTopValueDefault As String
        Get
            Dim Value As String
            Value = "0"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOEFormLeftIDString As String
        Get
            Dim Value As String
            Value = "FOELeft"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOEFormLeftValueDefault As String
        Get
            Dim Value As String
            Value = "0"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOEDirWdthIDString As String
        Get
            Dim Value As String
            Value = "FOEDirWdth"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' The Dir and Drv defaults below are the same text, "3375".
    ''' </summary>
    Public ReadOnly Property FOEDirWdthValueDefault As String
        Get
            Dim Value As String
            Value = "3375"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOEDrvWdthIDString As String
        Get
            Dim Value As String
            Value = "FOEDrvWdth"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOEDrvWdthValueDefault As String
        Get
            Dim Value As String
            Value = "3375"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOECol1WdthIDString As String
        Get
            Dim Value As String
            Value = "FOECol1Wdth"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' The column defaults are "1710", "610", "1710", "510" and "1010" for columns 1 to 5.
    ''' Converted, they add up to 5550.
    ''' </summary>
    Public ReadOnly Property FOECol1WdthValueDefault As String
        Get
            Dim Value As String
            Value = "1710"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOECol2WdthIDString As String
        Get
            Dim Value As String
            Value = "FOECol2Wdth"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOECol2WdthValueDefault As String
        Get
            Dim Value As String
            Value = "610"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOECol3WdthIDString As String
        Get
            Dim Value As String
            Value = "FOECol3Wdth"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOECol3WdthValueDefault As String
        Get
            Dim Value As String
            Value = "1710"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' The returned key is FOEColl4Wdth, with a double l, while the property is named FOECol4Wdth.
    ''' Any stored entry for this setting must use the double-l spelling.
    ''' </summary>
    Public ReadOnly Property FOECol4WdthIDString As String
        Get
            Dim Value As String
            Value = "FOEColl4Wdth"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOECol4WdthValueDefault As String
        Get
            Dim Value As String
            Value = "510"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' Also has a double l: FOEColl5Wdth. Columns 1 to 3 use a single l.
    ''' </summary>
    Public ReadOnly Property FOECol5WdthIDString As String
        Get
            Dim Value As String
            Value = "FOEColl5Wdth"
            Return Value
        End Get
    End Property

    Public ReadOnly Property FOECol5WdthValueDefault As String
        Get
            Dim Value As String
            Value = "1010"
            Return Value
        End Get
    End Property

#End Region

#Region " Static Variables"

    Public ReadOnly Property FileToOpenIDString As String
        Get
            Dim Value As String
            Value = "FileToOpen"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' A zero-length String, not Nothing.
    ''' </summary>
    Public ReadOnly Property FileToOpenValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property

#End Region

#Region "Bewaring"

    Public ReadOnly Property OutlookStartingIDString As String
        Get
            Dim Value As String
            Value = "OutlookStarting"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' Reversed from most pairs: Value1 is "False" and Value2 is "True".
    ''' </summary>
    Public ReadOnly Property OutlookStartingValue1 As String
        Get
            Dim Value1 As String
            Value1 = "False"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property OutlookStartingValue2 As String
        Get
            Dim Value2 As String
            Value2 = "True"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through OutlookStartingValue1 to "False".
    ''' </summary>
    Public ReadOnly Property OutlookStartingValueDefault As String
        Get
            Dim Value As String
            Value = OutlookStartingValue1
            Return Value
        End Get
    End Property

    Public ReadOnly Property FileMetHwndIDString As String
        Get
            Dim IDString As String
            IDString = "FileMetHwnd"
            Return IDString
        End Get
    End Property

    Public ReadOnly Property FileMetHwndValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property

    Public ReadOnly Property EmailCounterIDString As String
        Get
            Dim IDString As String
            IDString = "EmailCounter"
            Return IDString
        End Get
    End Property

    ''' <summary>
    ''' "0" as text. It converts to 0 for the Integer field ClassVarEmailCounter.
    ''' </summary>
    Public ReadOnly Property EmailCounterValueDefault As String
        Get
            Dim Value As String
            Value = "0"
            Return Value
        End Get
    End Property

#End Region

#Region "Bewaarinstelling tekens"

    ''' <summary>
    ''' The key text is HuidigeWaardeReFw, which differs from the property stem BewaarReFw. There is
    ''' also a separate ReFw field.
    ''' </summary>
    Public ReadOnly Property BewaarReFwIDString As String
        Get
            Dim Value As String
            Value = "HuidigeWaardeReFw"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' A numeric pair rather than "True"/"False": Value1 is "1" and Value2 is "0". They convert to
    ''' 1 and 0 for the Integer field ClassVarBewaarReFw.
    ''' </summary>
    Public ReadOnly Property BewaarReFwValue1 As String
        Get
            Dim Value1 As String
            Value1 = "1"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property BewaarReFwValue2 As String
        Get
            Dim Value2 As String
            Value2 = "0"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through BewaarReFwValue1 to "1".
    ''' </summary>
    Public ReadOnly Property BewaarReFwValueDefault As String
        Get
            Dim Value As String
            Value = BewaarReFwValue1
            Return Value
        End Get
    End Property

#End Region

#Region "Outlook bewaarinstellingen"

    ''' <summary>
    ''' The key text is OutlookBewaring, with the word order reversed from the property name.
    ''' </summary>
    Public ReadOnly Property BewaarInOutlookIDString As String
        Get
            Dim Value As String
            Value = "OutlookBewaring"
            Return Value
        End Get
    End Property

    Public ReadOnly Property BewaarInOutlookValue1 As String
        Get
            Dim Value1 As String
            Value1 = "1"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property BewaarInOutlookValue2 As String
        Get
            Dim Value2 As String
            Value2 = "0"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through BewaarInOutlookValue1 to "1", which converts to 1 for
    ''' ClassVarBewaarInOutlook.
    ''' </summary>
    Public ReadOnly Property BewaarInOutlookValueDefault As String
        Get
            Dim Value As String
            Value = BewaarInOutlookValue1
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' The key text is SaveParentInOL, which shares only ParentIn with the property stem
    ''' BewaarParentInOutlook.
    ''' </summary>
    Public ReadOnly Property BewaarParentInOutlookIDString As String
        Get
            Dim Value As String
            Value = "SaveParentInOL"
            Return Value
        End Get
    End Property

    Public ReadOnly Property BewaarParentInOutlookValue1 As String
        Get
            Dim Value As String
            Value = "1"
            Return Value
        End Get
    End Property

    Public ReadOnly Property BewaarParentInOutlookValue2 As String
        Get
            Dim Value As String
            Value = "0"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' Resolves through BewaarParentInOutlookValue1 to "1".
    ''' </summary>
    Public ReadOnly Property BewaarParentInOutlookValueDefault As String
        Get
            Dim Value As String
            Value = BewaarParentInOutlookValue1
            Return Value
        End Get
    End Property

#End Region

#Region "Vlaggen M2F Debug"

    Public ReadOnly Property DebugModeIDString As String
        Get
            Dim Value As String
            Value = "DebugMode"
            Return Value
        End Get
    End Property

    Public ReadOnly Property DebugModeValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property DebugModeValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through DebugModeValue2 to "False".
    ''' </summary>
    Public ReadOnly Property DebugModeValueDefault As String
        Get
            Dim Value As String
            Value = DebugModeValue2
            Return Value
        End Get
    End Property

    Public ReadOnly Property AttsInfoIDString As String
        Get
            Dim Value As String
            Value = "AttsInfo"
            Return Value
        End Get
    End Property

    Public ReadOnly Property AttsInfoValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property AttsInfoValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through AttsInfoValue2 to "False".
    ''' </summary>
    Public ReadOnly Property AttsInfoValueDefault As String
        Get
            Dim Value As String
            Value = AttsInfoValue2
            Return Value
        End Get
    End Property

    Public ReadOnly Property ReplaceMsgsIDString As String
        Get
            Dim Value As String
            Value = "ReplaceMsgs"
            Return Value
        End Get
    End Property

    Public ReadOnly Property ReplaceMsgsValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property ReplaceMsgsValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    Public ReadOnly Property ReplaceMsgsValueDefault As String
        Get
            Dim Value As String
            ' Resolves through ReplaceMsgsValue2 to "False".
            Value = ReplaceMsgsValue2
            Return Value
        End Get
    End Property

    Public ReadOnly Property QLoggingIDString As String
        Get
            Dim Value As String
            Value = "QLogging"
            Return Value
        End Get
    End Property

    Public ReadOnly Property QLoggingValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property QLoggingValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through QLoggingValue2 to "False".
    ''' </summary>
    Public ReadOnly Property QLoggingValueDefault As String
        Get
            Dim Value As String
            Value = QLoggingValue2
            Return Value
        End Get
    End Property

    Public ReadOnly Property QLogPathIDString As String
        Get
            Dim Value As String
            Value = "QLogPath"
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' Ends in a backslash, so appending a file name by plain concatenation gives a full path.
    ''' EWImportMapValueDefault has no trailing backslash and needs a separator.
    ''' </summary>
    Public ReadOnly Property QLogPathValueDefault As String
        Get
            Dim Value As String
            Value = "C:\Temp\"
            Return Value
        End Get
    End Property

#End Region

#Region "M2f Classic FileOpenForm"

    ''' <summary>
    ''' The key text is SimpleSaveDlg, which does not contain the property stem SSFileOpenDialog.
    ''' </summary>
    Public ReadOnly Property SSFileOpenDialogIDString As String
        Get
            Dim Value As String
            Value = "SimpleSaveDlg"
            Return Value
        End Get
    End Property

    Public ReadOnly Property SSFileOpenDialogValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"

            Return Value1
        End Get
    End Property

    Public ReadOnly Property SSFileOpenDialogValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through SSFileOpenDialogValue2 to "False".
    ''' </summary>
    Public ReadOnly Property SSFileOpenDialogValueDefault As String
        Get
            Dim Value As String
            Value = SSFileOpenDialogValue2
            Return Value
        End Get
    End Property

#End Region

#Region "Settings variables for database"

    ''' <summary>
    ''' The key text is KlantDomein, which does not resemble the property stem MapKlPrNames.
    ''' </summary>
    Public ReadOnly Property MapKlPrNamesIDString As String
        Get
            Dim Value As String
            Value = "KlantDomein"
            Return Value
        End Get
    End Property
    Public ReadOnly Property MapKlPrNamesValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' The key text is CorrespondentieDomein. This setting's default property comes later in the
    ''' region, after the MAPI properties; declaration order has no effect in Visual Basic.
    ''' </summary>
    Public ReadOnly Property MapCorrNamesIDString As String
        Get
            Dim Value As String
            Value = "CorrespondentieDomein"
            Return Value
        End Get
    End Property


    ''' <summary>
    ''' The key text is MAPIFolderConnection. The plain text MAPIFolder belongs to SavedMAPIIDString
    ''' below, not to this property, which makes the two easy to confuse.
    ''' </summary>
    Public ReadOnly Property MAPIFolderIDString As String
        Get
            Dim Value As String
            Value = "MAPIFolderConnection"
            Return Value
        End Get
    End Property

    Public ReadOnly Property MAPIFolderValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' Returns MAPIFolder, which matches the stem of a different property (MAPIFolderIDString)
    ''' rather than its own stem SavedMAPI.
    ''' </summary>
    Public ReadOnly Property SavedMAPIIDString As String
        Get
            Dim Value As String
            Value = "MAPIFolder"
            Return Value
        End Get
    End Property

    Public ReadOnly Property SavedMAPIValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' A zero-length String, the default for the CorrespondentieDomein key returned by
    ''' MapCorrNamesIDString.
    ''' </summary>
    Public ReadOnly Property MapCorrNamesValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property



    ''' <summary>
    ''' A zero-length String, not Nothing.
    ''' </summary>
    Public ReadOnly Property EmailFolderValueDefault As String
        Get
            Dim Value As String
            Value = ""
            Return Value
        End Get
    End Property

#End Region

#Region " Booleans"

    ''' <summary>
    ''' The key text is StandaardKnopZichtbaar, which spells out the abbreviated Std of the property
    ''' name.
    ''' </summary>
    Public ReadOnly Property StdKnopZichtbaarIDString As String
        Get
            Dim Value As String
            Value = "StandaardKnopZichtbaar"
            Return Value
        End Get
    End Property

    Public ReadOnly Property StdKnopZichtbaarValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property StdKnopZichtbaarValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through StdKnopZichtbaarValue1 to "True". It is one of the few Boolean-style
    ''' settings here whose default is "True".
    ''' </summary>
    Public ReadOnly Property StdKnopZichtbaarValueDefault As String
        Get
            Dim Value As String
            Value = StdKnopZichtbaarValue1
            Return Value
        End Get
    End Property

#Region " M2F4"

    ''' <summary>
    ''' The key text is GebruikDataBase, with a capital B. Anything that matches on it with case
    ''' sensitivity must use exactly that form.
    ''' </summary>
    Public ReadOnly Property UseDBIDString As String
        Get
            Dim Value As String

            Value = "GebruikDataBase"

            Return Value
        End Get
    End Property

    ''' <summary>
    ''' A second key text, UseDatabase, for the same setting. Only one ClassVarUseDB field and one
    ''' ValueIsKnownUseDB flag exist, so both key texts correspond to the same typed value.
    ''' </summary>
    Public ReadOnly Property UseDBIDStringEN As String
        Get
            Dim Value As String

            Value = "UseDatabase"

            Return Value
        End Get
    End Property

    Public ReadOnly Property UseDBValue1 As String
        Get
            Dim Value As String

            Value = "True"

            Return Value
        End Get
    End Property

    Public ReadOnly Property UseDBValue2 As String
        Get
            Dim Value As String

            Value = "False"

            Return Value
        End Get
    End Property

    ''' <summary>
    ''' Resolves through UseDBValue2 to "False".
    ''' </summary>
    Public ReadOnly Property UseDBValueDefault As String
        Get
            Dim Value As String

            Value = UseDBValue2

            Return Value
        End Get
    End Property

#End Region

#Region "M2f Classic Brievenboek"

    ''' <summary>
    ''' The key text ends in lowercase ini, unlike the INI in the property name. Case-sensitive
    ''' comparisons must use this exact form.
    ''' </summary>
    Public ReadOnly Property BrievenboekINIIDString As String
        Get
            Dim Value As String
            Value = "Brievenboekini"
            Return Value
        End Get
    End Property

    Public ReadOnly Property BrievenboekINIValue1 As String
        Get
            Dim Value1 As String
            Value1 = "True"
            Return Value1
        End Get
    End Property

    Public ReadOnly Property BrievenboekINIValue2 As String
        Get
            Dim Value2 As String
            Value2 = "False"
            Return Value2
        End Get
    End Property

    ''' <summary>
    ''' Resolves through BrievenboekINIValue2 to "False".
    ''' </summary>
    Public ReadOnly Property BrievenboekINIValueDefault As String
        Get
            Dim Value As String
            Value = BrievenboekINIValue2
            Return Value
        End Get
    End Property

#End Region

#End Region

End Class
