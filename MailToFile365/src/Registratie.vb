' Registers the product from an entered name and key, and builds the localized message that
' reports the outcome. The key is cleaned, given a prefix for older installed versions and padded
' to 24 characters. Line-break characters are removed from the name, which is then reduced to
' low-byte characters and passed to REG.Register together with the key. The name is also stored in
' the current user's registry, with an INI/registry fallback. The message is then chosen by
' REG.MailToFileLicense and the ExtLicense expiry. RegSaveValues and RegRestoreValues keep a
' snapshot of the registered name and code in module fields, so saving has to happen before
' restoring.
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports Microsoft.Win32
Module Registratie
    Public Function EnterRegistration(ByRef MailToFileVersion As String, ByRef AccountInfo As String, ByRef RName As String, ByRef RKey As String) As String
        Dim RMsg, RPrelMsg, C6 As String
        Try
            RMsg = LAN.ResString(27) & " "
            RPrelMsg = LAN.ResString(28) & vbCrLf
            Dim Registrar As String = RName
            Dim CurVer As String = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "CurVer", "")
            Dim RegCode As String
            ' Trim removes only outer whitespace, so the two Replace calls that follow remove LF
            ' and CR anywhere in the key.
            RKey = RKey.Trim  'eventuele spaties verwijderen
            RKey = RKey.Replace(Chr(10), "")
            RKey = RKey.Replace(Chr(13), "")
            If CurVer <> "" AndAlso InStr(CurVer, ".") > 0 Then
                ' Takes the major version before the first dot, so "4.2" gives 4 and the key gets
                ' the "Q04a" prefix, while "5.0" leaves the key unchanged. A non-numeric major
                ' version makes CInt throw, and the Catch returns the failure text.
                If CInt(Left(CurVer, InStr(CurVer, ".") - 1)) <= 4 Then
                    RKey = "Q04a" & RKey
                End If
            End If
            C6 = RKey  ' als minder dan 24 letters dan aanvullen met letter a
            ' A 20-character key gets "aaaa" added; keys of 24 or more characters are passed on
            ' unchanged.
            If Len(C6) < 24 Then C6 = C6 & StrDup(CInt(24 - Len(C6)), "a")
            ' Each check tests only the end of the name, but Replace removes every occurrence.
            ' CrLf is handled first so a trailing pair is removed together before the single Cr
            ' and Lf checks run.
            If Registrar.EndsWith(vbCrLf) Then
                LogError("Entered name ends with CrLf. Will continue...", -21)
                Registrar = Registrar.Replace(vbCrLf, "")
            End If
            If Registrar.EndsWith(vbCr) Then
                LogError("Entered name ends with Cr. Will continue...", -22)
                Registrar = Registrar.Replace(vbCr, "")
            End If
            If Registrar.EndsWith(vbLf) Then
                LogError("Entered name ends with Lf. Will continue...", -23)
                Registrar = Registrar.Replace(vbLf, "")
            End If
            RegCode = MakeANSI(Registrar)
            REG.Register(RegCode, C6)
            ' The INI/registry library is written only when the direct HKCU write reports failure.
            If Not EF.SetHKCURegistryValue("Software\MailToFile\SETTINGS", "RegINaamW", Registrar) Then
                INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "RegINaamW", Registrar, RegistryValueKind.String)
            End If
            REG.ConfigKeyChanged = True
            ' Only the Expired case leaves out the preliminary line. Any other license value
            ' replaces the whole message with the bracketed failure text.
            Select Case REG.MailToFileLicense
                Case LicType.LtdEdition
                    RMsg = RPrelMsg & RMsg & LAN.ResString(34, ILang.ResStringType.RSConstants) & "."
                Case LicType.FullVersion
                    RMsg = RPrelMsg & RMsg & LAN.ResString(35, ILang.ResStringType.RSConstants) & "."
                Case LicType.Personal
                    RMsg = RPrelMsg & RMsg & LAN.ResString(36, ILang.ResStringType.RSConstants) & "."
                Case LicType.Expired
                    RMsg = RMsg & LAN.ResString(140, ILang.ResStringType.RSCaptions) & "."
                Case Else
                    RMsg = "[" & LAN.ResString(31) & "]" ' "Registration not completed."
            End Select
            If ExtLicense.HasEndDate Then
                If ExtLicense.HasExpired Then
                    RMsg = RMsg & vbCrLf & LAN.ResString(21, ILang.ResStringType.RSMsgBoxes, ExtLicense.ExpiryDate.ToShortDateString)
                Else
                    RMsg = RMsg & vbCrLf & LAN.ResString(44, ILang.ResStringType.RSMsgBoxes, ExtLicense.ExpiryDate.ToShortDateString)
                End If
            End If
            RMsg = RMsg & vbCrLf & LAN.ResString(29)   'Please restart Outlook to start working with MailToFile. 
            ' Receives the low-byte form of the name that was used for registration, not the name
            ' as it was entered.
            GetUpdateInfo(MailToFileVersion, AccountInfo, RegCode)
            EnterRegistration = RMsg
        Catch ex As Exception
            LogError(ex, NameOf(EnterRegistration))
            EnterRegistration = LAN.ResString(31) ' "Registration not completed." 
        End Try
    End Function
    ''' <summary>
    ''' These fields are shared by RegSaveValues and RegRestoreValues; a restore without a prior
    ''' save passes Nothing to REG.Restore.
    ''' </summary>
    Dim SaveRegINaam, SaveRegRCode As String
    Public Sub RegSaveValues()
        SaveRegINaam = REG.RegINaam
        SaveRegRCode = REG.GetOverridingUserSetting("MailToFile", "SETTINGS", "RegRCode", "")
    End Sub
    Public Sub RegRestoreValues()
        REG.Restore(SaveRegRCode, SaveRegINaam)
    End Sub
    ''' <summary>
    ''' Encodes to UTF-16LE, where each character is a low byte followed by a high byte. Zeroing
    ''' every odd index keeps only the low byte, so U+0141 becomes U+0041 ("A") and characters up to
    ''' U+00FF are unchanged. An empty string gives an empty loop range and returns "".
    ''' </summary>
    Private Function MakeANSI(ByRef Message As String) As String
        Dim byMsgOUT As Byte()
        Dim i As Short
        ' Convert to byte array
        byMsgOUT = System.Text.Encoding.Unicode.GetBytes(Message)
        ' Loop through the byte array, set every second byte (high-byte) to zero
        For i = LBound(byMsgOUT) + 1 To UBound(byMsgOUT) Step 2
            byMsgOUT(i) = 0
        Next i
        Return System.Text.Encoding.Unicode.GetString(byMsgOUT)
    End Function
End Module
