' Exports mail, report and meeting items from an Outlook folder tree to files on disk, optionally
' descending into subfolders and mirroring them as directories. SaveMAPIFolder drives a run: it
' resets the module state, then walks the tree from PickedFolder twice with RecursiveSavePSTM2F,
' first limited to the store's Deleted Items folder and then covering the rest. In each folder the
' items are sorted by send time and filtered by folder range, search terms and date period, and
' each one that passes is handed to FCBewaar.Phase2 to be written. A saved item may then be
' deleted from Outlook once its file exists. Module fields carry the options, the interrupt flag,
' the sort direction chosen once per run, and a lazily opened problem log that SaveMAPIFolder
' closes and reports at the end.
Imports System.IO
Imports M2F
Imports mcInterface

Module ManyToFile
    ''' <summary>
    ''' Shared stop flag. A failed Phase2 save sets it, it is checked before each item and before
    ''' descending into subfolders, and SaveMAPIFolder clears it at the start of each run.
    ''' </summary>
    Public VeelToFileInterrupted As Boolean
    ''' <summary>
    ''' Root of the export. RecursiveFindPST sets it when a name matches, and SaveMAPIFolder does
    ''' nothing while it is Nothing.
    ''' </summary>
    Public PickedFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
    Private Aborted As Boolean
    Private ContinueSavePST As Boolean
    ''' <summary>
    ''' Problem-log writer, opened on the first real message by AddToManyToFileLog. If it is still
    ''' open after the walk, SaveMAPIFolder knows problems were logged and reports the file.
    ''' </summary>
    Private m_ErrorLogManyToF As StreamWriter = Nothing
    Private m_ErrorLogFile As String = ""
    Private m_LogFileName As String = ""
    ''' <summary>
    ''' Becomes True after a logging failure, and AddToManyToFileLog then silently ignores every
    ''' later message until the next run resets it.
    ''' </summary>
    Private m_Overslaan As Boolean = False
    ''' <summary>
    ''' These two fields hold the sort direction. It is decided once per run from the first suitable
    ''' item found and reused for every later folder.
    ''' </summary>
    Private m_DescDetermined As Boolean
    Private m_SortDescending As Boolean
    ''' <summary>
    ''' Run options read by CheckDate (period bounds as yyyyMMdd strings), by the item loop
    ''' (pSaveAtts) and by the recursion (pIncludeSubdirs).
    ''' </summary>
    Public pPeriod As Boolean
    Public pPeriodFrom As String
    Public pPeriodTill As String
    Public pSaveAtts As Boolean
    Public pIncludeSubdirs As Boolean


    ''' <summary>
    ''' One comparer instance, reused for every subfolder sort during the walk.
    ''' </summary>
    Private _OLFldrComparer As New OLFldrColumnComparer()
    ''' <summary>
    ''' Entry point for a run: it prepares the status screen and state, runs both passes over
    ''' PickedFolder, and afterwards tells the user where the problem log is.
    ''' </summary>
    Public Sub SaveMAPIFolder(ByVal TargetDirectory As String,
                                ByVal Copy As PublicValues.CopyStyle,
                                 Optional ByVal RangePath As String = "",
                                 Optional ByVal RangeFrom As String = "",
                                 Optional ByVal RangeTill As String = "",
                                 Optional ByVal InSameDir As Boolean = False,
                                 Optional ByVal InSubject As String = "",
                                 Optional ByVal InRecipients As String = "",
                                 Optional ByVal InSender As String = "",
                                 Optional ByVal InAttachments As String = "")
        Try
            LogMethodTrace("SaveMAPIFolder", True)
            Veel2FileBezig = True

            ' A trailing backslash is stripped only when the first backslash is not the last
            ' character. "C:\Mail\" (first backslash at 3, length 8) becomes "C:\Mail", while a
            ' bare drive root "C:\" (3 = 3) is kept.
            If InStr(TargetDirectory, "\") < Len(TargetDirectory) Then
                If Right(TargetDirectory, 1) = "\" Then
                    TargetDirectory = Left(TargetDirectory, Len(TargetDirectory) - 1)
                End If
            End If


            LogValue("PickedFolder Is Nothing", CStr(PickedFolder Is Nothing))
            LogValue("TargetDirectory", TargetDirectory)
            If PickedFolder IsNot Nothing Then
                LogValue("PickedFolder.FolderPath", PickedFolder.FolderPath)

                Call ResetDBErrors()

                ' Per-run state must be reset before the walk, because the module fields survive
                ' between runs.
                StScr().CancelSavingVisible = True
                StScr().Initialize()
                StScr().Show()
                VeelToFileInterrupted = False
                Aborted = False
                ContinueSavePST = False
                m_DescDetermined = False
                m_SortDescending = False
                m_ErrorLogFile = ""
                m_Overslaan = False
                ' Without an explicit range root, range bounds are taken relative to the picked
                ' folder's own path.
                If RangePath = "" Then RangePath = PickedFolder.FolderPath
                ' The first pass (AlleenPrullenbak True) handles only the Deleted Items folder,
                ' and the second pass handles the rest. The second pass runs only when the first
                ' one returns True, i.e. it was not interrupted and did not stop on a failure.
                If RecursiveSavePSTM2F(PickedFolder, TargetDirectory, Copy, True, RangePath, RangeFrom, RangeTill, InSameDir, InSubject, InRecipients, InSender, InAttachments) Then
                    RecursiveSavePSTM2F(PickedFolder, TargetDirectory, Copy, False, RangePath, RangeFrom, RangeTill, InSameDir, InSubject, InRecipients, InSender, InAttachments)
                End If

                StScr().Verberg()

                If m_ErrorLogManyToF IsNot Nothing Then
                    ' Called with no message, AddToManyToFileLog only returns the current log
                    ' path. The path must be fetched before the writer is closed and cleared
                    ' below.
                    m_LogFileName = AddToManyToFileLog()
                    If m_LogFileName = "" Then m_LogFileName = "the ManyToFile-logfile"
                    m_ErrorLogManyToF.Close()
                    m_ErrorLogManyToF = Nothing
                    ' The Split yields three arguments {vbCrLf, file name, vbCrLf}, which are
                    ' substituted into the error resource text so the file name stands on its own
                    ' line.
                    MsgBox(LAN().ResString(54, ILang.ResStringType.RSErrors, Split(vbCrLf & "%&^" & Trim(m_LogFileName) & "%&^" & vbCrLf, "%&^")), MsgBoxStyle.Exclamation, LAN().ResString(78, ILang.ResStringType.RSCaptions).Replace("&", ""))
                End If
            End If   'If PickedFolder IsNot Nothing Then
        Catch ex As Exception
            LogError(ex)
        Finally
            ' Runs even after an exception, so the busy flag never stays set.
            Veel2FileBezig = False
            LogMethodTrace("SaveMAPIFolder", False)
        End Try

    End Sub
    ''' <summary>
    ''' Depth-first search by folder name, ignoring case. Each child is compared before its own
    ''' subfolders are searched, and the first match becomes PickedFolder and stops the search. A
    ''' False result leaves PickedFolder unchanged.
    ''' </summary>
    Public Function RecursiveFindPST(ByRef CurrentFolder As Microsoft.Office.Interop.Outlook.MAPIFolder,
                                   ByRef FindFolder As String) As Boolean
        For Each nFolder As Microsoft.Office.Interop.Outlook.MAPIFolder In CurrentFolder.Folders
            If StrComp(nFolder.Name, FindFolder, CompareMethod.Text) = 0 Then
                PickedFolder = nFolder
                Return True
            End If
            If RecursiveFindPST(nFolder, FindFolder) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Saves one folder's items and then, if allowed, its subfolders. A folder's items are
    ''' processed only when its Deleted-Items status equals AlleenPrullenbak. True means the walk
    ''' may continue. False means it stopped: interrupted, path too long, no subfolder option, or an
    ''' error. Every caller up the chain then returns False too.
    ''' </summary>
    Public Function RecursiveSavePSTM2F(ByVal CurrentFolder As Microsoft.Office.Interop.Outlook.MAPIFolder,
                                   ByVal CurrentDirectory As String,
                                   ByVal Copy As PublicValues.CopyStyle,
                                   Optional ByVal AlleenPrullenbak As Boolean = False,
                                   Optional ByVal RangePath As String = "",
                                   Optional ByVal RangeFrom As String = "",
                                   Optional ByVal RangeTill As String = "",
                                   Optional ByVal InSameDir As Boolean = False,
                              Optional ByVal InSubject As String = "",
                              Optional ByVal InRecipients As String = "",
                              Optional ByVal InSender As String = "",
                              Optional ByVal InAttachments As String = "") As Boolean
        Dim M2F_EmailObject As Object = Nothing
        Dim M2FMail As M2F_Mail = Nothing

        Try
            LogMethodTrace("RecursiveSavePSTM2F", True)

            Dim Result As Boolean = False
            Dim ItemCount As Integer
            Dim FCMeta As FCMeta
            Dim FilePathName As String
            Dim ItemSubject As String = ""
            Dim ErrorOnSaving As Boolean
            Dim StatusText As String = CurrentFolder.Name
            ' Starts from the run-wide direction, so folders after the first decision reuse it.
            Dim SortDescending As Boolean = m_SortDescending
            Dim FolderItems As Microsoft.Office.Interop.Outlook.Items = Nothing

            StScr().UpdateStatus(LAN().ResString(9, ILang.ResStringType.RSCommon, StatusText) & vbCrLf &
                               LAN().ResString(10, ILang.ResStringType.RSCommon, CurrentDirectory))

            LogValue("CurrentFolder.Name", StatusText)
            LogValue("CurrentDirectory", CurrentDirectory)


            ' An over-long target path stops this branch completely: the caller sees False and
            ' abandons its remaining siblings.
            If Not CheckPathLen(CurrentDirectory) Then
                LogLog("Pathname too long: " & CurrentDirectory)
                AddToManyToFileLog("Pathname too long: " & CurrentDirectory)
                Return False
            End If

            Dim SaveThisFolder As Boolean
            ' True only when this folder is the store's Deleted Items folder. Matching that
            ' against AlleenPrullenbak puts each folder in exactly one of the two passes.
            If FolderManipulation.getMAPI().CompareEntryIDs(CurrentFolder.EntryID, FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderDeletedItems, CurrentFolder.StoreID, True).EntryID) = AlleenPrullenbak Then
                ItemCount = CurrentFolder.Items.Count
                LogValue("ItemCount", ItemCount.ToString)
                SaveThisFolder = True

                ' Range filtering applies only to folders under the range root. Paths are compared
                ' case-insensitively as plain strings, so with prefix P and RangeTill "beta",
                ' P&"beta\sub" sorts above P&"beta" and is excluded. An empty bound never excludes
                ' anything.
                If Not RangePath = "" Then
                    If Left(GetDir(CurrentFolder.FolderPath), Len(GetDir(RangePath))) = GetDir(RangePath) Then
                        If Not RangeFrom = "" Then
                            If SmallerThan(CurrentFolder.FolderPath, GetDir(RangePath) & RangeFrom) Then
                                SaveThisFolder = False
                            End If
                        End If
                        If Not RangeTill = "" Then
                            If GreaterThan(CurrentFolder.FolderPath, GetDir(RangePath) & RangeTill) Then
                                SaveThisFolder = False
                            End If
                        End If
                    End If
                End If
                LogValue("SaveThisFolder", SaveThisFolder.ToString)

                If SaveThisFolder Then

                    ' The direction is fixed from the first folder whose first item is a mail,
                    ' report or meeting item. It is ascending if that item lies in Sent Items and
                    ' descending otherwise, and it then holds for the rest of the run.
                    If Not m_DescDetermined Then
                        If CurrentFolder.Items.Count > 0 Then
                            M2F_EmailObject = CurrentFolder.Items(1)
                            If IsEmail(M2F_EmailObject) Or IsReport(M2F_EmailObject) Or IsMeetingItem(M2F_EmailObject) Then
                                SortDescending = Not ObjectInSentItems(M2F_EmailObject)
                                m_SortDescending = SortDescending
                                m_DescDetermined = True
                            End If
                            M2F_EmailObject = Nothing
                        End If
                    End If
                    FolderItems = CurrentFolder.Items
                    If FolderItems.Count > 0 Then
                        Try
                            ' A failed sort is only logged, and the items are then processed in
                            ' Outlook's own order.
                            FolderItems.Sort("[SentOn]", SortDescending)
                        Catch ex As Exception
                            LogError(ex, "During 'CurrentFolder.Items.Sort('[SentOn]', Descend)'")
                        End Try
                    End If

                    ' Walks from the last index down, so deleting a saved item only shifts indexes
                    ' that were already visited. With a descending sort, this processes the oldest
                    ' mail first.
                    For i As Integer = ItemCount To 1 Step -1
                        Try
                            If VeelToFileInterrupted Then Exit For

                            LogLog("Item(" & i.ToString & ")")
                            ' Returns Nothing when the item cannot be fetched. ItemSubject is then
                            ' "" or the fallback text, which is what the log line below records.
                            M2F_EmailObject = NextSortedItem(FolderItems, i, ItemSubject)


                            If M2F_EmailObject Is Nothing Then
                                AddToManyToFileLog("Error in item (" & i & "('" & ItemSubject & "') of folder " & CurrentFolder.Name)
                                Continue For
                            End If

                            If IsEmail(M2F_EmailObject) Or IsReport(M2F_EmailObject) Or IsMeetingItem(M2F_EmailObject) Then
                                FilePathName = ""
                                ' Saving the item in Outlook is used as a probe. If it fails, the
                                ' item is logged and skipped.
                                If Not CanBeSaved(M2F_EmailObject, StatusText) Then
                                    LogLog("No permission to save EMail in Outlook!! Added to logfile.")
                                    AddToManyToFileLog("No permission to save EMail in Outlook!! '" & ItemSubject & "'")
                                    ErrorOnSaving = True
                                Else
                                    M2FMail = New M2F_Mail
                                    If M2FMail.Make(M2F_EmailObject, False) Then
                                        ' A False result from SaveThisMail marks the item as
                                        ' skipped without logging it, since ErrorOnSaving only
                                        ' suppresses the file handling below.
                                        If Not SaveThisMail(M2FMail, InSubject, InRecipients, InSender, InAttachments) Then
                                            ErrorOnSaving = True
                                        Else
                                            If CheckDate(M2FMail) Then
                                                ' CInt of a Boolean gives -1 for True and 0 for
                                                ' False, and that value is passed on as the
                                                ' attachment option.
                                                Dim SvAtts As Integer = CInt(pSaveAtts)
                                                FCMeta = InitMeta(SvAtts, Copy, CurrentDirectory)
                                                FCMeta.FCCommon.OndwMail = M2FMail.MySubject(False)
                                                FCMeta.FCCommon.SaveMail = 1
                                                LogPSTVanMail(M2FMail)
                                                Result = FCBewaar.Phase2(FCMeta, Nothing, M2FMail, Nothing, False, True, False)
                                                ErrorOnSaving = False
                                                If Not Result Then
                                                    pAutoArchiveInterrupted = True
                                                End If
                                            Else
                                                ' Mail outside the period counts as skipped, not
                                                ' failed: Result stays True so the run continues,
                                                ' and ErrorOnSaving keeps the file handling from
                                                ' running.
                                                Result = True
                                                ErrorOnSaving = True
                                            End If
                                        End If
                                        LogValue("Phase2Result", CStr(Result))
                                    Else
                                        Logger.ErrorR("EMail.Make mislukt!!")
                                        ErrorOnSaving = True
                                    End If
                                End If

                                If Not ErrorOnSaving Then
                                    ' The expected file path is rebuilt here so it can be checked
                                    ' on disk. When the AllowedChars setting and AllowedName are
                                    ' both non-empty, the sanitised AllowedName replaces it.
                                    FilePathName = M2FMail.FilePath & GetFileName(M2FMail)
                                    If Not INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AllowedChars", "") Like "" Then
                                        If Not M2FMail.AllowedName Like "" Then
                                            FilePathName = M2FMail.AllowedName
                                        End If
                                    End If
                                    ' The Outlook item is removed only after its file is confirmed
                                    ' on disk. A delete failure is ignored, which leaves the mail
                                    ' in Outlook.
                                    If M2FMail.RemoveFromOL Then

                                        If FileFound(FilePathName) Then
                                            If Not M2FMail.OLItem Is Nothing Then
                                                Try
                                                    M2FMail.OLItem.Delete()
                                                Catch ex As Exception

                                                End Try
                                            End If
                                        End If
                                    End If

                                    ' Any failed Phase2 save ends the item loop and, through the
                                    ' checks after it, the recursion too.
                                    VeelToFileInterrupted = Not Result
                                End If

                                KillM2F_Mail(M2FMail)

                                ' Catches saves that reported success but left no file behind, and
                                ' logs them for the user.
                                If Not VeelToFileInterrupted And FilePathName <> "" Then
                                    If Not ErrorOnSaving Then
                                        If Not FileFound(FilePathName) Then
                                            AddToManyToFileLog("Mail could not be saved and is not removed from Outlook: " & FilePathName)
                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As System.Exception
                            LogError(ex, "(Item " & i.ToString)
                        Finally
                            M2F_EmailObject = Nothing
                        End Try


                        If VeelToFileInterrupted Then
                            Exit For
                        End If
                    Next

                End If  'If SaveThisFolder Then


                ' Without the subfolder option the walk ends at the first folder whose items were
                ' processed. Returning False here also stops the callers.
                If pIncludeSubdirs = False Then
                    Return False
                End If
            Else
                LogValue("(CurrentFolder = GetMAPIDefaultFolder(olFolderDeletedItems)) = AlleenPrullenbak", "False!")
            End If

            LogValue("VeelToFileInterrupted", CStr(VeelToFileInterrupted))

            Dim OLFolders As New List(Of Microsoft.Office.Interop.Outlook.MAPIFolder)
            Dim nextFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
            Dim nextDirectory As String
            Dim scnt As Integer
            If Not VeelToFileInterrupted Then
                If pIncludeSubdirs AndAlso CurrentFolder.Folders.Count > 0 Then

                    ' The COM collection is 1-based. Copying it into a List makes it possible to
                    ' sort the children by name before visiting them.
                    scnt = CurrentFolder.Folders.Count
                    For i As Integer = 1 To scnt
                        OLFolders.Add(CurrentFolder.Folders(i))
                    Next

                    'Sort folders alphabetically, because Outlook does not do that!
                    OLFolders.Sort(_OLFldrComparer)
                    scnt = OLFolders.Count
                    For i As Integer = 1 To scnt
                        nextFolder = OLFolders(i - 1)
                        ' Not binds after both comparisons, so this reads Not ((child Is
                        ' DeletedItems) = AlleenPrullenbak). In the first pass only the Deleted
                        ' Items child is entered, and in the second pass that child is skipped.
                        If Not nextFolder Is FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderDeletedItems, CurrentFolder.StoreID, True) = AlleenPrullenbak Then Continue For

                        nextDirectory = CurrentDirectory
                        ' With InSameDir every subfolder writes into the current directory.
                        ' Otherwise each child gets a subdirectory named from its filtered,
                        ' trimmed folder name.
                        If InSameDir = False Then
                            nextDirectory = GetDir(nextDirectory) & FilterFileASCII(nextFolder.Name).Trim
                            LogValue("NextDirectory", nextDirectory)
                            Try
                                ' Here, unlike inside the recursive call, a path that is too long
                                ' or that fails the check skips only this child and moves on to
                                ' the next sibling.
                                If Not CheckPathLen(nextDirectory) Then
                                    LogLog("(Not CheckPathLen), continuing to next dir...")
                                    Continue For
                                End If
                            Catch ex As Exception
                                LogError(ex, "CheckPathLen error. Continuing to next dir...")
                                Continue For
                            End Try

                        End If
                        ' A False from any child aborts the remaining siblings and is passed up
                        ' the chain.
                        If Not RecursiveSavePSTM2F(nextFolder, nextDirectory, Copy, AlleenPrullenbak, RangePath, RangeFrom, RangeTill, InSameDir, InSubject, InRecipients, InSender, InAttachments) Then
                            Return False
                        End If
                    Next
                End If
                Return True
            End If
            ' Reached only when VeelToFileInterrupted is set.
            Return False

        Catch ex As System.Exception
            LogError(ex)
            Return False
        Finally
            ' Drops the COM references on every exit path, including exceptions.
            If M2F_EmailObject IsNot Nothing Then
                M2F_EmailObject = Nothing
            End If
            M2FMail = Nothing

            LogMethodTrace("RecursiveSavePSTM2F", False)
        End Try
    End Function


    ''' <summary>
    ''' Fetches an item by index straight from the folder's unsorted Items. Any error gives Nothing,
    ''' and then Subj keeps whatever value the caller passed in.
    ''' </summary>
    Private Function NextOutlookItem(ByRef CurrentFolder As Microsoft.Office.Interop.Outlook.MAPIFolder,
                                      ByRef ndx As Integer,
                                      ByRef Subj As String) As Object
        On Error GoTo L0

        Dim NewMailItem As Object
        NewMailItem = CurrentFolder.Items(ndx)
        Subj = ObjectGetSubject(NewMailItem)
        Return NewMailItem

