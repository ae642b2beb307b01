''' <summary>
''' Stores each mail's save settings as one serialized string, keyed by the mail's archive ID, and
''' later copies them back onto a mail object. writeMailData builds the key and stores the text.
''' readMailData looks the key up, copies the stored fields onto the caller's mail and usually
''' deletes the entry afterward. Most failures are logged and not rethrown.
''' </summary>
Friend Module ExternalDataModule

    Public Sub writeMailData(ByRef MyItem As M2F_Mail)

        Try

            Dim Identifier As String = ExtractIdentifier(MyItem)

            ExternalWrite(Identifier, MyItem)

        Catch ex As Exception
            LogError(ex, "writeMailData")
        End Try


    End Sub

    Public Sub readMailData(ByRef MyItem As M2F_Mail, Optional ByRef shouldRemove As Boolean = False)

        Dim Identifier As String = ExtractIdentifier(MyItem)

        ExternalReadM2FMail(MyItem, Identifier, shouldRemove)

    End Sub

    Private Function ExtractIdentifier(ByRef MyItem As M2F_Mail) As String

        Try

            ' Writing and reading both build the key here with the same argument, so a mail maps
            ' to the same entry each time.
            Return MyItem.MakeArchiveID(False).ToString

        Catch ex As Exception
            LogError(ex, "ExtractIdentifier")
            ' After the error is logged, an empty identifier is returned instead of an exception.
            Return ""
        End Try

    End Function

    Private Function unquote(ByRef s As String) As String

        Return StringManipulations.Remove(s, "'")

    End Function

    Private Sub ExternalWrite(ByRef Identifier As String, ByRef EMail As M2F_Mail)

        Try

            INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_EMAIL_INFO, Identifier, Conversions.SaveInformation2Str(EMail), Microsoft.Win32.RegistryValueKind.String)

        Catch ex As Exception
            LogError(ex, "ExternalWrite")
        End Try


    End Sub

    Private Sub ExternalReadM2FMail(ByRef EMail As M2F_Mail, ByRef Identifier As String, ByRef shouldRemove As Boolean)

        Try

            Dim RegRead As String = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_EMAIL_INFO, Identifier, StrRegDefReply())
            ' The default reply means no entry exists, so the caller's mail is left unchanged and
            ' nothing is deleted.
            If RegRead <> StrRegDefReply() Then
                Dim zMail As M2F_Mail = Conversions.Str2SaveInformationM2FMail(RegRead)
                With EMail
                    .FilePath = zMail.FilePath
                    .FileName = zMail.FileName
                    .AttMailPath = zMail.AttMailPath
                    .AttParentPath = zMail.AttParentPath
                    .NewName = zMail.NewName
                    .RemoveFromOL = zMail.RemoveFromOL
                    ' The stored date is copied only if it parses as a date, so the current value
                    ' is kept otherwise.
                    If IsDate(zMail.MyDateTime) Then .MyDateTime = zMail.MyDateTime
                    .ItemSending = zMail.ItemSending
                    .NewMail = zMail.NewMail
                    .SaveAsMsgMail = zMail.SaveAsMsgMail
                    .SaveAttsMail = zMail.SaveAttsMail
                    .MyAttachments = zMail.MyAttachments
                    .FileTitle = zMail.FileTitle
                    .MySender = zMail.MySender
                    .MyRecipients(False) = zMail.MyRecipients(False)
                    .FileRef = zMail.FileRef
                    .SetMailStatus = zMail.MailStatus(False)
                    .FolderID = zMail.FolderID
                    .MailStoreID = zMail.MailStoreID
                    .ProjectDir = zMail.ProjectDir
                    .PrintMail = zMail.PrintMail
                    .SaveMailAtts = zMail.SaveMailAtts
                End With
                zMail = Nothing
            Else : Exit Sub
            End If

            ' This equals shouldRemove Or Not ItemSending. The entry is kept only when
            ' shouldRemove is False and the restored ItemSending is True; for example, False and
            ' True keeps the entry, while True and True deletes it.
            If Not (Not shouldRemove And EMail.ItemSending) Then INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_EMAIL_INFO, Identifier)

        Catch ex As Exception
            Logger.ErrorR("ExternalRead: " & ex.Message, ex.HResult)
        End Try


    End Sub

    Public Function InReg(ByRef Identifier As Integer) As Boolean

        ' Negative identifiers are never looked up.
        If Identifier < 0 Then Return False

        Return StrComp(INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_EMAIL_INFO, CStr(Identifier), StrRegDefReply()), StrRegDefReply()) <> 0

    End Function

End Module
