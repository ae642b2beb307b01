''' <summary>
''' Bewaar files a mail item when output saving or parent saving is requested, and otherwise only
''' tidies the item. The filing branch validates the output path, records it as recently used,
''' strips the item's reference and user properties, saves the item and then hands over to Phase2.
''' The other branch removes the " &gt;]" marker from the subject and, for a mail being sent, clears
''' its registry entry and user properties. Exceptions are logged rather than rethrown.
''' </summary>
Module M2FMetaBewaar
    Friend Sub Bewaar(ByRef Meta As mcInterface.FCMeta, ByRef Selectie As Object, ByRef EMail As M2F_Mail, ByRef ParentMail As M2F_Mail)
        Dim Ok As Boolean
        Dim Identifier As String

        Try
            LogMethodTrace("Bewaar", True)
            LogValue("Meta.Output.Save", Meta.FCOutput.Save.ToString)
            LogValue("Meta.Output.Cancel", Meta.FCOutput.Cancel.ToString)

            If Meta.FCOutput.Save Or Meta.FCCommon.SaveParent Then
                LogValue("Meta.output.Path", Meta.FCOutput.Path)
                ' An invalid path turns Save off and leaves before Phase2. The Finally block still
                ' logs the exit.
                Ok = isPath(Meta.FCOutput.Path, False, True, True)
                LogValue("isPath", Ok.ToString)
                If Ok Then
                    UpdateMRU(Meta.FCOutput.Path)
                Else
                    LogLog("{ERROR: path is not valid: " & Meta.FCOutput.Path & "}", CLogger.LogCommandType.StandardLog_Command)
                    Meta.FCOutput.Save = False
                    Exit Sub
                End If

                ' The Outlook and attachment save choices are stored only when SaveMail is
                ' nonzero.
                If Meta.FCCommon.SaveMail <> 0 Then
                    SetSaveInOLValue(Meta.FCCommon.SaveInOL)
                    SetSaveAttValue(Meta.FCCommon.SaveAtt)
                End If

                If EMail Is Nothing Then
                    Ok = False
                Else
                    ' The reference and all properties are removed before EMailSave, so the saved
                    ' item does not carry them.
                    DeleteReference(EMail)
                    DeleteAllUserProps(EMail)
                    If EMail.OLItem IsNot Nothing Then
                        DeleteAllOutlookMailProps(EMail.OLItem)
                    End If
                    Ok = EMailSave(EMail, True, False)
                End If
                ' Phase2 runs whether or not the save succeeded or EMail was Nothing.
                Phase2(Meta, Selectie, EMail, ParentMail, True, True, False)
            Else
                LogValue("Meta.ItemSending", Meta.ItemSending.ToString)

                ' The subject is rewritten and saved only when it contains " >]" and the user did
                ' not cancel.
                If Not Meta.FCOutput.Cancel AndAlso EMail.MySubject(False).Contains(" >]") Then
                    LogLog("Removing dirinfo from mail subject: " & EMail.MySubject(False), CLogger.LogCommandType.StandardLog_Command)
                    EMail.MySubject(False) = RemoveFromNew(EMail.MySubject(False), " >]")
                    EMail.Save(False, False)
                End If


                If Meta.ItemSending Then
                    LogLog("Itemsending...", CLogger.LogCommandType.StandardLog_Command)
                    If existsID(EMail) Then
                        Identifier = CStr(getID(EMail))
                        LogValue("Identifier", Identifier)
                        ' A missing key returns the default, which matches itself under Like. Only
                        ' a stored non-default value leads to deletion.
                        If Not REG.GetUserSetting(REG.StrRegAppName, REG.StrRegInfoSection, Identifier, StrRegDefReply()) Like StrRegDefReply() Then
                            REG.DeleteUserSetting(REG.StrRegAppName, REG.StrRegInfoSection, Identifier)
                        End If
                    End If
                    DeleteAllUserProps(EMail)
                    EMail.Save(False, False)
                    SetSaveSentMessageFolder(EMail, Nothing)
                End If
            End If
        Catch ex As Exception
            LogError(ex, "")
        Finally
            LogMethodTrace("Bewaar", False)
        End Try
    End Sub
End Module
