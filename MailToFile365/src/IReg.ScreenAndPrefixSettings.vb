' Lazily loads, caches and saves the MailToFile settings held by the partial class IReg. Most
' properties read their value once through GetOverridingUserSetting, keep it in a ClassVar field
' and set a ValueIsKnown flag so later reads skip storage. Most setters write through
' UpdateSetting, which stores a per-user value only when it differs from the company-level value,
' and then refresh the cache. Application and section names become INIRegistryLib.M2FRegType
' values through GetRegType or GetM2FRegKey, which fall back to MailToFile_SETTINGS. A shared
' GeneralTimer stays at a year-100 sentinel until SetTimer starts it, and TimeIsUp and
' EvaluateTimer read it.
Imports Microsoft.Win32

Partial Public Class IReg

#Region " General "

  ''' <summary>
  ''' The string settings share one pattern. The first Get reads StrRegSection through
  ''' GetOverridingUserSetting, which returns the default on any read error, and caches the result.
  ''' Set writes through UpdateSetting and then fills the cache, so the next Get needs no storage
  ''' read.
  ''' </summary>
  Public Property LblKlPr() As String
    Get
      If Not ValueIsKnownLblKlPr Then
        ClassVarLblKlPr = GetOverridingUserSetting(StrRegAppName, StrRegSection, LblKlPrIDString, LblKlPrValueDefault)
        ValueIsKnownLblKlPr = True
      End If
      LblKlPr = ClassVarLblKlPr
    End Get
    Set(value As String)
      UpdateSetting(LblKlPrIDString, LblKlPrValueDefault, value)
      ClassVarLblKlPr = value
      ValueIsKnownLblKlPr = True
    End Set
  End Property


  Public Property LblFldr() As String
    Get
      If Not ValueIsKnownLblFldr Then
        ClassVarLblFldr = GetOverridingUserSetting(StrRegAppName, StrRegSection, LblFldrIDString, LblFldrValueDefault)
        ValueIsKnownLblFldr = True
      End If
      LblFldr = ClassVarLblFldr
    End Get
    Set(value As String)
      UpdateSetting(LblFldrIDString, LblFldrValueDefault, value)
      ClassVarLblFldr = value
      ValueIsKnownLblFldr = True
    End Set
  End Property


  Public Property SSHght() As Integer
    Get
      If Not ValueIsKnownSSHght Then
        ' CInt raises InvalidCastException when the stored text is not numeric. The catch in
        ' GetOverridingUserSetting surrounds only the read, not this conversion, so the exception
        ' reaches the caller.
        ClassVarSSHght = CInt(GetOverridingUserSetting(StrRegAppName, StrRegSection, SSHghtIDString, SSHghtValueDefault))
        ValueIsKnownSSHght = True
      End If
      SSHght = ClassVarSSHght
    End Get
    Set(value As Integer)
      ' Only the two accepted heights are written, as text that the getter reads back with
      ' CInt; any other value leaves both storage and cache unchanged.
      Select Case value.ToString()
        Case SSHghtValue1, SSHghtValue2
          UpdateSetting(SSHghtIDString, SSHghtValueDefault, value.ToString())
          ClassVarSSHght = value
          ValueIsKnownSSHght = True
      End Select
    End Set
  End Property


  Public Property FileOpenActivate() As Boolean
    Get
      If Not ValueIsKnownFileOpenActivate Then
        ' MyCBool turns the stored text into a Boolean and is passed the default text as its
        ' second argument.
        ClassVarFileOpenActivate = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, FileOpenActivateIDString, FileOpenActivateValueDefault), FileOpenActivateValueDefault)
        ValueIsKnownFileOpenActivate = True
      End If
      FileOpenActivate = ClassVarFileOpenActivate
    End Get
    Set(value As Boolean)
      ' The value's text form from Conversions.LongToBool is stored only when it matches
      ' FileOpenActivateValue1 or FileOpenActivateValue2. Any other text leaves storage, cache and
      ' flag unchanged. The two Boolean setters below follow the same rule.
      Select Case Conversions.LongToBool(value).ToString()
        Case FileOpenActivateValue1, FileOpenActivateValue2
          UpdateSetting(FileOpenActivateIDString, FileOpenActivateValueDefault, Conversions.LongToBool(value).ToString())
          ClassVarFileOpenActivate = value
          ValueIsKnownFileOpenActivate = True
      End Select
    End Set
  End Property


  Public Property FileOpenExtended() As Boolean
    Get
      If Not ValueIsKnownFileOpenExtended Then
        ClassVarFileOpenExtended = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, FileOpenExtendedIDString, FileOpenExtendedValueDefault), FileOpenExtendedValueDefault)
        ValueIsKnownFileOpenExtended = True
      End If
      FileOpenExtended = ClassVarFileOpenExtended
    End Get
    Set(value As Boolean)
      Select Case Conversions.LongToBool(value).ToString()
        Case FileOpenExtendedValue1, FileOpenExtendedValue2
          UpdateSetting(FileOpenExtendedIDString, FileOpenExtendedValueDefault, Conversions.LongToBool(value).ToString())
          ClassVarFileOpenExtended = value
          ValueIsKnownFileOpenExtended = True
      End Select
    End Set
  End Property


  Public Property DisableItemCloseEvt() As Boolean
    Get
      If Not ValueIsKnownDisableItemCloseEvt Then
        ClassVarDisableItemCloseEvt = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, DisableItemCloseEvtIDString, DisableItemCloseEvtValueDefault), DisableItemCloseEvtValueDefault)
        ValueIsKnownDisableItemCloseEvt = True
      End If
      DisableItemCloseEvt = ClassVarDisableItemCloseEvt
    End Get
    Set(value As Boolean)
      Select Case Conversions.LongToBool(value).ToString()
        Case DisableItemCloseEvtValue1, DisableItemCloseEvtValue2
          UpdateSetting(DisableItemCloseEvtIDString, DisableItemCloseEvtValueDefault, Conversions.LongToBool(value).ToString())
          ClassVarDisableItemCloseEvt = value
          ValueIsKnownDisableItemCloseEvt = True
      End Select
    End Set
  End Property


  ''' <summary>
  ''' This setting lives in StrRegUserSection. It is read with GetUserSetting, which maps only the
  ''' section name, and written with UpdateUserSetting. No company-level comparison applies, so
  ''' every Set stores the value.
  ''' </summary>
  Public Property MaxReceivers() As Integer
    Get
      If Not ValueIsKnownMaxReceivers Then
        ClassVarMaxReceivers = CInt(GetUserSetting(StrRegAppName, StrRegUserSection, MaxReceiversIDString, MaxReceiversValueDefault))
        ValueIsKnownMaxReceivers = True
      End If
      MaxReceivers = ClassVarMaxReceivers
    End Get
    Set(value As Integer)
      UpdateUserSetting(MaxReceiversIDString, MaxReceiversValueDefault, value.ToString())
      ClassVarMaxReceivers = value
      ValueIsKnownMaxReceivers = True
    End Set
  End Property


  Public Property UsePrefix() As Boolean
    Get
      If Not ValueIsKnownUsePrefix Then
        ClassVarUsePrefix = MyCBool(GetOverridingUserSetting(StrRegAppName, StrRegSection, UsePrefixIDString, UsePrefixValueDefault), UsePrefixValueDefault)
        ValueIsKnownUsePrefix = True
      End If
      UsePrefix = ClassVarUsePrefix
    End Get
    Set(value As Boolean)
      Select Case Conversions.LongToBool(value).ToString()
        Case UsePrefixValue1, UsePrefixValue2
          UpdateSetting(UsePrefixIDString, UsePrefixValueDefault, Conversions.LongToBool(value).ToString())
          ' Only the cache is updated here; ValueIsKnownUsePrefix keeps its state. If the getter
          ' has not yet run, the next read still loads from storage and replaces this cached
          ' value.
          ClassVarUsePrefix = value
      End Select
    End Set
  End Property


  Public Property PrefixDate() As String
    Get
      If Not ValueIsKnownPrefixDate Then
        ClassVarPrefixDate = GetOverridingUserSetting(StrRegAppName, StrRegSection, PrefixDateIDString, PrefixDateValueDefault)
        ValueIsKnownPrefixDate = True
      End If
      PrefixDate = ClassVarPrefixDate
    End Get
    Set(value As String)
      UpdateSetting(PrefixDateIDString, PrefixDateValueDefault, value)
      ClassVarPrefixDate = value
      ValueIsKnownPrefixDate = True
    End Set
  End Property


  ''' <summary>
  ''' The prefix texts below have no setter. Each is read from storage or its default on first
  ''' access, then served from its cache while the flag stays set.
  ''' </summary>
  Public ReadOnly Property PrefixInBeforeSubject() As String
    Get
      If Not ValueIsKnownPrefixInBeforeSubject Then
        ClassVarPrefixInBeforeSubject = GetOverridingUserSetting(StrRegAppName, StrRegSection, PrefixInBeforeSubjectIDString, PrefixInBeforeSubjectValueDefault)
        ValueIsKnownPrefixInBeforeSubject = True
      End If
      PrefixInBeforeSubject = ClassVarPrefixInBeforeSubject
    End Get
  End Property


  Public ReadOnly Property PrefixOutBeforeSubject() As String
    Get
      If Not ValueIsKnownPrefixOutBeforeSubject Then
        ClassVarPrefixOutBeforeSubject = GetOverridingUserSetting(StrRegAppName, StrRegSection, PrefixOutBeforeSubjectIDString, PrefixOutBeforeSubjectValueDefault)
        ValueIsKnownPrefixOutBeforeSubject = True
      End If
      PrefixOutBeforeSubject = ClassVarPrefixOutBeforeSubject
    End Get
  End Property


  Public ReadOnly Property PrefixEmailBeforeDate() As String
    Get
      If Not ValueIsKnownPrefixEmailBeforeDate Then
        ClassVarPrefixEmailBeforeDate = GetOverridingUserSetting(StrRegAppName, StrRegSection, PrefixEmailBeforeDateIDString, PrefixEmailBeforeDateValueDefault)
        ValueIsKnownPrefixEmailBeforeDate = True
      End If
      PrefixEmailBeforeDate = ClassVarPrefixEmailBeforeDate
    End Get
  End Property


  Public ReadOnly Property PrefixEmailAfterDate() As String
    Get
      If Not ValueIsKnownPrefixEmailAfterDate Then
        ClassVarPrefixEmailAfterDate = GetOverridingUserSetting(StrRegAppName, StrRegSection, PrefixEmailAfterDateIDString, PrefixEmailAfterDateValueDefault)
        ValueIsKnownPrefixEmailAfterDate = True
      End If
      PrefixEmailAfterDate = ClassVarPrefixEmailAfterDate
    End Get
  End Property


  Public ReadOnly Property PrefixAttBeforeDate() As String
    Get
      If Not ValueIsKnownPrefixAttBeforeDate Then
        ClassVarPrefixAttBeforeDate = GetOverridingUserSetting(StrRegAppName, StrRegSection, PrefixAttBeforeDateIDString, PrefixAttBeforeDateValueDefault)
        ValueIsKnownPrefixAttBeforeDate = True
      End If
      PrefixAttBeforeDate = ClassVarPrefixAttBeforeDate
    End Get
  End Property


  Public ReadOnly Property PrefixAttAfterDate() As String
    Get
      If Not ValueIsKnownPrefixAttAfterDate Then
        ClassVarPrefixAttAfterDate = GetOverridingUserSetting(StrRegAppName, StrRegSection, PrefixAttAfterDateIDString, PrefixAttAfterDateValueDefault)
        ValueIsKnownPrefixAttAfterDate = True
      End If
      PrefixAttAfterDate = ClassVarPrefixAttAfterDate
    End Get
  End Property


#Region " License "
  ''' <summary>
  ''' Restore and Register call SetLicenseUnknown after writing, which clears this flag, so the name
  ''' is reloaded from storage on its next read.
  ''' </summary>
  Public Property RegINaam() As String
    Get
      If Not ValueIsKnownRegINaam Then
        ClassVarRegINaam = GetOverridingUserSetting(StrRegAppName, StrRegSection, RegINaamIDString, RegINaamValueDefault)
        ValueIsKnownRegINaam = True
      End If
      RegINaam = ClassVarRegINaam
    End Get
    Set(value As String)
      UpdateSetting(RegINaamIDString, RegINaamValueDefault, value)
      ClassVarRegINaam = value
      ValueIsKnownRegINaam = True
    End Set
  End Property

  ''' <summary>
  ''' Private, so code outside the class can change the stored code only through Restore or
  ''' Register.
  ''' </summary>
  Private Property RegRCode() As String
    Get
      If Not ValueIsKnownRegRCode Then
        ClassVarRegRCode = GetOverridingUserSetting(StrRegAppName, StrRegSection, RegRCodeIDString, RegRCodeValueDefault)
        ValueIsKnownRegRCode = True
      End If
      RegRCode = ClassVarRegRCode
    End Get
    Set(value As String)
      UpdateSetting(RegRCodeIDString, RegRCodeValueDefault, value)
      ClassVarRegRCode = value
      ValueIsKnownRegRCode = True
    End Set
  End Property


#End Region


  Public Property TekenVan() As String
    Get
      If Not ValueIsKnownTekenVan Then
        ClassVarTekenVan = GetOverridingUserSetting(StrRegAppName, StrRegSection, TekenVanIDString, TekenVanValueDefault)
        ValueIsKnownTekenVan = True
      End If
      TekenVan = ClassVarTekenVan
    End Get
    Set(value As String)
      UpdateSetting(TekenVanIDString, TekenVanValueDefault, value)
      ' As with UsePrefix, the known flag is not touched. A Set before the first Get is followed
      ' by a storage read that overwrites this cache. TekenAan, TekenOpen and TekenSluit behave
      ' the same way.
      ClassVarTekenVan = value
    End Set
  End Property


  Public Property TekenAan() As String
    Get
      If Not ValueIsKnownTekenAan Then
        ClassVarTekenAan = GetOverridingUserSetting(StrRegAppName, StrRegSection, TekenAanIDString, TekenAanValueDefault)
        ValueIsKnownTekenAan = True
      End If
      TekenAan = ClassVarTekenAan
    End Get
    Set(value As String)
      UpdateSetting(TekenAanIDString, TekenAanValueDefault, value)
      ClassVarTekenAan = value
    End Set
  End Property


  Public Property TekenOpen() As String
    Get
      If Not ValueIsKnownTekenOpen Then
        ClassVarTekenOpen = GetOverridingUserSetting(StrRegAppName, StrRegSection, TekenOpenIDString, TekenOpenValueDefault)
        ValueIsKnownTekenOpen = True
      End If
      TekenOpen = ClassVarTekenOpen
    End Get
    Set(value As String)
      UpdateSetting(TekenOpenIDString, TekenOpenValueDefault, value)
      ClassVarTekenOpen = value
    End Set
  End Property

  Public Property TekenSluit() As String
    Get
      If Not ValueIsKnownTekenSluit Then
        ClassVarTekenSluit = GetOverridingUserSetting(StrRegAppName, StrRegSection, TekenSluitIDString, TekenSluitValueDefault)
        ValueIsKnownTekenSluit = True
      End If
      TekenSluit = ClassVarTekenSluit
    End Get
    Set(value As String)
      UpdateSetting(TekenSluitIDString, TekenSluitValueDefault, value)
      ClassVarTekenSluit = value
    End Set
  End Property

  Public ReadOnly Property TimeIsUp() As Boolean
    Get
      ' New Date(100, 1, 1, 0, 0, 1) marks a timer that SetTimer has not yet started. Until then
      ' the time is never reported as up and GetTimeIsUp is not consulted.
      If GeneralTimer = New Date(100, 1, 1, 0, 0, 1) Then Return False
      TimeIsUp = GetTimeIsUp()
    End Get
  End Property


  Public Property TSet() As Boolean
    Get
      ' m_TSet is also set to True by SetTimer whenever it starts or restarts GeneralTimer.
      TSet = m_TSet
    End Get
    Set(value As Boolean)
      m_TSet = value
    End Set
  End Property
#End Region

#Region " Common Update Settings procedures "

  Public Sub IInsp_Finalize()
  End Sub

  Public Sub SetRegValueW(ByRef KeySection As RegKey, KeyName As String, KeyValue As String)
    ' CType between the two enum types converts by underlying value, so each RegKey member must
    ' have the same number as the matching M2FRegType member. The value is always written as
    ' RegistryValueKind.String.
    INIRegistryLib.SetM2FRegValue(CType(KeySection, INIRegistryLib.M2FRegType), KeyName, KeyValue, RegistryValueKind.String)
  End Sub

  ''' <summary>
  ''' The new value is compared with the company value from GetCompanySetting. In both branches the
  ''' user entry goes to DeleteUserSetting when Value equals that company value, and to
  ''' SaveUserSetting otherwise. For example, with default "0" and company value "1", setting "1"
  ''' deletes the user entry and setting "0" saves "0". With no company value, rVal is the default,
  ''' so setting the default deletes.
  ''' </summary>
  Private Sub UpdateSetting(ByRef IDString As String, ByRef DefaultValue As String, ByRef Value As String)
    Dim rVal As String = GetCompanySetting(StrRegAppName, StrRegSection, IDString, DefaultValue)
    If StrComp(rVal, DefaultValue) = 0 Then
      If StrComp(Value, DefaultValue) = 0 Then
        DeleteUserSetting(StrRegAppName, StrRegSection, IDString)
      Else
        SaveUserSetting(StrRegAppName, StrRegSection, IDString, Value)
      End If
    Else
      If StrComp(rVal, Value) = 0 Then
        DeleteUserSetting(StrRegAppName, StrRegSection, IDString)
      Else
        SaveUserSetting(StrRegAppName, StrRegSection, IDString, Value)
      End If
    End If
  End Sub

  Private Sub UpdateUserSetting(ByRef IDString As String, ByRef DefaultValue As String, ByRef Value As String)
    ' DefaultValue is not consulted; the value is always saved, to StrRegUserSection.
    SaveUserSetting(StrRegAppName, StrRegUserSection, IDString, Value)
  End Sub

  Public Sub Restore(ByRef Value1 As String, ByRef Value2 As String)
    ' Like treats Value1 and Value2 as patterns, so wildcard characters in them widen the match.
    ' And does not short-circuit, so both getters run and load their caches.
    If RegINaam Like Value2 And RegRCode Like Value1 Then Exit Sub ' Already registered
    ' UpdateSetting is called directly rather than through the property setters, so the caches
    ' still hold the old values. SetLicenseUnknown then clears their flags so the next reads go to
    ' storage.
    UpdateSetting(RegRCodeIDString, RegRCodeValueDefault, Value1)
    UpdateSetting(RegINaamIDString, RegINaamValueDefault, Value2)
    SetLicenseUnknown()
  End Sub

  Private Function getUserIniFileLocation() As String
    ' Returns the user profile folder from Environment.GetFolderPath, not a file path.
    Return Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
  End Function


  Public Sub Register(ByRef INaam As String, ByRef ICode As String)
    Try
      ' The code returned by SetMailToFileLicense, not the ICode passed in, is what
      ' GetMailToFileLicense receives and what is stored as RegRCode. A non-empty ErrorMsg is
      ' logged with -557 but does not stop the steps that follow.
      Dim R As String = M2FLib.ExtLicense().SetMailToFileLicense(INaam, ICode)
      If M2FLib.ExtLicense().ErrorMsg() <> "" Then PublicValues.LogError(M2FLib.ExtLicense().ErrorMsg(), -557)
      ClassVarMailToFileLicense = M2FLib.ExtLicense().GetMailToFileLicense(INaam, R)
      m_LicenseExpiryYear = M2FLib.ExtLicense().ExpiryYear()
      m_LicenseExpiryDate = M2FLib.ExtLicense().ExpiryDate()
      ' These setters fill the caches, and SetLicenseUnknown then clears the same flags. Any
      ' exception is logged as "Register" and skips the remaining steps, so values already
      ' assigned stay as they are.
      RegINaam = INaam
      RegRCode = R
      SetLicenseUnknown()
    Catch ex As Exception
      PublicValues.LogError(ex, "Register")
    End Try
  End Sub

  Private Sub SetLicenseUnknown()
    ' Clearing the license flag along with the name and code flags makes all three reload on their
    ' next read after a registration change.
    ValueIsKnownMailToFileLicense = False
    ValueIsKnownRegINaam = False
    ValueIsKnownRegRCode = False
  End Sub

  Public Function GetCompanySetting(ByRef AppName As String, ByRef Section As String,
                                 ByVal Key As String, Optional ByRef DefaultValue As String = "") As String
    ' AppName and Section are not consulted: the key is always read from MailToFile_SETTINGS.
    ' UpdateSetting relies on this when it compares against the company-level value.
    GetCompanySetting = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, Key, DefaultValue)
  End Function

  Public Sub DeleteCompanySetting(ByRef AppName As String, Optional ByRef Section As String = "", Optional ByRef Key As String = "")
    If Section Like "" Then

    ElseIf Key Like "" Then

    Else

    End If
  End Sub

  Public Sub SaveUserSetting(ByRef AppName As String, ByRef Section As String,
                             ByRef Key As String, ByRef KeyValue As String)

    ' GetRegType maps both names; an unknown pair is logged and written under MailToFile_SETTINGS.
    INIRegistryLib.SetM2FRegValue(GetRegType(AppName, Section), Key, KeyValue, RegistryValueKind.String)
  End Sub

  Public Function GetUserSetting(ByRef AppName As String, ByRef Section As String,
                                 ByVal Key As String, Optional DefaultValue As String = "") As String

    ' Only Section is mapped, through GetM2FRegKey, so AppName has no effect and the result is
    ' always a MailToFile type.
    GetUserSetting = INIRegistryLib.GetM2FRegINIValue(GetM2FRegKey(Section), Key, DefaultValue)
  End Function

  Public Sub DeleteUserSetting(ByRef AppName As String, Optional ByRef Section As String = "", Optional ByRef Key As String = "")
    If GetCompanySetting(AppName, StrRegUserSection,
                           StrRegUsrStgsLocIDString, StrRegUsrStgsLocValueDefault) Like
       StrRegUsrStgsLocValueDefault Then
      If Key Like "" Then
      Else
      End If
    Else
      If Section Like "" Then
      ElseIf Key Like "" Then
      Else
      End If
    End If
  End Sub

  Public Function GetOverridingUserSetting(ByRef AppName As String, ByRef Section As String,
                                           ByRef Key As String, Optional ByRef DefaultValue As String = "") As String
    ' Any exception from the mapping or the read is logged and replaced by DefaultValue. This is
    ' why the property getters receive a usable value even when storage fails.
    Try
      GetOverridingUserSetting = INIRegistryLib.GetM2FRegINIValue(GetRegType(AppName, Section), Key, DefaultValue)
    Catch ex As Exception
      PublicValues.LogError(ex, "GetOverridingUserSetting")
      GetOverridingUserSetting = DefaultValue
    End Try
  End Function

  Private Function GetM2FRegKey(Section As String) As INIRegistryLib.M2FRegType
    Try
      ' For example, "EMAIL_INFO" maps to MailToFile_EMAIL_INFO. Any section not listed, including
      ' an empty string, falls back to MailToFile_SETTINGS without logging, unlike GetRegType.
      Select Case Section
        Case "SETTINGS" : GetM2FRegKey = INIRegistryLib.M2FRegType.MailToFile_SETTINGS
        Case "USER_SETTINGS" : GetM2FRegKey = INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS
        Case "EMAIL_INFO" : GetM2FRegKey = INIRegistryLib.M2FRegType.MailToFile_EMAIL_INFO
        Case Else : GetM2FRegKey = INIRegistryLib.M2FRegType.MailToFile_SETTINGS
      End Select

    Catch ex As Exception
      PublicValues.LogError(ex, "GetRegKeyValue")
      GetM2FRegKey = INIRegistryLib.M2FRegType.MailToFile_SETTINGS
    End Try
  End Function

  Friend Function GetRegType(AppName As String, Section As String) As INIRegistryLib.M2FRegType
    Try
      ' AppName is lowercased, so "MailToFile" and "mailtofile" match alike. A null AppName makes
      ' ToLower throw, which the catch turns into MailToFile_SETTINGS.
      Select Case AppName.ToLower
        Case "mailtofile"
          Select Case Section
            Case "SETTINGS" : GetRegType = INIRegistryLib.M2FRegType.MailToFile_SETTINGS
            Case "USER_SETTINGS" : GetRegType = INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS
            Case "EMAIL_INFO" : GetRegType = INIRegistryLib.M2FRegType.MailToFile_EMAIL_INFO
            ' "fileopen" has no EMAIL_INFO branch. For example, ("FileOpen", "EMAIL_INFO") reaches
            ' setDefault and yields MailToFile_SETTINGS.
            Case Else : GoTo setDefault
          End Select
        Case "fileopen"
          Select Case Section
            Case "SETTINGS" : GetRegType = INIRegistryLib.M2FRegType.FileOpen_SETTINGS
            Case "USER_SETTINGS" : GetRegType = INIRegistryLib.M2FRegType.FileOpen_USER_SETTINGS
            Case Else : GoTo setDefault
          End Select
        Case Else : GoTo setDefault
      End Select
      ' Leaving here after a successful match keeps execution from falling through into the
      ' setDefault logging below.
      Exit Function

