' Exposes a set of per-user options as properties of IReg, each backed by a cached field and a
' flag that records whether the field has been loaded. A getter reads the stored text through
' GetOverridingUserSetting only once, converts it to the property type (Boolean options go through
' MyCBool), caches it and sets the flag, so later reads never touch the store. A setter writes
' through UpdateSetting or UpdateUserSetting first and only then refreshes the field and flag, so
' the cache follows what was written. Boolean setters act only when the converted text matches one
' of two accepted constants, and otherwise do nothing.
Imports M2FRoutines

Partial Public Class IReg

#Region "DateInFilename"
  ''' <summary>
  ''' Boolean option with lazy loading. Its field and flag are used only by this getter and setter,
  ''' so once the flag is True a change made to the store by other code is not seen by this
  ''' instance.
  ''' </summary>
  Public Property DateInFilename() As Boolean
    Get
      ' The flag, not the field, decides whether to read, because a cached False is a real value
      ' and the field alone could not tell loaded from not loaded.
      If ValueIsKnownDateInFilename = False Then
        ' The default is passed twice: once to the lookup, for a missing entry, and once to
        ' MyCBool, together with the text it converts.
        ClassVarDateInFilename = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, DateInFilenameIDString, DateInFilenameValueDefault), DateInFilenameValueDefault)
        ' The flag is set only after the lookup and conversion have finished, so if either throws,
        ' the flag stays False and the next read tries again.
        ValueIsKnownDateInFilename = True
      End If
      ' Assigning to the property name sets the return value. On a second read this is the only
      ' step that runs, and it returns the cached field without a lookup.
      DateInFilename = ClassVarDateInFilename
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ' The Boolean is turned into text so it can be compared with the two accepted constants and
      ' written in the same stored form.
      ValueInString = Conversions.LongToBool(ValueIn).ToString
      ' There is no Case Else, so text that matches neither constant writes nothing and leaves the
      ' field and flag as they were. A later read then returns the old cached value or triggers
      ' the lazy lookup.
      Select Case ValueInString
        Case DateInFilenameValue1, DateInFilenameValue2
          ' The store is written before the cache. If UpdateSetting throws, the field and flag
          ' keep their previous state.
          UpdateSetting(DateInFilenameIDString, DateInFilenameValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarDateInFilename = ValueIn
          ' Setting the flag here means a read right after a write returns ValueIn without a
          ' lookup.
          ValueIsKnownDateInFilename = True
      End Select

    End Set
  End Property
#End Region

#Region "TOSeen"
  ''' <summary>
  ''' Same lazy read and guarded write as DateInFilename, with its own ID, default, accepted
  ''' constants, field and flag.
  ''' </summary>
  Public Property TOSeen() As Boolean
    Get
      If ValueIsKnownTOSeen = False Then
        ClassVarTOSeen = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, TOSeenIDString, TOSeenValueDefault), TOSeenValueDefault)
        ValueIsKnownTOSeen = True
      End If
      TOSeen = ClassVarTOSeen
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        ' Only these two constants let a write through; any other text is ignored silently, with
        ' no error.
        Case TOSeenValue1, TOSeenValue2
          UpdateSetting(TOSeenIDString, TOSeenValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarTOSeen = ValueIn
          ValueIsKnownTOSeen = True
      End Select

    End Set
  End Property
#End Region

#Region "Tip"
  ''' <summary>
  ''' Read-only Short option: with no setter, this class never writes it, and the lookup result is
  ''' cached with no MyCBool step.
  ''' </summary>
  Public ReadOnly Property Tip() As Short
    Get
      If ValueIsKnownTip = False Then
        ' The lookup result goes straight into ClassVarTip. If that assignment throws, the flag
        ' stays False and the next read repeats the lookup.
        ClassVarTip = Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, TipIDString, TipValueDefault)
        ValueIsKnownTip = True
      End If
      Tip = ClassVarTip
    End Get
  End Property
#End Region

#Region "DateFirst"
  ''' <summary>
  ''' Boolean option following the same pattern, cached separately from every other option here.
  ''' </summary>
  Public Property DateFirst() As Boolean
    Get
      If ValueIsKnownDateFirst = False Then
        ' As in the other Boolean getters, a failure in the lookup or in MyCBool leaves the flag
        ' False, so the value is read again on the next access.
        ClassVarDateFirst = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, DateFirstIDString, DateFirstValueDefault), DateFirstValueDefault)
        ValueIsKnownDateFirst = True
      End If
      DateFirst = ClassVarDateFirst
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case DateFirstValue1, DateFirstValue2
          UpdateSetting(DateFirstIDString, DateFirstValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarDateFirst = ValueIn
          ValueIsKnownDateFirst = True
      End Select

    End Set
  End Property
#End Region

#Region "NoDefaultDir"
  ''' <summary>
  ''' Boolean option with the same lazy read and the same two-constant write check.
  ''' </summary>
  Public Property NoDefaultDir() As Boolean
    Get
      If ValueIsKnownNoDefaultDir = False Then
        ClassVarNoDefaultDir = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, NoDefaultDirIDString, NoDefaultDirValueDefault), NoDefaultDirValueDefault)
        ValueIsKnownNoDefaultDir = True
      End If
      NoDefaultDir = ClassVarNoDefaultDir
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        ' A match with either constant writes the text form of ValueIn, not the constant that
        ' matched.
        Case NoDefaultDirValue1, NoDefaultDirValue2
          UpdateSetting(NoDefaultDirIDString, NoDefaultDirValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarNoDefaultDir = ValueIn
          ValueIsKnownNoDefaultDir = True
      End Select

    End Set
  End Property
#End Region

#Region "NoSuggestionDir"
  ''' <summary>
  ''' Boolean option with the same pattern. Its field and flag are separate from NoDefaultDir, so
  ''' writing one leaves the other's cache alone.
  ''' </summary>
  Public Property NoSuggestionDir() As Boolean
    Get
      If ValueIsKnownNoSuggestionDir = False Then
        ClassVarNoSuggestionDir = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, NoSuggestionDirIDString, NoSuggestionDirValueDefault), NoSuggestionDirValueDefault)
        ValueIsKnownNoSuggestionDir = True
      End If
      NoSuggestionDir = ClassVarNoSuggestionDir
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case NoSuggestionDirValue1, NoSuggestionDirValue2
          UpdateSetting(NoSuggestionDirIDString, NoSuggestionDirValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarNoSuggestionDir = ValueIn
          ValueIsKnownNoSuggestionDir = True
      End Select

    End Set
  End Property
#End Region

#Region "MaxSubLength"
  ''' <summary>
  ''' Integer option whose setter has no accepted-value check, so every Integer is written and
  ''' cached.
  ''' </summary>
  Public Property MaxSubLength() As Integer
    Get
      If ValueIsKnownMaxSubLength = False Then
        ClassVarMaxSubLength = Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, MaxSubLengthIDString, MaxSubLengthValueDefault)
        ValueIsKnownMaxSubLength = True
      End If
      MaxSubLength = ClassVarMaxSubLength
    End Get
    Set(ValueIn As Integer)

      ' The stored form is ValueIn.ToString. For example, setting 40 writes "40" under
      ' MaxSubLengthIDString, caches 40 and sets the flag, so the next get returns 40 without a
      ' lookup.
      UpdateSetting(MaxSubLengthIDString, MaxSubLengthValueDefault, ValueIn.ToString)
      ClassVarMaxSubLength = ValueIn
      ValueIsKnownMaxSubLength = True

    End Set
  End Property
#End Region

#Region "RecoveryList"
  ''' <summary>
  ''' Unlike the other options here, this one reads with GetUserSetting from StrRegUserSection and
  ''' writes with UpdateUserSetting, so it bypasses the overriding lookup and uses a different
  ''' section.
  ''' </summary>
  Public Property RecoveryList() As String
    Get
      If ValueIsKnownRecoveryList = False Then
        ' GetUserSetting is called without Me, the same way as UpdateUserSetting below. The ID and
        ' default are the RecoveryList ones.
        ClassVarRecoveryList = GetUserSetting(StrRegAppName, StrRegUserSection, RecoveryListIDString, RecoveryListValueDefault)
        ValueIsKnownRecoveryList = True
      End If
      RecoveryList = ClassVarRecoveryList
    End Get
    Set(ValueIn As String)

      ' No check is made on ValueIn before it is passed on and cached.
      UpdateUserSetting(RecoveryListIDString, RecoveryListValueDefault, ValueIn)
      ClassVarRecoveryList = ValueIn
      ValueIsKnownRecoveryList = True

    End Set
  End Property
#End Region

#Region "SecurityScripting"
  ''' <summary>
  ''' Boolean option with the same lazy read, cache and two-constant write check.
  ''' </summary>
  Public Property SecurityScripting() As Boolean
    Get
      If ValueIsKnownSecurityScripting = False Then
        ClassVarSecurityScripting = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, SecurityScriptingIDString, SecurityScriptingValueDefault), SecurityScriptingValueDefault)
        ValueIsKnownSecurityScripting = True
      End If
      SecurityScripting = ClassVarSecurityScripting
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ' The same conversion is done again inside the matching Case for the value that is written,
      ' so the compared text and the stored text come from one call form.
      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case SecurityScriptingValue1, SecurityScriptingValue2
          UpdateSetting(SecurityScriptingIDString, SecurityScriptingValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarSecurityScripting = ValueIn
          ValueIsKnownSecurityScripting = True
      End Select

    End Set
  End Property
#End Region

#Region "SecurityExe"
  ''' <summary>
  ''' Boolean option with the same pattern, kept apart from SecurityScripting in its own field and
  ''' flag.
  ''' </summary>
  Public Property SecurityExe() As Boolean
    Get
      If ValueIsKnownSecurityExe = False Then
        ClassVarSecurityExe = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, SecurityExeIDString, SecurityExeValueDefault), SecurityExeValueDefault)
        ValueIsKnownSecurityExe = True
      End If
      SecurityExe = ClassVarSecurityExe
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case SecurityExeValue1, SecurityExeValue2
          ' As in every Boolean setter here, the write goes through UpdateSetting with this
          ' option's ID and default.
          UpdateSetting(SecurityExeIDString, SecurityExeValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarSecurityExe = ValueIn
          ValueIsKnownSecurityExe = True
      End Select

    End Set
  End Property
#End Region

#Region "RefDirUse"
  ''' <summary>
  ''' Boolean option read and written like the others, with its own cache.
  ''' </summary>
  Public Property RefDirUse() As Boolean
    Get
      If ValueIsKnownRefDirUse = False Then
        ClassVarRefDirUse = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, RefDirUseIDString, RefDirUseValueDefault), RefDirUseValueDefault)
        ValueIsKnownRefDirUse = True
      End If
      RefDirUse = ClassVarRefDirUse
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case RefDirUseValue1, RefDirUseValue2
          UpdateSetting(RefDirUseIDString, RefDirUseValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarRefDirUse = ValueIn
          ValueIsKnownRefDirUse = True
      End Select

    End Set
  End Property
#End Region

#Region "AutoEndSubdirUse"
  ''' <summary>
  ''' Boolean option with the same lazy read and guarded write.
  ''' </summary>
  Public Property AutoEndSubdirUse() As Boolean
    Get
      If ValueIsKnownAutoEndSubdirUse = False Then
        ClassVarAutoEndSubdirUse = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, AutoEndSubdirUseIDString, AutoEndSubdirUseValueDefault), AutoEndSubdirUseValueDefault)
        ValueIsKnownAutoEndSubdirUse = True
      End If
      AutoEndSubdirUse = ClassVarAutoEndSubdirUse
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case AutoEndSubdirUseValue1, AutoEndSubdirUseValue2
          UpdateSetting(AutoEndSubdirUseIDString, AutoEndSubdirUseValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarAutoEndSubdirUse = ValueIn
          ValueIsKnownAutoEndSubdirUse = True
      End Select

    End Set
  End Property
#End Region

#Region "AutoEndSubProjectdirUse"
  ''' <summary>
  ''' Boolean option following the same pattern. Its field and flag are separate from
  ''' AutoEndSubdirUse, so the two are never read or written together here.
  ''' </summary>
  Public Property AutoEndSubProjectdirUse() As Boolean
    Get
      If ValueIsKnownAutoEndSubProjectdirUse = False Then
        ClassVarAutoEndSubProjectdirUse = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, AutoEndSubProjectdirUseIDString, AutoEndSubProjectdirUseValueDefault), AutoEndSubProjectdirUseValueDefault)
        ValueIsKnownAutoEndSubProjectdirUse = True
      End If
      AutoEndSubProjectdirUse = ClassVarAutoEndSubProjectdirUse
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case AutoEndSubProjectdirUseValue1, AutoEndSubProjectdirUseValue2
          UpdateSetting(AutoEndSubProjectdirUseIDString, AutoEndSubProjectdirUseValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarAutoEndSubProjectdirUse = ValueIn
          ValueIsKnownAutoEndSubProjectdirUse = True
      End Select

    End Set
  End Property
#End Region

#Region "AddM2FInfo"
  ''' <summary>
  ''' Boolean option with the same lazy read and two-constant write check.
  ''' </summary>
  Public Property AddM2FInfo() As Boolean
    Get
      If ValueIsKnownAddM2FInfo = False Then
        ClassVarAddM2FInfo = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, AddM2FInfoIDString, AddM2FInfoValueDefault), AddM2FInfoValueDefault)
        ValueIsKnownAddM2FInfo = True
      End If
      AddM2FInfo = ClassVarAddM2FInfo
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case AddM2FInfoValue1, AddM2FInfoValue2
          UpdateSetting(AddM2FInfoIDString, AddM2FInfoValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarAddM2FInfo = ValueIn
          ValueIsKnownAddM2FInfo = True
      End Select

    End Set
  End Property
#End Region

#Region "RefRootDir"
  ''' <summary>
  ''' String option read through the overriding lookup and written without validation. The getter
  ''' returns the cached text exactly as it was loaded or set.
  ''' </summary>
  Public Property RefRootDir() As String
    Get
      If ValueIsKnownRefRootDir = False Then
        ClassVarRefRootDir = Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, RefRootDirIDString, RefRootDirValueDefault)
        ValueIsKnownRefRootDir = True
      End If
      RefRootDir = ClassVarRefRootDir
    End Get
    Set(ValueIn As String)
      ' Store first, cache second. A throw from UpdateSetting leaves the previous cached text in
      ' place.
      UpdateSetting(RefRootDirIDString, RefRootDirValueDefault, ValueIn)
      ClassVarRefRootDir = ValueIn
      ValueIsKnownRefRootDir = True
    End Set
  End Property
