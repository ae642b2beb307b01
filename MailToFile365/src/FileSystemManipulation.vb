' Helpers for the mail-filing code that work on drives, paths, file attributes and folder trees.
' Path lengths are measured against fixed limits, with drive roots replaced by a per-drive UNC
' length that is read once into UNCLens. Folder creation runs isPath, then EvaluatePathNET, then
' MakeDirectory: EvaluatePathNET splits a path into its deepest existing ancestor and the missing
' remainder, and MakeDirectory creates the missing levels one by one. ExtractProjectDir derives a
' project folder from a file path, using either an INI file or registry-style settings, and
' Project2Subject turns that folder into subject text. Shared flags such as UNCLensAlreadyRead,
' pFirstFixedDrive and pShowLegacyErrMsg carry state between calls.
Imports MailToFile365.FileDirLib
Imports MailToFile365.M2FLib
Imports MailToFile365.PublicValues
Imports MailToFile365.StringManipulations
Imports MailToFile365.LocalNetwork
Imports MailToFile365.INIRegistryLib
Imports MailToFile365.EFLibrary
Imports MailToFile365.LanReg
Imports System.IO

Module FileSystemManipulation

#Region "NAME: UNCLen"

    ''' <summary>
    ''' Gives the length a path would have if its drive root were written as its UNC name. Paths
    ''' under 3 characters, or already starting with \\, count as their own length. Otherwise the
    ''' first three characters are replaced by the drive's UNC length; e.g. "D:\Mail\a.msg" (13
    ''' chars) with a UNC length of 20 for D: gives 20 + 13 - 3 = 30.
    ''' </summary>
    Function UNCLen(ByVal Path As String) As Integer

        ' DATE: 12-06-2002
        ' AIM: Returns the length of UNC name, otherwise full path name is
        '      returned.

        Dim tmpLengte As Integer

        tmpLengte = Len(Path)
        If tmpLengte < 3 Then
            UNCLen = tmpLengte
            Exit Function
        End If
        ' StrComp with the default binary compare returns 0 only for an exact match of the two
        ' leading characters.
        If StrComp(Left$(Path, 2), "\\") = 0 Then
            UNCLen = tmpLengte
            Exit Function
        End If

        ' The first three characters are passed as the drive root, so DrvUncLen maps them by their
        ' first letter.
        UNCLen = DrvUncLen(Left$(Path, 3)) + tmpLengte - 3

    End Function

#End Region

#Region "NAME: DrvUncLen"

    ''' <summary>
    ''' Looks up the UNC length cached for a drive root; any input that is not exactly 3 characters
    ''' returns its own length. The first call fills UNCLens for all 26 letters from
    ''' REG().UNCPathLengths, and later calls read only the array.
    ''' </summary>
    Function DrvUncLen(ByRef DriveLetter As String) As Integer

        ' AIM: Returns the length of the UNC name for drive. Length is read only once
        '      at startup of the program and stored subsequently in an array.

        ' ==> Input: DriveLetter - drive letter
        ' ==> Output: integer value of number of characters. If 3 (the minimum length
        '             of a drive letter + root) than we have local drive. If more than
        '             3 then specified number of characters are the UNC name for drive

        Dim tmpString() As String
        Dim i As Integer

        If Len(DriveLetter) <> 3 Then
            DrvUncLen = Len(DriveLetter)
            Exit Function
        End If

        If Not UNCLensAlreadyRead Then

            ' The limit of 26 caps the number of pieces, but the loop below indexes all 26, so a
            ' shorter list raises an index error that reaches the caller, since there is no
            ' handler here.
            tmpString = Split(REG().UNCPathLengths, ";", 26)

            For i = 0 To 25

                ' The first two characters of each entry are skipped and the rest is parsed by
                ' CInt; a non-numeric remainder throws to the caller.
                UNCLens(i) = CInt(Right$(tmpString(i), Len(tmpString(i)) - 2))

            Next

            ' The flag is set only after the whole table has loaded, so a failure part way leaves
            ' it False and the next call reads again.
            UNCLensAlreadyRead = True

        End If

        ' Mod 32 maps upper and lower case to the same index: "D" (68) and "d" (100) both give 4,
        ' and minus 1 gives index 3; "A" gives 0.
        DrvUncLen = UNCLens(Asc(Left$(DriveLetter, 1)) Mod 32 - 1)

    End Function

#End Region

#Region "NAME: DriveExists"

    ''' <summary>
    ''' Matches only the first character of Path against the first character of each drive name,
    ''' ignoring case; a UNC path starting with a backslash finds no drive letter to match. Any
    ''' exception is logged and gives False.
    ''' </summary>
    Function DriveExists(ByVal Path As String) As Boolean
        ' Returns TRUE if the drive of the path exists
        Try
            Dim oDrives As IO.DriveInfo() = IO.DriveInfo.GetDrives()
            Dim tmpDriveLetter As String = Path

            If tmpDriveLetter = "" Then Return False
            If tmpDriveLetter.Length > 1 Then tmpDriveLetter = tmpDriveLetter.Substring(0, 1)

            For Each curDrive As DriveInfo In oDrives
                If tmpDriveLetter.ToLower = curDrive.Name.Substring(0, 1).ToLower Then Return True
            Next
            Return False
        Catch ex As Exception
            Logger.ErrorR("DriveExists: " & ex.Message, ex.HResult)
            Return False
        End Try

    End Function

#End Region