L0:
        Return Nothing
    End Function

    ''' <summary>
    ''' Fetches an item from the sorted collection. Subj is cleared first, so a failed fetch leaves
    ''' "" instead of the previous item's subject.
    ''' </summary>
    Private Function NextSortedItem(ByVal FolderItems As Microsoft.Office.Interop.Outlook.Items,
                                    ByVal ndx As Integer,
                                    ByRef Subj As String) As Object
        Subj = ""
        On Error GoTo L0

        Dim NewMailItem As Object
        NewMailItem = FolderItems(ndx)
        Subj = ObjectGetSubject(NewMailItem)
        Return NewMailItem

L0:
        Return Nothing
    End Function

    ''' <summary>
    ''' Late-bound Subject read. Any item type without a readable Subject yields "&lt;unknown
    ''' item&gt;" instead of an error.
    ''' </summary>
    Private Function ObjectGetSubject(ByRef OLItemObject As Object) As String
        On Error GoTo L0

        Return CStr(OLItemObject.Subject)

L0:
        Return "<unknown item>"
    End Function


    ''' <summary>
    ''' Compares case-insensitively. If either side is empty the result is False, which is why an
    ''' empty range bound never excludes a folder. For example, "Inbox\B" against "inbox\a" gives
    ''' "inbox\b" &gt; "inbox\a", so True.
    ''' </summary>
    Private Function GreaterThan(ByVal s1 As String,
                                 ByVal s2 As String) As Boolean

        Return If(s1 = "" Or s2 = "", False, s1.ToLower > s2.ToLower)

    End Function
    ''' <summary>
    ''' Mirror of GreaterThan: "inbox\archive" against "inbox\b" is True because 'a' sorts before
    ''' 'b', and an empty side gives False.
    ''' </summary>
    Private Function SmallerThan(ByVal s1 As String,
                                 ByVal s2 As String) As Boolean

        Return If(s1 = "" Or s2 = "", False, s1.ToLower < s2.ToLower)

    End Function

    ''' <summary>
    ''' Logs the folder path of the mail being saved. A failure to read it is only logged and never
    ''' stops the save.
    ''' </summary>
    Private Sub LogPSTVanMail(ByRef EMail As M2F_Mail)
        Try
            Dim s As String = EMail.ParentMAPIFolder.FolderPath
            LogValue("EMail.OutlookItemObject.parent.FolderPath", s)
        Catch ex As Exception
            LogError(ex, "LogPSTVanMail")
        End Try
    End Sub

    ''' <summary>
    ''' Appends a timestamped line to the run's problem log and returns the log path. Called with an
    ''' empty message, it only returns the path and does not create a file. Any failure closes the
    ''' writer and turns logging off for the rest of the run.
    ''' </summary>
    Friend Function AddToManyToFileLog(Optional ByRef Melding As String = "") As String
        Try
            If m_Overslaan Then Return ""
            Dim LogVerzameling As String = "MailToFile_ManyToFile"
            ' Auto-archive runs write to a log with a different prefix than manual runs.
            If pAutoArchiveBezig Then
                LogVerzameling = "MailToFile_AutoArchive"
            End If
            If m_ErrorLogManyToF Is Nothing And Not Melding = "" Then
                If m_ErrorLogFile = "" Then
                    ' The name is fixed once per run, e.g. "MailToFile_ManyToFile 5-3
                    ' 09-07-02.log". The "00" format pads hour, minute and second to two digits,
                    ' but day and month are not padded.
                    m_ErrorLogFile = UserM2FPath(False, True) & LogVerzameling & " " & DateAndTime.Day(Now).ToString & "-" & Month(Now).ToString & " " & Hour(Now).ToString(New String("0"c, 2)) & "-" & Minute(Now).ToString(New String("0"c, 2)) & "-" & Second(Now).ToString(New String("0"c, 2)) & ".log"
                End If
                ' Opened in append mode, so a name that already exists gets added to instead of
                ' overwritten.
                m_ErrorLogManyToF = My.Computer.FileSystem.OpenTextFileWriter(m_ErrorLogFile, True)
            End If
            If Not Melding = "" Then m_ErrorLogManyToF.WriteLine(Now.ToString & " " & Melding)
            Return m_ErrorLogFile
        Catch ex As Exception
            ' The writer is closed and dropped before logging is disabled, so SaveMAPIFolder will
            ' not try to report a broken log.
            If m_ErrorLogManyToF IsNot Nothing Then
                Try
                    m_ErrorLogManyToF.Close()
                Catch
                End Try
                m_ErrorLogManyToF = Nothing
            End If
            m_Overslaan = True
            LogError(ex, "AddToManyToFileLog")
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Reports whether Outlook accepted a Save of the item. Any error means it cannot be saved.
    ''' </summary>
    Private Function CanBeSaved(ByRef MItem As Object, ByRef MFolder As String) As Boolean
        On Error GoTo L0

        MItem.Save()
        Return True

L0:
        Return False
    End Function

    ''' <summary>
    ''' Builds the save settings for one mail from the attachment option, copy style and target
    ''' directory. The caller then fills in the subject and SaveMail.
    ''' </summary>
    Friend Function InitMeta(ByRef SaveAtts As Integer, ByRef CStyle As PublicValues.CopyStyle, ByRef CurrDir As String) As FCMeta
        InitMeta = Nothing
        InitMeta.ItemSending = False
        InitMeta.FCCommon.SaveAtt = SaveAtts
        InitMeta.FCCommon.SaveInOL = CStyle
        InitMeta.FCOutput.Path = CurrDir
    End Function


    ''' <summary>
    ''' Date-period filter. It passes every mail when pPeriod is off. Otherwise the send date is
    ''' formatted as yyyyMMdd and compared as a string against inclusive bounds, so the bounds must
    ''' use the same eight-digit form. An empty bound is open, and a date that cannot be converted
    ''' excludes the mail.
    ''' </summary>
    Public Function CheckDate(ByRef EMail As M2F_Mail) As Boolean
        Try
            If Not pPeriod Then Return True

            If Not pPeriodFrom Like "" Then
                If Convert.ToDateTime(EMail.SentOn).ToString("yyyyMMdd") < pPeriodFrom Then
                    Return False
                End If
            End If
            If Not pPeriodTill Like "" Then
                If Convert.ToDateTime(EMail.SentOn).ToString("yyyyMMdd") > pPeriodTill Then
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            LogError(ex, "CheckDate")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Decides whether an item lies in Sent Items. It tries, in order, the parent by reference, the
    ''' parent by EntryID, the grandparent, the Sent Items of the item's own store, and the
    ''' great-grandparent. The first hit returns True, and any other error gives False.
    ''' </summary>
    Private Function ObjectInSentItems(ByVal mailObject As Object) As Boolean
        Dim Flow As String = ""
        Try
            Dim Result As Boolean = False
            LogValue("ObjectInSentItems > mailObject.parent.EntryID", mailObject.parent.EntryID)
            ' Flow gathers one letter per branch reached, and the Finally block logs it, so the
            ' path taken can be traced afterwards.
            Flow = "a"
            If mailObject.parent Is FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail) Then
                Flow &= "b"
                Result = True
            ElseIf mailObject.parent.EntryID = FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail).EntryID Then
                Flow &= "d"
                Result = True
            ElseIf mailObject.parent.parent Is FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail) Then
                Flow &= "e"
                Result = True
            Else
                ' Covers items in other stores by comparing against the Sent Items folder of the
                ' item's own StoreID.
                If mailObject.parent.EntryID = FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail, CStr(mailObject.parent.StoreID), True).EntryID Then
                    Flow &= "1"
                    Result = True
                Else
                    ' The great-grandparent may not exist for shallow folders, so this check has
                    ' its own handler that records "H" and keeps False.
                    Try
                        If mailObject.parent.parent.parent Is FolderManipulation.GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail) Then
                            Flow &= "f"
                            Result = True
                        End If
                    Catch ex As Exception
                        Flow &= "H"
                        Result = False
                    End Try
                    If Not Result Then
                        Flow &= "g"
                        Result = False
                    End If
                    Flow &= "i"
                End If
            End If
            LogValue("ObjectInSentItems", Bool2String(Result))
            Return Result
        Catch ex As Exception
            LogError(ex, "ObjectInSentItems")
            Return False
        Finally
            LogValue("ObjectInSentItems > Flow", Flow)
        End Try
    End Function

    ''' <summary>
    ''' Orders subfolders by name so that the export visits siblings in a predictable order.
    ''' </summary>
    Private Class OLFldrColumnComparer
        Implements IComparer(Of Microsoft.Office.Interop.Outlook.MAPIFolder)

        Public Sub New()
        End Sub

        Private Function Compare(ByVal x As Microsoft.Office.Interop.Outlook.MAPIFolder, ByVal y As Microsoft.Office.Interop.Outlook.MAPIFolder) As Integer Implements System.Collections.Generic.IComparer(Of Microsoft.Office.Interop.Outlook.MAPIFolder).Compare

            ' Uses String.CompareTo, a culture-aware comparison of the two folder names.
            Return x.Name.CompareTo(y.Name)

        End Function
    End Class

End Module
