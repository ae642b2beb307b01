' Exposes the program's stored settings as properties of IReg, each backed by a ClassVar field and
' a ValueIsKnown flag that together form a read-once cache. The first Get reads the raw text,
' converts it, stores it in the field and sets the flag. Later Gets return the field without
' touching the store. Most values come from GetOverridingUserSetting on StrRegSection; the counter
' and MAPI entries use GetUserSetting on StrRegUserSection. Setters write through UpdateSetting or
' UpdateUserSetting and then refresh field and flag, many only after checking the value against
' their ValueN constants. No flag is reset to False here, so a store change made elsewhere is not
' seen once a value is cached.
Imports System.IO
Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports Microsoft.WindowsAPICodePack.Dialogs

Imports System.Text        'Verwijst naar de System.Text Namespace


Partial Public Class IReg

    ''' <summary>
    ''' The counter is kept in the user section: it is read with GetUserSetting and written with
    ''' UpdateUserSetting, not through the overriding lookup that most other properties use.
    ''' </summary>
    Public Property EmailCounter() As Integer
        Get
            If Not ValueIsKnownEmailCounter Then
                ' Val parses only the leading numeric part of the stored text, so "7x" yields 7
                ' and text that does not start with a digit yields 0 instead of raising an error.
                ClassVarEmailCounter = Val(GetUserSetting(StrRegAppName, StrRegUserSection, _
                                EmailCounterIDString, EmailCounterValueDefault))
                ValueIsKnownEmailCounter = True
            End If
            EmailCounter = ClassVarEmailCounter
        End Get
        Set(ByVal Value As Integer)
            ' Any integer is accepted with no range check and saved as its decimal text. The store
            ' is written before the cache, so if the write throws, the cached value and flag stay
            ' as they were.
            UpdateUserSetting(EmailCounterIDString, EmailCounterValueDefault, Value.ToString)
            ClassVarEmailCounter = Value
            ValueIsKnownEmailCounter = True
        End Set
    End Property

    'Kijken of er 'reply/forwards' als attachment mogen worden mee gekopieerd --------------------------------------------------------------------
    Public Property BewaarReFw() As Integer
        Get
            Dim val As String
            ' On first read the stored text is validated before conversion; later reads skip this
            ' and return the cached Integer.
            If Not ValueIsKnownBewaarReFw Then
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, BewaarReFwIDString, BewaarReFwValueDefault)
                ' Like treats BewaarReFwValue1 and BewaarReFwValue2 as patterns, not exact
                ' strings. Text matching neither is replaced by BewaarReFwValueDefault, so the
                ' conversion below only ever sees an accepted value or the default.
                If (val Like BewaarReFwValue1) Or (val Like BewaarReFwValue2) Then
                    'acceptable values
                Else
                    val = BewaarReFwValueDefault
                End If
                ' CType from String to Integer raises InvalidCastException for non-numeric text.
                ' The flag is then left False, so the next Get tries the store again.
                ClassVarBewaarReFw = CType(val, Integer)
                ValueIsKnownBewaarReFw = True
            End If
            BewaarReFw = ClassVarBewaarReFw
        End Get
        Set(ByVal Value As Integer)
            ' The setter checks the text produced by Conversions.LongToBool(Value) with plain
            ' equality, not the Like matching used by the getter. A value whose text matches
            ' neither constant is dropped without writing and without touching the cache.
            Dim val As String = Conversions.LongToBool(Value).ToString
            If (val = BewaarReFwValue1) Or (val = BewaarReFwValue2) Then
                ' The store receives LongToBool's text while ClassVarBewaarReFw keeps the original
                ' Integer, so the cached and stored forms of the same setting differ.
                UpdateSetting(BewaarReFwIDString, BewaarReFwValueDefault, Conversions.LongToBool(Value).ToString)
                ClassVarBewaarReFw = Value
                ValueIsKnownBewaarReFw = True
            End If
        End Set
    End Property

    'Kijken of ze ook in Outlook bewaard moeten worden  ------------------------------------------------------------------------------------
    Public Property BewaarInOutlook() As Integer
        Get
            If Not ValueIsKnownBewaarInOutlook Then
                ' The stored text is converted with CType without any check against the accepted
                ' values. Non-numeric text throws out of the getter before the flag is set, so
                ' every later Get retries the read.
                ClassVarBewaarInOutlook = CType(GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                BewaarInOutlookIDString, BewaarInOutlookValueDefault), Integer)
                ValueIsKnownBewaarInOutlook = True
            End If
            BewaarInOutlook = ClassVarBewaarInOutlook
        End Get
        Set(ByVal Value As Integer)
            ' Unlike BewaarReFw and BewaarParentInOutlook, this setter compares the plain decimal
            ' text of Value: 1 becomes "1" and is checked against BewaarInOutlookValue1 and
            ' BewaarInOutlookValue2.
            Dim val As String = Value.ToString
            If (val = BewaarInOutlookValue1) Or (val = BewaarInOutlookValue2) Then
                UpdateSetting(BewaarInOutlookIDString, BewaarInOutlookValueDefault, Value.ToString)
                ClassVarBewaarInOutlook = Value
                ValueIsKnownBewaarInOutlook = True
            End If
        End Set
    End Property
    'Kijken of parent Outlook e-mail ook in Outlook bewaard moet worden -------------------------------------------------------------------
    Public Property BewaarParentInOutlook() As Integer
        Get
            If Not ValueIsKnownBewaarParentInOutlook Then
                ' This uses the same unchecked CType conversion as BewaarInOutlook, so a
                ' non-numeric stored value raises InvalidCastException here as well.
                ClassVarBewaarParentInOutlook = CType(GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                BewaarParentInOutlookIDString, BewaarParentInOutlookValueDefault), Integer)
                ValueIsKnownBewaarParentInOutlook = True
            End If
            BewaarParentInOutlook = ClassVarBewaarParentInOutlook
        End Get
        Set(ByVal Value As Integer)
            ' Validation and writing go through LongToBool's text, as in BewaarReFw, not through
            ' the decimal text used by BewaarInOutlook.
            Dim val As String = Conversions.LongToBool(Value).ToString
            If (val = BewaarParentInOutlookValue1) Or (val = BewaarParentInOutlookValue2) Then
                UpdateSetting(BewaarParentInOutlookIDString, BewaarParentInOutlookValueDefault, Conversions.LongToBool(Value).ToString)
                ClassVarBewaarParentInOutlook = Value
                ValueIsKnownBewaarParentInOutlook = True
            End If
        End Set
    End Property
    Public Property AttachmentsOpslaan() As String
        Get
            ' The raw string is cached as it is. The three accepted values are enforced only by
            ' the setter, so any text already in the store is returned unchanged.
            If Not ValueIsKnownAttachmentsOpslaan Then
                ClassVarAttachmentsOpslaan = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                           AttachmentsOpslaanIDString, AttachmentsOpslaanValueDefault)
                ValueIsKnownAttachmentsOpslaan = True
            End If
            AttachmentsOpslaan = ClassVarAttachmentsOpslaan
        End Get
        Set(ByVal Value As String)
            ' Only AttachmentsOpslaanValue1 to AttachmentsOpslaanValue3 are written. The empty
            ' Case Else means any other string leaves both the store and the cache untouched, with
            ' no error.
            Select Case Value
                Case AttachmentsOpslaanValue1, AttachmentsOpslaanValue2, AttachmentsOpslaanValue3 'Acceptable Values
                    UpdateSetting(AttachmentsOpslaanIDString, AttachmentsOpslaanValueDefault, Value)
                    ClassVarAttachmentsOpslaan = Value
                    ValueIsKnownAttachmentsOpslaan = True
                Case Else
            End Select
        End Set
    End Property

    'SaveParentAtts --------------------------------------------------------------------------------------
    Public Property SaveParentAtts() As String
        Get
            If Not ValueIsKnownSaveParentAtts Then
                ' The getter does no validation; only the setter limits the value to the three
                ' constants.
                ClassVarSaveParentAtts = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                           SaveParentAttsIDString, SaveParentAttsValueDefault)
                ValueIsKnownSaveParentAtts = True
            End If
            SaveParentAtts = ClassVarSaveParentAtts
        End Get
        Set(ByVal Value As String)
            Select Case Value
                Case SaveParentAttsValue1, SaveParentAttsValue2, SaveParentAttsValue3 'Acceptable Values
                    ' VB identifiers are case-insensitive, so the lower-case value here is the
                    ' Value parameter.
                    UpdateSetting(SaveParentAttsIDString, SaveParentAttsValueDefault, value)
                    ClassVarSaveParentAtts = Value
                    ValueIsKnownSaveParentAtts = True
                Case Else
            End Select
        End Set
    End Property

    Public Property DebugMode() As Boolean
        Get
            Dim val As String
            If Not ValueIsKnownDebugMode Then
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                DebugModeIDString, DebugModeValueDefault)
                ' MyCBool receives the raw text together with DebugModeValueDefault, so it decides
                ' how stored text becomes a Boolean and what happens to unrecognised text. The
                ' getter itself checks nothing.
                ClassVarDebugMode = MyCBool(val, DebugModeValueDefault)
                ValueIsKnownDebugMode = True
            End If
            DebugMode = ClassVarDebugMode
        End Get
        Set(ByVal Value As Boolean)
            ' The Boolean is turned into text through LongToBool. It is persisted only if that
            ' text equals DebugModeValue1 or DebugModeValue2; otherwise the assignment is silently
            ' ignored.
            Dim val As String = Conversions.LongToBool(Value).ToString
            If (val = DebugModeValue1) Or (val = DebugModeValue2) Then
                UpdateSetting(DebugModeIDString, DebugModeValueDefault, Conversions.LongToBool(Value).ToString)
                ClassVarDebugMode = Value
                ValueIsKnownDebugMode = True
            End If
        End Set
    End Property

    Public Property AttsInfo() As Boolean
        Get
            Dim val As String
            If Not ValueIsKnownAttsInfo Then
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                AttsInfoIDString, AttsInfoValueDefault)
                ' This follows the same MyCBool conversion as DebugMode, with AttsInfoValueDefault
                ' passed as the default.
                ClassVarAttsInfo = MyCBool(val, AttsInfoValueDefault)
                ValueIsKnownAttsInfo = True
            End If
            AttsInfo = ClassVarAttsInfo
        End Get
        Set(ByVal Value As Boolean)
            ' The accepted text forms are AttsInfoValue1 and AttsInfoValue2; anything else is
            ' neither stored nor cached.
            Dim val As String = Conversions.LongToBool(Value).ToString
            If (val = AttsInfoValue1) Or (val = AttsInfoValue2) Then
                UpdateSetting(AttsInfoIDString, AttsInfoValueDefault, Conversions.LongToBool(Value).ToString)
                ClassVarAttsInfo = Value
                ValueIsKnownAttsInfo = True
            End If
        End Set
    End Property

    Public Property ReplaceMsgs() As Boolean
        Get
            Dim val As String
            If Not ValueIsKnownReplaceMsgs Then
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                ReplaceMsgsIDString, ReplaceMsgsValueDefault)
                ' The stored text is converted by MyCBool, which receives ReplaceMsgsValueDefault
                ' as its default.
                ClassVarReplaceMsgs = MyCBool(val, ReplaceMsgsValueDefault)
                ValueIsKnownReplaceMsgs = True
            End If
            ReplaceMsgs = ClassVarReplaceMsgs
        End Get
        Set(ByVal Value As Boolean)
            Dim val As String = Conversions.LongToBool(Value).ToString
            If (val = ReplaceMsgsValue1) Or (val = ReplaceMsgsValue2) Then
                ' The same LongToBool text that passed the check is what gets written.
                UpdateSetting(ReplaceMsgsIDString, _
                              ReplaceMsgsValueDefault, _
                              Conversions.LongToBool(Value).ToString)
                ClassVarReplaceMsgs = Value
                ValueIsKnownReplaceMsgs = True
            End If
        End Set
    End Property

    'QL: QLogge actief ---------------------------------------------------------------------------
    Public Property QLogging() As Boolean
        Get
            Dim val As String
            If Not ValueIsKnownQLogging Then
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                QLoggingIDString, QLoggingValueDefault)
                ' MyCBool converts the stored text, with QLoggingValueDefault as its default.
                ClassVarQLogging = MyCBool(val, QLoggingValueDefault)
                ValueIsKnownQLogging = True
            End If
            QLogging = ClassVarQLogging
        End Get
        Set(ByVal Value As Boolean)
            ' The value is written only when LongToBool's text matches QLoggingValue1 or
            ' QLoggingValue2.
            Dim val As String = Conversions.LongToBool(Value).ToString
            If (val = QLoggingValue1) Or (val = QLoggingValue2) Then
                UpdateSetting(QLoggingIDString, QLoggingValueDefault, Conversions.LongToBool(Value).ToString)
                ClassVarQLogging = Value
                ValueIsKnownQLogging = True
            End If
        End Set
    End Property

    'QL: Pad voor de Qlogging ------------------------------------------------------------------------------------------------
    Public Property QLogPath() As String
        Get
            If Not ValueIsKnownQLogPath Then
                ' The path is returned exactly as stored, with no check that the folder exists.
                ClassVarQLogPath = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                QLogPathIDString, QLogPathValueDefault)
                ValueIsKnownQLogPath = True
            End If
            QLogPath = ClassVarQLogPath
        End Get
        Set(ByVal Value As String)
            ' Any string, including an empty one, is written and cached without validation.
            UpdateSetting(QLogPathIDString, QLogPathValueDefault, Value)
            ClassVarQLogPath = Value
            ValueIsKnownQLogPath = True
        End Set
    End Property

    'Saveas: Saveas MSG --------------------------------------------------------------------------------------------
    Public ReadOnly Property SaveAsMsg() As Boolean
        Get
            ' Read-only: the value can come only from the store or from SaveAsMsgValueDefault,
            ' never from code in this class.
            Dim val As String
            If Not ValueIsKnownSaveAsMsg Then
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                SaveAsMsgIDString, SaveAsMsgValueDefault)
                ClassVarSaveAsMsg = MyCBool(val, SaveAsMsgValueDefault)
                ValueIsKnownSaveAsMsg = True
            End If
            SaveAsMsg = ClassVarSaveAsMsg
        End Get
    End Property

    'Saveas: Save TXT ----------------------------------------------------------------------------------------------
    Public ReadOnly Property SaveAsTxt() As Boolean
        Get
            ' This flag is read independently of SaveAsMsg, so nothing here stops both from being
            ' True or both False.
            Dim val As String
            If Not ValueIsKnownSaveAsTxt Then
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                SaveAsTxtIDString, SaveAsTxtValueDefault)
                ClassVarSaveAsTxt = MyCBool(val, SaveAsTxtValueDefault)
                ValueIsKnownSaveAsTxt = True
            End If
            SaveAsTxt = ClassVarSaveAsTxt
        End Get
    End Property

    'Kijken of XP dialog gebruikt moet worden bij file openen
    Public ReadOnly Property SSFileOpenDialog() As Boolean
        Get
            Dim val As String
            If Not ValueIsKnownSSFileOpenDialog Then
                ' Read-only, like the SaveAs flags; it is cached after the first read.
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                SSFileOpenDialogIDString, SSFileOpenDialogValueDefault)
                ClassVarSSFileOpenDialog = MyCBool(val, SSFileOpenDialogValueDefault)
                ValueIsKnownSSFileOpenDialog = True
            End If
            SSFileOpenDialog = ClassVarSSFileOpenDialog
        End Get
    End Property

    ' ----------------------------------------------------------------------------------------------------------------------------
    Public Property MAPIFolder() As String
        Get
            If Not ValueIsKnownMAPIFolder Then
                ' MAPIFolder is read from the user section with GetUserSetting, like EmailCounter,
                ' and returned with Return rather than by assigning to the property name.
                ClassVarMAPIFolder = GetUserSetting(StrRegAppName, StrRegUserSection, _
                             MAPIFolderIDString, MAPIFolderValueDefault)
                ValueIsKnownMAPIFolder = True
            End If
            Return ClassVarMAPIFolder
        End Get
        Set(ByVal Value As String)
            ' CStr on a String does not change it, so the value is stored exactly as given.
            UpdateUserSetting(MAPIFolderIDString, MAPIFolderValueDefault, CStr(Value))
            ClassVarMAPIFolder = Value
            ValueIsKnownMAPIFolder = True
        End Set
    End Property
    ' ----------------------------------------------------------------------------------------------------------------------------
    Public Property SavedMAPI() As String
        Get
            If Not ValueIsKnownSavedMAPI Then
                ' SavedMAPI is another user-section string, stored and cached without validation.
                ClassVarSavedMAPI = GetUserSetting(StrRegAppName, StrRegUserSection, _
                             SavedMAPIIDString, SavedMAPIValueDefault)
                ValueIsKnownSavedMAPI = True
            End If
            Return ClassVarSavedMAPI
        End Get
        Set(ByVal Value As String)
            UpdateUserSetting(SavedMAPIIDString, SavedMAPIValueDefault, CStr(Value))
            ClassVarSavedMAPI = Value
            ValueIsKnownSavedMAPI = True
        End Set
    End Property

    ' Moet de originele 'Save As Attachment' knop exposed worden ?
    ' of gewoon de 'Select Files' knop  ----------------------------------------------------------------------------------------------
    Public Property StdKnopZichtbaar() As Boolean
        Get
            Dim val As String
            If Not ValueIsKnownStdKnopZichtbaar Then
                ' MyCBool converts the stored text, with StdKnopZichtbaarValueDefault as its
                ' default.
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                StdKnopZichtbaarIDString, StdKnopZichtbaarValueDefault)
                ClassVarStdKnopZichtbaar = MyCBool(val, StdKnopZichtbaarValueDefault)
                ValueIsKnownStdKnopZichtbaar = True
            End If
            StdKnopZichtbaar = ClassVarStdKnopZichtbaar
        End Get
        Set(ByVal Value As Boolean)
            ' The value is persisted only when LongToBool's text matches one of the two
            ' StdKnopZichtbaar constants.
            Dim val As String = Conversions.LongToBool(Value).ToString
            If (val = StdKnopZichtbaarValue1) Or (val = StdKnopZichtbaarValue2) Then
                UpdateSetting(StdKnopZichtbaarIDString, StdKnopZichtbaarValueDefault, Conversions.LongToBool(Value).ToString)
                ClassVarStdKnopZichtbaar = Value
                ValueIsKnownStdKnopZichtbaar = True
            End If
        End Set
    End Property
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Public Property UseDB() As Boolean
        Get
            ' All the work happens in the getter. The Set block is empty, so assigning UseDB
            ' changes neither the store nor the cache.
            Dim val As String
            If Not ValueIsKnownUseDB Then
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                UseDBIDString, UseDBValueDefault)
                ' The result is True if either key converts to True. For example, UseDBIDString
                ' giving False and UseDBIDStringEN giving True yields True. Or does not
                ' short-circuit in VB, so both keys are always read on the first Get. Both fall
                ' back to UseDBValueDefault.
                ClassVarUseDB = MyCBool(val, UseDBValueDefault) Or _
                                MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                UseDBIDStringEN, UseDBValueDefault), UseDBValueDefault)
                ValueIsKnownUseDB = True
            End If
            UseDB = ClassVarUseDB
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ' ------------------------------------------------------------------------------------------------------------------------------
    '     Log to file
    Public Property BrievenboekINI() As Boolean
        Get
            Dim val As String
            If Not ValueIsKnownBrievenboekINI Then
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                BrievenboekINIIDString, BrievenboekINIValueDefault)
                ' MyCBool converts the stored text, with BrievenboekINIValueDefault as its
                ' default.
                ClassVarBrievenboekINI = MyCBool(val, BrievenboekINIValueDefault)
                ValueIsKnownBrievenboekINI = True
            End If
            BrievenboekINI = ClassVarBrievenboekINI
        End Get
        Set(ByVal Value As Boolean)
            ' Only the two BrievenboekINI constants are accepted as LongToBool text; other values
            ' are discarded.
            Dim val As String = Conversions.LongToBool(Value).ToString
            If (val = BrievenboekINIValue1) Or (val = BrievenboekINIValue2) Then
                UpdateSetting(BrievenboekINIIDString, BrievenboekINIValueDefault, Conversions.LongToBool(Value).ToString)
                ClassVarBrievenboekINI = Value
                ValueIsKnownBrievenboekINI = True
            End If
        End Set
    End Property

    '     Continue on Legacy File
    Public Property ContinueLegacy() As Boolean
        Get
            Dim val As String
            If Not ValueIsKnownContinueLegacy Then
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                ContinueLegacyIDString, ContinueLegacyValueDefault)
                ' MyCBool converts the stored text, with ContinueLegacyValueDefault as its
                ' default.
                ClassVarContinueLegacy = MyCBool(val, ContinueLegacyValueDefault)
                ValueIsKnownContinueLegacy = True
            End If
            ContinueLegacy = ClassVarContinueLegacy
        End Get
        Set(ByVal Value As Boolean)
            ' The write happens only when LongToBool's text matches ContinueLegacyValue1 or
            ' ContinueLegacyValue2.
            Dim val As String = Conversions.LongToBool(Value).ToString
            If (val = ContinueLegacyValue1) Or (val = ContinueLegacyValue2) Then
                UpdateSetting(ContinueLegacyIDString, ContinueLegacyValueDefault, Conversions.LongToBool(Value).ToString)
                ClassVarContinueLegacy = Value
                ValueIsKnownContinueLegacy = True
            End If
        End Set
    End Property

    '    Add project and POSBID to Subject
    Public Property AddProject2Subject() As Boolean
        Get
            Dim val As String
            If Not ValueIsKnownAddProject2Subject Then
                val = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                                AddProject2SubjectIDString, AddProject2SubjectValueDefault)
                ' MyCBool converts the stored text, with AddProject2SubjectValueDefault as its
                ' default.
                ClassVarAddProject2Subject = MyCBool(val, AddProject2SubjectValueDefault)
                ValueIsKnownAddProject2Subject = True
            End If
            AddProject2Subject = ClassVarAddProject2Subject
        End Get
        Set(ByVal Value As Boolean)
            ' A value whose LongToBool text matches neither AddProject2Subject constant leaves the
            ' store and the cache unchanged.
            Dim val As String = Conversions.LongToBool(Value).ToString
            If (val = AddProject2SubjectValue1) Or (val = AddProject2SubjectValue2) Then
                UpdateSetting(AddProject2SubjectIDString, AddProject2SubjectValueDefault, Conversions.LongToBool(Value).ToString)
                ClassVarAddProject2Subject = Value
                ValueIsKnownAddProject2Subject = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property has no ValueIsKnown cache. Every read queries up to three sources in a fixed
    ''' order and logs the outcome.
    ''' </summary>
    Public ReadOnly Property Voorloop() As String
        Get

            Dim sVoorloop As String = ""

            Try
                ' First source: RefToken through GetM2FRegINIValue. A nonempty result is returned
                ' at once and the other two sources are skipped.
                sVoorloop = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "RefToken", "")
                If sVoorloop <> "" Then Return sVoorloop

                ' Second source: the registry value RegistratieVoorloop. When it is nonempty it is
                ' copied to RefToken as a String value and the old name is deleted, so the next
                ' read is answered by the first lookup.
                sVoorloop = INIRegistryLib.GetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "RegistratieVoorloop", "", Nothing)
                If sVoorloop <> "" Then
                    ' The write must happen before the delete. If either call throws, the Catch
                    ' returns an empty string even though a value was found.
                    INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "RefToken", sVoorloop, RegistryValueKind.String)
                    INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "RegistratieVoorloop")
                    Return sVoorloop
                End If

                ' Last fallback: RegistratieVoorloop read through GetM2FINIValue, returned even
                ' when empty. This value is not copied to RefToken, so this path repeats on every
                ' read.
                sVoorloop = INIRegistryLib.GetM2FINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "RegistratieVoorloop", "")
                Return sVoorloop

            Catch ex As Exception
                ' Any exception from the lookups or the copy is logged under "Voorloop" and
                ' becomes an empty result, so callers never receive an exception from this
                ' property.
                LogError(ex, "Voorloop")
                sVoorloop = ""
                Return sVoorloop
            Finally
                ' Finally runs on every path, including the early Returns. sVoorloop then holds
                ' exactly the value being returned, and that value is logged.
                LogValue("REG.Voorloop", sVoorloop)
            End Try

        End Get
    End Property


    Public Property GebruikJaar() As String
        Get
            If Not ValueIsKnownGebruikJaar Then
                ' The value is kept as text and not checked, so any stored string is returned as
                ' it is.
                ClassVarGebruikJaar = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                           GebruikJaarIDString, GebruikJaarValueDefault)
                ValueIsKnownGebruikJaar = True
            End If
            GebruikJaar = ClassVarGebruikJaar
        End Get
        Set(ByVal Value As String)
            ' GebruikJaar is written and cached without validation; the caller is responsible for
            ' passing a meaningful value.
            UpdateSetting(GebruikJaarIDString, GebruikJaarValueDefault, Value)
            ClassVarGebruikJaar = Value
            ValueIsKnownGebruikJaar = True
        End Set
    End Property

    'GebruikAchterRef
    Public Property GebruikAchterRef() As String
        Get
            If Not ValueIsKnownGebruikAchterRef Then
                ' The value is cached as raw text; the getter checks nothing.
                ClassVarGebruikAchterRef = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                           GebruikAchterRefIDString, GebruikAchterRefValueDefault)
                ValueIsKnownGebruikAchterRef = True
            End If
            GebruikAchterRef = ClassVarGebruikAchterRef
        End Get
        Set(ByVal Value As String)
            ' Any string is accepted and persisted.
            UpdateSetting(GebruikAchterRefIDString, GebruikAchterRefValueDefault, Value)
            ClassVarGebruikAchterRef = Value
            ValueIsKnownGebruikAchterRef = True
        End Set
    End Property

    'DBPath
    Public Property DBPath() As String
        Get
            If Not ValueIsKnownDBPath Then
                ' When nothing is stored, the lookup falls back to DBPathValueDefault, which is
                ' computed fresh on this first read.
                ClassVarDBPath = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                           DBPathIDString, DBPathValueDefault)
                ValueIsKnownDBPath = True
            End If
            DBPath = ClassVarDBPath
        End Get
        Set(ByVal Value As String)
            ' The path is written without checking that the file exists.
            UpdateSetting(DBPathIDString, DBPathValueDefault, Value)
            ClassVarDBPath = Value
            ValueIsKnownDBPath = True
        End Set
    End Property

    Public ReadOnly Property DBPathValueDefault() As String
        Get
            ' The default is rebuilt on every call from UserM2FPath. The file name is appended
            ' directly, with no separator added between the two parts.
            Return UserM2FPath(False, False, "") & "MailToFile.mdb"
        End Get
    End Property

    'Keep FlexDB
    Public Property FlexDB() As String
        Get
            If Not ValueIsKnownFlexDB Then
                ' FlexDB is cached as raw text, falling back to FlexDBValueDefault when nothing is
                ' stored.
                ClassVarFlexDB = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                           FlexDBIDString, FlexDBValueDefault)
                ValueIsKnownFlexDB = True
            End If
            FlexDB = ClassVarFlexDB
        End Get
        Set(ByVal Value As String)
            ' Any string is accepted and persisted.
            UpdateSetting(FlexDBIDString, FlexDBValueDefault, Value)
            ClassVarFlexDB = Value
            ValueIsKnownFlexDB = True
        End Set
    End Property
    Public ReadOnly Property FlexDBValueDefault() As String
        Get
            Return ""
        End Get
    End Property

    'ShortcutFolder
    Public Property ShortcutFolder() As String
        Get
            If Not ValueIsKnownShortcutFolder Then
                ' ShortcutFolder is cached as raw text, falling back to ShortcutFolderValueDefault
                ' when nothing is stored.
                ClassVarShortcutFolder = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                           ShortcutFolderIDString, ShortcutFolderValueDefault)
                ValueIsKnownShortcutFolder = True
            End If
            ShortcutFolder = ClassVarShortcutFolder
        End Get
        Set(ByVal Value As String)
            ' The folder text is stored without checking that it exists.
            UpdateSetting(ShortcutFolderIDString, ShortcutFolderValueDefault, Value)
            ClassVarShortcutFolder = Value
            ValueIsKnownShortcutFolder = True
        End Set
    End Property
    Public ReadOnly Property ShortcutFolderValueDefault() As String
        Get
            Return ""
        End Get
    End Property

    Public Property InitialSelection() As String
        Get
            If Not ValueIsKnownInitialSelection Then
                ' The selection is kept as text, not as a number, so callers must convert it
                ' themselves.
                ClassVarInitialSelection = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                           InitialSelectionIDString, InitialSelectionValueDefault)
                ValueIsKnownInitialSelection = True
            End If
            InitialSelection = ClassVarInitialSelection
        End Get
        Set(ByVal Value As String)
            UpdateSetting(InitialSelectionIDString, InitialSelectionValueDefault, Value)
            ClassVarInitialSelection = Value
            ValueIsKnownInitialSelection = True
        End Set
    End Property
    Public ReadOnly Property InitialSelectionValueDefault() As String
        Get
            ' The default is the text "0", matching the String type of InitialSelection.
            Return "0"
        End Get
    End Property

    'Waar is .NET te vinden
    Public Property DotNET_URL() As String
        Get
            If Not ValueIsKnownDotNET_URL Then
                ' The stored text is returned as it is, falling back to DotNET_URLValueDefault
                ' when nothing is stored.
                ClassVarDotNET_URL = GetOverridingUserSetting(StrRegAppName, StrRegSection, _
                           DotNET_URLIDString, DotNET_URLValueDefault)
                ValueIsKnownDotNET_URL = True
            End If
            DotNET_URL = ClassVarDotNET_URL
        End Get
        Set(ByVal Value As String)
            ' Any string is accepted and persisted, with no format check.
            UpdateSetting(DotNET_URLIDString, DotNET_URLValueDefault, Value)
            ClassVarDotNET_URL = Value
            ValueIsKnownDotNET_URL = True
        End Set
    End Property
    Public ReadOnly Property DotNET_URLValueDefault() As String
        Get
            ' The default is a fixed literal, so it applies only until a value exists in the store
            ' or is set through the property.
            Return "http://download.microsoft.com/download/5/6/7/567758a3-759e-473e-bf8f-52154438565a/dotnetfx.exe"
        End Get
    End Property
End Class