#Region "NAME: FirstFixedDrive"

    ''' <summary>
    ''' Returns the root of the first fixed drive found, such as "C:\", and caches it in
    ''' pFirstFixedDrive so later calls skip enumeration. If no fixed drive exists, "C:\" is used;
    ''' an empty cache triggers a new search.
    ''' </summary>
    Friend Function FirstFixedDrive() As String

        Dim tmpString As String
        tmpString = "C:\"

        Try

            If pFirstFixedDrive = "" Then
                For Each d As DriveInfo In DriveInfo.GetDrives()
                    If d.DriveType = DriveType.Fixed Then
                        tmpString = d.Name
                        Exit For
                    End If
                Next
                pFirstFixedDrive = tmpString

                LogValue("FirstFixedDrive", pFirstFixedDrive)
            End If
            FirstFixedDrive = pFirstFixedDrive

        Catch ex As Exception

            LogError(ex, "FirstFixedDrive")
            ' On an exception the value found so far is returned, which is either the default or a
            ' drive already matched.
            FirstFixedDrive = tmpString

        End Try

    End Function

#End Region

#Region "NAME: isReadOnly"

    ''' <summary>
    ''' Uses the legacy GetAttr, so it works on both files and folders. Any error, such as a missing
    ''' path, gives False, so False does not tell "writable" apart from "not found".
    ''' </summary>
    Function isReadOnly(ByRef fldr As String) As Boolean

        On Error GoTo ErrH

        isReadOnly = ((GetAttr(fldr) And vbReadOnly) = vbReadOnly)

        Exit Function

ErrH:
        isReadOnly = False

    End Function

#End Region

#Region "NAME: ClearReadOnly"

    ''' <summary>
    ''' Works only for files, since File.Exists is False for folders; returns False for a missing
    ''' file or any error.
    ''' </summary>
    Function ClearReadOnly(ByRef FullName As String) As Boolean

        On Error GoTo ErrH

        If Not File.Exists(FullName) Then
            ClearReadOnly = False
            Exit Function
        End If

        If (GetAttr(FullName) And vbReadOnly) = vbReadOnly Then
            ' Subtraction clears exactly the read-only bit because this runs only when that bit is
            ' set; e.g. 33 (Archive 32 + ReadOnly 1) becomes 32.
            SetAttr(FullName, GetAttr(FullName) - vbReadOnly)
        End If

        ClearReadOnly = True
        Exit Function

ErrH:
        ClearReadOnly = False

    End Function

#End Region

    ''' <summary>
    ''' Uses System.IO attributes; folders and missing files give False because File.Exists is False
    ''' for them.
    ''' </summary>
    Function isReadOnlyFSO(ByRef fldr As String) As Boolean

        On Error GoTo ErrH

        If Not File.Exists(fldr) Then
            isReadOnlyFSO = False
            Exit Function
        End If
        isReadOnlyFSO = (File.GetAttributes(fldr) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly

        Exit Function

ErrH:
        isReadOnlyFSO = False

    End Function

#Region "NAME: SetReadOnlyFSO"

    ''' <summary>
    ''' Returns True whether the file was already read-only or was just made so. A missing file
    ''' gives False without logging; exceptions are logged.
    ''' </summary>
    Function SetReadOnlyFSO(FullName As String) As Boolean

        Dim tmpFileInfo As FileInfo = Nothing

        Try
            If Not File.Exists(FullName) Then
                SetReadOnlyFSO = False
                Exit Function
            End If
            tmpFileInfo = New FileInfo(FullName)

            If Not tmpFileInfo.IsReadOnly Then
                tmpFileInfo.IsReadOnly = True
            End If
            SetReadOnlyFSO = True

        Catch ex As Exception

            LogError(ex, "SetReadOnlyFSO")
            SetReadOnlyFSO = False

        Finally

            tmpFileInfo = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Mirror of SetReadOnlyFSO: a file that is already writable still returns True, and a missing
    ''' file returns False.
    ''' </summary>
    Function ClearReadOnlyFSO(FullName As String) As Boolean

        Dim tmpFileInfo As FileInfo = Nothing

        Try
            If Not File.Exists(FullName) Then
                ClearReadOnlyFSO = False
                Exit Function
            End If
            tmpFileInfo = New FileInfo(FullName)

            If tmpFileInfo.IsReadOnly Then
                tmpFileInfo.IsReadOnly = False
            End If
            ClearReadOnlyFSO = True

        Catch ex As Exception

            LogError(ex, "ClearReadOnlyFSO")
            ClearReadOnlyFSO = False

        Finally

            tmpFileInfo = Nothing

        End Try

    End Function

#End Region

#Region "NAME: SetReadOnly"

    ''' <summary>
    ''' Legacy GetAttr/SetAttr counterpart of SetReadOnlyFSO, which logs any error with the Err
    ''' description and number.
    ''' </summary>
    Function SetReadOnly(ByRef FullName As String) As Boolean

        On Error GoTo ErrH

        If Not File.Exists(FullName) Then
            SetReadOnly = False
            Exit Function
        End If

        If (GetAttr(FullName) And vbReadOnly) <> vbReadOnly Then
            ' Addition sets exactly the read-only bit because this runs only when the bit is
            ' clear; e.g. 32 becomes 33.
            SetAttr(FullName, GetAttr(FullName) + vbReadOnly)
        End If

        SetReadOnly = True
        Exit Function

ErrH:
        Logger.ErrorR(String.Concat("Error in SetReadOnly(", FullName, "): ", Err.Description), Err.Number)

        SetReadOnly = False

    End Function

#End Region

#Region "NAME: BestandsAttributen"

    ''' <summary>
    ''' Returns the attribute bits as an Integer; 0 is also the result for a missing file or an
    ''' error.
    ''' </summary>
    Function BestandsAttributen(ByRef Bestandsnaam As String) As Integer

        ' DOEL       : Levert de bestandsattributen van een bestand.
        '****************************************************************

        If Not File.Exists(Bestandsnaam) Then
            BestandsAttributen = 0
            Exit Function
        End If

        Try
            ' This local named File hides the System.IO.File class inside the block, so File below
            ' refers to the FileInfo instance.
            Dim File As FileInfo

            File = New FileInfo(Bestandsnaam)
            BestandsAttributen = File.Attributes
            Exit Function
        Catch ex As Exception
            Logger.ErrorR("BestandsAttributen: " & ex.Message, ex.HResult)
            Return (0)
        Finally

        End Try

    End Function

#End Region

#Region "NAME: BestandsGrootte"

    ''' <summary>
    ''' Size in bytes; 0 is returned for a missing file or an error as well, so it does not set an
    ''' empty file apart.
    ''' </summary>
    Function BestandsGrootte(ByRef Bestandsnaam As String) As Long

        ' Doel: Levert de bestandsgrootte van het gevraagde bestand.

        If Not File.Exists(Bestandsnaam) Then

            BestandsGrootte = 0
            Exit Function

        End If

        Try

            Dim File As FileInfo
            File = New FileInfo(Bestandsnaam)
            BestandsGrootte = File.Length

        Catch ex As Exception

            Logger.ErrorR("BestandsGrootte: " & ex.Message, ex.HResult)
            BestandsGrootte = 0

        Finally

        End Try

    End Function

#End Region

#Region "NAME: ZetBestandsAttributen"

    ''' <summary>
    ''' Replaces the whole attribute set rather than toggling one flag; passing ReadOnly to a file
    ''' that is Archive plus ReadOnly leaves only ReadOnly. Use RemoveAttribute to clear a single
    ''' flag while keeping the rest.
    ''' </summary>
    Function ZetBestandsAttributen(ByRef Bestandsnaam As String, ByVal Attributen As FileAttributes) As Boolean

        ' DOEL       : Zet de gevraagde attributen aan of uit.
        '   OPMERKING: De waarde voor Attributen is bijvoorbeeld FileAttributes.ReadOnly

        If Not File.Exists(Bestandsnaam) Then

            ZetBestandsAttributen = False
            Exit Function

        End If

        Try

            Dim File As FileInfo
            File = New FileInfo(Bestandsnaam)
            File.Attributes = Attributen
            ZetBestandsAttributen = True

        Catch ex As Exception

            LogError(ex, "ZetBestandsAttributen")
            ZetBestandsAttributen = False

        Finally

        End Try

    End Function

