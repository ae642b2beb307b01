' Saves an Outlook mail item through the add-in. For a mail being sent, it sends the sent copy to
' the add-in's temp folder, picks the store ID of the sender's account and hands the item to
' WriteMailData. For an existing mail, it saves through M2FSingleSaveDotNET and then moves the
' resulting file from the temp directory to its destination. When that move fails, the source and
' target paths go to AddTempMsgToReg. MoveAllFromTempToDestination works through the source*target
' pairs stored in the "TempMsgFiles" registry value and applies the same copy, read-only and
' delete steps.
Imports MailToFile365.CLogger
Imports System.IO
Imports MailToFile365.mcInterface

Partial Module SaveProcedures
    Private m_bErrorMsg As Boolean
    Private Const RecSeparator1 As String = "<|>"
    Private Const RecSeparator2 As String = "*?*"

    Private Const M2FAttHtml As String = "MailToFileAttachments.html"
    Private Const MaxShortcuts As Integer = 150 ' I want to size m_ShortCuts.Shortcuts upfront, and morover the existing Shortcut.html didn't make more than 100. So (to be safe) 150.

    ''' <summary>
    ''' Returns True only once the chosen branch has finished its save step: after WriteMailData
    ''' when sending, or with the result of M2FSingleSaveDotNET otherwise. An exception returns
    ''' whatever ReturnOK held at that point.
    ''' </summary>
    Public Function M2FSave(ByRef Meta As FCMeta, ByRef MyItem As M2F_Mail, Optional ByRef blnReadOnly As Boolean = True, Optional bMsg As Boolean = True) As Boolean
        Dim ReturnOK As Boolean = False
        Dim bBusySet As Boolean = False
        ' Trace string: one letter is appended per step and logged in Finally, so the log shows
        ' how far the method got. A sending mail whose sender matches the first account gives
        ' "a12345a0z6bc".
        Dim myFlow As String = "a"

        Try
            PublicValues.LogMethodTrace("M2FSave", True)
            If MyItem Is Nothing Then Return False
            PublicValues.LogValue("MyItem.ItemSending", MyItem.ItemSending.ToString())
            LogMailItemSaved(MyItem, "1")
            LogRecipients(MyItem, " 1")

            If MyItem.ItemSending Then
                myFlow &= "1"

                MyItem.DeleteAfterSubmit = False
                myFlow &= "2"

                ' Register M2F temp folder in registry for saving to disk:
                Register_M2FTemp(False)
                myFlow &= "3"

                ' The original sent-items folder is stored before SaveSentMessageFolder is pointed
                ' at the add-in temp folder. Its StoreID is the fallback store ID when no account
                ' matches below.
                MyItem.DefaultSaveSentMessageFolder = MyItem.SaveSentMessageFolder
                myFlow &= "4"

                MyItem.SaveSentMessageFolder = PublicValues.MainAddIn.OLMailTempFolder
                myFlow &= "5"

                PublicValues.LogValue("MyItem.DefaultSaveSentMessageFolder", MyItem.DefaultSaveSentMessageFolder.FolderPath)
                PublicValues.LogValue("MyItem.SaveSentMessageFolder", MyItem.SaveSentMessageFolder.FolderPath)
                MyItem.MailStoreID = MyItem.DefaultSaveSentMessageFolder.StoreID
                PublicValues.LogStoreID(MyItem.MailStoreID, "StoreID before searching AllAccounts", False)
                myFlow &= "a"
                ' Set the correct (I.M.O. related) store id in the MailStoreID variable:
                Dim SenderAddr As String = MyItem.MySenderAddress(False, False)
                Dim IsDefinite As Boolean = False
                PublicValues.LogValue("SenderAddr", SenderAddr)

                Dim n As Integer
                For n = 0 To AllAccounts.Count - 1
                    myFlow &= "0"
                    ' StrComp with CompareMethod.Text compares case-insensitively, so the sender
                    ' address matches an account SMTP address regardless of case. The first match
                    ' wins.
                    If StrComp(AllAccounts(n).SMTPAddress, SenderAddr, CompareMethod.Text) = 0 Then
                        myFlow &= "z"
                        MyItem.MailStoreID = AllAccounts(n).StoreID
                        IsDefinite = True
                        Exit For
                    End If
                Next
                ' Falls back to the default account's store. If no account is default either, the
                ' error is only logged and MailStoreID keeps the original sent folder's store ID;
                ' saving carries on.
                If Not IsDefinite Then
                    LogLog("Sender niet gevonden, daarom default account", LogCommandType.StandardLog_Command)
                    For n = 0 To AllAccounts.Count - 1
                        myFlow &= "1"
                        If AllAccounts(n).IsDefaultAccount Then
                            myFlow &= "2"
                            MyItem.MailStoreID = AllAccounts(n).StoreID
                            IsDefinite = True
                            Exit For
                        End If
                    Next
                End If
                If Not IsDefinite Then
                    PublicValues.LogError("Could not find default account!", -665)
                End If
                myFlow &= "6"
                PublicValues.LogStoreID(MyItem.MailStoreID, "StoreID after searching AllAccounts", False)
                myFlow &= "b"
                WriteMailData(MyItem)
                myFlow &= "c"
                ReturnOK = True
                LogRecipients(MyItem, " 2")
                LogMailItemSaved(MyItem, "2")
            Else
                myFlow &= "7"
                ' bBusySet lets Finally clear the busy flag even when an exception skips the reset
                ' a few lines further down.
                PublicValues.MailToFileBezig = True
                bBusySet = True
                LogMailInfo(MyItem)
                myFlow &= "8"

                ' M2FSingleSaveDotNET writes the file into the temp location described by
                ' Meta.FCOutput. The move below then carries it to the destination, so the order
                ' of these two calls matters.
                ReturnOK = M2FSingleSaveDotNET(Meta, MyItem, False, blnReadOnly, bMsg)
                myFlow &= "9"
                MoveFromTempToDestination(Meta)
                LogRecipients(MyItem, " 3")
                PublicValues.MailToFileBezig = False
                LogMailItemSaved(MyItem, "3")
            End If
            Return ReturnOK
        Catch ex As Exception
            PublicValues.LogError(ex, "")
            Return ReturnOK
        Finally

            ' Only clears the flag if this call set it, so a sending mail never resets a busy
            ' state set elsewhere.
            If bBusySet Then PublicValues.MailToFileBezig = False
            PublicValues.LogMethodTrace("M2FSave (flow=" & myFlow & ")", False)
        End Try

    End Function

    ''' <summary>
    ''' Moves the saved message, and its optional .m2fxml sidecar, from Meta.FCOutput.SourcePath to
    ''' DestinationPath under the same FileName. A failed message move is handed to AddTempMsgToReg
    ''' for a later retry.
    ''' </summary>
    Private Sub MoveFromTempToDestination(ByRef Meta As FCMeta)
        Dim myFlow As String = "a"
        Try
            PublicValues.LogMethodTrace("MoveFromTempToDestination", True)
            ' With no local temp directory nothing is moved and nothing is registered for a retry.
            If pLocalTempDir = "" Then
                LogLog("pLocalTempDir = <empty>!!", LogCommandType.StandardLog_Command)
                Return
            End If
            With Meta.FCOutput
                ' new algorithm:
                Dim strSource As String = GetFileName(.SourcePath, .FileName)
                Dim strTarget As String = GetFileName(.DestinationPath, .FileName)
                Dim fail As Boolean = False

                LogValue("SourceFile", strSource)
                LogValue("DestinationFile", strTarget)
                Try
                    LogLog("Before move msg from temp to destination", LogCommandType.StandardLog_Command)
                    ' Steps: clear read-only on the source, delete any existing target after
                    ' clearing its read-only flag, copy with overwrite, mark the target read-only,
                    ' then delete the source. A false return from ClearReadOnlyFSO on the source,
                    ' or any exception, sets fail. If the exception comes after the copy, the pair
                    ' is still registered; MoveAllFromTempToDestination then finds the target
                    ' present and only removes the source.
                    If ClearReadOnlyFSO(strSource) Then
                        If IO.File.Exists(strTarget) AndAlso ClearReadOnlyFSO(strTarget) Then
                            ' regular file.delete fails on enhanced file
                            IO.File.Delete(strTarget)
                        End If
                        IO.File.Copy(strSource, strTarget, True)
                        SetReadOnly(strTarget)
                        IO.File.Delete(strSource)
                    Else
                        fail = True
                    End If
                Catch ex As Exception
                    PublicValues.LogError(ex, "Move msg from source to destination")
                    fail = True
                Finally
                    LogLog("After move msg from temp to destination", LogCommandType.StandardLog_Command)
                End Try
                If pSaveAsXml Then
                    myFlow &= "i"
                    ' The sidecar path replaces everything after the last "." with "m2fxml", e.g.
                    ' "C:\Temp\mail.msg" becomes "C:\Temp\mail.m2fxml". It is moved only when the
                    ' message move succeeded. A failed sidecar move is logged but not registered.
                    If Not fail AndAlso IO.File.Exists(strSource.Substring(0, strSource.LastIndexOf(".") + 1) & "m2fxml") Then
                        myFlow &= "j"
                        ' An existing destination sidecar is deleted first, because File.Move
                        ' throws when the target already exists.
                        If IO.File.Exists(strTarget.Substring(0, strTarget.LastIndexOf(".") + 1) & "m2fxml") Then
                            Try
                                LogLog("First try to remove existing destination file", LogCommandType.StandardLog_Command)
                                File.Delete(strTarget.Substring(0, strTarget.LastIndexOf(".") + 1) & "m2fxml")
                            Catch ex As Exception
                                PublicValues.LogError(ex, "remove m2fxml destination file")
                            End Try
                        End If
                        Try

                            LogLog("Before move m2fxml from temp to destination", LogCommandType.StandardLog_Command)
                            IO.File.Move(strSource.Substring(0, strSource.LastIndexOf(".") + 1) & "m2fxml", strTarget.Substring(0, strTarget.LastIndexOf(".") + 1) & "m2fxml")
                            myFlow &= "k"
                        Catch ex As Exception
                            PublicValues.LogError(ex, "move m2fxml file to destination (run Lagacy!)")
                        Finally
                            LogLog("After move m2fxml from temp to destination", LogCommandType.StandardLog_Command)
                        End Try
                    End If
                End If

                If fail Then
                    LogLog("Before add temp to reg", LogCommandType.StandardLog_Command)
                    myFlow &= "m"
                    AddTempMsgToReg(strSource, strTarget)
                    LogLog("After add temp to reg", LogCommandType.StandardLog_Command)
                End If
            End With
        Catch ex As Exception
            PublicValues.LogError(ex, "")
        Finally
            PublicValues.LogMethodTrace("MoveFromTempToDestination (" & myFlow & ")", False)

        End Try
    End Sub

    ''' <summary>
    ''' Replays deferred moves from the "TempMsgFiles" user setting. Entries are separated by "|"
    ''' and each holds "source*target", e.g. "C:\T\a.msg*D:\X\a.msg|" gives one pair and one empty
    ''' entry that is skipped. Directories that cannot be created are collected and reported in one
    ''' message box at the end.
    ''' </summary>
    Friend Sub MoveAllFromTempToDestination()
        Dim myFlow As String = "a"
        Dim sourcefile, targetfile As System.IO.FileInfo
        sourcefile = Nothing
        targetfile = Nothing
        Dim strNonExistentDirs As String = ""
        Dim strNoneExistentFileDir As String = ""
        Try
            PublicValues.LogMethodTrace("MoveAllFromTempToDestination", True)
            Dim strSourceTarget As String = INIRegistryLib.GetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "TempMsgFiles", "", Nothing)
            LogValue("TempMsgFiles (registry)", strSourceTarget)
            If strSourceTarget = "" Then
                Return
            End If
            myFlow &= "b"
            Dim strSource() As String
            strSource = strSourceTarget.Split("|"c)
            Dim strSourceTargetPair() As String
            Dim lowerBound As Integer = LBound(strSource)
            Dim upperBound As Integer = UBound(strSource)
            For n As Integer = lowerBound To upperBound
                myFlow &= "c"
                If strSource(n) <> "" Then
                    myFlow &= "1"
                    ' Entries without "*", or with an empty source or target part, are ignored.
                    ' Only the first two parts of the split are used.
                    If strSource(n).Contains("*") Then
                        strSourceTargetPair = strSource(n).Split("*"c)
                        myFlow &= "2"
                        If strSourceTargetPair(0) = "" Or strSourceTargetPair(1) = "" Then
                            Continue For
                        End If
                        myFlow &= "3"

                        sourcefile = New System.IO.FileInfo(strSourceTargetPair(0))
                        targetfile = New System.IO.FileInfo(strSourceTargetPair(1))
                        PublicValues.LogValue("FilePair(0)", strSourceTargetPair(0))
                        PublicValues.LogValue("FilePair(1)", strSourceTargetPair(1))
                        myFlow &= "4"
                        If sourcefile.Exists Then
                            myFlow &= "d"
                            ' catch for long filenames >= 253 characters
                            If strSourceTargetPair(1).Length > 240 Then
                                myFlow &= "5"
                                strSourceTargetPair(1) = M2FLib.FixMsgFileLength(strSourceTargetPair(1))
                                targetfile = New System.IO.FileInfo(strSourceTargetPair(1))
                            End If
                            ' A target that already exists counts as delivered: its attributes are
                            ' forced to ReadOnly plus Archive and only the temp source is deleted.
                            ' The read-only flag is cleared first because deleting a read-only
                            ' file throws.
                            If targetfile.Exists Then
                                myFlow &= "e"
                                Try
                                    If Not targetfile.Attributes = (FileAttributes.Archive Or FileAttributes.ReadOnly) Then
                                        LogLog("Changing target file attributes from " & targetfile.Attributes.ToString & " to " & (FileAttributes.ReadOnly Or FileAttributes.Archive).ToString, LogCommandType.StandardLog_Command)
                                        targetfile.Attributes = (FileAttributes.ReadOnly Or FileAttributes.Archive)
                                    End If
                                Catch ex As Exception
                                    PublicValues.LogError(ex, "Set file attributes of targetfile. Could be hidden!")
                                End Try
                                Try
                                    sourcefile.IsReadOnly = False
                                    myFlow &= "6"
                                    sourcefile.Delete()
                                Catch ex As Exception
                                    PublicValues.LogError(ex, "Trying to delete sourcefile")
                                    Continue For
                                End Try
                            Else
                                myFlow &= "f"
                                PublicValues.LogValue("FileTo.DirectoryName", targetfile.DirectoryName)
                                PublicValues.LogValue("Directory.Exists(FileTo.DirectoryName)", Directory.Exists(targetfile.DirectoryName).ToString)
                                ' When the target directory cannot be created, the entry is
                                ' skipped. Its directory is added to the message text, and the
                                ' source directory is remembered; only the last one is shown.
                                If Not (MakeDirectory(targetfile.DirectoryName, "", "", False, False)) Then
                                    myFlow &= "g"
                                    strNonExistentDirs &= targetfile.DirectoryName & vbCrLf
                                    strNoneExistentFileDir = sourcefile.DirectoryName
                                    Continue For
                                End If
                                Try
                                    sourcefile.IsReadOnly = False
                                    myFlow &= "h"
                                    sourcefile.CopyTo(targetfile.FullName)
                                    ' FileInfo caches file state, so Refresh is needed for Exists
                                    ' to reflect the copy just made.
                                    targetfile.Refresh()
                                    If targetfile.Exists Then
                                        Try
                                            myFlow &= "i"
                                            targetfile.IsReadOnly = True
                                            ' now we don't want to see the same again tomorrow:
                                            sourcefile.Delete()
                                            myFlow &= "j"
                                        Catch ex As Exception
                                            PublicValues.LogError(ex, "Source file not deleted but Copy successful")
                                        End Try
                                    Else
                                        myFlow &= "k"
                                        PublicValues.LogError("Target file not found, Copy failed", -253)
                                        Continue For
                                    End If
                                Catch ex As Exception
                                    PublicValues.LogError(ex, "Copy error")
                                    Continue For
                                End Try
                            End If
                            ' vanaf hier eigenlijk alleen m2fxml tak
                            myFlow &= "l"
                            ' Switches both paths to their .m2fxml sidecars. The sidecar is moved
                            ' only when the source exists and the target does not. Afterwards any
                            ' sidecar still left in temp is deleted, which also covers the case
                            ' where the target sidecar already existed.
                            strSourceTargetPair(0) = strSourceTargetPair(0).Substring(0, strSourceTargetPair(0).LastIndexOf(".") + 1) & "m2fxml"
                            strSourceTargetPair(1) = strSourceTargetPair(1).Substring(0, strSourceTargetPair(1).LastIndexOf(".") + 1) & "m2fxml"
                            sourcefile = Nothing
                            targetfile = Nothing
                            sourcefile = New System.IO.FileInfo(strSourceTargetPair(0))
                            targetfile = New System.IO.FileInfo(strSourceTargetPair(1))

                            If sourcefile.Exists AndAlso Not targetfile.Exists Then
                                myFlow &= "n"
                                Try
                                    sourcefile.MoveTo(targetfile.FullName)
                                    myFlow &= "o"
                                Catch ex As Exception
                                    PublicValues.LogError(ex, "Trying to move " & strSourceTargetPair(0))
                                    Continue For
                                End Try
                            End If
                            Try
                                If File.Exists(strSourceTargetPair(0)) Then File.Delete(strSourceTargetPair(0))
                            Catch ex As Exception
                                myFlow &= "p"
                                PublicValues.LogError(ex, "Trying to delete " & strSourceTargetPair(0))

                            End Try
                            myFlow &= "q"
                        Else
                            myFlow &= "r"
                            LogLog("Source file not found: " & sourcefile.Name, LogCommandType.StandardLog_Command)
                        End If
                    End If
                End If
            Next
            myFlow &= "s"
            ' now everthing is done remove it!!
            INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "TempMsgFiles", "", Microsoft.Win32.RegistryValueKind.String)
            If strNonExistentDirs <> "" Then
                myFlow &= "t"
                ' Lists every directory that could not be created, but shows only the last
                ' recorded source directory.
                MsgBox("Could not create the following directories and move the emails to these locations:" & vbCrLf & vbCrLf & strNonExistentDirs & vbCrLf & "The emails are located in:" & vbCrLf & vbCrLf & strNoneExistentFileDir, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "MailToFile")
            End If
            LogTempData()
        Catch ex As Exception
            PublicValues.LogError(ex, "")
            LogTempData()
        Finally
            sourcefile = Nothing
            targetfile = Nothing
            PublicValues.LogMethodTrace("MoveAllFromTempToDestination (" & myFlow & ")", False)

        End Try


    End Sub


    Friend Sub CheckUserSettings()

    End Sub
    ''' <summary>
    ''' Each folder property is read in its own Try, so an item without a sent-items or parent
    ''' folder logs "&lt;Nothing&gt;" for that value and logging still continues.
    ''' </summary>
    Private Sub LogMailInfo(ByVal EMail As M2F_Mail)
        Try
            Dim FolderPath As String
            Try
                FolderPath = EMail.SaveSentMessageFolder.FolderPath
            Catch ex As Exception
                FolderPath = "<Nothing>"
            End Try

            PublicValues.LogValue("MyItem.SaveSentMessageFolder", FolderPath)

            Try
                FolderPath = EMail.ParentMAPIFolder.FolderPath
            Catch ex As Exception
                FolderPath = "<Nothing>"
            End Try

            PublicValues.LogValue("MyItem.ParentMAPIFolder.FolderPath", FolderPath)
        Catch ex As Exception
            PublicValues.LogError(ex, "LogMailInfo")
        End Try
    End Sub

    ''' <summary>
    ''' With On Error GoTo, any error while reading the array, such as a Nothing array, jumps to
    ''' err_ and returns True. A first element that is Nothing returns False.
    ''' </summary>
    Private Function IsEmptySaveIOArray(ByRef SaveAsArray() As M2F_Attachment.AttachmentSaveIO) As Boolean
        On Error GoTo err_

        If IsNothing(SaveAsArray(LBound(SaveAsArray))) Then
            Return False

        End If
err_:
        Return True

    End Function


End Module
