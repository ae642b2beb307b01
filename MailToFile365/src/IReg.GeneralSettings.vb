' Exposes application settings of the partial class IReg as properties that load lazily and then
' cache. Each Get reads its value once, through GetOverridingUserSetting, GetUserSetting or
' GetM2FRegINIValue with a default. It keeps the result in a ClassVar field and sets a matching
' ValueIsKnown flag, so later reads skip storage. Most setters write through UpdateSetting or
' UpdateUserSetting first and then refresh the cache; a few only change the cached value, and some
' accept only listed values and silently ignore the rest. The license property queries ExtLicense
' once and, as a side effect, fills the m_License expiry fields.
Imports MailToFile365.BasicFunctions

Partial Public Class IReg

#Region "Application Value Properties"

#Region "MailToFile License Code Properties"
    ''' <summary>
    ''' Calls ExtLicense only on the first read and caches the code. The same pass fills the
    ''' m_License expiry year, date, end-date and expired fields, so those fields are set only after
    ''' this property has been read at least once.
    ''' </summary>
    ReadOnly Property MailToFileLicense() As Long
        Get
            ' The Try covers the whole lookup, so an exception from ExtLicense or from LogError
            ' lands in the Catch, which still returns a value instead of letting the exception
            ' reach the caller.
            Try
                If Not ValueIsKnownMailToFileLicense Then
                    ClassVarMailToFileLicense = ExtLicense.GetMailToFileLicense(RegINaam, RegRCode)
                    'we cannot use the m2fMsgBox function because this function uses MailToFileLicense (for logging settings) -> resultaat = stack overflow
                    If ExtLicense.ErrorMsg <> "" Then LogError(ExtLicense.ErrorMsg(), -555)
                    ' The expiry details are read straight after the lookup so they belong to the
                    ' same license call. The second error check, tagged -556, runs after these
                    ' reads, while -555 marks the message present right after the lookup itself.
                    m_LicenseExpiryYear = ExtLicense.ExpiryYear()
                    m_LicenseExpiryDate = ExtLicense.ExpiryDate()
                    m_LicenseHasEndDate = ExtLicense.HasEndDate()
                    m_LicenseIsExpired = ExtLicense.HasExpired()
                    If ExtLicense.ErrorMsg <> "" Then LogError(ExtLicense.ErrorMsg(), -556)
                    ValueIsKnownMailToFileLicense = True
                End If
                Return ClassVarMailToFileLicense
            Catch ex As Exception
                LogError(ex, "MailToFileLicense")
                ' The flag is set even on failure, so a failing license lookup is not repeated on
                ' every access. The return value is whatever the cache field held before, because
                ' the assignment in the Try never completed if the lookup threw.
                ValueIsKnownMailToFileLicense = True
                Return ClassVarMailToFileLicense
            End Try
        End Get
    End Property
#End Region

#Region "LogReader and Adapt User Interface Properties"
    ReadOnly Property LogReader() As Integer
        Get
            If Not ValueIsKnownLogReader Then
                ' CInt throws for non-numeric stored text. The flag is then never set, so every
                ' later read repeats the lookup and throws again until the stored value converts.
                ClassVarLogReader = CInt(GetOverridingUserSetting(StrRegAppName, StrRegUserSection, LogReaderIDString, LogReaderValueDefault))
                ValueIsKnownLogReader = True
            End If
            Return ClassVarLogReader
        End Get
    End Property

    Property HernoemAttachments() As Boolean
        Get
            If Not ValueIsKnownHernoemAttachments Then
                ClassVarHernoemAttachments = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, HernoemAttachmentsIDString, HernoemAttachmentsValueDefault), HernoemAttachmentsValueDefault)
                ValueIsKnownHernoemAttachments = True
            End If
            Return ClassVarHernoemAttachments
        End Get
        Set(value As Boolean)
            ' The setter persists only when the text of LongToBool(value) equals one of the two
            ' accepted values. Any other result leaves both storage and cache unchanged, and the
            ' caller gets no error.
            Select Case LongToBool(value).ToString
            Case HernoemAttachmentsValue1, _
                HernoemAttachmentsValue2
                UpdateSetting(HernoemAttachmentsIDString, HernoemAttachmentsValueDefault, LongToBool(value).ToString)
                ClassVarHernoemAttachments = value
            End Select
        End Set
    End Property

    'Is set via the configuration wizard (legacy)
    Property AllowClientRoot() As Boolean
        Get
            If Not ValueIsKnownAllowClientRoot Then
                ClassVarAllowClientRoot = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, AllowClientRootIDString, AllowClientRootValueDefault), AllowClientRootValueDefault)
                ValueIsKnownAllowClientRoot = True
            End If
            Return ClassVarAllowClientRoot
        End Get
        Set(value As Boolean)
            Select Case LongToBool(value).ToString
            ' Same two-value check as HernoemAttachments: a non-matching value is dropped without
            ' writing.
            Case AllowClientRootValue1, _
                AllowClientRootValue2
                UpdateSetting(AllowClientRootIDString, AllowClientRootValueDefault, LongToBool(value).ToString)
                ClassVarAllowClientRoot = value
            End Select
        End Set
    End Property

    Property AttPostFix() As Boolean
        Get
            If Not ValueIskNownAttPostFix Then
                ' Visual Basic identifiers ignore case, so the differently cased flag name here is
                ' the same variable that the rest of this property uses.
                ClassVarAttPostFix = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, AttPostFixIDString, AttPostFixValueDefault), AttPostFixValueDefault)
                ValueIskNownAttPostFix = True
            End If
            Return ClassVarAttPostFix
        End Get
        Set(value As Boolean)
            ' Same accepted-value check as the two Boolean setters above; only a match is written
            ' and cached.
            Select Case LongToBool(value).ToString
            Case AttPostFixValue1, AttPostFixValue2
                UpdateSetting(AttPostFixIDString, AttPostFixValueDefault, LongToBool(value).ToString)
                ClassVarAttPostFix = value
            End Select
        End Set
    End Property

#End Region

#Region "Configuration Key (Configuration Wizard) / Active Scripts (GPO) Properties"

    Property ConfigKey() As String 'ConfigKey 
        Get
            If Not ValueIsKnownConfigKey Then
                ClassVarConfigKey = GetOverridingUserSetting(StrRegAppName, StrRegSection, ConfigKeyIDString, ConfigKeyValueDefault)
                ValueIsKnownConfigKey = True
            End If
            ' This check runs on every read, not just the first. When EvaluateTimer returns True
            ' for ConfigKeyTimer, the cached key falls back to ConfigKeyValueDefault for this and
            ' later reads, and nothing is written to storage.
            If EvaluateTimer(ConfigKeyTimer, ConfigKeyIDString, ClassVarConfigKey) Then ClassVarConfigKey = ConfigKeyValueDefault
            Return ClassVarConfigKey
        End Get
        Set(value As String)
            'The GPO setting is written to the Registry. In this case the ConfigKey needs to be determined in the same way as it is determined
            'in the configuration wizard.
            Select Case value
            ' Only the four listed keys are accepted. Any other string is ignored and neither
            ' storage, cache nor timer is touched.
            Case ConfigKeyValue1, ConfigKeyValue2, ConfigKeyValue3, ConfigKeyValue4
                ' When SettingMayBeUpdatedInReg refuses the write, the key is still cached in
                ' memory and ConfigKeyTimer is started. The check in Get can later reset that
                ' in-memory key to the default.
                If SettingMayBeUpdatedInReg(value, ConfigKeyValueDefault, ConfigKeyIDString) Then
                    UpdateSetting(ConfigKeyIDString, ConfigKeyValueDefault, value)
                Else
                    SetTimer(ConfigKeyTimer)
                End If
                ClassVarConfigKey = value
                ' Setting the flag keeps a later Get from reloading the stored value over the key
                ' just set, which matters most when the write was refused.
                ValueIsKnownConfigKey = True
            End Select
        End Set
    End Property

    Property ConfigKeyChanged() As Boolean
        Get
            If Not ValueIsKnownConfigKeyChanged Then
                ClassVarConfigKeyChanged = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, ConfigKeyChangedIDString, ConfigKeyChangedValueDefault), ConfigKeyChangedValueDefault)
                ValueIsKnownConfigKeyChanged = True
            End If
            Return ClassVarConfigKeyChanged
        End Get
        Set(value As Boolean)
            ' No accepted-value check here: Bool2String turns the Boolean into text and it is
            ' written before the cache changes. If UpdateSetting throws, the cache and flag keep
            ' their previous state.
            UpdateSetting(ConfigKeyChangedIDString, ConfigKeyChangedValueDefault, Bool2String(value))
            ClassVarConfigKeyChanged = value
            ValueIsKnownConfigKeyChanged = True
        End Set
    End Property

    Property CheckZip() As Boolean
        Get
            If Not ValueIsKnownCheckZip Then
                ClassVarCheckZip = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, CheckZipIDString, CheckZipValueDefault), CheckZipValueDefault)
                ValueIsKnownCheckZip = True
            End If
            Return ClassVarCheckZip
        End Get
        Set(value As Boolean)
            ' Written and cached in the same order as ConfigKeyChanged.
            UpdateSetting(CheckZipIDString, CheckZipValueDefault, Bool2String(value))
            ClassVarCheckZip = value
            ValueIsKnownCheckZip = True
        End Set
    End Property
#End Region

#Region "ForceError Property"
    'Can be set in the configurationwizard, no GUI set

    'Post V2, theoretically only if really being used. Functions used to be in shellfunctions.vb
    Public Property ForceError() As Boolean
        Get
            If Not ValueIsKnownForceError Then
                ' Loaded like the other Boolean settings through MyCBool with the default; the
                ' setter below uses Bool2String and needs no accepted-value check.
                ClassVarForceError = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, ForceErrorIDString, ForceErrorValueDefault), ForceErrorValueDefault)
                ValueIsKnownForceError = True
            End If
            Return ClassVarForceError
        End Get
        Set(value As Boolean)
            UpdateSetting(ForceErrorIDString, ForceErrorValueDefault, Bool2String(value))
            ClassVarForceError = value
            ValueIsKnownForceError = True
        End Set
    End Property
#End Region


#Region "Language Properties"
    Public Property Language() As Integer
        Get
            If Not ValueIsKnownLanguage Then
                ' CInt throws on non-numeric stored text; the flag then stays False, so each read
                ' retries and throws again until the stored value is numeric.
                ClassVarLanguage = CInt(GetOverridingUserSetting(StrRegAppName, StrRegSection, LanguageIDString, LanguageValueDefault))
                ValueIsKnownLanguage = True
            End If
            Return ClassVarLanguage
        End Get
        Set(value As Integer)
            ' CStr stores the number as text, the form that CInt turns back into an Integer in
            ' Get.
            UpdateSetting(LanguageIDString, LanguageValueDefault, CStr(value))
            ClassVarLanguage = value
            ValueIsKnownLanguage = True
        End Set
    End Property

    Property MaxBodyLines() As Integer
        Get
            If Not ValueIsKnownMaxBodyLines Then
                ' Same conversion as Language. There is no range check, so zero or negative stored
                ' numbers are returned unchanged.
                ClassVarMaxBodyLines = CInt(GetOverridingUserSetting(StrRegAppName, StrRegSection, MaxBodyLinesIDString, MaxBodyLinesValueDefault))
                ValueIsKnownMaxBodyLines = True
            End If
            Return ClassVarMaxBodyLines
        End Get
        Set(value As Integer)
            UpdateSetting(MaxBodyLinesIDString, MaxBodyLinesValueDefault, CStr(value))
            ClassVarMaxBodyLines = value
            ValueIsKnownMaxBodyLines = True
        End Set
    End Property
#End Region

#Region "EWImport Properties"


    'only set in settingwizard
    Property EWImportStart() As String
        Get
            If Not ValueIsKnownEWImportStart Then
                ' Strings pass through unchanged in both directions for all three EWImport
                ' properties; an empty string is handed to UpdateSetting as is.
                ClassVarEWImportStart = GetOverridingUserSetting(StrRegAppName, StrRegSection, EWImportStartIDString, EWImportStartValueDefault)
                ValueIsKnownEWImportStart = True
            End If
            Return ClassVarEWImportStart
        End Get
        Set(value As String)
            UpdateSetting(EWImportStartIDString, EWImportStartValueDefault, value)
            ClassVarEWImportStart = value
            ValueIsKnownEWImportStart = True
        End Set
    End Property

    Property EWImportNaam() As String
        Get
            If Not ValueIsKnownEWImportNaam Then
                ClassVarEWImportNaam = GetOverridingUserSetting(StrRegAppName, StrRegSection, EWImportNaamIDString, EWImportNaamValueDefault)
                ValueIsKnownEWImportNaam = True
            End If
            Return ClassVarEWImportNaam
        End Get
        Set(value As String)
            UpdateSetting(EWImportNaamIDString, EWImportNaamValueDefault, value)
            ClassVarEWImportNaam = value
            ValueIsKnownEWImportNaam = True
        End Set
    End Property

    Property EWImportMap() As String
        Get
            If Not ValueIsKnownEWImportMap Then
                ClassVarEWImportMap = GetOverridingUserSetting(StrRegAppName, StrRegSection, EWImportMapIDString, EWImportMapValueDefault)
                ValueIsKnownEWImportMap = True
            End If
            Return ClassVarEWImportMap
        End Get
        Set(value As String)
            UpdateSetting(EWImportMapIDString, EWImportMapValueDefault, value)
            ClassVarEWImportMap = value
            ValueIsKnownEWImportMap = True
        End Set
    End Property
#End Region

#Region "SubIn/SubOut Properties"


    Property SubIn() As String 'Subfix Added to main filename to form the inputfile name
        Get
            If Not ValueIsKnownSubIn Then
                ' Read through GetOverridingUserSetting like the other general settings, whereas
                ' the Trash variants below use GetM2FRegINIValue.
                ClassVarSubIn = GetOverridingUserSetting(StrRegAppName, StrRegSection, SubInIDString, SubInValueDefault)
                ValueIsKnownSubIn = True
            End If
            Return ClassVarSubIn
        End Get
        Set(ByVal value As String)
            ' No check on value: whatever text arrives, including an empty string, is written and
            ' cached.
            UpdateSetting(SubInIDString, SubInValueDefault, value)
            ClassVarSubIn = value
            ValueIsKnownSubIn = True
        End Set
    End Property

    Property SubOut() As String 'Subfix Added to main filename to form the outputfile name
        Get
            If Not ValueIsKnownSubOut Then
                ClassVarSubOut = GetOverridingUserSetting(StrRegAppName, StrRegSection, SubOutIDString, SubOutValueDefault)
                ValueIsKnownSubOut = True
            End If
            Return ClassVarSubOut
        End Get
        Set(value As String)
            UpdateSetting(SubOutIDString, SubOutValueDefault, value)
            ClassVarSubOut = value
            ValueIsKnownSubOut = True
        End Set
    End Property

    'On delete the SubOut must be deleted too
    'while deleting the contents of the SubIn output is read to catch a possible errormessage
    Property TrashSubIn() As String 'Subfix Added to main filename to form the inputfile name
        Get
            If Not ValueIsKnownTrashSubIn Then
                ' Reads through GetM2FRegINIValue with M2FRegType.MailToFile_SETTINGS, while the
                ' setter writes through UpdateSetting. Reads and writes therefore go through
                ' different helpers.
                ClassVarTrashSubIn = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, TrashSubInIDString, TrashSubInValueDefault)
                ValueIsKnownTrashSubIn = True
            End If
            Return ClassVarTrashSubIn
        End Get
        Set(ByVal value As String)
            UpdateSetting(TrashSubInIDString, TrashSubInValueDefault, value)
            ClassVarTrashSubIn = value
            ValueIsKnownTrashSubIn = True
        End Set
    End Property

    Property TrashSubOut() As String 'Subfix Added to main filename to form the outputfile name
        Get
            If Not ValueIsKnownTrashSubOut Then
                ' Read the same way as TrashSubIn, from the settings INI value rather than through
                ' the overriding lookup.
                ClassVarTrashSubOut = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, TrashSubOutIDString, TrashSubOutValueDefault)
                ValueIsKnownTrashSubOut = True
            End If
            Return ClassVarTrashSubOut
        End Get
        Set(value As String)
            UpdateSetting(TrashSubOutIDString, TrashSubOutValueDefault, value)
            ClassVarTrashSubOut = value
            ValueIsKnownTrashSubOut = True
        End Set
    End Property

    'is set from within MailToFile code. This is a result of the choice in the configuration wizard between using Outlook Rules and no Rules
    'the user can choose between moving the mail to a folder set in the client configurationwizard (default Saved) or to the MailToFile Trash folder
    'by choosing NOT Saved the Outlook set rule is skipped, the default choice is Saved being chosen
    Public Property MailToTrash() As Boolean 'Dan mail naar de Trash folder verplaatsen? Anders naar een ingestelde folder
        Get
            If Not ValueIsKnownMailToTrash Then
                ClassVarMailToTrash = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, MailToTrashIDString, MailToTrashValueDefault), MailToTrashValueDefault)
                ValueIsKnownMailToTrash = True
            End If
            Return ClassVarMailToTrash
        End Get
        Set(value As Boolean)
            ' Only a converted value matching one of the two accepted strings is written. Setting
            ' the flag makes a later Get return this value without reading storage again.
            Select Case LongToBool(value).ToString
            Case MailToTrashValue1, _
                MailToTrashValue2
                UpdateSetting(MailToTrashIDString, MailToTrashValueDefault, LongToBool(value).ToString)
                ClassVarMailToTrash = value
                ValueIsKnownMailToTrash = True
            End Select
        End Set
    End Property

    'This is a legacy choice, set democonf when true = move,  
    Public Property MailMove() As Boolean
        Get
            If Not ValueIsKnownMailMove Then
                ClassVarMailMove = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, MailMoveIDString, MailMoveValueDefault), MailMoveValueDefault)
                ValueIsKnownMailMove = True
            End If
            Return ClassVarMailMove
        End Get
        Set(value As Boolean)
            ' Same accepted-value check and caching as MailToTrash.
            Select Case LongToBool(value).ToString
            Case MailMoveValue1, _
                MailMoveValue2
                UpdateSetting(MailMoveIDString, MailMoveValueDefault, LongToBool(value).ToString)
                ClassVarMailMove = value
                ValueIsKnownMailMove = True
            End Select
        End Set
    End Property

#End Region

#Region "FileCabinet Properties"

    Property FCBladeren() As Integer
        Get
            If Not ValueIsKnownFCBladeren Then
                ' The FCBladeren and FOE layout properties all read from StrRegUserSection through
                ' GetUserSetting and write with UpdateUserSetting. They use this pair, not the
                ' GetOverridingUserSetting and UpdateSetting pair of the general settings.
                ClassVarFCBladeren = CInt(GetUserSetting(StrRegAppName, StrRegUserSection, FCBladerenIDString, FCBladerenValueDefault))
                ValueIsKnownFCBladeren = True
            End If
            Return ClassVarFCBladeren
        End Get
        Set(ByVal value As Integer)
            UpdateUserSetting(FCBladerenIDString, FCBladerenValueDefault, CStr(value))
            ClassVarFCBladeren = value
            ValueIsKnownFCBladeren = True
        End Set
    End Property

    Property UNCPathLengths() As String
        Get
            If Not ValueIsKnownUNCPathLengths Then
                ClassVarUNCPathLengths = GetOverridingUserSetting(StrRegAppName, StrRegSection, UNCPathLengthsIDString, UNCPathLengthsValueDefault)
                ValueIsKnownUNCPathLengths = True
            End If
            Return ClassVarUNCPathLengths
        End Get
        Set(value As String)
            ' Each asterisk in the Like pattern matches any text, including more semicolons. So
            ' the value needs at least as many semicolon-separated fields as the pattern lists,
            ' and extra fields are accepted. A short value such as "1;2" is silently ignored.
            If value Like "*;*;*;*;*;*;*;*;*;*;*;*;*;*;*;*;*;*;*;*;*;*;*;*;*;*" Then
                UpdateSetting(UNCPathLengthsIDString, UNCPathLengthsValueDefault, value)
                ClassVarUNCPathLengths = value
                ValueIsKnownUNCPathLengths = True
            End If
        End Set
    End Property

    Property FOEFormTop() As Integer
        Get
            If Not ValueIsKnownFOEFormTop Then
                ' CInt throws on non-numeric stored text. The flag then stays False, so the lookup
                ' is retried on the next read.
                ClassVarFOEFormTop = CInt(GetUserSetting(StrRegAppName, StrRegUserSection, FOEFormTopIDString, FOEFormTopValueDefault))
                ValueIsKnownFOEFormTop = True
            End If
            Return ClassVarFOEFormTop
        End Get
        Set(ByVal value As Integer)
            UpdateUserSetting(FOEFormTopIDString, FOEFormTopValueDefault, CStr(value))
            ClassVarFOEFormTop = value
            ValueIsKnownFOEFormTop = True
        End Set
    End Property

    Property FOEFormLeft() As Integer
        Get
            If Not ValueIsKnownFOEFormLeft Then
                ClassVarFOEFormLeft = CInt(GetUserSetting(StrRegAppName, StrRegUserSection, FOEFormLeftIDString, FOEFormLeftValueDefault))
                ValueIsKnownFOEFormLeft = True
            End If
            Return ClassVarFOEFormLeft
        End Get
        Set(ByVal value As Integer)
            ' The position is written before it is cached, so a failing UpdateUserSetting leaves
            ' the old cached value in place.
            UpdateUserSetting(FOEFormLeftIDString, FOEFormLeftValueDefault, CStr(value))
            ClassVarFOEFormLeft = value
            ValueIsKnownFOEFormLeft = True
        End Set
    End Property


    'Every column will be multiplicated by the factor calculated from (GetSystemMetrics(SM_CXSIZE) / FOEDirWdthDef)
    '360 (ie.the size of the big directory folder icon) where “96” is the standard
    'pixels per inchSee articles and FAQs for Windows system metrics in Windows XPGetSystemMetrics.
    Property FOEDirWdth() As Integer
        Get
            If Not ValueIsKnownFOEDirWdth Then
                ' No scaling happens here; the integer is returned exactly as stored, and any
                ' multiplication by a system-metrics factor is left to the code that reads it.
                ClassVarFOEDirWdth = CInt(GetUserSetting(StrRegAppName, StrRegUserSection, FOEDirWdthIDString, FOEDirWdthValueDefault))
                ValueIsKnownFOEDirWdth = True
            End If
            Return ClassVarFOEDirWdth
        End Get
        Set(ByVal value As Integer)
            UpdateUserSetting(FOEDirWdthIDString, FOEDirWdthValueDefault, CStr(value))
            ClassVarFOEDirWdth = value
            ValueIsKnownFOEDirWdth = True
        End Set
    End Property


    'Every column will be multiplicated by the factor calculated from GetSystemMetrics(SM_CXSMICON) / FOEDrvWdthDef)
    '16 (ie the size of the small Drive folder icon), "16" is the standard ie. the available drive icons. Windows has some fifteen
    'available typesbecause option available only one size available
    Property FOEDrvWdth() As Integer
        Get
            If Not ValueIsKnownFOEDrvWdth Then
                ' Stored and returned as a plain integer, like FOEDirWdth; no metric factor is
                ' applied in this property.
                ClassVarFOEDrvWdth = CInt(GetUserSetting(StrRegAppName, StrRegUserSection, FOEDrvWdthIDString, FOEDrvWdthValueDefault))
                ValueIsKnownFOEDrvWdth = True
            End If
            Return ClassVarFOEDrvWdth
        End Get
        Set(ByVal value As Integer)
            UpdateUserSetting(FOEDrvWdthIDString, FOEDrvWdthValueDefault, CStr(value))
            ClassVarFOEDrvWdth = value
            ValueIsKnownFOEDrvWdth = True
        End Set
    End Property
    Property FOECol1Wdth() As Integer
        Get
            If Not ValueIsKnownFOECol1Wdth Then
                ' The five column widths follow the FOEDirWdth pattern, each with its own key and
                ' default, and each converts with CInt, so non-numeric stored text throws on read.
                ClassVarFOECol1Wdth = CInt(GetUserSetting(StrRegAppName, StrRegUserSection, FOECol1WdthIDString, FOECol1WdthValueDefault))
                ValueIsKnownFOECol1Wdth = True
            End If
            Return ClassVarFOECol1Wdth
        End Get
        Set(ByVal value As Integer)
            UpdateUserSetting(FOECol1WdthIDString, FOECol1WdthValueDefault, CStr(value))
            ClassVarFOECol1Wdth = value
            ValueIsKnownFOECol1Wdth = True
        End Set
    End Property
    Property FOECol2Wdth() As Integer
        Get
            If Not ValueIsKnownFOECol2Wdth Then
                ClassVarFOECol2Wdth = CInt(GetUserSetting(StrRegAppName, StrRegUserSection, FOECol2WdthIDString, FOECol2WdthValueDefault))
                ValueIsKnownFOECol2Wdth = True
            End If
            Return ClassVarFOECol2Wdth
        End Get
        Set(ByVal value As Integer)
            UpdateUserSetting(FOECol2WdthIDString, FOECol2WdthValueDefault, CStr(value))
            ClassVarFOECol2Wdth = value
            ValueIsKnownFOECol2Wdth = True
        End Set
    End Property
    Property FOECol3Wdth() As Integer
        Get
            If Not ValueIsKnownFOECol3Wdth Then
                ClassVarFOECol3Wdth = CInt(GetUserSetting(StrRegAppName, StrRegUserSection, FOECol3WdthIDString, FOECol3WdthValueDefault))
                ValueIsKnownFOECol3Wdth = True
            End If
            Return ClassVarFOECol3Wdth
        End Get
        Set(ByVal value As Integer)
            UpdateUserSetting(FOECol3WdthIDString, FOECol3WdthValueDefault, CStr(value))
            ClassVarFOECol3Wdth = value
            ValueIsKnownFOECol3Wdth = True
        End Set
    End Property

    Property FOECol4Wdth() As Integer
        Get
            If Not ValueIsKnownFOECol4Wdth Then
                ClassVarFOECol4Wdth = CInt(GetUserSetting(StrRegAppName, StrRegUserSection, FOECol4WdthIDString, FOECol4WdthValueDefault))
                ValueIsKnownFOECol4Wdth = True
            End If
            Return ClassVarFOECol4Wdth
        End Get
        Set(ByVal value As Integer)
            UpdateUserSetting(FOECol4WdthIDString, FOECol4WdthValueDefault, CStr(value))
            ClassVarFOECol4Wdth = value
            ValueIsKnownFOECol4Wdth = True
        End Set
    End Property

    Property FOECol5Wdth() As Integer
        Get
            If Not ValueIsKnownFOECol5Wdth Then
                ClassVarFOECol5Wdth = CInt(GetUserSetting(StrRegAppName, StrRegUserSection, FOECol5WdthIDString, FOECol5WdthValueDefault))
                ValueIsKnownFOECol5Wdth = True
            End If
            Return ClassVarFOECol5Wdth
        End Get
        Set(ByVal value As Integer)
            UpdateUserSetting(FOECol5WdthIDString, FOECol5WdthValueDefault, CStr(value))
            ClassVarFOECol5Wdth = value
            ValueIsKnownFOECol5Wdth = True
        End Set
    End Property
#End Region

    'set to write, onlyset in CopyReadfile
    Property FileToOpen() As String
        Get
            If Not ValueIsKnownFileToOpen Then
                ClassVarFileToOpen = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, FileToOpenIDString, FileToOpenValueDefault)
                ValueIsKnownFileToOpen = True
            End If
            Return ClassVarFileToOpen
        End Get
        Set(value As String)
            ' The setter only changes the cache and writes nothing to storage. Once the flag is
            ' set, Get returns this value instead of the INI value.
            ClassVarFileToOpen = value
            ValueIsKnownFileToOpen = True
        End Set
    End Property

    'used in MailWizardAction and in OutlookEinde, 
    WriteOnly Property OutlookStarting() As Boolean
        Set(value As Boolean)
            ' Keeps the value only in ClassVarOutlookStarting, and only when the converted text
            ' matches one of the two accepted strings; no storage is written and no known-flag is
            ' set.
            Select Case LongToBool(value).ToString
            Case OutlookStartingValue1, OutlookStartingValue2
                ClassVarOutlookStarting = value
            End Select
        End Set
    End Property

    Property FileMetHwnd() As String
        Get
            If Not ValueIsKnownFileMetHwnd Then
                ClassVarFileMetHwnd = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, FileMetHwndIDString, FileMetHwndValueDefault)
                ValueIsKnownFileMetHwnd = True
            End If
            Return ClassVarFileMetHwnd
        End Get
        Set(value As String)
            ' As with FileToOpen, only the cache changes, and the flag stops any later read of the
            ' INI value.
            ClassVarFileMetHwnd = value
            ValueIsKnownFileMetHwnd = True
        End Set
    End Property


#End Region

End Class