#End Region

#Region "NAME: RemoveAttribute"

    Friend Function RemoveAttribute(attributes As FileAttributes, attributesToRemove As FileAttributes) As FileAttributes
        ' Clears only the requested bits; e.g. Archive|ReadOnly (33) with ReadOnly removed gives
        ' 32, and bits not present stay unchanged.
        Return attributes And (Not attributesToRemove)
    End Function

#End Region

#Region "NAME: CheckLength"

    ''' <summary>
    ''' The limit is more than 240 characters, so exactly 240 passes. With Msg set, the full name is
    ''' shown in message 36.
    ''' </summary>
    Function CheckLength(ByRef FullName As String, Optional ByRef Msg As Boolean = False) As Boolean

        ' AIM: Checks the total length of file name against MS-DOS path limit.

        ' ==> Input: name of a file
        ' ==> Output: True if file name is in MS-DOS limit, false if exceeds the limit

        If Len(FullName) > 240 Then
            If Msg Then
                ' The "%&^" separator turns the concatenation into an argument array, here a line
                ' break and the file name, for the resource string's placeholders.
                MsgBox(LAN().ResString(36, ILang.ResStringType.RSMsgBoxes, Split(vbCrLf & "%&^" & FullName, "%&^")), vbExclamation, My.Application.Info.Title)
            End If
            CheckLength = False
        Else
            CheckLength = True
        End If

    End Function

#End Region

