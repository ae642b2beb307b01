' Saves one mail item to disk as a message file together with its wanted attachments, then stamps
' file properties, dates and read-only flags, links the result in a database, and may move the
' original item and leave shortcuts in a saved-files folder. Attachments go through several passes
' in order: classification into IOWant or IODont, case-insensitive duplicate detection, marker
' insertion and shortening to a 240-character path budget, then the actual writes with "_#n"
' suffixes on collisions. After that, attachments marked RenameToZip are swapped inside the mail,
' and the message is written under a unique name, through the local temp dir when one is
' configured. Many branches append a letter to casestr, and the Finally block logs the whole
' string, so a trace such as "abcd12e" shows how far a call got. One Static flag persists across
' calls and suppresses the failure prompt once the user has cancelled it.
Imports System.IO

Partial Module SaveProcedures
    ''' <summary>
    ''' Returns the final ItemSaved value. It returns True early when IsAttachment is set, which
    ''' happens after the attachment passes and without saving the message. It also returns True
    ''' early in Veel2FileBezig mode when an attachment file already exists and ReplaceMsgs is off.
    ''' It returns False from the outer Catch on any exception. Meta is updated in place through its
    ''' FCOutput fields; blnReadOnly controls the read-only stamping, and bMsg controls whether a
    ''' failed save is reported to the user.
    ''' </summary>
    Public Function M2FSingleSaveDotNET(ByRef Meta As mcInterface.FCMeta,
                                        ByRef EMail As M2F_Mail,
                                        Optional IsAttachment As Boolean = False,
                                        Optional blnReadOnly As Boolean = True,
                                        Optional bMsg As Boolean = True) As Boolean
        ' Breadcrumb trail logged in the Finally block. For a non-attachment call it becomes "abc"
        ' around the first mail save, so a logged "abc" with nothing after it means the call
        ' failed before the file name was constructed.
        Dim casestr As String = "a"
        Try
            Dim oAtt As Redemption.RDOAttachment = Nothing
            Dim strAttFullName As String = ""
            Dim StrFullName As String
            Dim ItemSaved As Boolean = False
            Dim shouldReconnect As Boolean

            Dim problemsDetected As String = ""
            Dim blnProblems As Boolean = False
            Dim props As New DSO21Properties.PropertiesToUpdate
            ' The mail's date is computed once and used twice: when building attachment names and
            ' as the timestamp given to each saved attachment file.
            Dim tmpSaveDate As DateTime = EMailDate(EMail)

            Dim attCounter As Integer
            Dim signedPath As String = ""
            Dim AttDateTimeIsSet As Boolean

            Dim OriginalFileName As String = ""
            Dim attachcount As Short

            Dim AttSaved As Boolean = False
            Dim bMsgSaved As Boolean = False
            Dim bMsgUpdated As Boolean = False

            Dim OriginalFullName As String
            Dim Ext As String
            Dim FullAttName As FNParts
            Dim i As Integer, j As Integer
            Dim FullAttFolder As String

            Dim AttFileName As M2F_Mail.FileName_Data

            Dim FilesAsked As Boolean = False
            Dim MailCount As Integer = 0

            ' A non-empty pLocalTempDir switches the message write to that directory, while
            ' saveFilename and Meta.FCOutput.DestinationPath keep the real destination.
            Dim blnTempDir As Boolean = (PublicValues.pLocalTempDir <> "")
            Dim shortcutFullName As String = ""
            Dim saveFilename As String = ""
            Dim SaveDirectory As String = ""
            Dim SaveFolderInfo As String = ""
            Dim ShortcutFolder As String = ""

            ' Static, so the value survives between calls in the same process. Once it turns
            ' False, by Cancel in the failure box or by the many-to-file continue flag, no later
            ' call shows that box again.
            Static BlnVraag As Boolean = True
            PublicValues.LogMethodTrace("M2FSingleSaveDotNET", True)

            With EMail
                If Not IsAttachment Then
                    casestr = casestr & "b"
                    ' Only a real mail, not an attachment being processed, is saved here first,
                    ' before any names are built.
                    EmailBewerkingen.EMailSave(EMail, False, True)
                    casestr = casestr & "c"
                End If

                PublicValues.LogValue("EMail.UserProperties.Count 1", EMail.UserProperties.Count.ToString)

                ' With no attachment collection the count stays 0, so every For loop below that
                ' runs to attachcount - 1 executes zero times.
                If .MyAttachments Is Nothing Then
                    attachcount = 0
                Else
                    attachcount = CShort(.MyAttachments.Count)
                End If

                PublicValues.LogValue("EMail.MyAttachments.Count", attachcount.ToString)

                ' The mail's own file name is constructed before any attachment name, and
                ' MailCount goes in alongside it; attachment names are built later with the same
                ' MailCount variable.
                .FileName = ConstructFileName(EMail, SaveAsOption.saoMSG, Meta, MailCount)
                casestr = casestr & "d"
                AddInCode.LogMailItemSaved(EMail, "1")
                CheckAttachments(EMail)

                'Do as much as possible in this loop and construct the filename for the possible attachment
                For attCounter = 0 To attachcount - 1
                    casestr = casestr & "1"
                    'Fix bij 'Nothing reference to Att object
                    If .MyAttachments(attCounter) IsNot Nothing Then
                        ' Null entries in MyAttachments are skipped here and in every later
                        ' attachment loop, so the indexes keep lining up with the attachment
                        ' collection positions.
                        casestr = casestr & "2"

                        ' Only attachments whose inline status is attachment, unknown or error are
                        ' considered, and only outside LegacyBezig mode; every other entry is
                        ' forced to IODont in the Else branch, which keeps it out of all later
                        ' saves.
                        If ((.MyAttachments(attCounter).InlineStatus = M2F_Attachment.InLineResult.ILIsAttachment _
                            Or .MyAttachments(attCounter).InlineStatus = M2F_Attachment.InLineResult.ILUnknown _
                            Or .MyAttachments(attCounter).InlineStatus = M2F_Attachment.InLineResult.ILError) _
                            And Not PublicValues.LegacyBezig) Then
                            casestr = casestr & "3"
                            ' CalcSingleAttachment replaces the whole attachment object, so the
                            ' inline status is kept aside to restore it if the recalculation still
                            ' ends in IOError.
                            Dim savedinline = .MyAttachments(attCounter).InlineStatus

                            'Kijken of attachments verkeerd geïdentificeerd zijn bij M2FSingleSave (FileExt.... etc!)

                            If .MyAttachments(attCounter).Status = M2F_Attachment.AttachmentSaveIO.IOError Then
                                ' An attachment already in IOError gets exactly one recalculation;
                                ' if it is still IOError afterwards, it is downgraded to IODont
                                ' further down.
                                .MyAttachments(attCounter) = CalcSingleAttachment(EMail, attCounter, True,
                                                                                  False, 0)
                            End If

                            ' A name is built only for entries that are IOWant after the
                            ' recalculation; ConstructAttachmentName also receives tmpSaveDate and
                            ' MailCount.
                            If .MyAttachments(attCounter).Status = M2F_Attachment.AttachmentSaveIO.IOWant Then
                                'create attachment filename and test for forbidden characters
                                .MyAttachments(attCounter).Filename = ConstructAttachmentName(EMail, attCounter,
                                                                                              tmpSaveDate,
                                                                                              MailCount)
                            End If
                            ' Any remaining IOError turns into IODont with the original inline
                            ' status restored, so the saving loop ignores it instead of retrying.
                            If .MyAttachments(attCounter).Status = M2F_Attachment.AttachmentSaveIO.IOError Then
                                .MyAttachments(attCounter).Status = M2F_Attachment.AttachmentSaveIO.IODont
                                .MyAttachments(attCounter).InlineStatus = savedinline
                            End If

                        Else
                            casestr = casestr & "4"
                            .MyAttachments(attCounter).Status = M2F_Attachment.AttachmentSaveIO.IODont
                        End If
                    End If
                Next
                AddInCode.LogMailItemSaved(EMail, "2")

                'Looking for existing filenames
                If Not PublicValues.LegacyBezig Then
                    casestr = casestr & "e"
                    ' Quadratic pairwise check over IOWant attachments. Names are compared with
                    ' vbTextCompare, so case differences are ignored: "Report.pdf" and
                    ' "report.PDF" are both flagged. Because both sides of a matching pair are
                    ' set, every member of a duplicate group gets DoubleOccurrence, including the
                    ' first one.
                    For i = 0 To attachcount - 1
                        If .MyAttachments(i) IsNot Nothing Then
                            If .MyAttachments(i).Status = M2F_Attachment.AttachmentSaveIO.IOWant Then
                                For j = 0 To attachcount - 1
                                    'Attachment is to be saved
                                    If .MyAttachments(j) IsNot Nothing AndAlso .MyAttachments(j).Status = M2F_Attachment.AttachmentSaveIO.IOWant Then
                                        If j <> i Then
                                            'Any postfixes are done while saving the attachments
                                            If StrComp(.MyAttachments(j).Filename, .MyAttachments(i).Filename,
                                                       vbTextCompare) = 0 Then
                                                'This filename exists double
                                                .MyAttachments(j).DoubleOccurrence = True
                                                .MyAttachments(i).DoubleOccurrence = True
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
                AddInCode.LogMailItemSaved(EMail, "3")
                'Reduce the FileName length to fit in the 256 char maximum

                Dim OK As Boolean
                Dim k As Short

                'First the maximum Len for the Attachmentname is calculated
                Dim MsgLength As Short = InteropForms.GetMaxLen()
                Dim PathLength As Short = CShort(Len(.FilePath))

                OK = INIRegistryLib.M2FRegSetting("AttachmentFolders", False)
                If OK Then
                    casestr = casestr & "f"
                    If Len(.AttMailPath) > PathLength Then PathLength = CShort(Len(.AttMailPath))
                    If Len(.AttParentPath) > PathLength Then PathLength = CShort(Len(.AttParentPath))
                End If

                ' The path plus the name must fit in 240 characters. For example, a 210-character
                ' path with MsgLength 50 gives 260, so MsgLength becomes 30; a result under 45 is
                ' only logged, and names are not rejected.
                If CShort(PathLength + MsgLength) > 240 Then
                    casestr = casestr & "g"
                    MsgLength = CShort(240 - PathLength)
                    If MsgLength < 45 Then
                        LogLog("File name length will be " & MsgLength.ToString & "!",
                               CLogger.LogCommandType.StandardLog_Command)
                    End If
                End If

                ' attCounter is reused as a one-based sequence for duplicate markers. It increases
                ' only when a flagged duplicate is renamed, so numbering runs A1, A2, A3 across
                ' all duplicate groups together, not per group.
                attCounter = 1

                AddInCode.LogMailItemSaved(EMail, "4")
                If Not PublicValues.LegacyBezig Then

                    For i = 0 To attachcount - 1
                        If .MyAttachments(i) IsNot Nothing Then
                            ' Only flagged duplicates whose inline status is exactly
                            ' ILIsAttachment are renamed, even though unknown and error statuses
                            ' were allowed as IOWant earlier.
                            If (.MyAttachments(i).InlineStatus = M2F_Attachment.InLineResult.ILIsAttachment And .MyAttachments(i).DoubleOccurrence) Then
                                ' The marker goes in front of the first SignOpen already present
                                ' in the name, so it lands before any existing sign block rather
                                ' than inside it.
                                k = CShort(InStr(.MyAttachments(i).Filename, .Settings.SignOpen))

                                If k > 0 Then
                                    .MyAttachments(i).Filename = Left(.MyAttachments(i).Filename, k - 1) &
                                                                 .Settings.SignOpen & "A" & attCounter.ToString &
                                                                 .Settings.SignClose &
                                                                 Mid(.MyAttachments(i).Filename, k)
                                Else
                                    ' With no SignOpen in the name, the marker goes before the
                                    ' last dot: for "a.b.pdf" with counter 2 the result is "a.b" &
                                    ' SignOpen & "A2" & SignClose & ".pdf".
                                    k = CShort(InStrRev(.MyAttachments(i).Filename, "."))
                                    If k > 0 Then
                                        .MyAttachments(i).Filename = Left(.MyAttachments(i).Filename, k - 1) &
                                                                     .Settings.SignOpen & "A" & attCounter.ToString &
                                                                     .Settings.SignClose &
                                                                     Mid(.MyAttachments(i).Filename, k)
                                    Else
                                        ' A name without any dot gets the marker appended at its
                                        ' very end.
                                        .MyAttachments(i).Filename = .MyAttachments(i).Filename & .Settings.SignOpen &
                                                                     "A" & attCounter.ToString & .Settings.SignClose

                                    End If

                                End If

                                ' When the name without its extension is longer than MsgLength,
                                ' the text before the SignOpen & "A" marker is cut. Left keeps
                                ' MsgLength + Len(extension) characters minus the length from the
                                ' marker onwards, then everything from the marker onwards is
                                ' appended. For example, 40, 4 and a 10-character tail keep 34
                                ' leading characters.
                                If Len(.MyAttachments(i).Filename) - Len(GetExtension(.MyAttachments(i).Filename)) >
                                   MsgLength Then
                                    ' The cut point is the first occurrence of SignOpen followed
                                    ' by "A"; if none is found, k is 0 and the over-long name is
                                    ' left unchanged.
                                    k = CShort(InStr(.MyAttachments(i).Filename, .Settings.SignOpen & "A"))

                                    If k > 0 Then
                                        .MyAttachments(i).Filename =
                                            Left(.MyAttachments(i).Filename,
                                                 Math.Max(0, MsgLength + Len(GetExtension(.MyAttachments(i).Filename)) -
                                                 (Len(.MyAttachments(i).Filename) - k + 1))) & Mid(.MyAttachments(i).Filename, k)
                                    End If

                                End If
                                ' Advances only after a duplicate was handled, so the next
                                ' duplicate gets the next number.
                                attCounter = attCounter + 1
                            End If
                        End If
                    Next
                End If

                'Determine if the attachment will be saved in the maildir or in the attachment subdir
                AddInCode.LogMailItemSaved(EMail, "5")

                ' The attachment folder is chosen by priority: the parent mail's attachment
                ' folder, then this mail's attachment folder, then the mail folder itself. Like ""
                ' matches only the empty string.
                If Not .AttParentPath Like "" Then
                    'Save attachment in attachment subdir of parent mail
                    casestr = casestr & "h"
                    FullAttFolder = .AttParentPath
                ElseIf Not .AttMailPath Like "" Then
                    'Save attachment in attachment subdir of mail
                    casestr = casestr & "i"
                    FullAttFolder = .AttMailPath
                Else
                    'Save attachment in mail dir
                    casestr = casestr & "j"
                    FullAttFolder = .FilePath
                End If
                ' The result of GetDir is used below as a plain prefix: the attachment file name
                ' is concatenated directly onto it.
                FullAttFolder = M2FLib.GetDir(FullAttFolder, True)

                'Save every attachment with status IOWant
                For i = 0 To attachcount - 1
                    casestr = casestr & "A"

                    If .MyAttachments(i) IsNot Nothing Then
                        casestr = casestr & "B"
                        ' The parentheses make IOWant, CheckZip or LegacyAttachmnts each enough to
                        ' enter, but only for ILIsAttachment entries outside LegacyBezig mode.
                        ' Entries entered through CheckZip or LegacyAttachmnts alone get their
                        ' path computed here, but they are written to disk only when they are
                        ' IOWant.
                        If (.MyAttachments(i).Status = M2F_Attachment.AttachmentSaveIO.IOWant Or LanReg.REG.CheckZip Or LegacyAttachmnts) _
        And .MyAttachments(i).InlineStatus = M2F_Attachment.InLineResult.ILIsAttachment And Not PublicValues.LegacyBezig Then
                            casestr = casestr & "C"
                            oAtt = .MyAttachments(i).AttObject
                            casestr = casestr & "D"
                            ' A missing attachment object is logged with its one-based position
                            ' and skipped; nothing is written for it.
                            If oAtt Is Nothing Then
                                casestr = casestr & "E"
                                LogLog("[Err???] Item " & CStr(i + 1) & ": Att Is Nothing !!",
                                       CLogger.LogCommandType.StandardLog_Command)
                            Else
                                casestr = casestr & "F"
                                ' Ext holds the whole attachment file name, not just an extension;
                                ' an empty constructed name falls back to the name reported by the
                                ' attachment object itself.
                                If .MyAttachments(i).Filename = "" Then .MyAttachments(i).Filename = oAtt.FileName
                                Ext = .MyAttachments(i).Filename
                                strAttFullName = FullAttFolder & Ext
                                ' The full path is cleaned as a whole. The "_#n" variants below,
                                ' however, are built from FullAttName, whose name and extension
                                ' parts come from the attachment record rather than from the
                                ' cleaned path.
                                strAttFullName = FCBewaar.CleanFileName(strAttFullName)
                                casestr = casestr & "G"
                                FullAttName = GetAttFileNameParts(.MyAttachments(i))
                                PublicValues.LogValue("Attachment FullName", strAttFullName)
                                ' The status text takes resource 87 with two arguments produced by
                                ' splitting on "%&^": the attachment name and a line break.
                                PublicValues.StScr.UpdateStatus(LanReg.LAN.ResString(87, ILang.ResStringType.RSCaptions,
                                                                                    Split(Ext & "%&^" & vbCrLf, "%&^")) &
                                                                " " & FullAttFolder)

                                ' In Veel2FileBezig mode the intended path is stored first. An
                                ' existing file with ReplaceMsgs off ends the whole function with
                                ' True, so the message itself and any later attachments are not
                                ' processed in that call.
                                If PublicValues.Veel2FileBezig Then
                                    .MyAttachments(i).FullName = strAttFullName
                                    If File.Exists(strAttFullName) And Not LanReg.REG.ReplaceMsgs Then
                                        Return True
                                    End If
                                End If

                                If .MyAttachments(i).Status = M2F_Attachment.AttachmentSaveIO.IOWant Then
                                    'Save attachment files ( not it's implementation in text or htm )
                                    'At the audit stage Attname is generated and tested if it exists.
                                    casestr = casestr & "J"
                                    ' Probes numbered names until one is free. With Name "a" and
                                    ' Ext ".pdf", where "a.pdf" and "a_#1.pdf" already exist, the
                                    ' loop stops at "a_#2.pdf" with cnt = 2.
                                    Dim cnt As Integer = 0
                                    While File.Exists(strAttFullName)
                                        casestr = casestr & "K"
                                        cnt = cnt + 1
                                        strAttFullName = FullAttFolder & FullAttName.Name & "_#" & cnt.ToString &
                                                         FullAttName.Ext
                                    End While


                                    ' ItemSaved is shared with the message-saving part below; if
                                    ' that part is skipped, the last attachment result is what
                                    ' remains in it.
                                    ItemSaved = TrySaveAtt(oAtt, strAttFullName)
                                    If ItemSaved Then
                                        casestr = casestr & "L"
                                        'Do not test for file existence if it is marked with IOSaved
                                        'This value is needed in the routine LogSavedFilesToDB

                                        'outlook rename
                                        If .MyAttachments(i).RenameToZip <> "" Then
                                            casestr = casestr & "M"
                                            ' The zip-renamed path replaces the saved path only
                                            ' when RenameExtensionToZip returns a non-empty
                                            ' string; otherwise the original path is kept.
                                            signedPath = RenameExtensionToZip(strAttFullName)
                                            If signedPath <> "" Then
                                                strAttFullName = signedPath
                                            End If
                                        End If

                                        If .MyAttachments(i).Status = M2F_Attachment.AttachmentSaveIO.IOWant Then
                                            casestr = casestr & "N"

                                            ' The file gets the mail's date. A failure is only
                                            ' logged, and the attachment still becomes IOSaved.
                                            If Not EF.FileSetDateTime(strAttFullName, tmpSaveDate) Then
                                                Logger.ErrorR("EF.FileSetDateTime is False!", -2)
                                            Else
                                                AttDateTimeIsSet = True
                                            End If
                                            .MyAttachments(i).Status = M2F_Attachment.AttachmentSaveIO.IOSaved
                                        End If

                                        ' When a numbered name was needed, the stored file name is
                                        ' updated to the suffixed form, so later consumers see the
                                        ' name actually on disk.
                                        If cnt > 0 Then
                                            casestr = casestr & "O"
                                            .MyAttachments(i).Filename = FullAttName.Name & "_#" & cnt.ToString &
                                                                         FullAttName.Ext
                                        End If

                                        ' FullName is recorded only once the status is IOSaved,
                                        ' matching the earlier note that IOSaved entries skip the
                                        ' file-existence test.
                                        If .MyAttachments(i).Status = M2F_Attachment.AttachmentSaveIO.IOSaved Then
                                            casestr = casestr & "P"
                                            .MyAttachments(i).FullName = strAttFullName
                                        End If


                                        ' A saved attachment that is itself a .msg file is passed
                                        ' to Legacy.UpdateFile with a fresh, empty FCMeta. The
                                        ' result is only logged and does not affect ItemSaved.
                                        If strAttFullName.ToLower.EndsWith(".msg") Then
                                            casestr = casestr & "Q"
                                            Dim tmpMeta As New mcInterface.FCMeta
                                            bMsgUpdated = Legacy.UpdateFile(tmpMeta, strAttFullName, False, True, "")
                                            PublicValues.LogValue("UpdateFile of msg attachment", bMsgUpdated.ToString)
                                        End If


                                        'M2F starts a new procedure to make shortcuts
                                        If Not (PublicValues.LegacyBezig Or PublicValues.Veel2FileBezig) Then
                                            Try
                                                shortcutFullName = strAttFullName

                                                saveFilename = strAttFullName

                                                ' The existence check is done after any zip rename,
                                                ' so it tests the final path.
                                                If ItemSaved And File.Exists(strAttFullName) _
                                                AndAlso saveFilename <> "" Then
                                                    SaveFolderInfo = M2FMetaCollect.GetSavedFilesDir()

                                                    If SaveFolderInfo = "" Then
                                                        LogError("SERIOUS ERROR: Cannot find or create SavedFiles folder", -8398)
                                                        ' Continue For skips the rest of this attachment's
                                                        ' iteration, including the "S" breadcrumb and the
                                                        ' reset of oAtt.
                                                        Continue For
                                                    Else
                                                        ShortcutFolder = M2FLib.GetDir(saveFilename, False)
                                                        If ShortcutFolder.Contains("\") Then

                                                            ' The value is split at its last backslash. For
                                                            ' example, "C:\Mail\Proj" gives SaveDirectory
                                                            ' "C:\Mail" and ShortcutFolder "Proj", and these are
                                                            ' recombined as the shortcut target.
                                                            SaveDirectory = ShortcutFolder.Substring(0, ShortcutFolder.LastIndexOf("\"))
                                                            ShortcutFolder = ShortcutFolder.Substring(ShortcutFolder.LastIndexOf("\") + 1)
                                                        Else
                                                            SaveDirectory = ShortcutFolder
                                                        End If

                                                        ' AttSaved becomes True only when the saved-files
                                                        ' folder exists and MakeShortcut succeeds; it is one
                                                        ' of the two flags that trigger the shortcut pruning
                                                        ' at the end.
                                                        If Directory.Exists(SaveFolderInfo) AndAlso M2FLib.MakeShortcut(SaveFolderInfo,
                                                                                               ShortcutFolder,
                                                                                               M2FLib.GetDir(SaveDirectory, True
                                                                                                       ) &
                                                                                               ShortcutFolder
                                                                                              ) Then
                                                            AttSaved = True
                                                        End If
                                                    End If

                                                Else
                                                    PublicValues.LogError("Shortcut not made", -385)
                                                    PublicValues.LogValue("ItemSaved", ItemSaved.ToString)
                                                    PublicValues.LogValue("FullName", shortcutFullName)
                                                    PublicValues.LogValue("SaveFile", saveFilename)
                                                End If

                                            Catch ex As Exception
                                                ' The exception is caught per attachment, so a
                                                ' shortcut failure does not stop the remaining
                                                ' attachments from being saved.
                                                PublicValues.LogError(ex, "create shortcut of saved file")
                                            End Try

                                        End If
                                    Else
                                        ' A failed write marks the entry IOError and logs the
                                        ' intended path; the loop then goes on to the next
                                        ' attachment.
                                        casestr = casestr & "R"
                                        'Attachment not saved: generate msg on error screen
                                        .MyAttachments(i).Status = M2F_Attachment.AttachmentSaveIO.IOError
                                        PublicValues.LogError("Attachment '" & strAttFullName & "' niet gesaved!",
                                                        -135)
                                    End If
                                End If
                                casestr = casestr & "S"
                                oAtt = Nothing
                            End If
                        End If
                    End If
                Next
                AddInCode.LogMailItemSaved(EMail, "6")

                ' For attachment processing the result is True regardless of how the individual
                ' attachment writes went; the message save, the zip swap, the database step and
                ' the shortcuts below are skipped.
                If IsAttachment Then
                    Return True
                End If

                LogRecipients(EMail, " a")

                'Create a MailID for deleting when attachments are renamed.
                'used in the message directory!
                Dim MailIDFormat As String = GetMailIDFormat(EMail)

                ' MailIDFormat and ConversationIndex identify this mail. They are handed to
                ' SafeDeleteFile and are compared with the MailID and InternalID custom properties
                ' of any same-named file found after the save.
                casestr = casestr & "k"
                Dim PostBoekInfo As String = ""

                Dim ConversationIndex As String = .ConversationIndex

                'This is the code for the book database
                If LanReg.REG.UseDB And Not PublicValues.Veel2FileBezig Then
                    casestr = casestr & "l"
                    Dim PostBoekRef As M2F_Mail.TypPostBoekInfo = .Reference(False, "")
                    PostBoekInfo = Conversions.TPBIToStr(PostBoekRef)
                End If

                'delete a previous made attachment zip if exists ( e.g. at repeating message creation
                'Set the name of the zip file in the msg-file

                AddInCode.LogMailItemSaved(EMail, "7")
                ' Runs backwards because collection position i + 1 is deleted and the zip is
                ' appended at the end. Positions below i + 1 do not shift, so the entries still to
                ' be processed keep matching MyAttachments(i).
                For i = attachcount - 1 To 0 Step -1
                    If .MyAttachments(i) IsNot Nothing Then
                        If .MyAttachments(i).RenameToZip <> "" Then
                            ' A zip file that is not on disk is logged, and that attachment is
                            ' left in the mail unchanged.
                            If Not File.Exists(.MyAttachments(i).RenameToZip) Then
                                Logger.ErrorR("Attachment '" & .MyAttachments(i).RenameToZip & "' not found!", -1)
                                Continue For
                            Else
                                Try
                                    'delete the first placed attachment with only value the name of the new zip-file.
                                    .oRDOMail.Attachments.Item(i + 1).Delete()
                                    .oRDOMail.Attachments.Add(.MyAttachments(i).RenameToZip)
                                    ' The zip file is deleted only after the replacement above
                                    ' succeeded, and then the mail is saved again below.
                                    Kill(.MyAttachments(i).RenameToZip)
                                    ' Set only after Delete, Add and Kill have all succeeded; an
                                    ' exception in any of them leaves the flag as it was.
                                    shouldReconnect = True
                                Catch ex As Exception
                                    Logger.ErrorR("Replace Attachment '" & .MyAttachments(i).RenameToZip & "' with zip!", -2)
                                End Try
                            End If
                        End If

                    End If
                Next

                AddInCode.LogMailItemSaved(EMail, "8")

                If shouldReconnect Then
                    casestr = casestr & "m"
                    EmailBewerkingen.EMailSave(EMail, False, False)
                End If

                'Determine OriginalFullName for later use
                OriginalFullName = .FilePath & GetFileName(EMail, ".msg")

                PublicValues.LogValue(".FileName.DateTimePart", .FileName.DateTimePart)

                PublicValues.LogValue("SaveDate", tmpSaveDate.ToString)

                ' StrFullName takes its extension from GetFileName(EMail, ""), while
                ' OriginalFullName above always ends in ".msg"; the two are compared later when
                ' the date is part of the name.
                StrFullName = .FilePath & GetFileName(EMail, "")
                PublicValues.LogValue("FullName (1)", StrFullName)

                'Try to save this message in a file
                If Not PublicValues.Veel2FileBezig OrElse Not File.Exists(StrFullName) OrElse
                   LanReg.REG.ReplaceMsgs Then
                    ' Entered on every normal call. In Veel2FileBezig mode it is entered only when
                    ' the target does not exist yet or ReplaceMsgs is on. When skipped, ItemSaved
                    ' keeps whatever the attachment loop left in it.
                    casestr = casestr & "n"

                    ' Without a date in the name, collisions are resolved by numbering. The
                    ' extension is cut off and "_#n" is inserted before it, so "C:\M\Subject.msg"
                    ' becomes "C:\M\Subject_#1.msg".
                    If Not .Settings.DateInFileName Then
                        casestr = casestr & "o"
                        Dim Cnt As Integer = 0
                        Do While File.Exists(StrFullName)
                            Cnt = Cnt + 1
                            StrFullName = Left(.FilePath & GetFileName(EMail, ""),
                                               Len(.FilePath & GetFileName(EMail, "")) - Len(.FileName.Extension)) &
                                          "_#" & Cnt.ToString &
                                          .FileName.Extension
                        Loop
                        PublicValues.LogValue("FullName (2)", StrFullName)
                        If Cnt > 0 Then
                            ' The file name data is read into a local, its Extra part is set to
                            ' the suffix, and it is assigned back as a whole, so .FileName
                            ' reflects the numbered name.
                            AttFileName = .FileName
                            AttFileName.Extra = "_#" & Cnt.ToString
                            .FileName = AttFileName
                        End If
                    End If


                    PublicValues.LogValue("FullName (3)", StrFullName)

                    If StrFullName <> "" Then
                        ' When SafeDeleteFile returns False, nothing in this block runs and
                        ' ItemSaved is not recomputed. FilesAsked is passed here and is read after
                        ' the save to decide whether an extra numbered file has to be cleaned up.
                        If SafeDeleteFile(EMail, MailIDFormat, ConversationIndex, FilesAsked) Then
                            casestr = casestr & "p"
                            PublicValues.StScr.UpdateStatus(LanReg.LAN.ResString(86, ILang.ResStringType.RSCaptions,
                                                                             Split(
                                                                                 .FileName.MsgSubjectPart &
                                                                                 ".msg%&^" & vbCrLf & "%&^" &
                                                                                 .FilePath, "%&^")))
                            ' The shared override flag is raised before the mail is saved again;
                            ' nothing in this function sets it back.
                            PublicValues.pAlwaysSaveOverride = True

                            EmailBewerkingen.EMailSave(EMail, False, False)

                            'eventuele extra _1 na save op harde schijf op basis van Outlook-msg file (zie ook RenameToMsg)
                            If FilesAsked Then
                                casestr = casestr & "q"
                                Dim aUC As Integer = 1  'After the EMailSave a second file is possibly generated in Outlook (e.g. Subject.msg and Subject_1.msg).
                                'This makes the second possible name when only the first file was wanted.
                                Dim AttSubj As String = .FileName.MsgSubjectPart
                                ' Tries Subject_1, Subject_2 and so on. The loop stops at the
                                ' first name that does not exist, or at the first existing file
                                ' whose MailID and InternalID properties both match this mail,
                                ' which is then deleted. If Subject_1 belongs to another mail and
                                ' Subject_2 is free, the loop ends on Subject_2.
                                Do
                                    OriginalFileName = AttSubj & "_" & aUC.ToString
                                    AttFileName = .FileName
                                    AttFileName.MsgSubjectPart = OriginalFileName
                                    .FileName = AttFileName
                                    StrFullName = Left(.FilePath & GetFileName(EMail, ""),
                                                       Len(.FilePath & GetFileName(EMail, "")) -
                                                       Len(.FileName.Extension)) & .FileName.Extension
                                    If Not File.Exists(StrFullName) Then
                                        Exit Do
                                    End If
                                    If StrComp(MailIDFormat, DSO21Properties.GetCustomPropertyFromFile(StrFullName, "MailID")) _
                                      = 0 And StrComp(ConversationIndex,
                                          DSO21Properties.GetCustomPropertyFromFile(StrFullName, "InternalID")) = 0 Then
                                        File.Delete(StrFullName)
                                        Exit Do
                                    End If
                                    aUC = aUC + 1
                                Loop
                                ' The subject becomes the last name tried, whether the loop ended
                                ' on a free name or on a deleted matching file.
                                .MySubject(False) = OriginalFileName
                            End If
                            PublicValues.LogValue("FullName (4)", StrFullName)

                            'Should the filename only differ on time, outlook should not be used for saving
                            If .Settings.DateInFileName AndAlso Not OriginalFullName Like "" Then
                                ' TryDelete is evaluated only when the old .msg exists and
                                ' FilesAsked is False, because of the AndAlso. A failed delete
                                ' counts as a problem only for items that are message files.
                                If (File.Exists(OriginalFullName) And Not FilesAsked) _
                                   AndAlso (Not InteropForms.TryDelete(OriginalFullName) And EMail.IsMsgFile) Then
                                    blnProblems = True
                                End If
                            End If

                            ' OriginalFullName is overwritten with the planned path. An existing
                            ' target file blocks the write for message-file items.
                            If Not blnProblems Then
                                OriginalFullName = StrFullName

                                If File.Exists(StrFullName) And EMail.IsMsgFile Then
                                    blnProblems = True
                                End If
                                If Not (blnProblems) Then
                                    casestr = casestr & "r"
                                    saveFilename = StrFullName
                                    ' FCOutput receives the bare file name after the last
                                    ' backslash and the real destination folder. With a temp dir
                                    ' the write goes to pLocalTempDir & name: "C:\Mail\A.msg" with
                                    ' temp dir "C:\Tmp\" is written as "C:\Tmp\A.msg", and
                                    ' SourcePath records the temp dir.
                                    Meta.FCOutput.FileName = StrFullName.Substring(StrFullName.LastIndexOf("\") + 1)

                                    Meta.FCOutput.DestinationPath = .FilePath
                                    If blnTempDir Then
                                        StrFullName = PublicValues.pLocalTempDir & StrFullName.Substring(StrFullName.LastIndexOf("\") + 1)
                                        Meta.FCOutput.SourcePath = PublicValues.pLocalTempDir
                                    End If

                                    ' This check runs even without a temp dir configured, and a
                                    ' successful recreation replaces the shared pLocalTempDir
                                    ' value.
                                    If Not Directory.Exists(PublicValues.pLocalTempDir) Then
                                        Try
                                            LogLog("tmp dir not found, trying to recreate",
                                                   CLogger.LogCommandType.StandardLog_Command)
                                            PublicValues.pLocalTempDir = M2FMetaCollect.GetTmpSavedir()
                                        Catch ex As Exception
                                            PublicValues.LogError(ex, "Trying to create dir '" & PublicValues.pLocalTempDir & "'")
                                        End Try
                                    End If
                                    EMail.SaveAs(StrFullName)

                                    PublicValues.LogValue("FullName(5)", StrFullName)

                                End If
                                ' After OriginalFullName was set to StrFullName, only the temp-dir
                                ' rewrite can have changed StrFullName. AllowedName is set only
                                ' when the paths differ and an AllowedChars setting exists.
                                If Not FullNamesEqual(OriginalFullName, StrFullName) _
                                      And Not INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS,
                                                          "AllowedChars", "") Like "" Then
                                    .AllowedName = StrFullName
                                End If
                                ' Success is judged by the file being present at the written path,
                                ' which may be the temp-dir path.
                                ItemSaved = File.Exists(StrFullName)
                            Else
                                ItemSaved = False
                            End If

                            ' Message-file items always count as saved here, even after
                            ' blnProblems prevented the write.
                            If EMail.IsMsgFile Then ItemSaved = True
                            PublicValues.LogValue("ItemSaved", ItemSaved.ToString)
                            ' In Veel2FileBezig mode a failed save is also added to the
                            ' many-to-file log.
                            If PublicValues.Veel2FileBezig And Not ItemSaved Then ManyToFile.AddToManyToFileLog("File not saved: " & StrFullName)
                            If ItemSaved Then
                                PublicValues.LogValue("EMail.NewMail", CStr(.NewMail))
                                ' New mails get the extra info only when AddM2FInfo is on;
                                ' existing items get it unless they are message files, so an
                                ' existing message-file item gets none.
                                If .NewMail Then
                                    If LanReg.REG.AddM2FInfo Then
                                        Call UserPropsModule.add_M2FInfo(EMail)
                                    End If
                                ElseIf Not EMail.IsMsgFile Then
                                    Call UserPropsModule.add_M2FInfo(EMail)
                                End If
                                PublicValues.LogValue("FullName (6)", StrFullName)
                                ' The properties are gathered from the mail and always passed to
                                ' SaveXml later. They are written into the file itself only when
                                ' that file is not read-only.
                                props = DSO21Properties.PropertiesToUpdateFrom(EMail)

                                If Not FileSystemManipulation.isReadOnly(StrFullName) Then

                                    props.CP_DBRef = PostBoekInfo
                                    ' GP_FullName goes through RenameVariableToMsg. GP_M2FName is
                                    ' set only for ".m2f" files, and GP_DestinationName only when
                                    ' a temp dir is in use, where it records the final destination
                                    ' rather than the temp path.
                                    props.GP_FullName = RenameVariableToMsg(StrFullName)
                                    If StrFullName.ToLower.EndsWith(".m2f") Then props.GP_M2FName = StrFullName

                                    If blnTempDir Then props.GP_DestinationName = RenameVariableToMsg(saveFilename)

                                    DSO21Properties.UpdateProperties(props, problemsDetected, "")

                                    PublicValues.LogValue("FullName (7)", StrFullName)

                                    ' When property writing reports problems, the problem text is
                                    ' appended to FileName.Extra, the current file is added to the
                                    ' recovery list together with the name recomputed from that
                                    ' Extra, and StrFullName and saveFilename are moved to the
                                    ' recomputed name. SaveDirectory temporarily holds just a file
                                    ' name here.
                                    If problemsDetected <> "" Then
                                        AttFileName = .FileName
                                        AttFileName.Extra = AttFileName.Extra & problemsDetected
                                        .FileName = AttFileName
                                        Add2RecoveryList(StrFullName, .FilePath & GetFileName(EMail, ""))
                                        CheckRecoveryList()
                                        SaveDirectory = GetFileName(EMail, "")
                                        StrFullName = .FilePath & SaveDirectory
                                        saveFilename = StrFullName
                                        If blnTempDir Then
                                            StrFullName = PublicValues.pLocalTempDir & SaveDirectory
                                            Meta.FCOutput.FileName = SaveDirectory
                                        End If
                                        PublicValues.LogValue("FullName (8)", StrFullName)
                                    End If
                                End If

                                PublicValues.LogValue(".Data.DateTime [Before MySetFileTime]", .MyDateTime.ToString)
                                ' The date result is remembered so that, after RenameFileToMsg2,
                                ' the timestamp is set a second time only if this first attempt
                                ' failed.
                                AttDateTimeIsSet = False
                                If Not EF.FileSetDateTime(StrFullName, .MyDateTime) Then
                                    Logger.ErrorR("EF.FileSetDateTime is False!", -2)
                                    AttDateTimeIsSet = False
                                Else
                                    AttDateTimeIsSet = True
                                End If
                                PublicValues.LogValue("fDTIsSet", CStr(AttDateTimeIsSet))
                                PublicValues.LogValue("FullName (9)", StrFullName)
                                ' The rename result is only logged. AllowedName is refreshed to
                                ' StrFullName only when it was already set.
                                Dim isRenamed As Boolean = RenameFileToMsg2(StrFullName, False)

                                PublicValues.LogValue("RenameFileToMsg2", isRenamed.ToString)
                                If .AllowedName <> "" Then .AllowedName = StrFullName

                                PublicValues.LogValue("FullName (10)", StrFullName)
                                If Not AttDateTimeIsSet Then
                                    If Not EF.FileSetDateTime(StrFullName, .MyDateTime) Then
                                        LogError("EF.FileSetDateTime is False!", -2)
                                    End If
                                End If
                                ' EF.FileSetReadOnly is tried first, and
                                ' FileSystemManipulation.SetReadOnly is used only when it returns
                                ' False.
                                If blnReadOnly Then
                                    If Not EF.FileSetReadOnly(StrFullName) Then
                                        FileSystemManipulation.SetReadOnly(StrFullName)
                                    End If
                                End If

                                PublicValues.LogValue("FullName (11)", StrFullName)

                                ' The XML is written after the read-only step, and ItemSaved is
                                ' then recomputed from the file's existence; this is the value
                                ' returned for a normal save.
                                PublicValues.SaveXml(StrFullName, props, False)
                                ItemSaved = File.Exists(StrFullName)
                                PublicValues.LogValue("ItemSaved", CStr(ItemSaved))
                                If blnReadOnly Then
                                    Dim isRO = FileSystemManipulation.isReadOnly(StrFullName)
                                    PublicValues.LogValue("IsReadonly", isRO.ToString)

                                    'Sometimes, after all these actions, the file isn't readonly anymore
                                    If Not isRO Then
                                        LogLog("Set Readonly once more", CLogger.LogCommandType.StandardLog_Command)
                                        Dim dummy As Boolean = False
                                        Try
                                            ' dummy records whether setting FileInfo.IsReadOnly
                                            ' succeeded; an exception is swallowed and leads to
                                            ' the fallback pair of read-only calls.
                                            Dim fi As New FileInfo(StrFullName)
                                            fi.IsReadOnly = True
                                            dummy = True
                                        Catch ex As Exception

                                        End Try
                                        If Not dummy Then
                                            LogLog("Unsuccessful, try once more", CLogger.LogCommandType.StandardLog_Command)
                                            If Not EF.FileSetReadOnly(StrFullName) Then
                                                FileSystemManipulation.SetReadOnly(StrFullName)
                                            End If
                                        Else
                                            LogLog("SUCCESS!!", CLogger.LogCommandType.StandardLog_Command)
                                        End If
                                        isRO = FileSystemManipulation.isReadOnly(StrFullName)
                                        PublicValues.LogValue("IsReadonly", isRO.ToString)
                                    End If

                                End If

                                'boek ook het XML bestand in de Logging database (msg file wordt NIET gelogd
                                If LanReg.REG.UseDB And Not PublicValues.Veel2FileBezig Then
                                    ' The database record uses saveFilename, which is the
                                    ' destination path even when the file was written through the
                                    ' temp dir.
                                    DatabaseController.UpdateRefRecord(PostBoekInfo, saveFilename, .MyDateTime, .ProjectDir)
                                    PublicValues.LogValue("FullName (12)", StrFullName)
                                End If


                            Else
                                ' A missing file is reported only when bMsg is set and no problem
                                ' was detected beforehand. The text is built from resource 42, an
                                ' optional Redemption SaveAs section when SaveAsError is
                                ' non-empty, and resource 53.
                                If bMsg And Not blnProblems Then
                                    'Er kan een timing probleem zijn met HDD reads
                                    Dim strError As String
                                    strError = LanReg.LAN.ResString(42, ILang.ResStringType.RSErrors, Nothing)
                                    If PublicValues.SaveAsError <> "" Then
                                        strError = strError & vbCrLf & "Error 14823 - Redemption SaveAs error"
                                        strError = strError & vbCrLf & vbCrLf & "Error Message:" & vbCrLf &
                                                   PublicValues.SaveAsError
                                    End If
                                    strError = strError & vbCrLf & vbCrLf & LanReg.LAN.ResString(53, ILang.ResStringType.RSErrors, Nothing)
                                    ' With the logger off, the failure is only logged and no box
                                    ' is shown. With it on, the status screen is hidden first, and
                                    ' the drag-drop screen also suppresses the box.
                                    If Logger.LoggerOn Then
                                        StScr.Verberg()
                                        LogError("Item not saved. User message: " & strError, -777)
                                        If Not PublicValues.pDragDropScreen Then
                                            If (Veel2FileBezig And pContinueMany2File) Then BlnVraag = False

                                            If BlnVraag Then
                                                ' Choosing Cancel sets the Static flag to False, so
                                                ' this and every later call in the process skips the
                                                ' box; OK leaves it True.
                                                BlnVraag =
                                                    Not _
                                                    (MsgBox(
                                                        strError & vbCrLf & vbCrLf & StrFullName,
                                                        MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical,
                                                        My.Application.Info.Title) =
                                                     MsgBoxResult.Cancel)
                                            End If
                                        End If
                                    Else
                                        LogError("Item not saved. (geen gebruikersmelding): " & strError, -778)
                                    End If
                                Else
                                    LogLog("No action. Don't save Msg second time",
                                           CLogger.LogCommandType.StandardLog_Command)
                                End If
                            End If
                        End If
                    End If
                End If
                LogRecipients(EMail, " b")


                Dim strMoveDir As String = ""

                PublicValues.LogValue("EMail.OLItemIsNotNothing 1", BasicFunctions.Bool2String(.OLItem Is Nothing))
                PublicValues.LogValue("EMail.UserProperties.Count 2", EMail.UserProperties.Count.ToString)

                ' The follow-up steps below run only when FilePath is a valid path and the item
                ' counted as saved.
                If FileSystemManipulation.isPath(.FilePath, False, False, False) AndAlso ItemSaved Then

                    ' The move marker is prepared only for items that are not message files and
                    ' only when NoOLMISave is not "True". With AddDirToColumn it becomes ">]"
                    ' followed by ten spaces and the folder; otherwise it is just ">]".
                    If Not .IsMsgFile And INIRegistryLib.GetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS,
                                                        "NoOLMISave", "", Nothing) <> "True" Then
                        Try
                            If INIRegistryLib.M2FRegSetting("AddDirToColumn", False) Then
                                casestr = casestr & "t"
                                strMoveDir = ">]" & Space(10) & .FilePath
                            Else
                                casestr = casestr & "u"
                                strMoveDir = ">]"
                            End If

                            casestr = casestr & "1"

                        Catch ex As Exception
                            PublicValues.LogError(ex, "[Add user properties to mailitem]")
                        End Try
                    End If

                    PublicValues.LogValue("EMail.UserProperties.Count 3", EMail.UserProperties.Count.ToString)
                    'Add the save directory to the subject if the message is internal
                    If Not EMail.IsMsgFile Then
                        ' The subject is treated as "" if it is Nothing. Any existing " >]" part
                        ' is handed to RemoveFromNew before " >]" and the folder are appended for
                        ' internal mail, and the item is then saved.
                        If INIRegistryLib.M2FRegSetting("AddInternalDirToSubject", False) Then
                            casestr = casestr & "v"
                            PublicValues.LogValue(".MySubject 1", .MySubject(False))
                            If .MySubject(False) Is Nothing Then .MySubject(False) = ""

                            If .MySubject(False) <> "" Then
                                If .MySubject(False).Contains(" >]") Then
                                    .MySubject(False) = StringManipulations.RemoveFromNew(.MySubject(False), " >]")
                                End If
                            End If

                            PublicValues.LogValue(".MySubject 2", .MySubject(False))
                            If EmailBewerkingen.InternalMail(EMail, False) Then .MySubject(False) = .MySubject(False) & " >]" & .FilePath
                            PublicValues.LogValue(".MySubject 3", .MySubject(False))
                            .Save(False, False)
                        End If
                    End If


                    'Move the original item if needed
                    If Not .ItemSending Then
                        ' Nothing is printed or moved while the item is still being sent.
                        PublicValues.LogValue("EMail.OLItemIsNotNothing 2", BasicFunctions.Bool2String(.OLItem IsNot Nothing))

                        SaveDirectory = .FilePath & GetFileName(EMail, "")

                        If blnTempDir Then
                            ' With a temp dir, the existence check below looks at the temp-dir
                            ' path instead of the destination.
                            SaveDirectory = StrFullName
                        End If
                        'voorkom eventuele problemen omdat msg-bestand niet bestaat
                        If File.Exists(SaveDirectory) Then
                            PublicValues.LogValue("file.exists(" & SaveDirectory & ")", "True")

                            ' Printing is done only when PrintMail is set and neither
                            ' Veel2FileBezig nor LegacyBezig mode is active, and its outcome is
                            ' only logged.
                            If Not PublicValues.Veel2FileBezig And Not PublicValues.LegacyBezig AndAlso .PrintMail Then
                                If .PrintOLMail() Then
                                    LogLog("Printing success", CLogger.LogCommandType.StandardLog_Command)
                                Else
                                    LogLog("Printing NOT success", CLogger.LogCommandType.StandardLog_Command)
                                End If
                            End If

                            PublicValues.LogValue("EMail.OLItemIsNotNothing 3", BasicFunctions.Bool2String(.OLItem IsNot Nothing))

                            AddInCode.LogMailItemSaved(EMail, "4")
                            ' MoveMail is tried twice with the same arguments; only a second
                            ' failure shows the resource 31 message.
                            If Not MoveMail(EMail, StrFullName, strMoveDir) Then
                                If Not MoveMail(EMail, StrFullName, strMoveDir) Then
                                    MsgBox(LanReg.LAN.ResString(31, ILang.ResStringType.RSErrors, Nothing),
                                       MsgBoxStyle.Exclamation, "MailToFile")
                                End If
                            End If
                            AddInCode.LogMailItemSaved(EMail, "5")
                        Else
                            PublicValues.LogValue("file.exists(" & SaveDirectory & ")", "FALSE!")
                        End If
                    End If
                End If
            End With

            ' Below, the shortcut for the saved message is built from saveFilename, which holds
            ' the destination path rather than any temp-dir path.
            LogRecipients(EMail, " c")
            'creer een shortcut naar de zopas gemaakte msg file
            If Not (PublicValues.LegacyBezig Or PublicValues.Veel2FileBezig) Then
                Try
                    shortcutFullName = StrFullName
                    ' Requires ItemSaved, an existing file at StrFullName and a non-empty
                    ' saveFilename; otherwise the values involved are logged instead.
                    If ItemSaved And File.Exists(StrFullName) AndAlso saveFilename <> "" Then

                        'Create the shortcut in 1 specified directory
                        SaveFolderInfo = M2FMetaCollect.GetSavedFilesDir()
                        ShortcutFolder = saveFilename

                        ' A trailing backslash is removed so that the split below takes the last
                        ' real path component as ShortcutFolder.
                        If ShortcutFolder.EndsWith("\") Then ShortcutFolder = ShortcutFolder.Substring(0, ShortcutFolder.Length - 1)
                        If ShortcutFolder.Contains("\") Then

                            SaveDirectory = ShortcutFolder.Substring(0, ShortcutFolder.LastIndexOf("\"))
                            ShortcutFolder = ShortcutFolder.Substring(ShortcutFolder.LastIndexOf("\") + 1)
                        Else
                            SaveDirectory = ShortcutFolder
                        End If
                        PublicValues.LogValue("FullName (13)", SaveDirectory)
                        ' Unlike the attachment shortcut, the whole saveFilename is passed as the
                        ' target. bMsgSaved becomes True only when MakeShortcut succeeds.
                        If Directory.Exists(SaveFolderInfo) AndAlso M2FLib.MakeShortcut(
                            SaveFolderInfo, ShortcutFolder,
                            saveFilename
                            ) Then
                            bMsgSaved = True
                        End If
                    Else
                        LogError("Shortcut not made", -385)
                        LogValue("ItemSaved", ItemSaved.ToString)
                        LogValue("FullName", shortcutFullName)
                        LogValue("SaveFile", saveFilename)
                    End If
                Catch ex As Exception

                    PublicValues.LogError(ex, "create shortcut of saved file")
                End Try
            End If

            LogValue("AttSaved", CStr(AttSaved))

            LogValue("MsgSaved", CStr(bMsgSaved))
            ' Pruning runs only when at least one shortcut was made during this call.
            If AttSaved Or bMsgSaved Then
                Try
                    ' The DirectoryInfo is built from SaveFolderInfo as it was before the refresh
                    ' on the next line; the refreshed value only decides whether the folder
                    ' listing runs.
                    Dim SavedFolder As New DirectoryInfo(SaveFolderInfo)
                    Dim SortedFiles As New List(Of String)
                    SaveFolderInfo = M2FMetaCollect.GetSavedFilesDir()
                    If SaveFolderInfo <> "" Then
                        ' Each link is keyed by its last write time as a fixed 14-digit
                        ' "yyyyMMddHHmmss" prefix, so a plain string sort orders them oldest
                        ' first.
                        For Each lnkFile As FileInfo In SavedFolder.GetFiles("*.lnk")
                            SortedFiles.Add(lnkFile.LastWriteTime.ToString("yyyyMMddHHmmss") &
                                            lnkFile.FullName)
                        Next

                    End If
                    ' All but the newest MaxShortcuts links are deleted. With MaxShortcuts 3 and 5
                    ' links, j runs from 0 to 1 and removes the two oldest.
                    If SortedFiles.Count > MaxShortcuts Then
                        SortedFiles.Sort()
                        For j = 0 To SortedFiles.Count - 1 - MaxShortcuts
                            ' Substring(14) strips exactly the timestamp prefix, leaving the full
                            ' path of the link.
                            SaveDirectory = SortedFiles(j).Substring(14) 'cut off the date prefix (yyyyMMddHHmmss)
                            If File.Exists(SaveDirectory) Then
                                File.Delete(SaveDirectory)
                            End If
                        Next
                    End If

                Catch ex As Exception
                    ' A cleanup failure is logged without the exception details and does not
                    ' change the returned result.
                    PublicValues.LogError("clean up lnk files", -429)

                End Try
            End If


            ' For a normal save this is the file-existence result recomputed after the XML step,
            ' or whatever the earlier branches left when that step was skipped.
            Return ItemSaved
        Catch ex As Exception

            ' On any exception the item is marked not to be removed from Outlook and saved again,
            ' then False is returned; the Finally block still logs the breadcrumb trail.
            PublicValues.LogError(ex, "")
            If EMail IsNot Nothing Then
                EMail.RemoveFromOL = False
                EMail.Save(False, False)
            End If

            Return False
        Finally
            ' The trace records method exit together with casestr, so the log shows both the end
            ' of the call and the branch path that was taken.
            PublicValues.LogMethodTrace("M2FSingleSaveDotNET (" & casestr & ")", False)
        End Try

    End Function

End Module
