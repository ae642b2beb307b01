' Lazily cached settings of IReg for root folders, database field names, keep and print choices
' and related options, each backed by a user setting read through GetOverridingUserSetting under
' StrRegAppName and StrRegSection. Most getters read once, store the result in a ClassVar field
' and raise the matching ValueIsKnown flag, so later reads come from memory. Setters normally
' write through UpdateSetting and then refresh the same field and flag, so a value just set is
' returned without rereading. Several setters accept only listed values and silently drop anything
' else. ReFw and ActionOnSend can also hold a value only in memory behind a timer that later
' restores the default.
Option Explicit On

Imports System.Windows.Forms

Imports Microsoft.Win32
Imports Crypto

Partial Public Class IReg

#Region "behoud old style"
    ''' <summary>
    ''' Pattern shared by most properties below: the first Get calls GetOverridingUserSetting with
    ''' the key and the default, caches the answer in ClassVarAutoDirectories and sets
    ''' ValueIsKnownAutoDirectories, so later Gets skip the lookup. A Set writes first and then
    ''' overwrites the cache, so a Get right after a Set returns the new value even if the stored
    ''' setting is read differently.
    ''' </summary>
    Public Property AutoDirectories As String
        Get
            If Not ValueIsKnownAutoDirectories Then
                ClassVarAutoDirectories = GetOverridingUserSetting(StrRegAppName, StrRegSection, AutoDirectoriesIDString, AutoDirectoriesValueDefault)
                ValueIsKnownAutoDirectories = True
            End If
            AutoDirectories = ClassVarAutoDirectories
        End Get
        Set(Value As String)
            ' UpdateSetting is handed the default along with the new value, so the default it sees
            ' must match the one the getter falls back to.
            UpdateSetting(AutoDirectoriesIDString, AutoDirectoriesValueDefault, Value)
            ClassVarAutoDirectories = Value
            ValueIsKnownAutoDirectories = True
        End Set
    End Property
    ''' <summary>
    ''' Empty text is the fallback, so an unset value and one deliberately set to empty read back
    ''' the same.
    ''' </summary>
    Public ReadOnly Property AutoDirectoriesValueDefault As String
        Get
            AutoDirectoriesValueDefault = ""
        End Get
    End Property

    Public Property AutoOLSubFolderIn As String
        Get
            If Not ValueIsKnownAutoOLSubFolderIn Then
                ClassVarAutoOLSubFolderIn = GetOverridingUserSetting(StrRegAppName, StrRegSection, AutoOLSubFolderInIDString, AutoOLSubFolderInValueDefault)
                ValueIsKnownAutoOLSubFolderIn = True
            End If
            AutoOLSubFolderIn = ClassVarAutoOLSubFolderIn
        End Get
        Set(Value As String)
            UpdateSetting(AutoOLSubFolderInIDString, AutoOLSubFolderInValueDefault, Value)
            ClassVarAutoOLSubFolderIn = Value
            ValueIsKnownAutoOLSubFolderIn = True
        End Set
    End Property
    Public ReadOnly Property AutoOLSubFolderInValueDefault As String
        Get
            AutoOLSubFolderInValueDefault = ""
        End Get
    End Property

    Public Property AutoOLSubFolderOut As String
        Get
            If Not ValueIsKnownAutoOLSubFolderOut Then
                ClassVarAutoOLSubFolderOut = GetOverridingUserSetting(StrRegAppName, StrRegSection, AutoOLSubFolderOutIDString, AutoOLSubFolderOutValueDefault)
                ValueIsKnownAutoOLSubFolderOut = True
            End If
            AutoOLSubFolderOut = ClassVarAutoOLSubFolderOut
        End Get
        Set(Value As String)
            UpdateSetting(AutoOLSubFolderOutIDString, AutoOLSubFolderOutValueDefault, Value)
            ClassVarAutoOLSubFolderOut = Value
            ValueIsKnownAutoOLSubFolderOut = True
        End Set
    End Property
    Public ReadOnly Property AutoOLSubFolderOutValueDefault As String
        Get
            AutoOLSubFolderOutValueDefault = ""
        End Get
    End Property

    ''' <summary>
    ''' No check on the value: any string, empty included, is written and cached, as for the other
    ''' database and separator settings that follow.
    ''' </summary>
    Public Property DBTable As String
        Get
            If Not ValueIsKnownDBTable Then
                ClassVarDBTable = GetOverridingUserSetting(StrRegAppName, StrRegSection, DBTableIDString, DBTableValueDefault)
                ValueIsKnownDBTable = True
            End If
            DBTable = ClassVarDBTable
        End Get
        Set(Value As String)
            UpdateSetting(DBTableIDString, DBTableValueDefault, Value)
            ClassVarDBTable = Value
            ValueIsKnownDBTable = True
        End Set
    End Property
    Public Property DBIDColumn As String
        Get
            If Not ValueIsKnownDBIDColumn Then
                ClassVarDBIDColumn = GetOverridingUserSetting(StrRegAppName, StrRegSection, DBIDColumnIDString, DBIDColumnValueDefault)
                ValueIsKnownDBIDColumn = True
            End If
            DBIDColumn = ClassVarDBIDColumn
        End Get
        Set(Value As String)
            UpdateSetting(DBIDColumnIDString, DBIDColumnValueDefault, Value)
            ClassVarDBIDColumn = Value
            ValueIsKnownDBIDColumn = True
        End Set
    End Property

    ''' <summary>
    ''' Same unvalidated cached pattern as DBTable; the value is opaque text here and is interpreted
    ''' only by its callers.
    ''' </summary>
    Public Property BBKlantDirDBVeld As String
        Get
            If Not ValueIsKnownBBKlantDirDBVeld Then
                ClassVarBBKlantDirDBVeld = GetOverridingUserSetting(StrRegAppName, StrRegSection, BBKlantDirDBVeldIDString, BBKlantDirDBVeldValueDefault)
                ValueIsKnownBBKlantDirDBVeld = True
            End If
            BBKlantDirDBVeld = ClassVarBBKlantDirDBVeld
        End Get
        Set(Value As String)
            UpdateSetting(BBKlantDirDBVeldIDString, BBKlantDirDBVeldValueDefault, Value)
            ClassVarBBKlantDirDBVeld = Value
            ValueIsKnownBBKlantDirDBVeld = True
        End Set
    End Property
    Public Property BBKlantSubdirDBVeld As String
        Get
            If Not ValueIsKnownBBKlantSubdirDBVeld Then
                ClassVarBBKlantSubdirDBVeld = GetOverridingUserSetting(StrRegAppName, StrRegSection, BBKlantSubdirDBVeldIDString, BBKlantSubdirDBVeldValueDefault)
                ValueIsKnownBBKlantSubdirDBVeld = True
            End If
            BBKlantSubdirDBVeld = ClassVarBBKlantSubdirDBVeld
        End Get
        Set(Value As String)
            UpdateSetting(BBKlantSubdirDBVeldIDString, BBKlantSubdirDBVeldValueDefault, Value)
            ClassVarBBKlantSubdirDBVeld = Value
            ValueIsKnownBBKlantSubdirDBVeld = True
        End Set
    End Property
    Public Property BBCorrDirDBVeld As String
        Get
            If Not ValueIsKnownBBCorrDirDBVeld Then
                ClassVarBBCorrDirDBVeld = GetOverridingUserSetting(StrRegAppName, StrRegSection, BBCorrDirDBVeldIDString, BBCorrDirDBVeldValueDefault)
                ValueIsKnownBBCorrDirDBVeld = True
            End If
            BBCorrDirDBVeld = ClassVarBBCorrDirDBVeld
        End Get
        Set(Value As String)
            UpdateSetting(BBCorrDirDBVeldIDString, BBCorrDirDBVeldValueDefault, Value)
            ClassVarBBCorrDirDBVeld = Value
            ValueIsKnownBBCorrDirDBVeld = True
        End Set
    End Property
    Public Property BBCorrSubdirDBVeld As String
        Get
            If Not ValueIsKnownBBCorrSubdirDBVeld Then
                ClassVarBBCorrSubdirDBVeld = GetOverridingUserSetting(StrRegAppName, StrRegSection, BBCorrSubdirDBVeldIDString, BBCorrSubdirDBVeldValueDefault)
                ValueIsKnownBBCorrSubdirDBVeld = True
            End If
            BBCorrSubdirDBVeld = ClassVarBBCorrSubdirDBVeld
        End Get
        Set(Value As String)
            UpdateSetting(BBCorrSubdirDBVeldIDString, BBCorrSubdirDBVeldValueDefault, Value)
            ClassVarBBCorrSubdirDBVeld = Value
            ValueIsKnownBBCorrSubdirDBVeld = True
        End Set
    End Property
    Public Property BBVoorloopSeparator As String
        Get
            If Not ValueIsKnownBBVoorloopSeparator Then
                ClassVarBBVoorloopSeparator = GetOverridingUserSetting(StrRegAppName, StrRegSection, BBVoorloopSeparatorIDString, BBVoorloopSeparatorValueDefault)
                ValueIsKnownBBVoorloopSeparator = True
            End If
            BBVoorloopSeparator = ClassVarBBVoorloopSeparator
        End Get
        Set(Value As String)
            UpdateSetting(BBVoorloopSeparatorIDString, BBVoorloopSeparatorValueDefault, Value)
            ClassVarBBVoorloopSeparator = Value
            ValueIsKnownBBVoorloopSeparator = True
        End Set
    End Property
    Public Property BBJaarnummerSeparator As String
        Get
            If Not ValueIsKnownBBJaarnummerSeparator Then
                ClassVarBBJaarnummerSeparator = GetOverridingUserSetting(StrRegAppName, StrRegSection, BBJaarnummerSeparatorIDString, BBJaarnummerSeparatorValueDefault)
                ValueIsKnownBBJaarnummerSeparator = True
            End If
            BBJaarnummerSeparator = ClassVarBBJaarnummerSeparator
        End Get
        Set(Value As String)
            UpdateSetting(BBJaarnummerSeparatorIDString, BBJaarnummerSeparatorValueDefault, Value)
            ClassVarBBJaarnummerSeparator = Value
            ValueIsKnownBBJaarnummerSeparator = True
        End Set
    End Property
    Public Property BBRestartAtNewYear As String
        Get
            If Not ValueIsKnownBBRestartAtNewYear Then
                ClassVarBBRestartAtNewYear = GetOverridingUserSetting(StrRegAppName, StrRegSection, BBRestartAtNewYearIDString, BBRestartAtNewYearValueDefault)
                ValueIsKnownBBRestartAtNewYear = True
            End If
            BBRestartAtNewYear = ClassVarBBRestartAtNewYear
        End Get
        Set(Value As String)
            UpdateSetting(BBRestartAtNewYearIDString, BBRestartAtNewYearValueDefault, Value)
            ClassVarBBRestartAtNewYear = Value
            ValueIsKnownBBRestartAtNewYear = True
        End Set
    End Property

    ''' <summary>
    ''' Unlike the plain properties, the setter accepts only the three listed values.
    ''' </summary>
    Public Property Behouden As String
        Get
            If Not ValueIsKnownBehouden Then
                ClassVarBehouden = GetOverridingUserSetting(StrRegAppName, StrRegSection, BehoudenIDString, BehoudenValueDefault)
                ValueIsKnownBehouden = True
            End If
            Behouden = ClassVarBehouden
        End Get
        Set(Value As String)
            ' A value outside BehoudenValue1 to BehoudenValue3 falls through the Select with no
            ' Case Else, so nothing is written, the cache is untouched and no error is raised; a
            ' caller cannot tell the call was ignored.
            Select Case Value
                Case BehoudenValue3, BehoudenValue2, BehoudenValue1
                    UpdateSetting(BehoudenIDString, BehoudenValueDefault, Value)
                    ClassVarBehouden = Value
                    ValueIsKnownBehouden = True
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Same three-value guard as Behouden, with its own list and key.
    ''' </summary>
    Public Property BehoudParent As String
        Get
            If Not ValueIsKnownBehoudParent Then
                ClassVarBehoudParent = GetOverridingUserSetting(StrRegAppName, StrRegSection, BehoudParentIDString, BehoudParentValueDefault)
                ValueIsKnownBehoudParent = True
            End If
            BehoudParent = ClassVarBehoudParent
        End Get
        Set(Value As String)
            Select Case Value
                Case BehoudParentValue3, BehoudParentValue2, BehoudParentValue1
                    UpdateSetting(BehoudParentIDString, BehoudParentValueDefault, Value)
                    ClassVarBehoudParent = Value
                    ValueIsKnownBehoudParent = True
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Same three-value guard; rejected values leave both the stored setting and the cache
    ''' unchanged.
    ''' </summary>
    Public Property PrintMail As String
        Get
            If Not ValueIsKnownPrintMail Then
                ClassVarPrintMail = GetOverridingUserSetting(StrRegAppName, StrRegSection, PrintMailIDString, PrintMailValueDefault)
                ValueIsKnownPrintMail = True
            End If
            PrintMail = ClassVarPrintMail
        End Get
        Set(Value As String)
            Select Case Value
                Case PrintMailValue3, PrintMailValue2, PrintMailValue1
                    UpdateSetting(PrintMailIDString, PrintMailValueDefault, Value)
                    ClassVarPrintMail = Value
                    ValueIsKnownPrintMail = True
            End Select
        End Set
    End Property
    Public Property PrintParent As String
        Get
            If Not ValueIsKnownPrintParent Then
                ClassVarPrintParent = GetOverridingUserSetting(StrRegAppName, StrRegSection, PrintParentIDString, PrintParentValueDefault)
                ValueIsKnownPrintParent = True
            End If
            PrintParent = ClassVarPrintParent
        End Get
        Set(Value As String)
            Select Case Value
                Case PrintParentValue3, PrintParentValue2, PrintParentValue1
                    UpdateSetting(PrintParentIDString, PrintParentValueDefault, Value)
                    ClassVarPrintParent = Value
                    ValueIsKnownPrintParent = True
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Besides the cached read, the getter validates what was stored and checks ReFwTimer on every
    ''' call, not just the first.
    ''' </summary>
    Public Property ReFw As String
        Get
            If Not ValueIsKnownReFw Then
                ClassVarReFw = GetOverridingUserSetting(StrRegAppName, StrRegSection, ReFwIDString, ReFwValueDefault)
                ' The stored text is matched with Like, so ReFwValue1 to ReFwValue3 act as
                ' patterns here, while the setter compares them for plain equality; any stored
                ' text that matches none of them is replaced by ReFwValueDefault before being
                ' cached.
                If Not (ClassVarReFw Like ReFwValue1 _
                        Or ClassVarReFw Like ReFwValue2 _
                        Or ClassVarReFw Like ReFwValue3) Then
                    ClassVarReFw = ReFwValueDefault
                End If
                ValueIsKnownReFw = True
            End If
            ' Runs on each read, even when the value is cached; when EvaluateTimer returns True
            ' the cache is reset to the default, so a value set in memory only lasts until the
            ' timer reports it done.
            If EvaluateTimer(ReFwTimer, ReFwIDString, ClassVarReFw) Then
                ClassVarReFw = ReFwValueDefault
            End If
            ReFw = ClassVarReFw
        End Get
        Set(Value As String)
            ' Only the three listed values are taken; anything else is ignored without a write or
            ' an error.
            Select Case Value
                Case ReFwValue1, ReFwValue2, ReFwValue3
                    ' When SettingMayBeUpdatedInReg refuses, nothing is written; SetTimer starts
                    ' ReFwTimer instead, and the new value lives only in the cache until the
                    ' getter's EvaluateTimer check resets it.
                    If SettingMayBeUpdatedInReg(Value, ReFwValueDefault, ReFwIDString) Then
                        UpdateSetting(ReFwIDString, ReFwValueDefault, Value)
                    Else
                        SetTimer(ReFwTimer)
                    End If
                    ' Done in both branches, so the caller sees the new value immediately whether
                    ' or not it was stored.
                    ClassVarReFw = Value
                    ValueIsKnownReFw = True
            End Select
        End Set
    End Property
    ''' <summary>
    ''' The default handed to GetOverridingUserSetting is built in two stages: first the SETTINGS
    ''' section of mailtofile.ini in the application's base directory, then RootCorrValueDefault if
    ''' the INI gives nothing, so a user setting still wins over both.
    ''' </summary>
    Public Property RootCorr As String
        Get
            If Not ValueIsKnownRootCorr Then
                ' The INI path is the directory returned by M2FLib.GetDir for the application base
                ' directory joined with mailtofile.ini; an empty result is the signal to use the
                ' built-in default.
                Dim ReeelValueDefault As String = INIRegistryLib.GetINIFileValue(M2FLib.GetDir(System.AppDomain.CurrentDomain.BaseDirectory) & "mailtofile.ini", "SETTINGS", RootCorrIDString, "")
                If ReeelValueDefault = "" Then
                    ReeelValueDefault = RootCorrValueDefault
                End If
                ClassVarRootCorr = GetOverridingUserSetting(StrRegAppName, StrRegSection, RootCorrIDString, ReeelValueDefault)
                ' An empty pattern with Like matches only empty text, so the flag stays False when
                ' the result is empty and the INI file and setting are consulted again on the next
                ' read. Example: with no INI entry, an empty Documents path and no user setting,
                ' every Get repeats the lookup and returns empty.
                ValueIsKnownRootCorr = Not (ClassVarRootCorr Like "")
            End If
            RootCorr = ClassVarRootCorr
        End Get
        Set(Value As String)
            ' The setter passes RootCorrValueDefault, not the INI value, as the default to
            ' UpdateSetting.
            UpdateSetting(RootCorrIDString, RootCorrValueDefault, Value)
            ClassVarRootCorr = Value
            ValueIsKnownRootCorr = True
        End Set
    End Property
    ''' <summary>
    ''' Uses the Personal special folder only; unlike the two other root defaults, no OneDrive
    ''' folder is tried first.
    ''' </summary>
    Public ReadOnly Property RootCorrValueDefault As String
        Get
            If Not ValueIsKnownRootCorrValueDefault Then
                ClassVarRootCorrValueDefault = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                ' Cached only when non-empty, so an empty folder path is looked up again on each
                ' read.
                ValueIsKnownRootCorrValueDefault = Not (ClassVarRootCorrValueDefault Like "")
            End If
            RootCorrValueDefault = ClassVarRootCorrValueDefault
        End Get
    End Property

    ''' <summary>
    ''' Same INI, then default, then user setting chain as RootCorr.
    ''' </summary>
    Public Property RootKlPr As String
        Get
            If Not ValueIsKnownRootKlPr Then
                ' The INI file and the user setting are both read under RootKlPrIDString, the
                ' same key the setter writes.
                Dim ReeelValueDefault As String = INIRegistryLib.GetINIFileValue(M2FLib.GetDir(System.AppDomain.CurrentDomain.BaseDirectory) & "mailtofile.ini", "SETTINGS", RootKlPrIDString, "")
                If ReeelValueDefault = "" Then
                    'Omdat M2F gedeployed is heeft het efeectief geen schrijftoegang onder C:\Program Files (x86)
                    ReeelValueDefault = RootKlPrValueDefault
                End If
                ClassVarRootKlPr = GetOverridingUserSetting(StrRegAppName, StrRegSection, RootKlPrIDString, ReeelValueDefault)
                ' Unlike RootCorr and RootFldr, the flag is raised even when the result is empty,
                ' so an empty value is cached and not reread.
                ValueIsKnownRootKlPr = True
            End If
            RootKlPr = ClassVarRootKlPr
        End Get
        Set(Value As String)
            UpdateSetting(RootKlPrIDString, RootKlPrValueDefault, Value)
            ClassVarRootKlPr = Value
            ValueIsKnownRootKlPr = True
        End Set
    End Property
    ''' <summary>
    ''' Prefers PublicValues.pOneDriveFolder and falls back to the Personal folder only when that is
    ''' empty. Example: pOneDriveFolder is empty, so the Documents path becomes the default; if that
    ''' is empty too, the flag stays False and the next Get tries again.
    ''' </summary>
    Public ReadOnly Property RootKlPrValueDefault As String
        Get
            Try
                If Not ValueIsKnownRootKlPrValueDefault Then
                    ClassVarRootKlPrValueDefault = PublicValues.pOneDriveFolder
                    If ClassVarRootKlPrValueDefault = "" Then
                        ClassVarRootKlPrValueDefault = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                    End If
                    ValueIsKnownRootKlPrValueDefault = Not (ClassVarRootKlPrValueDefault Like "")
                End If

                RootKlPrValueDefault = ClassVarRootKlPrValueDefault
            Catch ex As Exception
                PublicValues.Logger.ErrorR("Property RootKlPrValueDefault: " & ex.Message, ex.HResult)
                RootKlPrValueDefault = ClassVarRootKlPrValueDefault
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same INI, then default, then user setting chain as RootCorr, with the OneDrive-first default
    ''' from RootFldrValueDefault.
    ''' </summary>
    Public Property RootFldr As String
        Get
            If Not ValueIsKnownRootFldr Then
                Dim ReeelValueDefault As String = INIRegistryLib.GetINIFileValue(M2FLib.GetDir(System.AppDomain.CurrentDomain.BaseDirectory) & "mailtofile.ini", "SETTINGS", RootFldrIDString, "")
                If ReeelValueDefault = "" Then
                    'Omdat M2F gedeployed is heeft het efeectief geen schrijftoegang onder C:\Program Files (x86)
                    ReeelValueDefault = RootFldrValueDefault
                End If
                ClassVarRootFldr = GetOverridingUserSetting(StrRegAppName, StrRegSection, RootFldrIDString, ReeelValueDefault)
                ' Cached only for non-empty results, matching RootCorr.
                ValueIsKnownRootFldr = Not (ClassVarRootFldr Like "")
            End If
            RootFldr = ClassVarRootFldr
        End Get
        Set(Value As String)
            UpdateSetting(RootFldrIDString, RootFldrValueDefault, Value)
            ClassVarRootFldr = Value
            ValueIsKnownRootFldr = True
        End Set
    End Property
    ''' <summary>
    ''' Prefers PublicValues.pOneDriveFolder, then the Personal folder, with the same logging
    ''' fallback on exceptions as RootKlPrValueDefault.
    ''' </summary>
    Public ReadOnly Property RootFldrValueDefault As String
        Get
            Try
                If Not ValueIsKnownRootFldrValueDefault Then
                    ClassVarRootFldrValueDefault = PublicValues.pOneDriveFolder
                    If ClassVarRootFldrValueDefault = "" Then
                        ClassVarRootFldrValueDefault = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                    End If
                    ValueIsKnownRootFldrValueDefault = Not (ClassVarRootFldrValueDefault Like "")
                End If
                RootFldrValueDefault = ClassVarRootFldrValueDefault
            Catch ex As Exception
                PublicValues.Logger.ErrorR("Property RootFldrValueDefault: " & ex.Message, ex.HResult)
                RootFldrValueDefault = ClassVarRootFldrValueDefault
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Integer-typed property whose stored form is the Boolean text of the value, while the cache
    ''' keeps the integer that was passed in.
    ''' </summary>
    Public Property Inkorten As Integer
        Get
            If Not ValueIsKnownInkorten Then
                ' The setting comes back as text and is assigned to the Integer field, so VB's
                ' implicit conversion applies here.
                ClassVarInkorten = GetOverridingUserSetting(StrRegAppName, StrRegSection, InkortenIDString, InkortenValueDefault)
                ValueIsKnownInkorten = True
            End If
            Inkorten = ClassVarInkorten
        End Get
        Set(Value As Integer)
            ' The integer is turned into Boolean text by LongToBool, and only if that text equals
            ' InkortenValue1 or InkortenValue2 is it written; the Boolean text, not the number, is
            ' what UpdateSetting receives.
            Select Case LongToBool(Value).ToString
                Case InkortenValue1, InkortenValue2
                    UpdateSetting(InkortenIDString, InkortenValueDefault, LongToBool(Value).ToString)
                    ClassVarInkorten = Value
                    ValueIsKnownInkorten = True
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Same integer-to-Boolean-text storage and guard as Inkorten, under its own key.
    ''' </summary>
    Public Property JaNeeVraag As Integer
        Get
            If Not ValueIsKnownJaNeeVraag Then
                ClassVarJaNeeVraag = GetOverridingUserSetting(StrRegAppName, StrRegSection, JaNeeVraagIDString, JaNeeVraagValueDefault)
                ValueIsKnownJaNeeVraag = True
            End If
            JaNeeVraag = ClassVarJaNeeVraag
        End Get
        Set(Value As Integer)
            Select Case LongToBool(Value).ToString
                Case JaNeeVraagValue1, JaNeeVraagValue2
                    UpdateSetting(JaNeeVraagIDString, JaNeeVraagValueDefault, LongToBool(Value).ToString)
                    ClassVarJaNeeVraag = Value
                    ValueIsKnownJaNeeVraag = True
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Read-only view of the value; writes to it go through the MidDirKlValueDefault setter.
    ''' </summary>
    Public ReadOnly Property MidDirKlValue As String
        Get
            If Not ValueIsKnownMidDirKl Then
                ClassVarMidDirKl = GetOverridingUserSetting(StrRegAppName, StrRegSection, MidDirKlIDString, MidDirKlValueDefault)
                ValueIsKnownMidDirKl = True
            End If
            MidDirKlValue = ClassVarMidDirKl
        End Get
    End Property
    ''' <summary>
    ''' The getter always returns empty text and only raises its own flag; the setter writes the
    ''' actual MidDirKl setting with an empty default and refreshes the cache that MidDirKlValue
    ''' reads, so setting this property changes MidDirKlValue, not the default.
    ''' </summary>
    Public Property MidDirKlValueDefault As String
        Get
            MidDirKlValueDefault = ""
            ValueIsKnownMidDirKlValueDefault = True
        End Get
        Set(Value As String)
            UpdateSetting(MidDirKlIDString, "", Value)
            ClassVarMidDirKl = Value
            ValueIsKnownMidDirKl = True
        End Set
    End Property
    ''' <summary>
    ''' Read-only view; written through the MidDirCrValueDefault setter, as with MidDirKl.
    ''' </summary>
    Public ReadOnly Property MidDirCrValue As String
        Get
            If Not ValueIsKnownMidDirCr Then
                ClassVarMidDirCr = GetOverridingUserSetting(StrRegAppName, StrRegSection, MidDirCrIDString, MidDirCrValueDefault)
                ValueIsKnownMidDirCr = True
            End If
            MidDirCrValue = ClassVarMidDirCr
        End Get
    End Property
    ''' <summary>
    ''' Mirrors MidDirKlValueDefault: returns empty text on Get, but Set stores and caches the
    ''' MidDirCr value itself.
    ''' </summary>
    Public Property MidDirCrValueDefault As String
        Get
            MidDirCrValueDefault = ""
            ValueIsKnownMidDirCrValueDefault = True
        End Get
        Set(Value As String)
            UpdateSetting(MidDirCrIDString, "", Value)
            ClassVarMidDirCr = Value
            ValueIsKnownMidDirCr = True
        End Set
    End Property
    ''' <summary>
    ''' Read-only and cached once; no setter here changes the cache, so after the first read a
    ''' changed stored value is not seen by this instance.
    ''' </summary>
    Public ReadOnly Property KlPrFldrTekstvakValue As String
        Get
            If Not ValueIsKnownKlPrFldrTekstvak Then
                ClassVarKlPrFldrTekstvak = GetOverridingUserSetting(StrRegAppName, StrRegSection, KlPrFldrTekstvakIDString, KlPrFldrTekstvakValueDefault)
                ValueIsKnownKlPrFldrTekstvak = True
            End If
            KlPrFldrTekstvakValue = ClassVarKlPrFldrTekstvak
        End Get
    End Property
    ''' <summary>
    ''' The default is the text "False", not a Boolean, so callers compare or convert the string.
    ''' </summary>
    Public ReadOnly Property KlPrFldrTekstvakValueDefault As String
        Get
            KlPrFldrTekstvakValueDefault = "False"
            ValueIsKnownKlPrFldrTekstvakValueDefault = True
        End Get
    End Property
    '2010-08-29
    Public Property ActionOnSend As Boolean
        Get
            ' Boolean setting with the same in-memory timer path as ReFw.
            If Not ValueIsKnownActionOnSend Then
                ' The stored text is converted by MyCBool, which is also given
                ' ActionOnSendValueDefault.
                ClassVarActionOnSend = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, ActionOnSendIDString, ActionOnSendValueDefault), ActionOnSendValueDefault)
                ValueIsKnownActionOnSend = True
            End If
            ' Checked on every read; the cached Boolean is passed as text through Bool2String, and
            ' a True result from EvaluateTimer puts the default back in the cache.
            If EvaluateTimer(ActionOnSendTimer, ActionOnSendIDString, Bool2String(ClassVarActionOnSend)) Then
                ClassVarActionOnSend = ActionOnSendValueDefault
            End If
            ActionOnSend = ClassVarActionOnSend
        End Get
        Set(Value As Boolean)
            ' The Boolean is run through LongToBool and compared as text against
            ' ActionOnSendValue1 and ActionOnSendValue2; other results are ignored without a
            ' write.
            Select Case LongToBool(Value).ToString
                Case ActionOnSendValue1, ActionOnSendValue2
                    ' If the registry write is not allowed, only ActionOnSendTimer is started, and
                    ' the value lasts in memory until EvaluateTimer in the getter reports the
                    ' timer done.
                    If SettingMayBeUpdatedInReg(Value, ActionOnSendValueDefault, ActionOnSendIDString) Then
                        UpdateSetting(ActionOnSendIDString, ActionOnSendValueDefault, LongToBool(Value).ToString)
                    Else
                        SetTimer(ActionOnSendTimer)
                    End If
                    ' The cache gets the Boolean text from LongToBool, converted back on
                    ' assignment to the field; this happens in both branches.
                    ClassVarActionOnSend = LongToBool(Value).ToString
                    ValueIsKnownActionOnSend = True
            End Select
        End Set
    End Property
#End Region 'Type settings

End Class