#Region "NAME: CheckPathLen"

    ''' <summary>
    ''' Checks a target folder against 195 characters, leaving room for a file name, and warns the
    ''' user according to the current mode. Abort is set True only when the user answers No in
    ''' legacy mode.
    ''' </summary>
    Function CheckPathLen(ByRef PathName As String, Optional ByVal Proposed As Boolean = False, Optional ByRef Abort As Boolean = False) As Boolean

        Try

            LogMethodTrace("CheckPathLen", True)

            Dim tmpResult As Boolean = False
            Dim tmpPath As String = PathName
            Dim UserMsg As String = ""

            ' If User wants to continue with the configured end subfolder
            If REG().AutoEndSubdirUse Then
                ' When an end subfolder is configured, it is appended before measuring so the
                ' check covers the folder that will actually be used.
                tmpPath = M2FLib.GetDir(tmpPath, True) & REG().SubForPathIn
            End If

            LogValue("PathName", tmpPath)
            LogValue("Len(PathName)", Len(tmpPath).ToString)

            If Len(tmpPath) > 195 Then ' 195 should allow for a filename of 40 characters within MS-DOS limit

                ' Equivalent to Veel2FileBezig Or Not REG().ContinueLegacy. Outside bulk mode with
                ' ContinueLegacy on, no message appears, yet the result is still False.
                If Veel2FileBezig Or (Not Veel2FileBezig And Not REG().ContinueLegacy) Then

                    If Veel2FileBezig Then
                        LogLog("MSGBOX (veel2file): 'Naam te lang'", CLogger.LogCommandType.StandardLog_Command)
                        UserMsg = LAN().ResString(36, ILang.ResStringType.RSMsgBoxes, Split(vbCrLf & "%&^" & vbCrLf & LTrim(tmpPath), "%&^"))
                        LogError("Folder name too long: " & tmpPath, -131)
                        ManyToFile.AddToManyToFileLog("Folder name too long: " & tmpPath)
                        ' In bulk mode the problem is always logged to the ManyToFile log, but the
                        ' box is shown only when pContinueMany2File is off.
                        If Not pContinueMany2File Then
                            MsgBox(UserMsg, vbExclamation, "MailToFile")
                            LogLog("Gebruikersmelding: " & UserMsg, CLogger.LogCommandType.StandardLog_Command)
                        End If
                    Else

                        ' Proposed picks message 86 instead of 87; both branches otherwise behave
                        ' the same.
                        If Proposed Then
                            LogLog("MSGBOX '" & LAN().ResString(86, ILang.ResStringType.RSMsgBoxes, Nothing) & "'", CLogger.LogCommandType.StandardLog_Command)
                            If LegacyBezig Then
                                If pShowLegacyErrMsg Then
                                    UserMsg = LAN().ResString(36, ILang.ResStringType.RSMsgBoxes, Split(vbCrLf & "%&^" & vbCrLf & GetShortenedPath(tmpPath, 4), "%&^")) _
                                                & vbCrLf & vbCrLf _
                                                & LAN().ResString(50, ILang.ResStringType.RSConstants, Nothing)
                                    LogValue("UserMsg", UserMsg)
                                    Dim myAns As MsgBoxResult = MsgBox(UserMsg, vbYesNo Or vbQuestion, "MailToFile")
                                    If myAns = vbNo Then
                                        Abort = True
                                    End If
                                    ' Answering Yes clears pShowLegacyErrMsg, so later too-long
                                    ' folders in the same session skip this question.
                                    If myAns = vbYes Then pShowLegacyErrMsg = False
                                End If
                            Else
                                MsgBox(LAN().ResString(86, ILang.ResStringType.RSMsgBoxes, Nothing) & vbCrLf & vbCrLf & tmpPath, vbExclamation, "MailToFile")
                            End If
                        Else
                            LogLog("MSGBOX '" & LAN().ResString(87, ILang.ResStringType.RSMsgBoxes, Nothing) & "'", CLogger.LogCommandType.StandardLog_Command)
                            If LegacyBezig Then
                                If pShowLegacyErrMsg Then
                                    UserMsg = LAN().ResString(36, ILang.ResStringType.RSMsgBoxes, Split(vbCrLf & "%&^" & vbCrLf & GetShortenedPath(tmpPath, 4), "%&^")) _
                                                & vbCrLf & vbCrLf _
                                                & LAN().ResString(50, ILang.ResStringType.RSConstants, Nothing)
                                    LogValue("UserMsg", UserMsg)
                                    Dim myAns As MsgBoxResult = MsgBox(UserMsg, vbYesNo Or vbQuestion, "MailToFile")
                                    If myAns = vbNo Then
                                        Abort = True
                                    End If
                                    If myAns = vbYes Then pShowLegacyErrMsg = False
                                End If
                            Else
                                MsgBox(LAN().ResString(87, ILang.ResStringType.RSMsgBoxes, Nothing) & vbCrLf & vbCrLf & tmpPath, vbExclamation, "MailToFile")
                            End If
                        End If

                    End If

                End If

                CheckPathLen = False

                tmpResult = False

            Else

                ' The value returned is tmpResult, so an empty path yields True; the assignments
                ' to CheckPathLen are superseded by the Return below.
                If Len(tmpPath) = 0 Then
                    CheckPathLen = False
                    tmpResult = True
                Else
                    CheckPathLen = True
                    tmpResult = True
                End If

            End If
            LogValue("CheckPathLen", tmpResult.ToString)
            Return tmpResult

        Catch ex As Exception

            ' Any exception gives False; Finally still writes the exit trace.
            LogError(ex, "")
            Return False

        Finally
            LogMethodTrace("CheckPathLen", False)
        End Try

    End Function

#End Region

#Region "NAME: isPath"

    ''' <summary>
    ''' Returns True when myPath is or becomes an existing folder. With askQuestion, the missing
    ''' part is shown to the user for confirmation; without it, QuestionAnswer decides whether to
    ''' create the folder. The final result comes from isFolder, so refusal or failed creation gives
    ''' False. myString records the branches taken and is logged on exit.
    ''' </summary>
    Function isPath(ByRef myPath As String _
                    , Optional ByRef askQuestion As Boolean = True _
                    , Optional ByRef QuestionAnswer As Boolean = True _
                    , Optional ByRef OnlyOneMsg As Boolean = False) As Boolean

        ' DOEL   : Deze routine bekijkt of er een geldig pad is of wordt opgegeven in een
        '          variabele in de aanroep. Deze routine heeft minimaal 1 parameter nodig, nl.
        '          de te analyseren variabele. Tevens wordt alles gedaan om het pad de vereiste
        '          vorm te geven, waarmee je aan de slag kunt. Deze is door te checken op return
        '          waarde 'true' of 'false'.

        Dim myString As String = "a"
        Dim tmpString As String = ""

        Dim BestaatPad As String = ""
        Dim BestaatNietPad As String = ""

        Dim drives As List(Of String)

        Try

            LogMethodTrace("isPath", True)

            ' An existing folder skips all drive checks and prompts.
            If isFolder(myPath) Then Return True

            myString += "b"

            If myPath.StartsWith("\\") Then
                ' UNC paths are resolved through GetNetworkPath before the drive check and
                ' message; creation still uses myPath.
                tmpString = GetNetworkPath(myPath)
            Else
                tmpString = myPath
            End If

            LogValue("OpgegevenPad", tmpString)
            LogValue("askQuestion", askQuestion.ToString)

            drives = DriveList(tmpString, "", "", "", "")

            ' First check whether we have valid drives ! If the 
            ' OpslagDir contains a network path which has not
            ' been connected to the present network, the call
            ' might cause MailToFileXL to hang.
            If Not CheckDrives(drives) Then
                myString += "c"

                If askQuestion Then

                    MsgBox(LAN().ResString(17, ILang.ResStringType.RSMsgBoxes, tmpString), vbInformation, LAN().ResString(18, ILang.ResStringType.RSMsgBoxes, Nothing))

                End If

                Return False

            End If

            If askQuestion Then

                myString += "d"

                ' EvaluatePathNET returns True when the split succeeded, not when the path exists;
                ' on False no prompt follows and isFolder decides the result.
                If EvaluatePathNET(myPath, BestaatPad, BestaatNietPad) Then

                    myString += "e"

                    ' The argument array has five entries: missing part, line break, existing
                    ' part, line break, missing part, in that order, for message 19's
                    ' placeholders.
                    If MsgBox(LAN().ResString(19, ILang.ResStringType.RSMsgBoxes, Split(BestaatNietPad & "%&^" & vbCrLf & "%&^" & BestaatPad & "%&^" & vbCrLf & "%&^" & BestaatNietPad, "%&^")), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Nothing) = MsgBoxResult.Yes Then
                        myString += "f"
                        MakeDirectory(myPath, BestaatPad, BestaatNietPad, True, False)
                    End If  ' :Confirm aanmaak huidig pad of niet 

                End If

            Else

                myString += "g"

                If QuestionAnswer Then  ' :Bij return='Ja' alles zoals takInja doen

                    myString += "h"
                    ' On this branch BestaatPad and BestaatNietPad are still empty, so
                    ' MakeDirectory takes its single CreateDirectory route for the whole path.
                    MakeDirectory(myPath, BestaatPad, BestaatNietPad, True, OnlyOneMsg)

                End If

            End If

            myString += "i"

            Return isFolder(myPath)

        Catch ex As Exception

            ' After an exception the user sees error 14, and the result still reflects whether the
            ' folder exists now.
            Dim sMessage As String = LAN().ResString(14, ILang.ResStringType.RSErrors, Split(vbCrLf & "%&^" & myPath, "%&^"))

            MsgBox(sMessage, MsgBoxStyle.Critical, Nothing)

            LogError(ex, "")
            Return isFolder(myPath)

        Finally

            LogMethodTrace("isPath (" & myString & ")", False)

        End Try

    End Function

#End Region

#Region "NAME: MakeDirectory"

    ''' <summary>
    ''' Creates a folder, either in one call when both part strings are empty or level by level from
    ''' ExistingDir through each segment of NonExistingDir. ShowMsg controls the message boxes.
    ''' OnlyOneMsg stops at the first failed level; without it, the loop keeps trying and returns
    ''' True even after a failure.
    ''' </summary>
    Function MakeDirectory(ByVal InputOpslagDir As String, Optional ByVal ExistingDir As String = "", Optional ByVal NonExistingDir As String = "", Optional ByVal ShowMsg As Boolean = True, Optional ByVal OnlyOneMsg As Boolean = False) As Boolean

        ' DATE: 06-13-2001
        ' AIM: Makes combinations of directory strings returned by PathContains() and
        '	   PathExists(), whether existing or non-existing, passed as parameters by
        '	   checking them first through DirExists(). It also checks for the drive
        '		validity.

        ' ==> Input: combinations of existing and non-existing directory strings, and directory
        '			 name						
        ' ==> Output: true if successfull, false if not

        ' AANPASSING 04-29-2002: The string "VariabeleInvalide" was used as ExistingDir and
        ' NonExistingDir. This resulted in a MakeDirectory("D:\TopDir\" & "VariabeleInvalid"). Now
        ' we won't enter the existance-testing part of this routine if we find "VariabeleInvalide",
        ' ExistingDir and NonExistingDir are both the empty string, instead we catch errors during
        ' the actual creation of the directory tree here.

        Dim myString As String = "a"

        Dim LopendeExistDir As String
        Dim tmpSplit() As String
        Dim ErrorOccured As Boolean

        ' Only InputOpslagDir is filtered; the level-by-level route builds its paths from
        ' ExistingDir and NonExistingDir as passed.
        InputOpslagDir = PublicValues.ApplyAllowedChars(InputOpslagDir)

        Try
            LogMethodTrace("MakeDirectory", True)

            Dim drives As List(Of String) = LocalNetwork.DriveList(InputOpslagDir, "", "", "", "")

            If Not CheckDrives(drives) Then
                Return False
            End If

            myString += "b"

            If ExistingDir = "" And NonExistingDir = "" Then

                Try

                    myString += "c"

                    ' CreateDirectory also makes any missing parent folders, so one call covers
                    ' the whole path.
                    If Not Directory.Exists(InputOpslagDir) Then
                        Directory.CreateDirectory(InputOpslagDir)
                    End If

                    Return True

                Catch ex As Exception

                    myString += "d"

                    If ShowMsg Then
                        MsgBox(LAN().ResString(14, ILang.ResStringType.RSErrors, Split(vbCrLf & "%&^" & InputOpslagDir, "%&^")), MsgBoxStyle.Critical, ex.Message)
                    End If

                    LogError(ex, "")

                    Return False

                End Try

            End If

            myString += "e"

            ' The running path starts at the existing ancestor and grows by one segment per
            ' iteration, so parents are created before children.
            LopendeExistDir = M2FLib.GetDir(ExistingDir, True)
            ' Empty pieces from doubled or trailing backslashes are skipped below.
            tmpSplit = NonExistingDir.Split("\")
            ErrorOccured = False

            For i As Integer = tmpSplit.GetLowerBound(0) To tmpSplit.GetUpperBound(0)

                If tmpSplit(i) <> "" Then

                    myString += "f"
                    ' Each segment goes through GetDir with True, and any double-quote characters
                    ' are stripped before it is appended.
                    LopendeExistDir = LopendeExistDir & M2FLib.GetDir(tmpSplit(i), True).Replace("""" & "", "")

                    Try
                        If Not Directory.Exists(LopendeExistDir) Then Directory.CreateDirectory(LopendeExistDir)
                    Catch ex As Exception
                        myString += "g"
                        ' ErrorOccured limits the user to one message per call even when several
                        ' levels fail.
                        If ShowMsg AndAlso Not ErrorOccured Then
                            MsgBox(LAN().ResString(14, ILang.ResStringType.RSErrors, Split(vbCrLf & "%&^" & InputOpslagDir, "%&^")), MsgBoxStyle.Critical, ex.Message)
                        End If

                        ErrorOccured = True
                        LogError(ex, "")
                        If OnlyOneMsg Then Return False
                    End Try
                End If

            Next

            Return True

        Catch ex As Exception

            If ShowMsg Then
                myString += "h"
                MsgBox(LAN().ResString(14, ILang.ResStringType.RSErrors, Split(vbCrLf & "%&^" & InputOpslagDir, "%&^")), MsgBoxStyle.Critical, ex.Message)
            End If

            LogError(ex, "")

            Return False

        Finally
            LogMethodTrace("MakeDirectory (" & myString & ")", False)
        End Try

    End Function

#End Region

#Region "NAME: AddSubDir"

    ''' <summary>
    ''' Appends the configured in- or out-mail end subfolder to MetaFCOutputPath, creates the folder
    ''' if needed and returns it with a trailing backslash. With AutoEndSubProjectdirUse, the
    ''' subfolder is added only when the output path matches a non-empty ProjectDir; otherwise it is
    ''' added whenever AutoEndSubdirUse is on and legacy processing is not running.
    ''' </summary>
    Function AddSubDir(ByRef MetaFCOutputPath As String, ByRef InMail As Boolean, ByRef ProjectDir As String) As String

        ' AIM: Add Subfoldername oncepts

        Dim tmpSubDir As String = ""
        Dim tmpBackslash As String
        Dim FCPath As String

        If REG().AutoEndSubProjectdirUse Then
            ' Like treats characters such as *, ? and # in ProjectDir as wildcards, and And
            ' evaluates both sides.
            If M2FLib.GetDir(MetaFCOutputPath, True) Like M2FLib.GetDir(ProjectDir, True) And ProjectDir <> "" Then
                If REG().AutoEndSubdirUse = True Then
                    If InMail Then
                        tmpSubDir = REG().SubForPathIn
                    Else
                        tmpSubDir = REG().SubForPathOut
                    End If
                End If
            End If
        Else
            If REG().AutoEndSubdirUse = True Then
                If Not LegacyBezig Then
                    If InMail Then
                        tmpSubDir = REG().SubForPathIn
                    Else
                        tmpSubDir = REG().SubForPathOut
                    End If
                End If
            End If
        End If

        tmpSubDir = Trim(tmpSubDir)

        ' Like "" matches only the empty string. The subfolder is normalised to no leading and one
        ' trailing backslash, e.g. "\In" becomes "In\".
        If tmpSubDir Like "" Then
            ' DoNothing
        Else
            If Left(tmpSubDir, 1) Like "\" Then tmpSubDir = Mid(tmpSubDir, 2)
            If Not Right(tmpSubDir, 1) Like "\" Then tmpSubDir = tmpSubDir & "\"
        End If

        tmpBackslash = "\"
        If Right(MetaFCOutputPath, 1) Like "\" Then tmpBackslash = ""

        FCPath = MetaFCOutputPath & tmpBackslash

        If (tmpSubDir Like "") = False Then
            ' A case-insensitive match anywhere in the path counts as already present, so
            ' "D:\Proj\In\Old\" gets no second "In\", while "D:\Proj" becomes "D:\Proj\In\".
            If InStr(1, FCPath, tmpSubDir, vbTextCompare) Then

                'Beide zijn al aanwezig. dan niets doen.
            Else
                ' niet beide aanwezig.
                If Len(FCPath) > Len(tmpSubDir) Then

                    If StrComp("\" & tmpSubDir, Right(FCPath, Len(tmpSubDir) + 1), vbTextCompare) = 0 Then
                        ' dan is end-subdir al aanwezig dan niets doen
                    Else
                        FCPath = FCPath & tmpSubDir
                    End If

                Else
                    FCPath = FCPath & tmpSubDir
                End If

            End If
        End If

        ' CreateDirectory errors are not caught here and reach the caller.
        If Not System.IO.Directory.Exists(FCPath) Then System.IO.Directory.CreateDirectory(FCPath)

        tmpBackslash = "\"

        If Right(FCPath, 1) Like "\" Then tmpBackslash = ""

        FCPath = FCPath & tmpBackslash

        AddSubDir = FCPath

    End Function

#End Region

#Region "NAME: ExtractProjectDir"

    ''' <summary>
    ''' Finds the project folder for a file path in one of three ways. With a central database and
    ''' config file name, it walks up to the folder holding that file and reads its SETTINGS
    ''' section, which also fills CDBRef and CDBName. Otherwise it searches upward for the FlexDB
    ''' file, or takes RefRootSubdirLevel levels below RefRootDir. An empty string means no project.
    ''' </summary>
    Function ExtractProjectDir(ByVal FullPath As String _
                               , Optional ByRef CDBRef As String = "" _
                               , Optional ByRef CDBName As String = "") As String

        ' AIM: Find project name

        ' ==> Input: Full path name for file
        ' ==> Output: Part of path that contains project name

        Dim myString As String = "a"

        Dim tmpString As String
        Dim pathBrievenboek As String
        Dim INIFile As String
        Dim ProjectDir As String = ""
        Dim fDB As String
        Dim strPath As String

        Dim i As Short, ii As Integer

        Try

            LogMethodTrace("ExtractProjectDir", True)
            LogValue("pFlexCentralDB", pFlexCentralDB.ToString)
            LogValue("pFlexDBConfigFile", pFlexDBConfigFile)

            If pFlexCentralDB And pFlexDBConfigFile <> "" Then

                myString += "b"

                pathBrievenboek = M2FLib.GetDir(FullPath, True)

                ' Walks up one folder per pass until the config file is found or no backslash
                ' remains, which leaves pathBrievenboek empty.
                While pathBrievenboek <> "" AndAlso Not File.Exists(pathBrievenboek & pFlexDBConfigFile)

                    myString += "c"
                    i = InStrRev(M2FLib.GetDir(pathBrievenboek, False), "\")
                    If i = 0 Then

                        pathBrievenboek = ""

                    Else

                        pathBrievenboek = M2FLib.GetDir(pathBrievenboek.Substring(0, i), True)

                    End If

                End While

                LogValue("Path to brievenboek.ini", pathBrievenboek)

                If pathBrievenboek = "" Then ExtractProjectDir = "" : Exit Function

                myString += "d"

                tmpString = "SETTINGS"
                INIFile = pathBrievenboek & pFlexDBConfigFile
                LogValue("INIFile", INIFile)
                If File.Exists(INIFile) Then

                    myString += "e"

                    CDBRef = GetINIFileValue(INIFile, tmpString, "RefDB", "")
                    CDBName = M2FLib.GetDir(GetINIFileValue(INIFile, tmpString, "FlexDBLocation", ""), True) & GetINIFileValue(INIFile, tmpString, "FlexDB", "")
                    ' In this mode the returned project folder is the FlexDBLocation setting, not
                    ' a part of FullPath.
                    ProjectDir = GetINIFileValue(INIFile, tmpString, "FlexDBLocation", "")

                Else

                    myString += "f"
                    LogLog("INIFILE NOT FOUND!", CLogger.LogCommandType.StandardLog_Command)

                End If

                LogValue("Return value (1)", ProjectDir)
                ExtractProjectDir = ProjectDir

                Exit Function

            Else

                myString += "g"

                ' With reference folders switched off there is no project.
                If Not REG().RefDirUse Then ExtractProjectDir = "" : Exit Function

                myString += "h"

                If REG().RefRootDir Like "" Then

                    myString += "i"
                    fDB = REG().FlexDB
                    LogValue("FlexDB", fDB)

                    If fDB = "" Then ExtractProjectDir = "" : Exit Function

                    myString += "j"

                    ' Walks upward; for a folder part "D:\A\B\" it tests "D:\A\B\" then "D:\A\"
                    ' for the FlexDB file, and a hit at "D:\A\" returns "D:\A" without the
                    ' trailing backslash.
                    pathBrievenboek = M2FLib.GetDir(FullPath, True)
                    i = InStrRev(pathBrievenboek, "\")
                    While i > 0
                        myString += "k"
                        LogValue("Left(strPath, i) & FlexDB", Left(pathBrievenboek, CInt(i)) & fDB)
                        If FileFound(Left(pathBrievenboek, CInt(i)) & fDB, "") Then
                            myString += "l"
                            ProjectDir = Left(pathBrievenboek, CInt(i - 1))
                            LogValue("Return value (2)", ProjectDir)
                            ExtractProjectDir = ProjectDir
                            Exit Function
                        Else
                            pathBrievenboek = Left(pathBrievenboek, CInt(i - 1))
                            i = InStrRev(pathBrievenboek, "\")
                        End If
                    End While

                    myString += "m"

                    LogValue("Return value (3)", ProjectDir)
                    ExtractProjectDir = ProjectDir

                    Exit Function

                End If

                tmpString = ""

                strPath = M2FLib.GetDir(REG().RefRootDir, True)
                FullPath = M2FLib.GetDir(FullPath, True)
                myString += "n"
                LogValue("FullPath", FullPath)
                LogValue("RootDir", strPath)
                ' The file's folder must be strictly longer than the root and start with it,
                ' ignoring case, or there is no project.
                If Len(FullPath) <= Len(strPath) Then ExtractProjectDir = "" : Exit Function

                LogValue("Left(FullPath, Len(RootDir))", Left(FullPath, Len(strPath)))

                If StrComp(Left$(FullPath, Len(strPath)), strPath, vbTextCompare) <> 0 Then
                    ExtractProjectDir = ""
                    Exit Function
                End If

                myString += "o"

                LogLog("ExtractProjectDir 7", CLogger.LogCommandType.StandardLog_Command)
                ' E.g. root "P:\Projects\" and folder "P:\Projects\Client\P100\Mail\" with level 2
                ' leave "Client\P100\Mail\". The second backslash is at position 12, so the result
                ' is " Client\P100".
                tmpString = Mid(FullPath, Len(strPath) + 1)
                i = 0
                For ii = 1 To REG().RefRootSubdirLevel
                    myString += "p"
                    i = InStr(i + 1, tmpString, "\")
                    ' Fewer folder levels below the root than RefRootSubdirLevel means no project.
                    If i = 0 Then

                        ExtractProjectDir = ""
                        Exit Function

                    End If

                Next
                tmpString = Left(tmpString, CInt(i - 1))
                LogLog("ExtractProjectDir 8", CLogger.LogCommandType.StandardLog_Command)

                ' The leading space is part of the returned value, as in the other branches that
                ' build subject text.
                ProjectDir = " " & Trim(tmpString)
                LogValue("Return value (4)", ProjectDir)
                ExtractProjectDir = ProjectDir

                Exit Function

            End If

        Catch ex As Exception

            LogError(ex, "")

            ExtractProjectDir = ""
            Exit Function

        Finally
            LogMethodTrace("ExtractProjectDir(" & myString & ")", False)
        End Try

    End Function

#End Region

#Region "NAME: Project2Subject"

    ''' <summary>
    ''' Reduces a project folder string to the name used in a subject. A string without a backslash
    ''' is returned unchanged. Without RefRootDir the last segment is used; otherwise it takes the
    ''' segment after the (RefRootSubdirLevel - 1)th backslash, or after the first one when the
    ''' level is 1 or less. On an exception the string as changed so far is returned.
    ''' </summary>
    Function Project2Subject(ByVal ProjectDir As String, Optional ByVal DirProject As Boolean = False) As String

        ' AIM: Find project name

        ' ==> Input: Full path name for file
        ' ==> Output: Part of path that contains project name

        ' AANPASSING 05-01-2007: Ook op de 'root' toegestaan. Voorheen werd
        ' de naam van de root als projektnaam gezien. Door aanpassing aan de
        ' Tabellen 'routing' en 'projekten' wordt nu achterhaald dat het in
        ' feite naar de root zelf wordt uitgezet.

        Try

            If InStr(ProjectDir, "\") = 0 Then
                Project2Subject = ProjectDir
                Exit Function
            End If

            Dim ii As Integer, ldr As Short

            If REG().RefRootDir = "" Then

                ' E.g. "D:\A\Proj 7\" becomes "D:\A\Proj 7", then " Proj 7".
                If Right$(ProjectDir, 1) Like "\" Then ProjectDir = Left$(ProjectDir, Len(ProjectDir) - 1)

                ldr = InStrRev(ProjectDir, "\")
                If ldr > 0 Then ProjectDir = Mid$(ProjectDir, ldr + 1)

                ProjectDir = " " & Trim(ProjectDir)
                Project2Subject = ProjectDir
                Exit Function

            End If

            ' onvertrouwd omgegaan met deze logica

            ldr = 0

            For ii = 1 To REG().RefRootSubdirLevel - 1
                ldr = InStr(ldr + 1, ProjectDir, "\")
                If ldr = 0 Then
                    Project2Subject = ""
                    Exit Function
                End If
            Next

            'Vergelijking ging fout, projektnaam verscheen niet
            If ldr = 0 Then ldr = InStr(1, ProjectDir, "\")
            If ldr = 0 Then
                Project2Subject = ProjectDir
                Exit Function
            End If
            ' For " Client\P100" at level 2, the loop finds the backslash at 8, so the segment
            ' "P100" remains and becomes " P100".
            ProjectDir = Mid$(ProjectDir, ldr + 1)
            ldr = InStr(1, ProjectDir, "\")
            If ldr > 0 Then ProjectDir = Left$(ProjectDir, ldr - 1)

            If DirProject Then

                ' With DirProject, only the text before the first space is kept, so "P100 Alpha"
                ' gives "P100" with no leading space.
                ldr = InStr(ProjectDir, " ")
                If ldr > 0 Then ProjectDir = ProjectDir.Substring(0, ldr - 1).Trim()

            Else

                ProjectDir = " " & ProjectDir.Trim

            End If

            Project2Subject = ProjectDir

        Catch ex As Exception

            LogError(ex, "Project2Subject")

            Project2Subject = ProjectDir

        End Try

    End Function

#End Region

#Region "NAME: FlexVoorloop"

    ''' <summary>
    ''' Returns REG().Voorloop only when a central database is in use, and an empty string otherwise
    ''' or on error.
    ''' </summary>
    Friend Function FlexVoorloop() As String

        ' DOEL: Levert de voorloop indien er een CentralDB gedefinieerd is.

        Try

            If Not pFlexCentralDB Then Return ""

            FlexVoorloop = REG().Voorloop

        Catch ex As Exception

            LogError(ex, "FlexVoorloop")
            Return ""

        End Try

    End Function

#End Region

#Region "NAME_RenameAFile"

    ''' <summary>
    ''' Renames a file within its own folder: only the name part of DestinationFile is used, so
    ''' "D:\In\a.msg" with "X:\Other\b.msg" becomes "D:\In\b.msg". If a file of that name already
    ''' exists, nothing moves and True is still returned. Errors are logged and give False.
    ''' </summary>
    Function RenameAFile(ByVal SourceFile As String _
                         , ByVal DestinationFile As String) As Boolean

        Try

            Dim Dest2File As String = DestinationFile
            ' A source without a backslash gives an empty folder part, since LastIndexOf returns
            ' -1 and -1 + 1 is 0.
            Dim SourceDirectory As String = SourceFile.Substring(0, SourceFile.LastIndexOf("\") + 1)

            If Dest2File.Contains("\") Then Dest2File = Dest2File.Substring(Dest2File.LastIndexOf("\") + 1)

            If Not System.IO.File.Exists(SourceDirectory & Dest2File) Then System.IO.File.Move(SourceFile, SourceDirectory & Dest2File)

            Return True

        Catch ex As Exception

            LogError(ex, "RenameAFile")

            Return False

        End Try

    End Function

#End Region

#Region "NAME: EvaluatePathNET"

    ''' <summary>
    ''' Splits PathName into its deepest existing ancestor (ExistingDir) and the missing rest
    ''' (NonExistingDir, without a trailing backslash). It returns False when the drive, or the UNC
    ''' server and share, is missing or an error occurs. True only means the split was made.
    ''' </summary>
    Friend Function EvaluatePathNET(ByVal PathName As String _
                                    , ByRef ExistingDir As String _
                                    , ByRef NonExistingDir As String) As Boolean

        Dim myString As String = "a"

        Dim tmpSplit() As String
        Dim tmpRootDir As String

        Try

            LogMethodTrace("EvaluatePathNET", True)

            Dim drives As List(Of String) = LocalNetwork.DriveList(PathName, "", "", "", "")

            If Not CheckDrives(drives) Then
                Return False
            End If

            ExistingDir = PathName

            myString += "b"

            tmpSplit = ExistingDir.Split("\")

            myString += "c"

            ' For a local path the root is the first piece plus a backslash, such as "D:\".
            tmpRootDir = tmpSplit(tmpSplit.GetLowerBound(0)) & "\"

            myString += "d"

            ' "\\srv\share\a" splits into "", "", "srv", "share", "a", so more than 3 pieces means
            ' a share is named; the root becomes "\\srv" and "\\srv\share" must exist.
            If PathName.StartsWith("\\") AndAlso tmpSplit.Length > 3 Then

                myString += "e"

                tmpRootDir = "\\" & tmpSplit(tmpSplit.GetLowerBound(0) + 2)

                myString += "f"

                'Server and share have to exist, otherwise the UNC pathname cannot exist.
                If Not System.IO.Directory.Exists(tmpRootDir & "\" & tmpSplit(tmpSplit.GetLowerBound(0) + 3)) Then

                    myString += "g"

                    MsgBox(LAN().ResString(99, ILang.ResStringType.RSMsgBoxes, Nothing) & vbCrLf & vbCrLf & tmpRootDir & "\" & tmpSplit(tmpSplit.GetLowerBound(0) + 3), vbExclamation, "MailToFileXL")
                    Return False

                End If

            End If

            If Not PathName.StartsWith("\\") AndAlso Not System.IO.Directory.Exists(tmpRootDir) Then

                myString += "h"
                'If PathName does not start with a UNC Path, the root drive has to exist...

                drives = DriveList(PathName, "", "", "", "")

                If Not CheckDrives(drives) Then
                    myString += "i"
                    MsgBox(LAN().ResString(98, ILang.ResStringType.RSMsgBoxes, Nothing) & vbCrLf & vbCrLf & tmpRootDir, vbExclamation, "MailToFileXL")
                    Return False
                End If

            End If

            myString += "j"

            ' Goes from the last segment back, cutting each one plus a separator off ExistingDir.
            ' E.g. "D:\Mail\New\Sub" with only D:\Mail existing: "Sub" gives "D:\Mail\New" and
            ' "Sub\", then "New" gives "D:\Mail" and "New\Sub\", and the loop stops.
            For i As Integer = tmpSplit.GetUpperBound(0) To tmpSplit.GetLowerBound(0) Step -1

                If tmpSplit(i) <> "" Then

                    myString += "k"

                    ' When nothing would remain, ExistingDir becomes empty; the loop cannot exit
                    ' early then, so every remaining segment moves into NonExistingDir.
                    If ExistingDir.Length - 1 - tmpSplit(i).Length > 0 Then
                        myString += "1"
                        ExistingDir = ExistingDir.Substring(0, ExistingDir.Length - 1 - tmpSplit(i).Length)

                    Else
                        myString += "2"
                        ExistingDir = ""

                    End If

                    NonExistingDir = tmpSplit(i) & "\" & NonExistingDir
                    myString += "m"
                    If ExistingDir <> "" AndAlso System.IO.Directory.Exists(ExistingDir) Then Exit For

                End If

            Next

            'Handling of UNC Paths: if the non-existing part starts with the server,
            'it has to get the leading backslashes back.
            If tmpRootDir.StartsWith("\\") Then

                myString += "n"

                ' If even the server segment was moved into the missing part, its leading "\\" is
                ' restored so the result is a valid UNC path.
                If NonExistingDir.StartsWith(tmpRootDir.Substring(2)) Then

                    myString += "o"

                    NonExistingDir = "\\" & NonExistingDir

                End If
            End If

            If NonExistingDir.Length > 0 Then

                myString += "p"
                ' Drops the trailing backslash left by the prepending above, e.g. "New\Sub\"
                ' becomes "New\Sub" before it goes through GetDir.
                NonExistingDir = M2FLib.GetDir(NonExistingDir.Substring(0, NonExistingDir.Length - 1), False)

            End If

            myString += "q"

            EvaluatePathNET = True

        Catch ex As Exception

            LogError(ex, "")

            Return False

        Finally
            LogMethodTrace("EvaluatePathNET (" & myString & ")", False)
        End Try

    End Function

#End Region

End Module
