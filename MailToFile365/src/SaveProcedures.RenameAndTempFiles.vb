' Helpers for the save workflow. They keep the registry recovery list tidy and switch file names
' and files between the .m2f and .msg extensions. They also write a temporary HTML page of links
' to a message folder and its attachments, clean mail titles, record temporary msg copies in the
' "TempMsgFiles" user setting and log the state of the temp folder. RenameVariableToM2F only
' changes a string. RenameFileToMsg and RenameFileToMsg2 move a real .m2f file back to .msg.
' CreateHtmlFileForAttachments builds the markup and hands it to CreateTempHtmlFile, which writes
' it under one fixed name in the temp folder.
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports M2FRoutines.ShellEx
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Win32

Imports MailToFile365.StringManipulations
Imports M2FRoutines

Partial Module SaveProcedures

    Public Enum SaveAsOption
        saoPRE = 0
        saoAtt = 1
        saoPDF = 2
        saoHTM = 3
        saoRTF = 4
        saoTXT = 5
        saoMSG = 6
    End Enum

    ''' <summary>
    ''' Each entry of LanReg.REG.RecoveryList has the form name*?*path, and entries are joined by
    ''' RecSeparator1. The list is filtered, sorted and stripped of neighbouring duplicates, then
    ''' written back. An entry without "*?*" splits into one element, so its name and path are both
    ''' the whole entry and it is kept if it is not empty.
    ''' </summary>
    Public Sub CheckRecoveryList()
        If LanReg.REG.RecoveryList Like "" Then Exit Sub

        ' Any error, including Int16 overflow past 32767 entries, lands in err_ and leaves the
        ' stored list untouched, because it is only written at the very end or when no entry is
        ' valid.
        On Error GoTo err_

        PublicValues.LogMethodTrace("CheckRecoveryList", True)

        Dim theValue As Object = Split(LanReg.REG.RecoveryList, RecSeparator1)
        Dim theCheckedArray
        Dim i, j As Int16
        Dim ExpressName, ExpressPath As String
        Dim ss As String

        For i = LBound(theValue) To UBound(theValue)
            Dim theSplit As Object = Split(theValue(i), "*?*")
            ExpressName = theSplit(LBound(theSplit))
            ExpressPath = theSplit(UBound(theSplit))
            ' "*?*C:\x" is dropped because its name part is empty; "A*?*C:\x" is kept.
            If Not (ExpressName Like "" Or ExpressPath Like "") Then
                ' theCheckedArray starts as Nothing. The first valid entry creates a one-element
                ' array, and each later one grows it by one with ReDim Preserve.
                If IsNothing(theCheckedArray) Then
                    ReDim theCheckedArray(0)
                Else
                    ReDim Preserve theCheckedArray(UBound(theCheckedArray) + 1)
                End If
                theCheckedArray(UBound(theCheckedArray)) = theValue(i)
            End If
        Next
        ' When no entry survives the filter, the stored list is cleared rather than left with the
        ' invalid entries.
        If IsNothing(theCheckedArray) Then
            LanReg.REG.RecoveryList = ""
            PublicValues.LogMethodTrace("CheckRecoveryList (leeggemaakt)", False)
            Exit Sub
        End If
        theValue = theCheckedArray
        'sort
        Dim swapper, lowBound, highBound As Int16

        lowBound = LBound(theValue)
        highBound = UBound(theValue)
        swapper = lowBound

        ' Two elements are ordered with a single compare. Otherwise a bubble pass runs for each
        ' position; with one element swapper already equals highBound, so the loop is skipped. The
        ' > operator follows the project's Option Compare setting.
        If highBound - lowBound <> 1 Then
            Do While swapper < highBound
                For j = highBound - 1 To swapper Step -1
                    ' Als het volgende kleiner is, wisselen:
                    If theValue(j) > theValue(j + 1) Then
                        ss = theValue(j)
                        theValue(j) = theValue(j + 1)
                        theValue(j + 1) = ss
                    End If
                Next

                swapper = swapper + 1
            Loop
        Else
            If theValue(lowBound) > theValue(highBound) Then
                ss = theValue(lowBound)
                theValue(lowBound) = theValue(highBound)
                theValue(highBound) = ss
            End If
        End If
        ' nieuwe lijst genereren
        ss = ""
        ' Only duplicates that sort next to each other collapse, compared without regard to case,
        ' and the last of each run is kept. Sorted "a","A","b": "a" equals "A" and is skipped, "A"
        ' differs from "b" and is added, then "b" is always appended, giving "A" and "b".
        For j = LBound(theValue) To UBound(theValue) - 1
            If StrComp(theValue(j), theValue(j + 1), vbTextCompare) <> 0 Then ss = ss & theValue(j) & RecSeparator1
        Next
        ss = ss & theValue(UBound(theValue)) & RecSeparator1
        ' Removes the separator added after the final entry.
        ss = Left(ss, Len(ss) - Len(RecSeparator1))
        LanReg.REG.RecoveryList = ss
        PublicValues.LogValue("REG.RecoveryList", LanReg.REG.RecoveryList)

        PublicValues.LogMethodTrace("CheckRecoveryList", False)
        Exit Sub
