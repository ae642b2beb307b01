' Runs scheduled archive rules stored in the MailToFile settings. GetRules parses the stored rule
' list into RuleType values. ExecuteNow decides from the weekday, the start time and a per-day
' "AA_Executed" flag string whether a rule is due. ExecuteRule then runs it through
' RunSingleRuleDoc, which reads a Word table of sub-rules and calls SaveMAPIFolder once per row.
' ExecuteRule sets the rule's flag only after a run that returns True and is not interrupted. The
' remaining helpers match a mail against a row's filters, resolve "\\Store\Folder" paths, turn
' grid rows back into rule strings, and check a rule before it is saved.
Imports System.Windows.Forms

Module AutoArchive

    Friend Const AAHeader = "MailToFile - Auto Archive"
    ''' <summary>
    ''' Column layout of a row in a rule document table. RunSingleRuleDoc reads cells by the same
    ''' positions as literals: 1 is the name, 2 to 5 are the filters, 6 is the target and 7 is the
    ''' DeleteMail column.
    ''' </summary>
    Private Enum RuleField As Integer
        RuleNr = 0
        RuleName = 1
        SubjectContains = 2
        RecipsContains = 3
        SenderContains = 4
        AttachContains = 5
        ArchiveDir = 6
        DeleteMail = 7
    End Enum

    ''' <summary>
    ''' One parsed rule. The fields are filled in order from the "*"-separated parts of a rule
    ''' string, and the last part is split on "@" into ScheduleDay and ScheduleTime1.
    ''' </summary>
    Structure RuleType
        Dim ValidRule As Boolean
        Dim OutlookFolder As String
        Dim SubFolders As Boolean
        Dim RuleDocFolder As String
        Dim RuleDocName As String
        Dim ScheduleDay As String
        Dim ScheduleTime1 As String
    End Structure

    ''' <summary>
    ''' Gets list of Rules from argument or from registry
    ''' </summary>
    ''' <param name="Exec1Rule">Passed value; Empty string = get value from registry</param>
    ''' <returns>List of rules</returns>
    Friend Function GetRules(ByVal Exec1Rule As String) As List(Of RuleType)
        ' Rules are separated by "|" and the parts of a rule by "*", for example
        ' "\\Store\Inbox*<bool>*<docfolder>*<docname>*Monday@09:30". An empty argument and an
        ' empty registry value both give an empty list.
        Dim slRuleList As New List(Of RuleType)
        Try

            Dim strRuleList As String
            strRuleList = Exec1Rule
            If strRuleList = "" Then
                'Retrieve rule from registry
                strRuleList = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "AA_Rules", "")
            End If

            If strRuleList = "" Then Return slRuleList

            Dim arRules() As String = strRuleList.Split("|")
            Dim arRuleParts() As String
            Dim arScheduleParts() As String
            ' RuleDetails is a structure, so each Add stores a copy and reusing the variable
            ' across iterations is harmless. ValidRule is reset on each pass.
            Dim RuleDetails As New RuleType

            For Each strOne In arRules
                LogValue("SingleRule", strOne)

                arRuleParts = strOne.Split("*")

                ' A rule with fewer than five parts, or a schedule without "@", throws an index
                ' error here. That rule is logged and skipped while the remaining rules are still
                ' parsed.
                Try
                    RuleDetails.ValidRule = False
                    RuleDetails.OutlookFolder = arRuleParts(0)
                    RuleDetails.SubFolders = String2Bool(arRuleParts(1))
                    RuleDetails.RuleDocFolder = arRuleParts(2)
                    RuleDetails.RuleDocName = arRuleParts(3)
                    arScheduleParts = arRuleParts(4).Split("@")
                    RuleDetails.ScheduleDay = arScheduleParts(0)
                    RuleDetails.ScheduleTime1 = arScheduleParts(1)
                    RuleDetails.ValidRule = True
                Catch ex As Exception
                    LogError(ex, "Rule is not valid: " & strOne)
                    RuleDetails.ValidRule = False
                End Try

                If RuleDetails.ValidRule Then
                    slRuleList.Add(RuleDetails)
                End If

            Next

            Return slRuleList
        Catch ex As Exception
            LogError(ex, "GetRules")
            Return New List(Of RuleType)
        End Try
    End Function

    ''' <summary>
    ''' Determine if rule must be executed or not
    ''' </summary>
    Friend Function ExecuteNow(ByVal AARule As RuleType, ByVal RuleNr As Integer) As Boolean
        Try

            ' AA_EXECUTED
            Dim strExecutedRule As String
            ' "AA_Executed" holds the two-digit day of the month followed by 100 flag characters,
            ' one per rule, at index RuleNr + 2. For example, on day 7 a fresh value is "07" plus
            ' 100 zeros, and rule 3's flag sits at index 5.
            strExecutedRule = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "AA_Executed", "")
            If strExecutedRule.Length >= 2 Then
                ' Only the day of the month is compared, so on a new day every flag is reset to
                ' "0" and written back before any rule is checked.
                If DateAndTime.Day(Now()).ToString("00") = strExecutedRule.Substring(0, 2) Then
                    'OK - same day
                Else
                    'New day - clear registry
                    strExecutedRule = DateAndTime.Day(Now()).ToString("00") & "".PadRight(100, "0")
                    SetM2FRegValue(M2FRegType.MailToFile_SETTINGS, "AA_Executed", strExecutedRule, Microsoft.Win32.RegistryValueKind.String)
                End If
            Else
                strExecutedRule = DateAndTime.Day(Now()).ToString("00") & "".PadRight(100, "0")
                SetM2FRegValue(M2FRegType.MailToFile_SETTINGS, "AA_Executed", strExecutedRule, Microsoft.Win32.RegistryValueKind.String)
            End If

            ' The flag is read only when the string is not shorter than RuleNr + 2. A rule already
            ' run today is refused unless pAutoArchiveAgain is set.
            If Not strExecutedRule.Length < RuleNr + 2 Then
                If strExecutedRule.Substring(RuleNr + 2, 1) = "1" Then
                    'already executed
                    If pAutoArchiveAgain Then
                        'go on
                    Else
                        Return False
                    End If
                End If
            End If

            Dim blDay As Boolean = False
            ' Any ScheduleDay text other than the listed names never matches, so such a rule is
            ' never due.
            Select Case AARule.ScheduleDay
                Case "Daily"
                    blDay = True
                Case "Weekdays"
                    blDay = ((Now().DayOfWeek >= DayOfWeek.Monday) And (Now().DayOfWeek <= DayOfWeek.Friday))
                Case "Weekend days"
                    blDay = ((Now().DayOfWeek = DayOfWeek.Sunday) Or (Now().DayOfWeek = DayOfWeek.Saturday))
                Case "Monday"
                    blDay = (Now().DayOfWeek = DayOfWeek.Monday)
                Case "Tuesday"
                    blDay = (Now().DayOfWeek = DayOfWeek.Tuesday)
                Case "Wednesday"
                    blDay = (Now().DayOfWeek = DayOfWeek.Wednesday)
                Case "Thursday"
                    blDay = (Now().DayOfWeek = DayOfWeek.Thursday)
                Case "Friday"
                    blDay = (Now().DayOfWeek = DayOfWeek.Friday)
                Case "Saturday"
                    blDay = (Now().DayOfWeek = DayOfWeek.Saturday)
                Case "Sunday"
                    blDay = (Now().DayOfWeek = DayOfWeek.Sunday)
                Case Else
                    blDay = False
            End Select

            If Not blDay Then Return False

            ' "00:00" marks a rule with no start time, which is never due.
            If AARule.ScheduleTime1 = "00:00" Then Return False
            ' Both times are zero-padded "HH:mm", so text order equals time order. For example, at
            ' 10:05 "10:05" >= "09:30" is true, so the rule is due from its start time until
            ' midnight.
            Dim strNow As String = Now().TimeOfDay.Hours.ToString("00") & ":" & Now.TimeOfDay.Minutes.ToString("00")
            If Not AARule.ScheduleTime1 = "00:00" Then
                If strNow >= AARule.ScheduleTime1 Then
                    Return True
                End If
            End If

            Return False
        Catch ex As Exception
            LogError(ex, "ExecuteNow")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Execute the rule
    ''' </summary>
    Friend Function ExecuteRule(ByRef AARule As RuleType, ByVal RuleNr As Integer, Optional ByVal bMsg As Boolean = True) As Boolean

        'Execute this rule
        Try
            ' pAutoArchiveBezig stays True for the whole run and is cleared in Finally on every
            ' exit path.
            pAutoArchiveBezig = True

            Dim strWork As String = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "AA_Executed", "")
            ' Unlike ExecuteNow, this only checks the flag and does not compare the day prefix.
            ' The daily reset therefore happens in ExecuteNow. Without bMsg, a rule already run
            ' today is executed again without asking.
            If strWork.Length = 102 Then
                If strWork.Substring(RuleNr + 2, 1) = "1" Then
                    'already executed
                    If bMsg Then
                        If MsgBox("This rule has already been executed. Execute again?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, AAHeader) = MsgBoxResult.No Then
                            Return False
                        End If
                    End If
                End If
            End If

            ' A failed or interrupted run returns False before the flag is set, so the rule is
            ' still seen as not yet executed today.
            If Not RunSingleRuleDoc(AARule, bMsg) Then Return False

            If pAutoArchiveInterrupted Then
                Return False
            End If

            ' If the stored value is missing or malformed, a fresh value for today is built first.
            ' RuleNr from 0 to 99 fits the 100 flag positions.
            If strWork.Length <> 102 Then
                strWork = Now().Day.ToString("00") & "".PadRight(100, "0")
            End If
            ' Replaces just the character at index RuleNr + 2 with "1". For example, RuleNr 3
            ' keeps characters 0 to 4, writes "1" at index 5 and appends the rest from index 6.
            strWork = strWork.Substring(0, RuleNr + 2) & "1" & strWork.Substring(RuleNr + 3)
            SetM2FRegValue(M2FRegType.MailToFile_SETTINGS, "AA_Executed", strWork, Microsoft.Win32.RegistryValueKind.String)

            Return True
        Catch ex As Exception
            LogError(ex, "ExecuteRule")
            Return False
        Finally
            pAutoArchiveBezig = False
        End Try


    End Function

    ''' <summary>
    ''' Runs the specific MailToFile Rule Document
    ''' </summary>
    Private Function RunSingleRuleDoc(ByVal AARule As RuleType, Optional ByVal bMsg As Boolean = True) As Boolean

        Dim RuleWord As Microsoft.Office.Interop.Word._Application = Nothing
        Dim RuleDoc As Microsoft.Office.Interop.Word.Document = Nothing
        Dim RuleDocTable As Microsoft.Office.Interop.Word.Table
        Dim slValue As List(Of String)
        Dim bToPDF As Boolean
        Dim bExportMsg As Boolean
        Dim iNr As Integer

        Try
            LogMethodTrace("RunSingleRuleDoc", True)
            LogValue("AARule.OutlookFolder", AARule.OutlookFolder)

            Dim strStore As String = ""
            Dim TopStoreFolder As Microsoft.Office.Interop.Outlook.Store = Nothing
            Dim RuleOutlookFolder As Microsoft.Office.Interop.Outlook.MAPIFolder = Nothing
            Dim strRuleDocument As String

            ' The store name is the first segment of the rule's "\\Store\..." path. It is matched
            ' against MyStores without regard to case, and the store is then fetched by its ID.
            strStore = GetStoreNameFromFolder(AARule.OutlookFolder)

            For Each sto As ActiveStore In MyStores
                If StrComp(sto.StoreName, strStore, CompareMethod.Text) = 0 Then
                    TopStoreFolder = getMAPI.GetStoreFromID(sto.StoreID)
                    Exit For
                End If
            Next

            If TopStoreFolder Is Nothing Then
                LogError("Outlook Store not found (" & strStore & ")", -282)
                If bMsg Then
                    MsgBox("Outlook Store not found" & vbCrLf & vbCrLf & strStore, MsgBoxStyle.Exclamation, AAHeader)
                End If
                Return False
            End If

            LogValue("Rule Document", GetDir(AARule.RuleDocFolder, True) & AARule.RuleDocName)

            ' A folder path whose first segment does not match the store's root path also gives
            ' Nothing here.
            RuleOutlookFolder = GetOutlookFolder(TopStoreFolder, AARule.OutlookFolder)            'Get the right Outlook folder from the right store
            If RuleOutlookFolder Is Nothing Then
                LogError("Outlook Folder not found (" & AARule.OutlookFolder & ")", -283)
                If bMsg Then
                    MsgBox("Outlook folder not found" & vbCrLf & vbCrLf & AARule.OutlookFolder, MsgBoxStyle.Exclamation, AAHeader)
                End If
                Return False
            End If

            strRuleDocument = GetDir(AARule.RuleDocFolder, True) & AARule.RuleDocName
            If Not IO.File.Exists(strRuleDocument) Then
                LogError("Rule document not found (" & strRuleDocument & ")", -284)
                If bMsg Then
                    MsgBox("Rule document not found" & vbCrLf & vbCrLf & strRuleDocument, MsgBoxStyle.Exclamation, AAHeader)
                End If
                Return False
            End If

            ' The rule document is opened read-only and closed without saving in the Finally
            ' block, where its Word is quit.
            RuleWord = New Microsoft.Office.Interop.Word.Application
            RuleDoc = RuleWord.Documents.Open(strRuleDocument, , True)
            ' Only the first table of the rule document is read, and a document without tables
            ' throws into the Catch below.
            RuleDocTable = RuleDoc.Tables(1)

            slValue = New List(Of String)
            bToPDF = True
            bExportMsg = True
            iNr = 0

            ' bExportMsg starts True only to skip the first row, which holds column headings.
            ' Every later row is one sub-rule.
            For Each row As Microsoft.Office.Interop.Word.Row In RuleDocTable.Rows
                slValue.Clear()
                If bExportMsg Then
                    bExportMsg = False
                Else
                    For Each cel As Microsoft.Office.Interop.Word.Cell In row.Cells
                        ' Word cell text ends with a CR plus BEL end-of-cell marker, which is
                        ' stripped so that an empty cell compares equal to "". A row with fewer
                        ' than 8 cells throws on the indexes below and ends the whole run in the
                        ' Catch.
                        slValue.Add(cel.Range.Text.Replace(Chr(13) & Chr(7), "").Replace(Chr(7), ""))
                    Next
                    ' A row with no target in column 6 is skipped and not counted, so iNr numbers
                    ' only the rows that run.
                    If slValue(6) = "" Then Continue For
                    iNr = iNr + 1
                    LogLog("Executing RuleDoc Rule nr " & iNr.ToString & IIf(slValue(1) = "", "", " (" & slValue(1) & ")"), CLogger.LogCommandType.StandardLog_Command)
                    ' PickedFolder and pIncludeSubdirs are shared state set afresh before each
                    ' SaveMAPIFolder call. Every row of the document runs against the same Outlook
                    ' folder.
                    PickedFolder = RuleOutlookFolder
                    pIncludeSubdirs = AARule.SubFolders
                    ' bToPDF is True exactly when column 7 reads "no", compared without regard to
                    ' case. Columns 2 to 5 are passed on as the subject, recipient, sender and
                    ' attachment filters.
                    bToPDF = slValue(7).ToLower = "no"
                    SaveMAPIFolder(slValue(6), BoolToLong(bToPDF), "", "", "", True, slValue(2), slValue(3), slValue(4), slValue(5))
                End If
                ' The interrupt flag is checked after each row, so a row that has started always
                ' finishes.
                If pAutoArchiveInterrupted Then Exit For
            Next
            Return True
        Catch ex As Exception
            LogError(ex, "")
            ' This message is shown even when bMsg is False.
            MsgBox(ex.Message, MsgBoxStyle.Critical, AAHeader)
            Return False
        Finally
            ' Finally closes the document without saving and quits Word whether the rows ran,
            ' failed or were interrupted. Each run starts and ends its own Word instance.
            If Not (RuleDoc Is Nothing) Then RuleDoc.Close(False)
            If Not (RuleWord Is Nothing) Then RuleWord.Quit(False)
            RuleDoc = Nothing
            LogMethodTrace("RunSingleRuleDoc", False)
        End Try

    End Function

    ''' <summary>
    ''' Check if this mail must be saved (based on rule)
    ''' </summary>
    ''' <returns>True=save, False=do not save</returns>
    Friend Function SaveThisMail(ByVal EMail As M2F_Mail, _
                                 ByVal InSubject As String, _
                                 ByVal InRecipients As String, _
                                 ByVal InSender As String, _
                                 ByVal InAttachments As String) As Boolean

        ' strHow collects one letter per branch taken, and Finally logs it with the result as a
        ' trace of how the decision was reached.
        Dim strHow As String = "a"
        Dim blResult As Boolean = True

        Try
            LogMethodTrace("SaveThisMail", True)
            ' A row with no filters accepts every mail.
            If InSubject = "" And InRecipients = "" And InSender = "" And InAttachments = "" Then
                Return True
            End If

            Dim bAnd As Boolean = True
            Dim bSomethingGiven As Boolean = False
            Dim bOneFound As Boolean = False
            Dim MailSubject As String
            Dim MailRecips As List(Of String)
            Dim MailSender As String
            Dim MailSenderName As String
            Dim MailAttachs As List(Of M2F_Attachment)

            MailSubject = EMail.MySubject
            MailRecips = EMail.MyRecipients
            MailSender = EMail.MySender
            MailSenderName = EMail.MySenderName
            MailAttachs = EMail.MyAttachments

            'Subject
            strHow = strHow & "b"
            ' A filter applies only when the mail has the matching data. For example, a subject
            ' filter against a mail with an empty subject is ignored rather than failing. All
            ' matches are case-insensitive substring tests.
            If Not InSubject = "" Then
                If Not MailSubject = "" Then
                    strHow = strHow & "c"
                    bAnd = bAnd And MailSubject.ToLower.Contains(InSubject.ToLower)
                    bSomethingGiven = True
                End If
            End If

            'Recipients
            If Not InRecipients = "" Then
                If MailRecips.Count > 0 Then
                    strHow = strHow & "d"
                    bOneFound = False
                    ' Within a list, one matching recipient is enough. The combined result then
                    ' ANDs this with the other filters.
                    For iNr As Integer = 0 To MailRecips.Count - 1
                        If Not MailRecips.Item(iNr) = "" Then
                            strHow = strHow & "e"
                            bOneFound = bOneFound Or MailRecips.Item(iNr).ToLower.Contains(InRecipients.ToLower)
                            bSomethingGiven = True
                        End If
                    Next
                    bAnd = bAnd And bOneFound
                End If
            End If

            'Sender
            If Not InSender = "" Then
                If Not MailSender = "" Then
                    strHow = strHow & "f"
                    Dim bSenderFound As Boolean = False
                    ' The sender's display name is tried first and the address only if the name
                    ' does not match. For example, filter "sales" matches the display name "Sales
                    ' Team".
                    If Not MailSenderName Is Nothing Then
                        strHow = strHow & "g"
                        bSenderFound = MailSenderName.ToLower.Contains(InSender.ToLower)
                    End If
                    If Not bSenderFound Then
                        strHow = strHow & "h"
                        If Not MailSender Is Nothing Then
                            strHow = strHow & "i"
                            bSenderFound = MailSender.ToLower.Contains(InSender.ToLower)
                        End If
                    End If
                    bAnd = bAnd And bSenderFound
                    bSomethingGiven = True
                End If
            End If

            'Attachments
            If Not InAttachments = "" Then
                If MailAttachs.Count > 0 Then
                    strHow = strHow & "j"
                    bOneFound = False
                    For iNr As Integer = 0 To MailAttachs.Count - 1
                        strHow = strHow & "k"
                        If Not MailAttachs.Item(iNr).Filename = "" Then
                            strHow = strHow & "l"
                            bOneFound = bOneFound Or MailAttachs.Item(iNr).Filename.ToLower.Contains(InAttachments.ToLower)
                            bSomethingGiven = True
                        End If
                    Next
                    bAnd = bAnd And bOneFound
                End If
            End If

            ' If filters were given but none could be applied because the mail lacked every such
            ' field, the mail is not saved. Otherwise the AND of the applied filters decides, so
            ' subject "Invoice 42" with filter "invoice" plus a matching sender gives True.
            If bSomethingGiven Then
                strHow = strHow & "m"
                blResult = bAnd
            Else
                strHow = strHow & "n"
                blResult = False
            End If

            Return blResult
        Catch ex As Exception
            LogError(ex, "")
            blResult = False

            Return False
        Finally
            LogMethodTrace("SaveThisMail (" & strHow & "), ReturnValue=" & blResult, False)
        End Try

    End Function

    Private Function GetOutlookFolder(ByVal theStore As Microsoft.Office.Interop.Outlook.Store, ByVal theFolder As String) As Microsoft.Office.Interop.Outlook.Folder

        Try

            ' The path must start with "\\". Every "\\" is removed and the rest is split on "\",
            ' so "\\Archive\Inbox\Projects" gives Archive, Inbox and Projects.
            If Not theFolder.StartsWith("\\") Then Return Nothing
            Dim Temp() As String = theFolder.Replace("\\", "").Split("\")

            Dim outfolder As Microsoft.Office.Interop.Outlook.Folder = theStore.GetRootFolder
            If Not outfolder Is Nothing Then
                ' The first segment must equal the store root's own path, "\\Archive" in the
                ' example above. Each later segment is then looked up by name one level deeper.
                If Not outfolder.FolderPath = "\\" & Temp(0) Then
                    outfolder = Nothing
                Else
                    For i As Integer = 1 To Temp.Count - 1
                        outfolder = outfolder.Folders(Temp(i))
                        If outfolder Is Nothing Then
                            Exit For
                        End If
                    Next
                End If
            End If
            Return outfolder

        Catch ex As Exception
            LogError(ex, "GetOutlookFolder")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Convert Datagrid Row to Rule String
    ''' </summary>
    Friend Function RowToRule(ByVal dgvRow As System.Windows.Forms.DataGridViewRow) As String
        Try
            ' Joins cells 0 to 4 with "*", which gives the five parts per rule that GetRules
            ' splits apart again.
            Return _
                dgvRow.Cells(RuleField.RuleNr).FormattedValue & "*" & _
                dgvRow.Cells(1).FormattedValue & "*" & _
                dgvRow.Cells(2).FormattedValue & "*" & _
                dgvRow.Cells(3).FormattedValue & "*" & _
                dgvRow.Cells(4).FormattedValue
        Catch ex As Exception
            LogError(ex, "RowToRule1")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Convert array of Values to Rule String
    ''' </summary>
    Friend Function RowToRule(ByVal Values() As Object) As String
        Try
            ' The second value goes through Bool2String, the counterpart of the String2Bool that
            ' GetRules uses when it reads SubFolders back.
            Return Values(0).ToString & "*" & _
                BasicFunctions.Bool2String(Values(1)) & "*" & _
                Values(2).ToString & "*" & _
                Values(3).ToString & "*" & _
                Values(4).ToString
        Catch ex As Exception
            LogError(ex, "RowToRule2")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Read global AA setting from register
    ''' </summary>
    Friend Function GetAASettings() As String
        ' An empty or blank setting is replaced by "0", which is stored and returned, so later
        ' reads find a value.
        Dim sValue As String = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "AA_Settings", "")
        If sValue.Trim = "" Then
            sValue = "0"
            SetM2FRegValue(M2FRegType.MailToFile_SETTINGS, "AA_Settings", sValue, Microsoft.Win32.RegistryValueKind.String)
        End If
        Return sValue
    End Function

    ''' <summary>
    ''' Determines if a given StoreHashCode is still in the List as defined
    ''' </summary>
    Friend Function StoreFound(ByVal StoreHashCode As String) As Boolean
        Try

            For ix As Integer = 0 To MyStores.Count - 1
                ' StoreHashCode is converted with CDbl before the comparison. Text that is not
                ' numeric throws and is reported as not found.
                If Not MyStores.Item(ix).StoreIDHashcode = CDbl(StoreHashCode) Then Continue For
                Return True
            Next

            Return False
        Catch ex As Exception
            LogError(ex, "StoreFound")
            Return False
        End Try
    End Function

    Friend Function OpenWordDoc(ByVal FolderName As String, ByVal FileName As String) As Boolean
        Try
            ' The two parts are joined directly, so FolderName must already end with a path
            ' separator.
            If Not IO.File.Exists(FolderName & FileName) Then
                MsgBox("File not found." & vbCrLf & vbCrLf & FolderName & FileName, MsgBoxStyle.Exclamation, "MailToFile")
                Return False
            End If

            ' For a file in use, an existing Word window titled "<FileName> - Word" is brought to
            ' the front. Only if that fails does the user get the in-use message.
            If FileInUse(FolderName & FileName) Then
                Try
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                    AppActivate(FileName & " - Word")
                    Return True
                Catch ex As Exception
                Finally
                    System.Windows.Forms.Cursor.Current = Cursors.Default
                End Try
                MsgBox("File is opened by other user." & vbCrLf & vbCrLf & FolderName & FileName, MsgBoxStyle.Exclamation, "MailToFile")
                Return False
            End If

            Dim startInfo As New ProcessStartInfo(FolderName & FileName)
            startInfo.UseShellExecute = True
            ' The file opens through the shell with its associated program. Start can return
            ' Nothing, hence the null-conditional Dispose.
            System.Diagnostics.Process.Start(startInfo)?.Dispose()

            Return True
        Catch ex As Exception
            LogError(ex, "OpenWordDoc")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the first segment after the leading "\\". For example, "\\Archive\Inbox" and
    ''' "\\Archive" both give "Archive". Paths shorter than three characters or without the leading
    ''' "\\" give "".
    ''' </summary>
    Friend Function GetStoreNameFromFolder(ByVal FullFolderName As String) As String
        Try
            If FullFolderName.Length < 3 Then Return ""
            If Not FullFolderName.StartsWith("\\") Then Return ""
            Dim FoundStoreName As String = FullFolderName.Substring(2)
            If FoundStoreName.Contains("\") Then FoundStoreName = FoundStoreName.Substring(0, FoundStoreName.IndexOf("\"))
            Return FoundStoreName
        Catch ex As Exception
            LogError(ex, "GetStoreNameFromFolder")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Validates a rule before it is stored, using the same store, folder and file lookups as a
    ''' run. On failure ControlFocus names the control the caller should focus.
    ''' </summary>
    Friend Function CheckSingleRule(ByVal OutlookFolder As String, _
                                    ByVal RuleDocument As String, _
                                    ByRef ControlFocus As String, _
                                    Optional ByVal bMsg As Boolean = True) As Boolean
        Try
            ControlFocus = ""

            If OutlookFolder = "" Then
                If bMsg Then
                    MsgBox("Unable to check Outlook folder.", MsgBoxStyle.Exclamation, "MailToFile")
                End If
                ControlFocus = "btnOutlookFolder"
                Return False
            End If

            Dim theRDOStore As Redemption.RDOStore = Nothing
            Dim theOutlookStore As String = GetStoreNameFromFolder(OutlookFolder)
            ' The store must appear in MyStores, compared without regard to case, before it is
            ' opened through RDO_S by the same name.
            For iNr As Integer = 0 To MyStores.Count - 1
                If StrComp(MyStores.Item(iNr).StoreName, theOutlookStore, CompareMethod.Text) = 0 Then
                    theRDOStore = RDO_S().Stores.Item(theOutlookStore)
                    Exit For
                End If
            Next
            If theRDOStore Is Nothing Then
                If bMsg Then
                    MsgBox("Store not found" & vbCrLf & vbCrLf & theOutlookStore, MsgBoxStyle.Exclamation, "MailToFile")
                End If
                ControlFocus = "btnOutlookFolder"
                Return False
            End If
            Dim FoundOutlookFolder As Redemption.RDOFolder
            Try
                ' The folder is looked up by its whole path in the store, as a rule run does. Any exception here is
                ' reported as folder not found.
                If GetOutlookFolder(getMAPI.GetStoreFromID(theRDOStore.EntryID), OutlookFolder) Is Nothing Then Throw New Exception("Folder not found")
            Catch ex As Exception
                If bMsg Then
                    MsgBox("Outlook folder not found in Store " & theOutlookStore, MsgBoxStyle.Exclamation, "MailToFile")
                End If
                ControlFocus = "btnOutlookFolder"
                Return False
            End Try

            ' RuleDocument is used as a full path here, whereas a run builds the path from
            ' RuleDocFolder and RuleDocName.
            Dim strRuleDocument As String = RuleDocument
            If Not IO.File.Exists(strRuleDocument) Then
                If bMsg Then
                    MsgBox("Rule Document not found" & vbCrLf & vbCrLf & strRuleDocument, MsgBoxStyle.Exclamation, "MailToFile")
                End If
                ControlFocus = "btnSelectRuleDoc"
                Return False
            End If

            Return True
        Catch ex As Exception
            LogError(ex, "CheckSingleRule")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False while automatic execution is switched on, after telling the user to switch it
    ''' off first.
    ''' </summary>
    Friend Function CheckAutoArchive() As Boolean
        If pAutoArchiveAutoSwitch Then
            'not allowed when auto archive is active
            MsgBox("Switch off automatic execution of Auto Archive first", MsgBoxStyle.Exclamation, "MailToFile")
        End If
        LogValue("pAutoArchiveAutoSwitch", pAutoArchiveAutoSwitch.ToString)

        Return Not pAutoArchiveAutoSwitch
    End Function

End Module
