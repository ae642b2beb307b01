''' <summary>
''' Finds whether the running Outlook is 32- or 64-bit and compares that with the add-in's own
''' build. DoBitnessCheck tries Redemption's SafeApplication first, then the Office product code,
''' then the registry, and stops at the first known answer. It also stores the version strings that
''' BitnessWarning later formats into its cached message, so the check must run before the warning.
''' SetM2FErrorMsg writes a result text under the user's MailToFile settings key.
''' </summary>
Module M2F_Controller

    Private m_RDO As Redemption.RDOSession
    Private m2f As M2F_Mail

    Friend Function OLVersion() As String
        Return FolderManipulation.RDO_S.OutlookVersion
    End Function

    Enum OutlookBitness
        OB_Unknown = 0
        OB_32bit = 1
        OB_64bit = 2
    End Enum

    ''' <summary>
    ''' Any value other than "x64", including a missing or empty one, counts as 32-bit. Only an
    ''' exception yields OB_Unknown, so as the last fallback in DoBitnessCheck this gives Unknown
    ''' only on an error.
    ''' </summary>
    Friend Function OLBitness_Registry() As OutlookBitness
        Try
            Dim res As String = INIRegistryLib.GetRegistryValue(Microsoft.Win32.RegistryHive.CurrentUser,
                                                                "SOFTWARE\Microsoft\Office\" &
                                                                GetOLVersion4Reg() & "\Outlook",
                                                                "Bitness",
                                                                "")
            Add2Log("Bitness", res)
            If res = "x64" Then
                Return OutlookBitness.OB_64bit
            Else
                Return OutlookBitness.OB_32bit
            End If
        Catch ex As Exception
            LogError(ex, "OLBitness_Registry")
            Return OutlookBitness.OB_Unknown
        End Try
    End Function

    Friend Function OLBitness_ProductCode() As OutlookBitness
        Try
            Dim pc As String = MainAddIn.OLInstance.ProductCode
            LogValue("Office ProductCode", pc)
            ' Index 20 is read below, so shorter codes cannot be judged. In a braced code such as
            ' {xxxxxxxx-xxxx-xxxx-Pxxx-...}, index 20 is the first character after the third
            ' hyphen; the code maps 0 there to 32-bit and 1 to 64-bit.
            If pc.Length < 21 Then
                Return OutlookBitness.OB_Unknown
            End If

            Dim digit As String = pc.Substring(20, 1)
            If digit = "0" Then
                Return OutlookBitness.OB_32bit
            ElseIf digit = "1" Then
                Return OutlookBitness.OB_64bit
            Else
                Return OutlookBitness.OB_Unknown
            End If
        Catch ex As Exception
            LogError(ex, "OLBitness_ProductCode")
            Return OutlookBitness.OB_Unknown
        End Try
    End Function

    Friend Function OLBitness_Redemption() As OutlookBitness
        Try

            ' Created once and bound to the Outlook instance, then reused by later calls.
            If MainAddIn.SafeApplication Is Nothing Then
                MainAddIn.SafeApplication = New Redemption.SafeApplication
                MainAddIn.SafeApplication.Item = MainAddIn.OLInstance
            End If

            Dim bn As Integer = MainAddIn.SafeApplication.Bitness
            LogValue("Outlook Bitness", bn.ToString)
            LogValue("Outlook path", MainAddIn.SafeApplication.ApplicationPath)
            Select Case bn
                Case 32
                    Return OutlookBitness.OB_32bit
                Case 64
                    Return OutlookBitness.OB_64bit
                Case Else
                    Return OutlookBitness.OB_Unknown
            End Select
        Catch ex As Exception
            LogError(ex, "OLBitness_Redemption")
            Return OutlookBitness.OB_Unknown
        End Try
    End Function

    Friend Function DoBitnessCheck(M2F_BN As OutlookBitness) As Boolean
        ' Returns True if OK
        Try

            pOutlookBitness = OLBitness_Redemption()
            If pOutlookBitness = OutlookBitness.OB_Unknown Then
                pOutlookBitness = OLBitness_ProductCode()
            End If
            LogValue("Outlook Bitness", pOutlookBitness.ToString)
            If pOutlookBitness = OutlookBitness.OB_Unknown Then
                pOutlookBitness = OLBitness_Registry()
            End If

            ' These strings feed the mismatch warning, so the Outlook side is set to the opposite
            ' of the add-in's build. For example, a 64-bit add-in gives pVersionM2F "64" and
            ' pVersionOL "32".
            If M2F_BN = OutlookBitness.OB_32bit Then
                pVersionM2F = "32"
                pVersionOL = "64"
            ElseIf M2F_BN = OutlookBitness.OB_64bit Then
                pVersionM2F = "64"
                pVersionOL = "32"
            Else
                pVersionM2F = "??"
                pVersionOL = "??"
            End If
            Add2Log("pVersionOL", pVersionOL)
            Add2Log("pVersionM2F", pVersionM2F)
            ' True means the bitnesses match. For example, an OB_64bit add-in with Redemption
            ' reporting 32 returns False.
            Return pOutlookBitness = M2F_BN
        Catch ex As Exception
            LogError(ex, "DoBitnessCheck")
            ' An error counts as a match, so callers see no mismatch.
            Return True
        End Try
    End Function

    Friend Sub BitnessWarning()
        Try
            ' The message is built once and cached; later calls reuse it even if the version
            ' strings change.
            If pBitnessWarning = "" Then
                ' Splitting on the %&^ marker gives five arguments for resource 102: the add-in
                ' bits, the Outlook bits, a blank-line break, then the add-in and Outlook bits
                ' again.
                pBitnessWarning = LanReg.LAN().ResString(102, ILang.ResStringType.RSMsgBoxes,
                                                         Split(pVersionM2F & "%&^" & pVersionOL & "%&^" &
                                                               vbNewLine & vbNewLine & "%&^" &
                                                               pVersionM2F & "%&^" & pVersionOL, "%&^"))
            End If
            MsgBox(pBitnessWarning, MsgBoxStyle.Critical, "MailToFile " & pVersionM2F & "-bit")
        Catch ex As Exception
            LogError(ex, "BitnessWarning")
        End Try
    End Sub

    Friend Function SetM2FErrorMsg(ErrorMsg As String) As Boolean
        Dim pKey As Microsoft.Win32.RegistryKey = Nothing
        Try

            ' The key is opened writable, or created if absent. If it still cannot be obtained,
            ' the write is skipped but the function returns True, so False signals only an
            ' exception.
            pKey = Microsoft.Win32.Registry.CurrentUser.
                OpenSubKey("Software\MailToFile\USER_SETTINGS", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            If pKey Is Nothing Then
                pKey = Microsoft.Win32.Registry.CurrentUser.
                CreateSubKey("Software\MailToFile\USER_SETTINGS", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If

            If pKey IsNot Nothing Then
                pKey.SetValue("OLBitnessResult", ErrorMsg)
            End If


            Return True
        Catch ex As Exception
            Return False
        Finally
            ' The key is closed on every path, including after a failed write.
            If pKey IsNot Nothing Then
                pKey.Close()
                pKey = Nothing
            End If
        End Try
    End Function

End Module
