' Supplies the fixed section names, value names, allowed texts and default texts that the IReg
' class uses to read MailToFile settings, along with a read-only view of license state. Most
' settings follow one pattern: an IDString property gives the stored value name, Value1/Value2
' (sometimes Value3) give the accepted texts, and a ValueDefault property picks the text to use
' when nothing is stored. RegINIValue is the one reader here: it turns a RegKey enum into a
' section name and passes the application name, section, key and default to
' GetOverridingUserSetting. Most defaults are constant literals. A few depend on the current
' MailToFileLicense, and a few come from the language resources, so those are worked out again on
' every read. All values, including numbers and booleans, are plain strings, so callers must
' convert or compare them as text.
Option Explicit On

Imports System
Imports System.Windows.Forms
Imports System.IO
Imports Microsoft.Win32
Imports M2FRoutines.M2FRegRoutines

Partial Public Class IReg
#Region "om Key System Constants op te vragen"

    'Naam (AppName) van het programma
    Public ReadOnly Property StrRegAppName() As String
        Get
            ' RegINIValue always passes this as the application argument to
            ' GetOverridingUserSetting, so every lookup through that property is scoped under this
            ' name; changing the text would point all such reads at a different store.
            StrRegAppName = "MailToFile"
        End Get
    End Property

    ''' <summary>
    ''' Section text "M2O". RegINIValue has no RegKey case that maps to it, so it cannot be reached
    ''' through that property.
    ''' </summary>
    Public ReadOnly Property StrRegM2OSection() As String
        Get
            StrRegM2OSection = "M2O"
        End Get
    End Property

    ''' <summary>
    ''' RegINIValue uses this section when KeySection is RegKey.Settings.
    ''' </summary>
    Public ReadOnly Property StrRegSection() As String
        Get
            StrRegSection = "SETTINGS"
        End Get
    End Property

    ''' <summary>
    ''' RegINIValue uses this section when KeySection is RegKey.Email_Info.
    ''' </summary>
    Public ReadOnly Property StrRegInfoSection() As String
        Get
            StrRegInfoSection = "EMAIL_INFO"
        End Get
    End Property

    'Naam Section-UserSettingsVariabelen in Registry of ini-file
    Public ReadOnly Property StrRegUserSection() As String
        Get
            ' RegINIValue uses this section when KeySection is RegKey.User_Settings.
            StrRegUserSection = "USER_SETTINGS"
        End Get
    End Property

    ''' <summary>
    ''' Returns the m_LicenseExpiryYear field as it stands; nothing here computes or checks it, so
    ''' its value depends entirely on whatever last assigned the field.
    ''' </summary>
    Public ReadOnly Property LicenseExpiryYear() As Short
        Get
            Return m_LicenseExpiryYear
        End Get
    End Property

    ''' <summary>
    ''' Returns m_LicenseExpiryDate unchanged; no comparison with the current date happens in this
    ''' getter.
    ''' </summary>
    Public ReadOnly Property LicenseExpiryDate() As Date
        Get
            Return m_LicenseExpiryDate
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored m_LicenseIsExpired flag rather than deriving it from LicenseExpiryDate,
    ''' so the two can only agree if whatever sets the fields keeps them in step.
    ''' </summary>
    Public ReadOnly Property LicenseIsExpired() As Boolean
        Get
            Return m_LicenseIsExpired
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored m_LicenseHasEndDate flag as is.
    ''' </summary>
    Public ReadOnly Property LicenseHasEndDate() As Boolean
        Get
            Return m_LicenseHasEndDate
        End Get
    End Property

    ''' <summary>
    ''' Turns a license enum value into display text. The optional argument defaults to -1 as a
    ''' sentinel meaning "use the current MailToFileLicense". Passing an explicit member formats
    ''' that member instead, so LicenseString(MTFLic_EASY) gives "Easy" whatever the current license
    ''' is.
    ''' </summary>
    Public ReadOnly Property LicenseString(Optional ByVal LicGet As M2FRoutines.M2FLicense.TMailToFileLicense = -1) As String
        Get
            Try
                ' Starting from "<Unknown>" means any enum value with no matching Case, including
                ' one added later, returns that text instead of an empty string.
                Dim sLic As String = "<Unknown>"
                ' The sentinel is compared directly with the enum. If an enum member ever had the
                ' value -1, asking for it explicitly would be silently replaced by the current
                ' license.
                If LicGet = -1 Then LicGet = MailToFileLicense
                Select Case LicGet
                    Case M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_DEMO
                        sLic = "Demo"
                    Case M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_DOCMAN
                        sLic = "DocMan"
                    Case M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_EASY
                        sLic = "Easy"
                    Case M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_EASYWARE
                        sLic = "EasyWare"
                    Case M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_FULL
                        sLic = "Full"
                    Case M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_ClientReference
                        ' ClientReference and Free show Dutch words rather than their enum names,
                        ' so code that matches on this text must use "Relatie" and "Vriend".
                        sLic = "Relatie"
                    Case M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_SaveAs
                        sLic = "SaveAs"
                    Case M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_Free
                        sLic = "Vriend"
                    Case Else
                End Select
                Return sLic
            Catch ex As Exception
                ' Any exception inside the getter, for example while reading MailToFileLicense,
                ' becomes text of the form "<Error: message>" instead of propagating, so callers
                ' always get a string back.
                Return "<Error: " & ex.Message & ">"
            End Try

        End Get
    End Property


    ''' <summary>
    ''' Reads one setting by section enum and key name. KeySection selects the section text, while
    ''' KeyName and DefaultValue pass through unchanged to GetOverridingUserSetting. DefaultValue
    ''' defaults to an empty string when omitted.
    ''' </summary>
    Public ReadOnly Property RegINIValue(ByVal KeySection As RegKey, ByVal KeyName As String, Optional ByVal DefaultValue As String = "") As String
        Get
            ' Starts empty so that a RegKey value outside the three cases still yields a defined
            ' argument; in that case the lookup runs with an empty section name.
            Dim sKey As String = ""
            Select Case KeySection
                Case RegKey.Settings
                    sKey = StrRegSection
                Case RegKey.User_Settings
                    sKey = StrRegUserSection
                Case RegKey.Email_Info
                    sKey = StrRegInfoSection
            End Select
            ' Argument order is application name, section, key, then default. Swapping any of them
            ' would read from the wrong place.
            Return GetOverridingUserSetting(StrRegAppName, sKey, KeyName, DefaultValue)
        End Get
    End Property