#End Region

#Region "RefRootSubdirLevel"
  ''' <summary>
  ''' Read-only Integer option. Once the flag is True, this instance keeps returning the value from
  ''' its first read, because no setter here can change the field.
  ''' </summary>
  Public ReadOnly Property RefRootSubdirLevel() As Integer
    Get
      If ValueIsKnownRefRootSubdirLevel = False Then
        ' The lookup result is assigned directly to the cache field, with no conversion step or
        ' fallback beyond the default passed to the lookup.
        ClassVarRefRootSubdirLevel = Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, RefRootSubdirLevelIDString, RefRootSubdirLevelValueDefault)
        ValueIsKnownRefRootSubdirLevel = True
      End If
      RefRootSubdirLevel = ClassVarRefRootSubdirLevel
    End Get
  End Property
#End Region

#Region "SubForPathIn"
  ''' <summary>
  ''' String option read and written like RefRootDir, with its own ID, default, field and flag.
  ''' </summary>
  Public Property SubForPathIn() As String
    Get
      If ValueIsKnownSubForPathIn = False Then
        ClassVarSubForPathIn = Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, SubForPathInIDString, SubForPathInValueDefault)
        ValueIsKnownSubForPathIn = True
      End If
      SubForPathIn = ClassVarSubForPathIn
    End Get
    Set(ValueIn As String)
      ' Any text, including Nothing, is passed on and cached unchanged.
      UpdateSetting(SubForPathInIDString, SubForPathInValueDefault, ValueIn)
      ClassVarSubForPathIn = ValueIn
      ValueIsKnownSubForPathIn = True
    End Set
  End Property
#End Region

#Region "SubForPathOut"
  ''' <summary>
  ''' String option with the same pattern. Its cache is independent of SubForPathIn, so setting one
  ''' does not refresh or clear the other.
  ''' </summary>
  Public Property SubForPathOut() As String
    Get
      If ValueIsKnownSubForPathOut = False Then
        ClassVarSubForPathOut = Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, SubForPathOutIDString, SubForPathOutValueDefault)
        ValueIsKnownSubForPathOut = True
      End If
      SubForPathOut = ClassVarSubForPathOut
    End Get
    Set(ValueIn As String)
      UpdateSetting(SubForPathOutIDString, SubForPathOutValueDefault, ValueIn)
      ClassVarSubForPathOut = ValueIn
      ValueIsKnownSubForPathOut = True
    End Set
  End Property
#End Region

#Region "AlsoSaveAs"
  ''' <summary>
  ''' Boolean option with the same lazy read and two-constant write check.
  ''' </summary>
  Public Property AlsoSaveAs() As Boolean
    Get
      If ValueIsKnownAlsoSaveAs = False Then
        ClassVarAlsoSaveAs = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, AlsoSaveAsIDString, AlsoSaveAsValueDefault), AlsoSaveAsValueDefault)
        ValueIsKnownAlsoSaveAs = True
      End If
      AlsoSaveAs = ClassVarAlsoSaveAs
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case AlsoSaveAsValue1, AlsoSaveAsValue2
          UpdateSetting(AlsoSaveAsIDString, AlsoSaveAsValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarAlsoSaveAs = ValueIn
          ValueIsKnownAlsoSaveAs = True
      End Select

    End Set
  End Property
#End Region

#Region "SaveAtt"
  ''' <summary>
  ''' Boolean option with the same pattern and its own cache.
  ''' </summary>
  Public Property SaveAtt() As Boolean
    Get
      If ValueIsKnownSaveAtt = False Then
        ClassVarSaveAtt = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, SaveAttIDString, SaveAttValueDefault), SaveAttValueDefault)
        ValueIsKnownSaveAtt = True
      End If
      SaveAtt = ClassVarSaveAtt
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case SaveAttValue1, SaveAttValue2
          UpdateSetting(SaveAttIDString, SaveAttValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarSaveAtt = ValueIn
          ValueIsKnownSaveAtt = True
      End Select

    End Set
  End Property
#End Region

#Region "SaveAttParent"
  ''' <summary>
  ''' Boolean option with the same pattern. It is cached apart from SaveAtt, so each is loaded on
  ''' its own first read.
  ''' </summary>
  Public Property SaveAttParent() As Boolean
    Get
      If ValueIsKnownSaveAttParent = False Then
        ClassVarSaveAttParent = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, SaveAttParentIDString, SaveAttParentValueDefault), SaveAttParentValueDefault)
        ValueIsKnownSaveAttParent = True
      End If
      SaveAttParent = ClassVarSaveAttParent
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case SaveAttParentValue1, SaveAttParentValue2
          UpdateSetting(SaveAttParentIDString, SaveAttParentValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarSaveAttParent = ValueIn
          ValueIsKnownSaveAttParent = True
      End Select

    End Set
  End Property
#End Region

#Region "PrintMailYN"
  ''' <summary>
  ''' Boolean option read through MyCBool and written only when its text matches one of its two
  ''' constants.
  ''' </summary>
  Public Property PrintMailYN() As Boolean
    Get
      If ValueIsKnownPrintMailYN = False Then
        ClassVarPrintMailYN = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, PrintMailYNIDString, PrintMailYNValueDefault), PrintMailYNValueDefault)
        ValueIsKnownPrintMailYN = True
      End If
      PrintMailYN = ClassVarPrintMailYN
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case PrintMailYNValue1, PrintMailYNValue2
          UpdateSetting(PrintMailYNIDString, PrintMailYNValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarPrintMailYN = ValueIn
          ValueIsKnownPrintMailYN = True
      End Select

    End Set
  End Property
#End Region

#Region "PrintParentYN"
  ''' <summary>
  ''' Boolean option with the same pattern. Its cache is separate from PrintMailYN.
  ''' </summary>
  Public Property PrintParentYN() As Boolean
    Get
      If ValueIsKnownPrintParentYN = False Then
        ClassVarPrintParentYN = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, PrintParentYNIDString, PrintParentYNValueDefault), PrintParentYNValueDefault)
        ValueIsKnownPrintParentYN = True
      End If
      PrintParentYN = ClassVarPrintParentYN
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case PrintParentYNValue1, PrintParentYNValue2
          UpdateSetting(PrintParentYNIDString, PrintParentYNValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarPrintParentYN = ValueIn
          ValueIsKnownPrintParentYN = True
      End Select

    End Set
  End Property
#End Region

#Region "ShowLanguage"
  ''' <summary>
  ''' Boolean option with the same lazy read and guarded write.
  ''' </summary>
  Public Property ShowLanguage() As Boolean
    Get
      If ValueIsKnownShowLanguage = False Then
        ClassVarShowLanguage = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, ShowLanguageIDString, ShowLanguageValueDefault), ShowLanguageValueDefault)
        ValueIsKnownShowLanguage = True
      End If
      ShowLanguage = ClassVarShowLanguage
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case ShowLanguageValue1, ShowLanguageValue2
          UpdateSetting(ShowLanguageIDString, ShowLanguageValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarShowLanguage = ValueIn
          ValueIsKnownShowLanguage = True
      End Select

    End Set
  End Property
#End Region

#Region "ShowAtt"
  ''' <summary>
  ''' Boolean option with the same pattern as the other Boolean options here.
  ''' </summary>
  Public Property ShowAtt() As Boolean
    Get
      If ValueIsKnownShowAtt = False Then
        ClassVarShowAtt = MyCBool(Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, ShowAttIDString, ShowAttValueDefault), ShowAttValueDefault)
        ValueIsKnownShowAtt = True
      End If
      ShowAtt = ClassVarShowAtt
    End Get
    Set(ValueIn As Boolean)
      Dim ValueInString As String

      ValueInString = Conversions.LongToBool(ValueIn).ToString
      Select Case ValueInString
        Case ShowAttValue1, ShowAttValue2
          UpdateSetting(ShowAttIDString, ShowAttValueDefault, Conversions.LongToBool(ValueIn).ToString)
          ClassVarShowAtt = ValueIn
          ValueIsKnownShowAtt = True
      End Select

    End Set
  End Property
#End Region

#Region "LblCorr"
  ''' <summary>
  ''' String option read through the overriding lookup and written without any check. After a set,
  ''' the getter returns ValueIn from the cache.
  ''' </summary>
  Public Property LblCorr() As String
    Get
      If ValueIsKnownLblCorr = False Then
        ClassVarLblCorr = Me.GetOverridingUserSetting(StrRegAppName, StrRegSection, LblCorrIDString, LblCorrValueDefault)
        ValueIsKnownLblCorr = True
      End If
      LblCorr = ClassVarLblCorr
    End Get
    Set(ValueIn As String)
      ' Same write order as the other string options: store, then field, then flag.
      UpdateSetting(LblCorrIDString, LblCorrValueDefault, ValueIn)
      ClassVarLblCorr = ValueIn
      ValueIsKnownLblCorr = True
    End Set
  End Property
#End Region

End Class