err_:
        PublicValues.Logger.ErrorR(Err.Description, Err.Number)
        PublicValues.LogMethodTrace("CheckRecoveryList", False)
    End Sub

    ''' <summary>
    ''' File.Delete does not throw for a file that is already absent, so a missing file gives True.
    ''' A locked or protected file jumps to err_ and gives False. If the file still exists after
    ''' Delete, control falls through into err_ and also returns False.
    ''' </summary>
    Public Function ForceDeleteFile(ByRef filename As String) As Boolean
        On Error GoTo err_

        File.Delete(filename)
        If Not File.Exists(filename) Then
            Return True
        End If
err_:
        Return False
    End Function

    ''' <summary>
    ''' Renames name.m2f to name.msg on disk, first through EF and, when that reports failure,
    ''' through VB Rename. Folder keeps the path up to and including the last backslash, only for
    ''' the error message: "C:\Mail\a.m2f" gives "C:\Mail\" and NewName "C:\Mail\a.msg".
    ''' </summary>
    Public Function RenameFileToMsg(ByRef FullName As String, Optional ByRef CancelLegacy As Boolean = False) As Boolean

        Dim Folder As String = FullName

        Try
            Dim savePos As Int16 = InStrRev(FullName, "\")
            If savePos > 0 Then Folder = Left(FullName, savePos)

            ' The suffix test uses <> and needs no dot, so any name ending in those three letters
            ' qualifies.
            If Right(FullName, Len("m2f")) <> "m2f" Then Return False

            Dim NewName As String = Left(FullName, Len(FullName) - Len("m2f")) & "msg"
            Logger.Value("NewName", NewName)

            If Not PublicValues.EF.RenameFilenameExtension(FullName, "msg") Then
                Rename(FullName, NewName)
                ' After the fallback rename, whatever error EF recorded for its failed attempt is
                ' logged.
                If Not PublicValues.EF.LastError = "" Then
                    PublicValues.LogError("RenameVariableToMsg_2: " & PublicValues.EF.LastError, -432)
                End If
            End If
            ' The caller's variable gets the .msg name before the file is checked, and True is
            ' returned either way; a missing file is only logged.
            FullName = NewName
            Try
                If File.Exists(NewName) Then
                    LogLog("Rename to msg succeeded", CLogger.LogCommandType.StandardLog_Command)
                Else
                    LogError("Rename to msg failed!", -199)
                End If
            Catch ex As Exception
                LogError(ex, "RenameFileToMsg (x)")
            End Try

            Return True
        Catch ex As Exception
            LogError(ex, "RenameFileToMsg_1")
            ' The dialog is skipped only when the ContinueLegacy setting parses as True; it
            ' defaults to "False".
            Dim tmpstr = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "ContinueLegacy", "False")

            If Not String2Bool(tmpstr) Then
                ' During a legacy run, pressing Cancel is passed back through CancelLegacy.
                ' Otherwise the same OK/Cancel box is shown and its answer is ignored.
                If (legacybezig) Then
                    CancelLegacy = (MsgBox(LanReg.LAN.ResString(45, ILang.ResStringType.RSErrors, Folder) & vbCrLf & LanReg.LAN.ResString(37, ILang.ResStringType.RSCommon, Nothing) _
                                       , MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, "MailToFile") = MsgBoxResult.Cancel)
                Else
                    MsgBox(LanReg.LAN.ResString(45, ILang.ResStringType.RSErrors, Folder) _
                        , MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, "MailToFile")
                End If
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' FullName must end in "m2f", checked case-sensitively. Three characters, the length of both
    ''' extensions, are cut and "msg" appended. On a real move the caller's variable is updated only
    ''' once the new file is seen on disk.
    ''' </summary>
    Public Function RenameFileToMsg2(ByRef FullName As String, Optional RenameOnly As Boolean = False) As Boolean
        Dim fi As FileInfo = Nothing


        Try
            PublicValues.LogMethodTrace("RenameFileToMsg2", True)

            If Not FullName.EndsWith("m2f") Then
                LogValue("FullName", FullName)
                Return False
            End If

            '    dateien umbennen
            '    Name anpassen

            Dim NewName As String = Left(FullName, FullName.Length - ("msg".Length)) & "msg"
            LogValue("NewName", NewName)
            ' With RenameOnly, only the caller's string changes and no file is touched.
            If RenameOnly Then
                FullName = NewName
                Return True
            End If

            ' An existing target counts as success without moving anything and leaves FullName on
            ' the .m2f name. The check also keeps MoveTo from throwing on an existing destination.
            If File.Exists(NewName) Then
                LogLog("File already exists", CLogger.LogCommandType.StandardLog_Command)
                Return True
            End If

            fi = New FileInfo(FullName)
            fi.MoveTo(NewName)

            If File.Exists(NewName) Then
                FullName = NewName
                Return True
            End If

            Logger.ErrorR("Rename not successful!", -91)
            Return False
        Catch ex As Exception
            LogError(ex.Message, ex.HResult)
            Return False
        Finally
            If fi IsNot Nothing Then
                fi = Nothing
            End If
            PublicValues.LogMethodTrace("RenameFileToMsg2", False)
        End Try
    End Function


    ''' <summary>
    ''' Changes only the string: a name of 8 or more characters ending in "msg", in any case, gets
    ''' "m2f" instead, so "C:\a\b.MSG" becomes "C:\a\b.m2f". Otherwise it returns False with
    ''' FullName unchanged.
    ''' </summary>
    Public Function RenameVariableToM2F(ByRef FullName As String) As Boolean
        Try
            PublicValues.LogMethodTrace("RenameVariableToM2F", True)

            Dim NewName As String
            Dim retval = False
            LogValue("FullName1", FullName)
            If Len(FullName) < 8 Then Return False

            If Right(LCase(FullName), Len("msg")) Like LCase("msg") Then
                NewName = Left(FullName, Len(FullName) - Len("msg")) & "m2f"
                LogValue("NewName", NewName)
                FullName = NewName
                retval = True
            End If
            LogValue("FullName2", FullName)

            Return retval
        Catch ex As Exception
            LogError(ex, "")
            Return False
        Finally
            PublicValues.LogMethodTrace("RenameVariableToM2F", False)
        End Try
    End Function

    ''' <summary>
    ''' Returns a new string with everything after the last dot in the whole path replaced by "msg":
    ''' "C:\x\y.m2f" gives "C:\x\y.msg". Names under 8 characters, names already ending in .msg in
    ''' any case, and names with no dot, where Substring(-1) throws, come back unchanged.
    ''' </summary>
    Public Function RenameVariableToMsg(ByVal FullName As String) As String
        Try
            PublicValues.LogMethodTrace("RenameVariableToMsg", True)

            LogValue("FullName", FullName)
            If Len(FullName) < 8 Then
                LogError("Name too small", -613)
                Return FullName
            End If

            Dim OldExt = ".msg"
            Dim Ext = FullName.Substring(FullName.LastIndexOf("."))

            If StrComp(OldExt, Ext, vbTextCompare) = 0 Then Return FullName


            Dim NewName As String = FullName.Substring(0, FullName.LastIndexOf(".") + 1) & "msg"

            LogValue("NewName", NewName)

            Return NewName
        Catch ex As Exception
            LogError(ex, "")
            Return FullName
        Finally
            PublicValues.LogMethodTrace("RenameVariableToMsg", False)

        End Try
    End Function

    ''' <summary>
    ''' Attachments is a late-bound array of paths. The page gets a link to the folder of MsgPath,
    ''' from GetDir, and one link for each non-empty attachment. No attachments returns "" unless
    ''' ForceHTMLFile. The file is written only when at least one link was added; otherwise "" comes
    ''' back, and after an error the result is Nothing.
    ''' </summary>
    Public Function CreateHtmlFileForAttachments(ByRef Attachments As Object, ByRef MsgPath As String, Optional ForceHTMLFile As Boolean = False) As String

        PublicValues.LogMethodTrace("CreateHtmlFileForAttachments", True)
        On Error GoTo Error_Renamed

        Dim filename As String
        Dim fname As String
        Dim attName As String
        Dim pos As Int16
        Dim HTMLOk As Boolean
        Dim HTML = "<html><body>" & vbCr


        If Not ForceHTMLFile Then
            If IsNothing(Attachments) Then
                PublicValues.LogMethodTrace("CreateHtmlFileForAttachments [geen attachments]", False)
                Return ""
            End If
        End If

        If Not MsgPath Like "" Then
            Dim msgFolder = GetDir(MsgPath, True)

            filename = "file:///" & MyReplace(msgFolder, "\", "/", CompareMethod.Binary)
            HTML = HTML & "<p><a href=""" & filename & """>" & msgFolder & "</a></p>" & vbCr
            HTMLOk = True
        End If

        If Not IsNothing(Attachments) Then
            For i As Int16 = LBound(Attachments) To UBound(Attachments)
                If Not Attachments(i) Like "" Then
                    attName = Attachments(i)
                    filename = "file:///" & MyReplace(attName, "\", "/", CompareMethod.Binary)
                    pos = InStrRev(filename, "/")
                    If pos > 0 Then
                        fname = Mid(filename, pos + 1)
                    Else
                        fname = filename
                    End If
                    HTML = HTML & "<p><a href=""" & filename & """>" & fname & "</a></p>" & vbCr
                    HTMLOk = True
                End If
            Next
        End If

        'eigen file
        If HTMLOk Then
            HTML = HTML & "</body></html>"
            CreateHtmlFileForAttachments = CreateTempHtmlFile(HTML)
        Else
            CreateHtmlFileForAttachments = ""
        End If

        PublicValues.LogMethodTrace("CreateHtmlFileForAttachments", False)

        Exit Function
Error_Renamed:
        PublicValues.Logger.ErrorR(Err.Description, Err.Number)
        PublicValues.LogMethodTrace("CreateHtmlFileForAttachments", False)

    End Function

    ''' <summary>
    ''' Uses late-bound Scripting.FileSystemObject. Folder 2 is the temporary folder, and
    ''' CreateTextFile with True, True overwrites and writes Unicode (UTF-16). The name M2FAttHtml
    ''' is fixed, so each call replaces the previous page. Errors reach the caller.
    ''' </summary>
    Private Function CreateTempHtmlFile(ByRef htmlTxt As String) As String
        Dim fso
        Dim MyFileName As String
        Dim tf
        Dim pp As String

        fso = CreateObject("Scripting.FileSystemObject")

        pp = fso.GetSpecialFolder(2)
        MyFileName = fso.BuildPath(pp, M2FAttHtml)

        tf = fso.CreateTextFile(MyFileName, True, True)

        tf.Write(htmlTxt)
        tf.Close()

        Return MyFileName
    End Function

    ''' <summary>
    ''' Reports False instead of throwing when Outlook refuses the delete.
    ''' </summary>
    Private Function tryRemove(ByVal OLI As Outlook.MailItem) As Boolean

        Try
            OLI.Delete()
            Return True
        Catch ex As Exception
            LogError(ex, "tryRemove")
            Return False
        End Try
    End Function

    Private Structure FNParts
        Public Name As String
        Public Ext As String
    End Structure

    ''' <summary>
    ''' Each item is followed by the separator, then exactly one trailing character is cut: "a","b"
    ''' with "|" gives "a|b|" and then "a|b".
    ''' </summary>
    Private Function MyJoin(ByVal MyList As List(Of String), ByVal Separator As String) As String
        Dim str As String = ""

        If MyList.Count = 0 Then Return ""

        For i As Int32 = 0 To MyList.Count - 1
            str = str & MyList(i) & Separator
        Next
        Return str.Substring(0, str.Length - 1)

    End Function

    ''' <summary>
    ''' Tabs become spaces, double spaces are collapsed and the sparkle character is removed before
    ''' trimming. FixReservedWords then runs with col 0, 3 and 4, in that order. Any failure returns
    ''' the original title.
    ''' </summary>
    Friend Function FixTitle(ByVal sTitle As String) As String

        Try
            Dim str = FilterSubject(sTitle)
            str = MyReplace(str, vbTab, " ", CompareMethod.Binary)
            str = MyReplace(str, Space(2), Space(1), CompareMethod.Binary)
            str = str.Replace("✨", "").Trim

            Dim col As Int16 = 0
            str = FixReservedWords(str, col)
            col = 3
            str = FixReservedWords(str, col)
            col = 4
            str = FixReservedWords(str, col)

            Return str
        Catch ex As Exception
            LogError(ex, "FixTitle")
            Return sTitle
        End Try
    End Function

    ''' <summary>
    ''' Adds "source*destination" to the "|"-separated TempMsgFiles list; "-1" marks an absent
    ''' value. The duplicate tests cover a whole-list, first, last and middle match, and only the
    ''' middle test ignores case. For example, with list "a*b|c*d" a new "c*d" matches
    ''' EndsWith("|c*d") and nothing is written.
    ''' </summary>
    Private Sub AddTempMsgToReg(ByVal SourceFile As String, ByVal DestinationFile As String)
        Try

            Dim del As String = "|"
            Dim del2 As String = "*"

            Dim newFile As String = SourceFile & del2 & DestinationFile

            Dim arr = GetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "TempMsgFiles", "-1", Nothing)

            If arr = "-1" Or arr = "" Then
                SetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "TempMsgFiles", newFile, RegistryValueKind.String)
            Else
                If arr = newFile Or arr.StartsWith(newFile & del) Or arr.EndsWith(del & newFile) Then Exit Sub
                If InStr(1, arr, del & newFile & del, vbTextCompare) > 0 Then Exit Sub
                arr = arr & del & newFile
                SetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "TempMsgFiles", arr, RegistryValueKind.String)
            End If

        Catch ex As Exception
            LogError(ex, "AddTempFileToReg")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the UTF-8 bytes of the FromFile string itself, not that file's contents, at the end
    ''' of ToFile, creating ToFile if needed. No line break is added. Only IOException is caught, so
    ''' other exceptions reach the caller.
    ''' </summary>
    Friend Function CopyAFile(ByVal FromFile As String, ByVal ToFile As String) As Boolean
        Try
            Dim theBytes As Byte()

            theBytes = Encoding.UTF8.GetBytes(FromFile)
            Using fs As New FileStream(ToFile, FileMode.Append) ' creating the new text file, and writing the file path as the first line.
                fs.Write(theBytes, 0, theBytes.Length)
                fs.Close()
            End Using
            Return True
        Catch ex As System.IO.IOException
            LogError(ex, "CopyAFile")
            Return False
        End Try
    End Function


    Friend Sub LogRecipients(ByVal m2f As M2F_Mail, Optional ByVal Addition As String = "")
        Try

        Catch ex As Exception
            LogError(ex, "LogRecipients")
        End Try
    End Sub

    ''' <summary>
    ''' Logs the temp save folder and its .msg count, or that it is missing, then the raw
    ''' TempMsgFiles list. Every error is only logged.
    ''' </summary>
    Private Sub LogTempData()
        Try
            Dim tmpSaveDir = M2FMetaCollect.GetTmpSavedir

            PublicValues.LogValue("Temp save dir", tmpSaveDir)

            If tmpSaveDir <> "" Then
                If Directory.Exists(tmpSaveDir) Then
                    PublicValues.LogValue("Temp save dir Msg file count", Directory.GetFiles(tmpSaveDir, "*.msg").Count.ToString)
                Else
                    PublicValues.LogValue("Directory '" & tmpSaveDir & "' exists", "False")
                End If

            End If
            Dim arr = GetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "TempMsgFiles", "", Nothing)
            PublicValues.LogValue("Temp File list in registry", arr)
        Catch ex As Exception
            PublicValues.LogError(ex, "LogTempData")
        End Try
    End Sub

End Module