#End Region

#Region "IDStrings en Waarde-informatie van instellingen"
    'Progress Andere Instellingen
    Public ReadOnly Property ContinueLegacyIDString() As String
        Get
            ' ContinueLegacy sets out the usual boolean pattern: the value name, the two accepted
            ' texts "True" and "False", and a default that points to one of them. Here the default
            ' resolves to "False".
            ContinueLegacyIDString = "ContinueLegacy"
        End Get
    End Property
    Public ReadOnly Property ContinueLegacyValue1() As String
        Get
            ContinueLegacyValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property ContinueLegacyValue2() As String
        Get
            ContinueLegacyValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property ContinueLegacyValueDefault() As String
        Get
            ' The default refers to Value2 instead of repeating the literal, so changing Value2
            ' changes the default with it.
            ContinueLegacyValueDefault = ContinueLegacyValue2
        End Get
    End Property

    'BookBase
    Public ReadOnly Property AddProject2SubjectIDString() As String
        Get
            ' Same boolean pattern as ContinueLegacy. The stored value name is
            ' "AddProject2Subject".
            AddProject2SubjectIDString = "AddProject2Subject"
        End Get
    End Property
    Public ReadOnly Property AddProject2SubjectValue1() As String
        Get
            AddProject2SubjectValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property AddProject2SubjectValue2() As String
        Get
            AddProject2SubjectValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property AddProject2SubjectValueDefault() As String
        Get
            ' Resolves to "False" through AddProject2SubjectValue2.
            AddProject2SubjectValueDefault = AddProject2SubjectValue2
        End Get
    End Property


