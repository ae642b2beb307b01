' Reads and caches application settings on top of a shared lookup list and a registry/INI store.
' GetAppValue and GetUserValue find a key in the SETTINGS or USER_SETTINGS section of List and
' then let GetOverridingUserSetting return the effective value, with a default that comes from the
' caller or from the list entry. MaybeUpdated and GetTimeIsUp decide whether a cached entry must
' be read again, by entry kind and by the age of GeneralTimer. DefaultValue and MyCBool supply
' fallbacks when a stored value is missing or cannot be read as a Boolean.
Imports Microsoft.Office.Interop

Partial Public Class IReg
    ''' <summary>
    ''' These timers start at a date in year 100, so any DateDiff against Now is huge. While
    ''' GeneralTimer keeps this value, GetTimeIsUp returns True.
    ''' </summary>
    Dim ConfigKeyTimer As Date = #1/1/0100 12:00:01 AM#
    Dim ActionOnSendTimer As Date = #1/1/0100 12:00:01 AM#
    Dim ReFwTimer As Date = #1/1/0100 12:00:01 AM#
    Dim GeneralTimer As Date = #1/1/0100 12:00:01 AM#

    ''' <summary>
    ''' Lic selects the kind of entry, and the result says whether the entry should be read again.
    ''' Values not listed in the Select, and any exception, give False.
    ''' </summary>
    Private Function MaybeUpdated(ByVal Lic As Long, ByVal KeyID As String, ByVal Value As String) As Boolean
        Try
            MaybeUpdated = False
            Select Case Lic
                Case 4096
                    '================================================================================
                    ' Not 'GetTimeIsUp', because all Config entries should update the log
                    '================================================================================
                    MaybeUpdated = False
                Case 2
                    '================================================================================
                    ' These entries have to be refreshed when mdlMailToFile is triggered with 'Settings'
                    '================================================================================
                    If StrComp(KeyID, ConfigKeyIDString, vbBinaryCompare) = 0 Then
                        MaybeUpdated = False
                    ElseIf StrComp(KeyID, ActionOnSendIDString, vbBinaryCompare) = 0 Then
                        MaybeUpdated = True
                    Else
                        MaybeUpdated = False
                    End If
                Case 4
                    ' For kind 4 the config key counts as updated only when Value differs from
                    ' ConfigKeyValue1 in a case-sensitive compare. Every other key of that kind
                    ' always counts as updated.
                    If StrComp(KeyID, ConfigKeyIDString, vbBinaryCompare) = 0 Then
                        MaybeUpdated = StrComp(Value, ConfigKeyValue1, vbBinaryCompare) <> 0
                    Else
                        MaybeUpdated = True
                    End If
                Case 0, 1, 131072
                    MaybeUpdated = True
                Case 8, 128
                    MaybeUpdated = True
            End Select
        Catch ex As Exception
            PublicValues.LogError(ex, "MaybeUpdated")
            MaybeUpdated = False
        End Try
    End Function

    Private Function GetTimeIsUp() As Boolean
        ' The Timer setting is in seconds, defaults to 18000 and is capped at 18000. A stored
        ' 60000 therefore still gives 18000, which is five hours.
        Dim secVal As Integer = min(CInt(GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "Timer", 18000)), 18000)
        GetTimeIsUp = DateDiff(DateInterval.Second, GeneralTimer, Now) > secVal
    End Function

    ''' <summary>
    ''' Inside this function DefaultValue means the parameter, not the private DefaultValue
    ''' function. If KeyName is not listed under SETTINGS, the caller's default is returned and the
    ''' store is never read.
    ''' </summary>
    Public Function GetAppValue(ByRef KeyName As String, Optional ByRef DefaultValue As String = "") As String
        Const SettingsNoUSR = "SETTINGS"
        Dim idx As Integer = List.SearchList(SettingsNoUSR, KeyName)
        If idx < 0 Then
            GetAppValue = DefaultValue
        Else
            ' Like "" matches only an empty string, so an empty caller default is replaced by the
            ' list entry's own default. The list's KeyName spelling is what gets passed on to the
            ' store.
            If DefaultValue Like "" Then
                GetAppValue = GetOverridingUserSetting("mailtofile", SettingsNoUSR, List._RegList(idx).KeyName, List._RegList(idx).DefaultValue)
            Else
                GetAppValue = GetOverridingUserSetting("mailtofile", SettingsNoUSR, List._RegList(idx).KeyName, DefaultValue)
            End If
        End If
    End Function

    Public Function GetUserValue(ByRef KeyName As String, Optional ByRef DefaultValue As String = "") As String
        Const User_Settings = "USER_SETTINGS"
        Dim idx As Integer = List.SearchList(User_Settings, KeyName)
        If idx < 0 Then
            GetUserValue = DefaultValue
        Else
            If DefaultValue Like "" Then
                GetUserValue = GetOverridingUserSetting("mailtofile", User_Settings, List._RegList(idx).KeyName, List._RegList(idx).DefaultValue)
            Else
                GetUserValue = GetOverridingUserSetting("mailtofile", User_Settings, List._RegList(idx).KeyName, DefaultValue)
            End If
        End If
    End Function


    ''' <summary>
    ''' These are fallback defaults for six known keys. Any other key yields an empty string.
    ''' </summary>
    Private Function DefaultValue(ByRef KeyName As String) As String
        Select Case KeyName
            Case "LogReader"
                DefaultValue = "1"
            Case "HernoemAttachments"
                DefaultValue = "True"
            Case "KlantRootToegestaan"
                DefaultValue = "True"
            Case "ISO9660Format"
                DefaultValue = "0"
            Case "FileNameLong"
                DefaultValue = "False"
            Case "AttachmentPostFix"
                DefaultValue = "False"
            Case Else
                DefaultValue = ""
        End Select
    End Function

    ''' <summary>
    ''' If Statement cannot be converted, for example "abc", the DefaultValue string is converted
    ''' instead. If that conversion also fails, the error goes to the caller, because it is raised
    ''' inside the handler.
    ''' </summary>
    Private Function MyCBool(ByRef Statement As String, ByRef DefaultValue As String) As Boolean
        On Error GoTo L0
        MyCBool = CBool(Statement)
        Exit Function
L0:
        MyCBool = CBool(DefaultValue)
    End Function

    ''' <summary>
    ''' With no explicit values, Settings is 0, User_Settings is 1 and Email_Info is 2.
    ''' </summary>
    Enum RegKey
        Settings
        User_Settings
        Email_Info
    End Enum
End Class