setDefault:
      ' Both inputs are logged before error -628 so the unmatched pair can be identified from the
      ' log.
      PublicValues.LogValue("GetRegType > AppName", AppName)
      PublicValues.LogValue("GetRegType > Section", Section)
      PublicValues.LogError("GetRegType > Section not found!", -628)
      GetRegType = INIRegistryLib.M2FRegType.MailToFile_SETTINGS
    Catch ex As Exception
      PublicValues.LogError(ex, "GetRegType")
      GetRegType = INIRegistryLib.M2FRegType.MailToFile_SETTINGS
    End Try
  End Function

  Private Sub SetTimer(ByRef TimerBase As Date)
    ' The timer starts at Now on the first call. After that it is restarted only when
    ' EvaluateTimer has set m_RestartTimer, and that request is consumed here. TimerBase always
    ' receives the current GeneralTimer.
    If GeneralTimer = New Date(100, 1, 1, 0, 0, 1) Then
      GeneralTimer = Now
      m_TSet = True
    ElseIf m_RestartTimer Then
      GeneralTimer = Now
      m_TSet = True
      m_RestartTimer = False
    End If
    TimerBase = GeneralTimer
  End Sub

  Private Function EvaluateTimer(TimerBase As Date, KeyID As String, Value As String) As Boolean
    ' A True result from MaybeUpdated, or a timer that has not started, returns False without
    ' touching m_RestartTimer.
    If MaybeUpdated(LanReg.REG.MailToFileLicense, KeyID, Value) Then Return False
    If GeneralTimer = New Date(100, 1, 1, 0, 0, 1) Then Return False
    ' Storing the result means that when time is up, the next SetTimer call restarts GeneralTimer
    ' at Now.
    m_RestartTimer = GetTimeIsUp()
    Return m_RestartTimer
  End Function

  Private Function SettingMayBeUpdatedInReg(Value As String, ValueDefault As String, KeyID As String) As Boolean
    ' A value equal to its default counts as possibly updated without calling MaybeUpdated. Any
    ' other value is decided by MaybeUpdated against MailToFileLicense.
    If StrComp(Value, ValueDefault) = 0 Then Return True
    Return MaybeUpdated(LanReg.REG.MailToFileLicense, KeyID, Value)
  End Function

#End Region

End Class