#Region "Check de ID's, waarde enz"
    Public ReadOnly Property GebruikJaarIDString() As String
        Get
            ' GebruikJaar and GebruikAchterRef have no ValueN properties. Their defaults are the
            ' literal texts themselves.
            GebruikJaarIDString = "RegistratieGebruikJaar"
        End Get
    End Property
    Public ReadOnly Property GebruikJaarValueDefault() As String
        Get
            ' A literal "True", not taken from a shared value property.
            GebruikJaarValueDefault = "True"
        End Get
    End Property


    'BookBase; Geavanceerd; Registratie-Later toevoegen
    Public ReadOnly Property GebruikAchterRefIDString() As String
        Get
            GebruikAchterRefIDString = "RegistratieGebruikAchterRef"
        End Get
    End Property

    Public ReadOnly Property GebruikAchterRefValueDefault() As String
        Get
            ' A literal "False".
            GebruikAchterRefValueDefault = "False"
        End Get
    End Property

    'BookBase Database-locatie
    Public ReadOnly Property DBPathIDString() As String
        Get
            ' The stored value name is the Dutch "DataBaseLocatie", and code reading it must use
            ' this exact text.
            DBPathIDString = "DataBaseLocatie"
        End Get
    End Property
    'M2F FlexDB (index (applicatie KlantenPr, FlexDB)
    Public ReadOnly Property FlexDBIDString() As String
        Get
            ' Value name only; this property defines no accepted texts or default.
            FlexDBIDString = "FlexDB"
        End Get
    End Property
    Public ReadOnly Property ShortcutFolderIDString() As String
        Get
            ShortcutFolderIDString = "ShortcutFolder"
        End Get
    End Property
    Public ReadOnly Property InitialSelectionIDString() As String
        Get
            InitialSelectionIDString = "InitialSelection"
        End Get
    End Property
    Public ReadOnly Property DotNET_URLIDString() As String
        Get
            DotNET_URLIDString = "DotNET_URL"
        End Get
    End Property


    Public ReadOnly Property AutoDirectoriesIDString() As String
        Get
            ' The three AutoDirectories/AutoOLSubFolder names below are plain value names without
            ' defaults in this file.
            AutoDirectoriesIDString = "AutoDirectories"
        End Get
    End Property
    Public ReadOnly Property AutoOLSubFolderInIDString() As String
        Get
            AutoOLSubFolderInIDString = "AutoOLSubFolderIn"
        End Get
    End Property
    Public ReadOnly Property AutoOLSubFolderOutIDString() As String
        Get
            AutoOLSubFolderOutIDString = "AutoOLSubFolderOut"
        End Get
    End Property
    Public ReadOnly Property DBTableIDString() As String
        Get
            ' The stored name of the table setting. Its default follows immediately, while the
            ' matching ID-column default, DBIDColumnValueDefault, appears much further down.
            DBTableIDString = "DatabaseTabel"
        End Get
    End Property
    Public ReadOnly Property DBTableValueDefault() As String
        Get
            ' When nothing is stored, the table name falls back to "TblDocGeg".
            DBTableValueDefault = "TblDocGeg"
        End Get
    End Property
    Public ReadOnly Property DBIDColumnIDString() As String
        Get
            DBIDColumnIDString = "DatabaseIDKolom"
        End Get
    End Property
    Public ReadOnly Property BBKlantDirDBVeldIDString() As String
        Get
            ' The four BB*DBVeld settings (client dir, client subdir, correspondence dir,
            ' correspondence subdir) all default to empty text.
            BBKlantDirDBVeldIDString = "BBKlantDirDBVeld"
        End Get
    End Property
    Public ReadOnly Property BBKlantDirDBVeldValueDefault() As String
        Get
            BBKlantDirDBVeldValueDefault = ""
        End Get
    End Property
    Public ReadOnly Property BBKlantSubdirDBVeldIDString() As String
        Get
            BBKlantSubdirDBVeldIDString = "BBKlantSubdirDBVeld"
        End Get
    End Property
    Public ReadOnly Property BBKlantSubdirDBVeldValueDefault() As String
        Get
            BBKlantSubdirDBVeldValueDefault = ""
        End Get
    End Property
    Public ReadOnly Property BBCorrDirDBVeldIDString() As String
        Get
            BBCorrDirDBVeldIDString = "BBCorrDirDBVeld"
        End Get
    End Property
    Public ReadOnly Property BBCorrDirDBVeldValueDefault() As String
        Get
            BBCorrDirDBVeldValueDefault = ""
        End Get
    End Property
    Public ReadOnly Property BBCorrSubdirDBVeldIDString() As String
        Get
            BBCorrSubdirDBVeldIDString = "BBCorrSubdirDBVeld"
        End Get
    End Property
    Public ReadOnly Property BBCorrSubdirDBVeldValueDefault() As String
        Get
            BBCorrSubdirDBVeldValueDefault = ""
        End Get
    End Property
    Public ReadOnly Property BBVoorloopSeparatorIDString() As String
        Get
            ' The leading separator and the year-number separator below both default to ".", so an
            ' unconfigured install uses a dot in both places.
            BBVoorloopSeparatorIDString = "BBVoorloopSeparator"
        End Get
    End Property
    Public ReadOnly Property BBVoorloopSeparatorValueDefault() As String
        Get
            BBVoorloopSeparatorValueDefault = "."
        End Get
    End Property
    Public ReadOnly Property BBJaarnummerSeparatorIDString() As String
        Get
            BBJaarnummerSeparatorIDString = "BBJaarnummerSeparator"
        End Get
    End Property
    Public ReadOnly Property BBJaarnummerSeparatorValueDefault() As String
        Get
            BBJaarnummerSeparatorValueDefault = "."
        End Get
    End Property
    Public ReadOnly Property BBRestartAtNewYearIDString() As String
        Get
            ' Stored as text; the default "False" is a literal, with no paired ValueN properties.
            BBRestartAtNewYearIDString = "BBRestartAtNewYear"
        End Get
    End Property
    Public ReadOnly Property BBRestartAtNewYearValueDefault() As String
        Get
            BBRestartAtNewYearValueDefault = "False"
        End Get
    End Property
    Public ReadOnly Property DBIDColumnValueDefault() As String
        Get
            ' Default for DBIDColumnIDString ("DatabaseIDKolom"), kept apart from its name
            ' property. When nothing is stored, the ID column is "Volgnummer".
            DBIDColumnValueDefault = "Volgnummer"
        End Get
    End Property
    Public ReadOnly Property BehoudenIDString() As String
        Get
            ' Emailbehoud is a three-option setting whose texts are "1", "2" and "4". The third
            ' option is "4", not "3", so comparisons must go through these properties rather than
            ' assume consecutive numbers. BehoudParent, PrintMail, PrintParent, ReFw,
            ' AttachmentsOpslaan and SaveParentAtts follow the same 1/2/4 scheme.
            BehoudenIDString = "Emailbehoud"
        End Get
    End Property
    Public ReadOnly Property BehoudenValue1() As String
        Get
            BehoudenValue1 = "1"
        End Get
    End Property
    Public ReadOnly Property BehoudenValue2() As String
        Get
            BehoudenValue2 = "2"
        End Get
    End Property
    Public ReadOnly Property BehoudenValue3() As String
        Get
            ' The third option's text is "4".
            BehoudenValue3 = "4"
        End Get
    End Property
    Public ReadOnly Property BehoudenValueDefault() As String
        Get
            ' The default depends on the license. FULL, ClientReference, Free and EASY get Value1
            ' "1", and every other license, for example DEMO, DOCMAN, EASYWARE or SaveAs, gets
            ' Value2 "2". Unlike ActionOnSendValueDefault, EASYWARE is not in the "1" group here.
            If MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_FULL Or
                MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_ClientReference Or
                MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_Free Or
                MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_EASY Then
                BehoudenValueDefault = BehoudenValue1
            Else
                BehoudenValueDefault = BehoudenValue2
            End If
        End Get
    End Property

    Public ReadOnly Property BehoudParentIDString() As String
        Get
            ' The property is named BehoudParent, but the stored value name is "SaveEmailParent".
            BehoudParentIDString = "SaveEmailParent"
        End Get
    End Property
    Public ReadOnly Property BehoudParentValue1() As String
        Get
            BehoudParentValue1 = "1"
        End Get
    End Property
    Public ReadOnly Property BehoudParentValue2() As String
        Get
            BehoudParentValue2 = "2"
        End Get
    End Property
    Public ReadOnly Property BehoudParentValue3() As String
        Get
            BehoudParentValue3 = "4"
        End Get
    End Property
    Public ReadOnly Property BehoudParentValueDefault() As String
        Get
            ' Uses the same license split as BehoudenValueDefault: the four listed licenses give
            ' "1", and all others give "2".
            If MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_FULL Or
                MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_ClientReference Or
                MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_Free Or
                MailToFileLicense = M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_EASY Then
                BehoudParentValueDefault = BehoudParentValue1
            Else
                BehoudParentValueDefault = BehoudParentValue2
            End If
        End Get
    End Property
    Public ReadOnly Property PrintMailIDString() As String
        Get
            ' PrintMail uses the 1/2/4 texts. It is separate from PrintMailYN further down, which
            ' stores "True"/"False".
            PrintMailIDString = "PrintMail"
        End Get
    End Property
    Public ReadOnly Property PrintMailValue1() As String
        Get
            PrintMailValue1 = "1"
        End Get
    End Property
    Public ReadOnly Property PrintMailValue2() As String
        Get
            PrintMailValue2 = "2"
        End Get
    End Property
    Public ReadOnly Property PrintMailValue3() As String
        Get
            PrintMailValue3 = "4"
        End Get
    End Property
    Public ReadOnly Property PrintMailValueDefault() As String
        Get
            ' The default is the third option, so an unconfigured PrintMail reads "4".
            PrintMailValueDefault = PrintMailValue3
        End Get
    End Property


    Public ReadOnly Property PrintParentIDString() As String
        Get
            ' Same 1/2/4 scheme as PrintMail, with an independent value name.
            PrintParentIDString = "PrintParent"
        End Get
    End Property
    Public ReadOnly Property PrintParentValue1() As String
        Get
            PrintParentValue1 = "1"
        End Get
    End Property
    Public ReadOnly Property PrintParentValue2() As String
        Get
            PrintParentValue2 = "2"
        End Get
    End Property
    Public ReadOnly Property PrintParentValue3() As String
        Get
            PrintParentValue3 = "4"
        End Get
    End Property
    Public ReadOnly Property PrintParentValueDefault() As String
        Get
            ' Defaults to the third option, "4".
            PrintParentValueDefault = PrintParentValue3
        End Get
    End Property

    Public ReadOnly Property ReFwIDString() As String
        Get
            ' Stored as "ReplyForwardVraag" and uses the 1/2/4 texts.
            ReFwIDString = "ReplyForwardVraag"
        End Get
    End Property
    Public ReadOnly Property ReFwValue1() As String
        Get
            ReFwValue1 = "1"
        End Get
    End Property
    Public ReadOnly Property ReFwValue2() As String
        Get
            ReFwValue2 = "2"
        End Get
    End Property
    Public ReadOnly Property ReFwValue3() As String
        Get
            ReFwValue3 = "4"
        End Get
    End Property
    Public ReadOnly Property ReFwValueDefault() As String
        Get
            ' Defaults to the first option, "1".
            ReFwValueDefault = ReFwValue1
        End Get
    End Property

    Public ReadOnly Property AttachmentsOpslaanIDString() As String
        Get
            ' Stored as "AttachmentsMeeOpslaan"; the 1/2/4 scheme applies.
            AttachmentsOpslaanIDString = "AttachmentsMeeOpslaan"
        End Get
    End Property
    Public ReadOnly Property AttachmentsOpslaanValue1() As String
        Get
            AttachmentsOpslaanValue1 = "1"
        End Get
    End Property
    Public ReadOnly Property AttachmentsOpslaanValue2() As String
        Get
            AttachmentsOpslaanValue2 = "2"
        End Get
    End Property
    Public ReadOnly Property AttachmentsOpslaanValue3() As String
        Get
            AttachmentsOpslaanValue3 = "4"
        End Get
    End Property
    Public ReadOnly Property AttachmentsOpslaanValueDefault() As String
        Get
            ' Defaults to the third option, "4".
            AttachmentsOpslaanValueDefault = AttachmentsOpslaanValue3
        End Get
    End Property

    Public ReadOnly Property SaveParentAttsIDString() As String
        Get
            ' Stored as "SaveParentAttachments" with the 1/2/4 texts. Do not confuse it with
            ' SaveAttParent further down, which is a True/False setting.
            SaveParentAttsIDString = "SaveParentAttachments"
        End Get
    End Property
    Public ReadOnly Property SaveParentAttsValue1() As String
        Get
            SaveParentAttsValue1 = "1"
        End Get
    End Property
    Public ReadOnly Property SaveParentAttsValue2() As String
        Get
            SaveParentAttsValue2 = "2"
        End Get
    End Property
    Public ReadOnly Property SaveParentAttsValue3() As String
        Get
            SaveParentAttsValue3 = "4"
        End Get
    End Property
    Public ReadOnly Property SaveParentAttsValueDefault() As String
        Get
            ' Defaults to the first option, "1".
            SaveParentAttsValueDefault = SaveParentAttsValue1
        End Get
    End Property


    ''' <summary>
    ''' The three Root*IDString properties resolve to the OpslagMapValue texts, so the value names
    ''' read for these root folders are "DefaultDirectory1", "DefaultDirectory2" and
    ''' "DefaultDirectory3". Editing an OpslagMapValue changes which stored value the matching Root
    ''' property names.
    ''' </summary>
    Public ReadOnly Property RootKlPrIDString(Optional ByVal ApplicationName As String = "", Optional ByVal SectionName As String = "") As String
        Get
            RootKlPrIDString = OpslagMapValue1
        End Get
    End Property
    Public ReadOnly Property RootCorrIDString(Optional ByVal ApplicationName As String = "", Optional ByVal SectionName As String = "") As String
        Get
            ' Resolves to "DefaultDirectory2".
            RootCorrIDString = OpslagMapValue2
        End Get
    End Property
    Public ReadOnly Property RootFldrIDString(Optional ByVal ApplicationName As String = "", Optional ByVal SectionName As String = "") As String
        Get
            ' Resolves to "DefaultDirectory3".
            RootFldrIDString = OpslagMapValue3
        End Get
    End Property

    Public ReadOnly Property InkortenIDString() As String
        Get
            ' EmailInkorting encodes its on/off state as "1" and "0", not "True"/"False". Checks
            ' against "True" would never match.
            InkortenIDString = "EmailInkorting"
        End Get
    End Property
    Public ReadOnly Property InkortenValue1() As String
        Get
            InkortenValue1 = "1"
        End Get
    End Property
    Public ReadOnly Property InkortenValue2() As String
        Get
            InkortenValue2 = "0"
        End Get
    End Property
    Public ReadOnly Property InkortenValueDefault() As String
        Get
            ' By default the setting is on, "1".
            InkortenValueDefault = InkortenValue1
        End Get
    End Property

    'JaNeeVraag
    Public ReadOnly Property JaNeeVraagIDString() As String
        Get
            ' Like EmailInkorting, this uses "1"/"0" texts rather than boolean words.
            JaNeeVraagIDString = "JaNeeVraag"
        End Get
    End Property
    Public ReadOnly Property JaNeeVraagValue1() As String
        Get
            JaNeeVraagValue1 = "1"
        End Get
    End Property
    Public ReadOnly Property JaNeeVraagValue2() As String
        Get
            JaNeeVraagValue2 = "0"
        End Get
    End Property
    Public ReadOnly Property JaNeeVraagValueDefault() As String
        Get
            ' By default the setting is off, "0".
            JaNeeVraagValueDefault = JaNeeVraagValue2
        End Get
    End Property

    'Klantenmap
    Public ReadOnly Property OpslagMapValue1() As String
        Get
            ' These three texts double as the value names returned by RootKlPrIDString,
            ' RootCorrIDString and RootFldrIDString.
            OpslagMapValue1 = "DefaultDirectory1"
        End Get
    End Property
    Public ReadOnly Property OpslagMapValue2() As String
        Get
            OpslagMapValue2 = "DefaultDirectory2"
        End Get
    End Property
    Public ReadOnly Property OpslagMapValue3() As String
        Get
            OpslagMapValue3 = "DefaultDirectory3"
        End Get
    End Property
    Public ReadOnly Property MidDirKlIDString() As String
        Get
            ' The intermediate folder names for clients and for correspondence below are plain
            ' value names, with no defaults given here.
            MidDirKlIDString = "KlantenTussenfolder"
        End Get
    End Property
    Public ReadOnly Property MidDirCrIDString() As String
        Get
            MidDirCrIDString = "CorrespondentieTussenfolder"
        End Get
    End Property

    Public ReadOnly Property KlPrFldrTekstvakIDString() As String
        Get
            KlPrFldrTekstvakIDString = "KlantenfolderTekstvak"
        End Get
    End Property

    Public ReadOnly Property ActionOnSendIDString() As String
        Get
            ' The property is named ActionOnSend, but the stored value name is the Dutch
            ' "ActieBijSend". It accepts the texts "True" and "False".
            ActionOnSendIDString = "ActieBijSend"
        End Get
    End Property
    Public ReadOnly Property ActionOnSendValue1() As String
        Get
            ActionOnSendValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property ActionOnSendValue2() As String
        Get
            ActionOnSendValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property ActionOnSendValueDefault() As String
        Get
            ' The license decides the default. Free, ClientReference, EASY, EASYWARE and FULL give
            ' "True", and any other license, such as DEMO, DOCMAN or SaveAs, gives "False".
            ' EASYWARE is included here but not in BehoudenValueDefault.
            Select Case MailToFileLicense
                Case M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_Free,
                            M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_ClientReference,
                            M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_EASY,
                            M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_EASYWARE,
                            M2FRoutines.M2FLicense.TMailToFileLicense.MTFLic_FULL
                    ActionOnSendValueDefault = ActionOnSendValue1
                Case Else
                    ActionOnSendValueDefault = ActionOnSendValue2
            End Select

        End Get
    End Property


    Public ReadOnly Property DateInFilenameIDString() As String
        Get
            ' Stored as "DatumInBestandsnaam".
            DateInFilenameIDString = "DatumInBestandsnaam"
        End Get
    End Property
    Public ReadOnly Property DateInFilenameValue1() As String
        Get
            DateInFilenameValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property DateInFilenameValue2() As String
        Get
            DateInFilenameValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property DateInFilenameValueDefault() As String
        Get
            ' Defaults to "True", so an unconfigured install puts the date in file names.
            DateInFilenameValueDefault = DateInFilenameValue1
        End Get
    End Property

    Public ReadOnly Property TOSeenIDString() As String
        Get
            ' Stored as "ToolsOptionsGezien". It defaults to "False" through Value2 until
            ' something writes "True".
            TOSeenIDString = "ToolsOptionsGezien"
        End Get
    End Property
    Public ReadOnly Property TOSeenValue1() As String
        Get
            TOSeenValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property TOSeenValue2() As String
        Get
            TOSeenValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property TOSeenValueDefault() As String
        Get
            TOSeenValueDefault = TOSeenValue2
        End Get
    End Property

    'Tip
    Public ReadOnly Property TipIDString() As String
        Get
            TipIDString = "Tip"
        End Get
    End Property
    Public ReadOnly Property TipValueDefault() As String
        Get
            ' A literal "0" with no ValueN set, kept as text like every other default here.
            TipValueDefault = "0"
        End Get
    End Property

    Public ReadOnly Property DateFirstIDString() As String
        Get
            ' Stored as "DatumEerst"; it defaults to "False".
            DateFirstIDString = "DatumEerst"
        End Get
    End Property
    Public ReadOnly Property DateFirstValue1() As String
        Get
            DateFirstValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property DateFirstValue2() As String
        Get
            DateFirstValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property DateFirstValueDefault() As String
        Get
            DateFirstValueDefault = DateFirstValue2
        End Get
    End Property

    Public ReadOnly Property NoDefaultDirIDString() As String
        Get
            ' NoDefaultDir and NoSuggestionDir both use the "True"/"False" pattern and both
            ' default to "False".
            NoDefaultDirIDString = "NoDefaultDir"
        End Get
    End Property
    Public ReadOnly Property NoDefaultDirValue1() As String
        Get
            NoDefaultDirValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property NoDefaultDirValue2() As String
        Get
            NoDefaultDirValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property NoDefaultDirValueDefault() As String
        Get
            NoDefaultDirValueDefault = NoDefaultDirValue2
        End Get
    End Property

    Public ReadOnly Property NoSuggestionDirIDString() As String
        Get
            NoSuggestionDirIDString = "NoSuggestionDir"
        End Get
    End Property
    Public ReadOnly Property NoSuggestionDirValue1() As String
        Get
            NoSuggestionDirValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property NoSuggestionDirValue2() As String
        Get
            NoSuggestionDirValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property NoSuggestionDirValueDefault() As String
        Get
            NoSuggestionDirValueDefault = NoSuggestionDirValue2
        End Get
    End Property

    'BB-Max lengte van Doc-omschrijving
    Public ReadOnly Property MaxSubLengthIDString() As String
        Get
            ' Uses Return rather than assigning to the property name. In Visual Basic both forms
            ' give the same result.
            Return "MaxSubLength"
        End Get
    End Property
    Public ReadOnly Property MaxSubLengthValueDefault() As String
        Get
            ' The maximum subject length is stored as text. Its default "100" has to be converted
            ' by the caller before it can be used as a number.
            MaxSubLengthValueDefault = "100"
        End Get
    End Property

    Public ReadOnly Property MRUListValueDefault() As String
        Get
            ' The MRU list defaults to empty text.
            MRUListValueDefault = ""
        End Get
    End Property

    Public ReadOnly Property RecoveryListIDString() As String
        Get
            Return "RecoveryList"
        End Get
    End Property
    Public ReadOnly Property RecoveryListValueDefault() As String
        Get
            ' The recovery list also defaults to empty text.
            RecoveryListValueDefault = ""
        End Get
    End Property

    Public ReadOnly Property SecurityScriptingIDString() As String
        Get
            ' The Scripting and Executable security settings below both use "True"/"False" and
            ' both default to "False".
            SecurityScriptingIDString = "Scripting"
        End Get
    End Property
    Public ReadOnly Property SecurityScriptingValue1() As String
        Get
            SecurityScriptingValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property SecurityScriptingValue2() As String
        Get
            SecurityScriptingValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property SecurityScriptingValueDefault() As String
        Get
            SecurityScriptingValueDefault = SecurityScriptingValue2
        End Get
    End Property

    Public ReadOnly Property SecurityExeIDString() As String
        Get
            SecurityExeIDString = "Executable"
        End Get
    End Property
    Public ReadOnly Property SecurityExeValue1() As String
        Get
            SecurityExeValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property SecurityExeValue2() As String
        Get
            SecurityExeValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property SecurityExeValueDefault() As String
        Get
            SecurityExeValueDefault = SecurityExeValue2
        End Get
    End Property


    Public ReadOnly Property RefDirUseIDString() As String
        Get
            ' RefDirUse, AutoEndSubDirUse and AutoEndSubProjectdirUse follow the boolean pattern,
            ' and each defaults to "False".
            RefDirUseIDString = "RefDirUse"
        End Get
    End Property
    Public ReadOnly Property RefDirUseValue1() As String
        Get
            RefDirUseValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property RefDirUseValue2() As String
        Get
            RefDirUseValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property RefDirUseValueDefault() As String
        Get
            RefDirUseValueDefault = RefDirUseValue2
        End Get
    End Property

    Public ReadOnly Property AutoEndSubdirUseIDString() As String
        Get
            AutoEndSubdirUseIDString = "AutoEndSubDirUse"
        End Get
    End Property
    Public ReadOnly Property AutoEndSubdirUseValue1() As String
        Get
            AutoEndSubdirUseValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property AutoEndSubdirUseValue2() As String
        Get
            AutoEndSubdirUseValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property AutoEndSubdirUseValueDefault() As String
        Get
            AutoEndSubdirUseValueDefault = AutoEndSubdirUseValue2
        End Get
    End Property

    Public ReadOnly Property AutoEndSubProjectdirUseIDString() As String
        Get
            AutoEndSubProjectdirUseIDString = "AutoEndSubProjectdirUse"
        End Get
    End Property
    Public ReadOnly Property AutoEndSubProjectdirUseValue1() As String
        Get
            AutoEndSubProjectdirUseValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property AutoEndSubProjectdirUseValue2() As String
        Get
            AutoEndSubProjectdirUseValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property AutoEndSubProjectdirUseValueDefault() As String
        Get
            AutoEndSubProjectdirUseValueDefault = AutoEndSubProjectdirUseValue2
        End Get
    End Property

    Public ReadOnly Property AddM2FInfoIDString() As String
        Get
            ' Unlike most neighbouring flags, AddM2FInfo defaults to "True".
            AddM2FInfoIDString = "AddM2FInfo"
        End Get
    End Property
    Public ReadOnly Property AddM2FInfoValue1() As String
        Get
            AddM2FInfoValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property AddM2FInfoValue2() As String
        Get
            AddM2FInfoValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property AddM2FInfoValueDefault() As String
        Get
            AddM2FInfoValueDefault = AddM2FInfoValue1
        End Get
    End Property


    Public ReadOnly Property RefRootDirIDString() As String
        Get
            RefRootDirIDString = "RefRootDir"
        End Get
    End Property
    Public ReadOnly Property RefRootDirValueDefault() As String
        Get
            ' The reference root folder defaults to empty text.
            RefRootDirValueDefault = ""
        End Get
    End Property

    Public ReadOnly Property RefRootSubdirLevelIDString() As String
        Get
            RefRootSubdirLevelIDString = "RefRootSubdirLevel"
        End Get
    End Property
    Public ReadOnly Property RefRootSubdirLevelValueDefault() As String
        Get
            ' The subfolder level is kept as text with default "1", and callers must parse it.
            RefRootSubdirLevelValueDefault = "1"
        End Get
    End Property

    Public ReadOnly Property SubForPathInIDString() As String
        Get
            ' The stored value name is "AutoEndSubDirIn" even though the property says
            ' SubForPathIn. Only the returned text matters for lookups.
            SubForPathInIDString = "AutoEndSubDirIn"
        End Get
    End Property
    Public ReadOnly Property SubForPathInValueDefault() As String
        Get
            ' This default is not a constant. It is fetched from the language constants on each
            ' read, so it follows whatever language LanReg.LAN() returns at that moment.
            SubForPathInValueDefault = LanReg.LAN().ResString(28, ILang.ResStringType.RSConstants, Nothing)
        End Get
    End Property

    Public ReadOnly Property SubForPathOutIDString() As String
        Get
            ' Stored as "AutoEndSubDirOut", the outgoing counterpart of SubForPathIn.
            SubForPathOutIDString = "AutoEndSubDirOut"
        End Get
    End Property
    Public ReadOnly Property SubForPathOutValueDefault() As String
        Get
            ' Also taken from the language resources on each read, so incoming and outgoing
            ' subfolder defaults can change with the active language.
            SubForPathOutValueDefault = LanReg.LAN().ResString(29, ILang.ResStringType.RSConstants, Nothing)
        End Get
    End Property

    Public ReadOnly Property AlsoSaveAsIDString() As String
        Get
            ' The value name "TxtHtmlRtfSave" differs from the AlsoSaveAs property name. It
            ' defaults to "False".
            AlsoSaveAsIDString = "TxtHtmlRtfSave"
        End Get
    End Property
    Public ReadOnly Property AlsoSaveAsValue1() As String
        Get
            AlsoSaveAsValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property AlsoSaveAsValue2() As String
        Get
            AlsoSaveAsValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property AlsoSaveAsValueDefault() As String
        Get
            AlsoSaveAsValueDefault = AlsoSaveAsValue2
        End Get
    End Property

    Public ReadOnly Property SaveAttIDString() As String
        Get
            ' SaveAttachments and SaveAttParent both use "True"/"False" and both default to
            ' "False".
            SaveAttIDString = "SaveAttachments"
        End Get
    End Property
    Public ReadOnly Property SaveAttValue1() As String
        Get
            SaveAttValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property SaveAttValue2() As String
        Get
            SaveAttValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property SaveAttValueDefault() As String
        Get
            SaveAttValueDefault = SaveAttValue2
        End Get
    End Property

    Public ReadOnly Property SaveAttParentIDString() As String
        Get
            SaveAttParentIDString = "SaveAttParent"
        End Get
    End Property
    Public ReadOnly Property SaveAttParentValue1() As String
        Get
            SaveAttParentValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property SaveAttParentValue2() As String
        Get
            SaveAttParentValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property SaveAttParentValueDefault() As String
        Get
            SaveAttParentValueDefault = SaveAttParentValue2
        End Get
    End Property


    Public ReadOnly Property PrintMailYNIDString() As String
        Get
            ' PrintMailYN and PrintParentYN are boolean texts that default to "False". They are
            ' independent of the 1/2/4 PrintMail and PrintParent settings.
            PrintMailYNIDString = "PrintMailYN"
        End Get
    End Property
    Public ReadOnly Property PrintMailYNValue1() As String
        Get
            PrintMailYNValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property PrintMailYNValue2() As String
        Get
            PrintMailYNValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property PrintMailYNValueDefault() As String
        Get
            PrintMailYNValueDefault = PrintMailYNValue2
        End Get
    End Property
    Public ReadOnly Property PrintParentYNIDString() As String
        Get
            PrintParentYNIDString = "PrintParentYN"
        End Get
    End Property
    Public ReadOnly Property PrintParentYNValue1() As String
        Get
            PrintParentYNValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property PrintParentYNValue2() As String
        Get
            PrintParentYNValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property PrintParentYNValueDefault() As String
        Get
            PrintParentYNValueDefault = PrintParentYNValue2
        End Get
    End Property
    Public ReadOnly Property ShowLanguageIDString() As String
        Get
            ' The property is named ShowLanguage, but the stored value name is "Taal". It defaults
            ' to "False".
            ShowLanguageIDString = "Taal"
        End Get
    End Property
    Public ReadOnly Property ShowLanguageValue1() As String
        Get
            ShowLanguageValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property ShowLanguageValue2() As String
        Get
            ShowLanguageValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property ShowLanguageValueDefault() As String
        Get
            ShowLanguageValueDefault = ShowLanguageValue2
        End Get
    End Property

    Public ReadOnly Property ShowAttIDString() As String
        Get
            ' The attachment list is shown by default: "True".
            ShowAttIDString = "ShowAttachments"
        End Get
    End Property
    Public ReadOnly Property ShowAttValue1() As String
        Get
            ShowAttValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property ShowAttValue2() As String
        Get
            ShowAttValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property ShowAttValueDefault() As String
        Get
            ShowAttValueDefault = ShowAttValue1
        End Get
    End Property

    Public ReadOnly Property LblCorrIDString() As String
        Get
            ' The three label defaults below come from the language caption resources. Each read
            ' fetches them again, so the default label text follows the active language.
            LblCorrIDString = "CorrLabel"
        End Get
    End Property
    Public ReadOnly Property LblCorrValueDefault() As String
        Get
            LblCorrValueDefault = LanReg.LAN().ResString(100, ILang.ResStringType.RSCaptions, Nothing)
        End Get
    End Property
    Public ReadOnly Property LblKlPrIDString() As String
        Get
            LblKlPrIDString = "KlantLabel"
        End Get
    End Property
    Public ReadOnly Property LblKlPrValueDefault() As String
        Get
            ' Client label default, taken from the caption resources.
            LblKlPrValueDefault = LanReg.LAN().ResString(99, ILang.ResStringType.RSCaptions, Nothing)
        End Get
    End Property

    Public ReadOnly Property LblFldrIDString() As String
        Get
            LblFldrIDString = "AndereLabel"
        End Get
    End Property
    Public ReadOnly Property LblFldrValueDefault() As String
        Get
            ' Folder label default, taken from the caption resources.
            LblFldrValueDefault = LanReg.LAN().ResString(101, ILang.ResStringType.RSCaptions, Nothing)
        End Get
    End Property

    'De hoogte van de SmallScreen
    Public ReadOnly Property SSHghtIDString() As String
        Get
            ' The stored value name is "HeightSS", and the two accepted heights are kept as text.
            ' The default is the first of the two, "1320".
            SSHghtIDString = "HeightSS"
        End Get
    End Property
    Public ReadOnly Property SSHghtValue1() As String
        Get
            SSHghtValue1 = "1320"
        End Get
    End Property
    Public ReadOnly Property SSHghtValue2() As String
        Get
            SSHghtValue2 = "4710"
        End Get
    End Property
    Public ReadOnly Property SSHghtValueDefault() As String
        Get
            SSHghtValueDefault = SSHghtValue1
        End Get
    End Property

    'Waar worden de userinstellingen bewaard
    Public ReadOnly Property StrRegUsrStgsLocIDString() As String
        Get
            ' The location setting compares against the exact texts "Registry" and "Ini_file", so
            ' the stored text must match one of them; the default is "Registry".
            StrRegUsrStgsLocIDString = "Location"
        End Get
    End Property
    Public ReadOnly Property StrRegUsrStgsLocValue1() As String
        Get
            StrRegUsrStgsLocValue1 = "Registry"
        End Get
    End Property
    Public ReadOnly Property StrRegUsrStgsLocValue2() As String
        Get
            StrRegUsrStgsLocValue2 = "Ini_file"
        End Get
    End Property
    Public ReadOnly Property StrRegUsrStgsLocValueDefault() As String
        Get
            StrRegUsrStgsLocValueDefault = StrRegUsrStgsLocValue1
        End Get
    End Property

    Public ReadOnly Property FileOpenActivateIDString() As String
        Get
            ' Stored as "FileOpen"; it defaults to "True".
            FileOpenActivateIDString = "FileOpen"
        End Get
    End Property
    Public ReadOnly Property FileOpenActivateValue1() As String
        Get
            FileOpenActivateValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property FileOpenActivateValue2() As String
        Get
            FileOpenActivateValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property FileOpenActivateValueDefault() As String
        Get
            FileOpenActivateValueDefault = FileOpenActivateValue1
        End Get
    End Property

    Public ReadOnly Property FileOpenExtendedIDString() As String
        Get
            ' The value name "FileOpenPreview" differs from the FileOpenExtended property name. It
            ' defaults to "True".
            FileOpenExtendedIDString = "FileOpenPreview"
        End Get
    End Property
    Public ReadOnly Property FileOpenExtendedValue1() As String
        Get
            FileOpenExtendedValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property FileOpenExtendedValue2() As String
        Get
            FileOpenExtendedValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property FileOpenExtendedValueDefault() As String
        Get
            FileOpenExtendedValueDefault = FileOpenExtendedValue1
        End Get
    End Property

    Public ReadOnly Property DisableItemCloseEvtIDString() As String
        Get
            ' Stored as "DisableItemCloseEvent"; it defaults to "False".
            DisableItemCloseEvtIDString = "DisableItemCloseEvent"
        End Get
    End Property
    Public ReadOnly Property DisableItemCloseEvtValue1() As String
        Get
            DisableItemCloseEvtValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property DisableItemCloseEvtValue2() As String
        Get
            DisableItemCloseEvtValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property DisableItemCloseEvtValueDefault() As String
        Get
            DisableItemCloseEvtValueDefault = DisableItemCloseEvtValue2
        End Get
    End Property


    'Invoer max aantal ontvangers:
    Public ReadOnly Property MaxReceiversIDString() As String
        Get
            MaxReceiversIDString = "MaxOntvangers"
        End Get
    End Property
    Public ReadOnly Property MaxReceiversValueDefault() As String
        Get
            ' The maximum number of recipients is kept as text, with default "3".
            MaxReceiversValueDefault = "3"
        End Get
    End Property
    Public ReadOnly Property UsePrefixIDString() As String
        Get
            UsePrefixIDString = "UsePrefix"
        End Get
    End Property
    Public ReadOnly Property UsePrefixValueDefault() As String
        Get
            ' The default refers to UsePrefixValue2, which is declared just below. Declaration
            ' order does not matter for Visual Basic properties, so this resolves to "False".
            UsePrefixValueDefault = UsePrefixValue2
        End Get
    End Property
    Public ReadOnly Property UsePrefixValue1() As String
        Get
            UsePrefixValue1 = "True"
        End Get
    End Property
    Public ReadOnly Property UsePrefixValue2() As String
        Get
            UsePrefixValue2 = "False"
        End Get
    End Property
    Public ReadOnly Property PrefixDateIDString() As String
        Get
            ' The prefix date and the six PrefixIn/Out/Email/Att texts below all default to empty
            ' text, so no prefix text is added unless a value has been stored.
            PrefixDateIDString = "PrefixDate"
        End Get
    End Property
    Public ReadOnly Property PrefixDateValueDefault() As String
        Get
            PrefixDateValueDefault = ""
        End Get
    End Property
    Public ReadOnly Property PrefixInBeforeSubjectIDString() As String
        Get
            PrefixInBeforeSubjectIDString = "PrefixInBeforeSubject"
        End Get
    End Property
    Public ReadOnly Property PrefixInBeforeSubjectValueDefault() As String
        Get
            PrefixInBeforeSubjectValueDefault = ""
        End Get
    End Property
    Public ReadOnly Property PrefixOutBeforeSubjectIDString() As String
        Get
            PrefixOutBeforeSubjectIDString = "PrefixOutBeforeSubject"
        End Get
    End Property
    Public ReadOnly Property PrefixOutBeforeSubjectValueDefault() As String
        Get
            PrefixOutBeforeSubjectValueDefault = ""
        End Get
    End Property
    Public ReadOnly Property PrefixEmailBeforeDateIDString() As String
        Get
            PrefixEmailBeforeDateIDString = "PrefixEmailBeforeDate"
        End Get
    End Property
    Public ReadOnly Property PrefixEmailBeforeDateValueDefault() As String
        Get
            PrefixEmailBeforeDateValueDefault = ""
        End Get
    End Property
    Public ReadOnly Property PrefixEmailAfterDateIDString() As String
        Get
            PrefixEmailAfterDateIDString = "PrefixEmailAfterDate"
        End Get
    End Property
    Public ReadOnly Property PrefixEmailAfterDateValueDefault() As String
        Get
            PrefixEmailAfterDateValueDefault = ""
        End Get
    End Property
    Public ReadOnly Property PrefixAttBeforeDateIDString() As String
        Get
            PrefixAttBeforeDateIDString = "PrefixAttBeforeDate"
        End Get
    End Property
    Public ReadOnly Property PrefixAttBeforeDateValueDefault() As String
        Get
            PrefixAttBeforeDateValueDefault = ""
        End Get
    End Property
    Public ReadOnly Property PrefixAttAfterDateIDString() As String
        Get
            PrefixAttAfterDateIDString = "PrefixAttAfterDate"
        End Get
    End Property
    Public ReadOnly Property PrefixAttAfterDateValueDefault() As String
        Get
            PrefixAttAfterDateValueDefault = ""
        End Get
    End Property

    Public ReadOnly Property SaveAsMsgIDString() As String
        Get
            ' SaveAsMsg and SaveAsTxt use literal defaults, "True" and "False" respectively,
            ' without ValueN properties.
            SaveAsMsgIDString = "SaveAsMsg"
        End Get
    End Property
    Public ReadOnly Property SaveAsMsgValueDefault() As String
        Get
            SaveAsMsgValueDefault = "True"
        End Get
    End Property

    Public ReadOnly Property SaveAsTxtIDString() As String
        Get
            SaveAsTxtIDString = "SaveAsTxt"
        End Get
    End Property
    Public ReadOnly Property SaveAsTxtValueDefault() As String
        Get
            SaveAsTxtValueDefault = "False"
        End Get
    End Property


    'Progress: Tekens voor van en tot bij ER
    Private ReadOnly Property RegINaamIDString() As String
        Get
            ' The properties from here on are Private, so only IReg code can use these names and
            ' defaults.
            RegINaamIDString = "RegINaam"
        End Get
    End Property
    Private ReadOnly Property RegINaamValueDefault() As String
        Get
            RegINaamValueDefault = ""
        End Get
    End Property
    Private ReadOnly Property RegRCodeIDString() As String
        Get
            RegRCodeIDString = "RegRCode"
        End Get
    End Property
    Private ReadOnly Property RegRCodeValueDefault() As String
        Get
            ' The registration code defaults to empty text.
            RegRCodeValueDefault = ""
        End Get
    End Property
    ''' <summary>
    ''' TekenVan/TekenAan and TekenOpen/TekenSluit are two pairs of opening and closing marks. Each
    ''' pair has its own value names, so the two pairs can be configured independently.
    ''' </summary>
    Private ReadOnly Property TekenVanIDString() As String
        Get
            TekenVanIDString = "TekenVan"
        End Get
    End Property
    Private ReadOnly Property TekenAanIDString() As String
        Get
            TekenAanIDString = "TekenAan"
        End Get
    End Property
    Private ReadOnly Property TekenVanValueDefault() As String
        Get
            TekenVanValueDefault = "«" ' Chr(171)
        End Get
    End Property
    Private ReadOnly Property TekenAanValueDefault() As String
        Get
            TekenAanValueDefault = "»" ' Chr(187)
        End Get
    End Property
    Private ReadOnly Property TekenOpenIDString() As String
        Get
            TekenOpenIDString = "TekenOpen"
        End Get
    End Property
    Private ReadOnly Property TekenSluitIDString() As String
        Get
            TekenSluitIDString = "TekenSluit"
        End Get
    End Property
    Private ReadOnly Property TekenOpenValueDefault() As String
        Get
            ' The open/close pair defaults to square brackets: "[" here and "]" for TekenSluit.
            TekenOpenValueDefault = "["
        End Get
    End Property
    Private ReadOnly Property TekenSluitValueDefault() As String
        Get
            TekenSluitValueDefault = "]"
        End Get
    End Property

#End Region

#End Region ' IDStrings en Waarde-informatie van instellingen
#Region "De waarden van de Reg-instellingen; Eigenschap + Set"
    'De waarden van de Reg-instellingen; Eigenschap + Set

#End Region
End Class
