''' <summary>
''' Shows the save interaction for an Outlook item or a selection. Each Interact overload first
''' builds the drive list from the configured root, correspondence, folder and shortcut settings and
''' checks it. It then calls DateTimeWarning, which can cancel the whole run. Otherwise it sets the
''' busy flag and opens either the simple-save form or the full interactor form, optionally preceded
''' by the info screen, passing the shared FCMeta to whichever runs.
''' </summary>
Module M2FMetaInteract

    Sub Interact(ByRef Meta As mcInterface.FCMeta, ByRef IsMultiSelect As Boolean, Optional ByVal InspCaption As String = "")
        Try
            LogMethodTrace("Interact", True)
            Dim AutoDrives As List(Of String) = LocalNetwork.DriveList(LanReg.REG().RootKlPr,
                                                                       LanReg.REG().RootCorr,
                                                                       LanReg.REG().RootFldr,
                                                                       LanReg.REG().ShortcutFolder,
                                                                       "")
            LocalNetwork.CheckDrives(AutoDrives)

            LogValue("PublicValues.MCI Is Nothing", (PublicValues.MCI Is Nothing).ToString())


            ' Returns True only when the user declines the date-prefix prompt; the busy flag and
            ' all forms are then skipped.
            If DateTimeWarning() Then
                Exit Sub
            End If

            PublicValues.BusyM2F = True
            If Meta.FCInput.UseSS Then
                InteropForms.RunSimpleSaveNET(Meta, Nothing)
            Else
                If Meta.FCInput.Nag.Show Then
                    InteropForms.RunInfoScreenNET(Meta, Nothing)
                End If
                InteropForms.RunInteractorNET(Meta, IsMultiSelect, Nothing, InspCaption, False)
            End If
        Catch ex As Exception
            LogError(ex, "")
        Finally
            LogMethodTrace("Interact", False)
        End Try
    End Sub

    Sub Interact(ByRef Meta As mcInterface.FCMeta, ByRef m2f As M2F_Mail)
        Try
            LogMethodTrace("Interact", True)
            ' A missing mail object means the call covers a selection of several items, so it is
            ' passed on as multi-select.
            Dim isMulti As Boolean = (m2f Is Nothing)
            Dim AutoDrives As List(Of String) = LocalNetwork.DriveList(LanReg.REG().RootKlPr,
                                                                       LanReg.REG().RootCorr,
                                                                       LanReg.REG().RootFldr,
                                                                       LanReg.REG().ShortcutFolder,
                                                                       "")
            LocalNetwork.CheckDrives(AutoDrives)


            If DateTimeWarning() Then
                Exit Sub
            End If
            PublicValues.BusyM2F = True

            ' With m2f supplied, its own UseSimpleSave decides; otherwise the Meta input's UseSS
            ' flag decides, as in the other overload.
            If If(m2f Is Nothing, Meta.FCInput.UseSS, m2f.UseSimpleSave) Then
                InteropForms.RunSimpleSaveNET(Meta, m2f)
            Else
                If Meta.FCInput.Nag.Show Then
                    InteropForms.RunInfoScreenNET(Meta, m2f)
                End If
                InteropForms.RunInteractorNET(Meta, isMulti, m2f, "", False)
            End If
        Catch ex As Exception
            Logger.ErrorR(Err.Description, Err.Number)
        Finally
            LogMethodTrace("Interact", False)
        End Try

    End Sub

    ''' <summary>
    ''' Warns at most once per user when the prefix date format contains lowercase m without
    ''' uppercase M. Returns True to cancel and False to go on, which includes the cases where
    ''' prefixes are off, the warning was already recorded, or an error occurs.
    ''' </summary>
    Private Function DateTimeWarning() As Boolean
        Try
            If Not LanReg.REG().UsePrefix Then
                Return False
            End If

            ' The flag is written as "True" below, so the lowercase compare matches it; the empty
            ' default means the user has not yet been warned.
            If INIRegistryLib.GetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS,
                              "DateTimeWarning", "", Nothing) _
                              .ToLower = "true" Then
                Return False
            End If

            Dim DateFormat As String = LanReg.REG().PrefixDate
            If DateFormat.Contains("m") And Not DateFormat.Contains("M") Then
                ' Recorded before the prompt, so the question is not asked again whatever the user
                ' answers.
                INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "DateTimeWarning", "True", Microsoft.Win32.RegistryValueKind.String)
                ' DefaultButton2 makes No the default, and answering No returns True so Interact
                ' exits. Example: "yyyymmdd" has m but no M, so the prompt appears; "yyyyMMdd"
                ' skips it.
                Return (MsgBox(LanReg.LAN().ResString(204, ILang.ResStringType.RSMsgBoxes,
                                      New String() {DateFormat, vbNewLine}) &
                                      vbNewLine & vbNewLine &
                                      LanReg.LAN().ResString(203, ILang.ResStringType.RSMsgBoxes, Nothing) _
                                      , MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.Question,
                                      "MailToFile") = MsgBoxResult.No)
            End If

            Return False
        Catch ex As Exception
            LogError(ex, "DateTimeWarning")
            Return False
        End Try
    End Function

End Module
