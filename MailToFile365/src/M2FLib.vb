' Gathers helpers for an Outlook mail-filing add-in: folder pickers, path and folder-date
' utilities, lookups of the Windows version and license state, registry writes that change Outlook
' behaviour, file checks, and shortcut creation and resolution. Two module fields cache COM-style
' objects that are created on first use and reused by later calls: the WScript.Shell instance and
' the license object. Most functions catch their own exceptions and return a neutral value such as
' "", False, 0 or the input path, so callers never see an exception. Errors go to the shared
' logging helpers instead.
Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Office.Interop.Outlook

Imports M2FRoutines
Imports Microsoft.Win32


Module M2FLib
    Public Const MsgboxHeader = "MailToFileXL"

    Public SimpleFldBrowser As Boolean = False

    ''' <summary>
    ''' Cached WScript.Shell instance. It is filled on first use by oShell and cleared by
    ''' Dispose_oShell.
    ''' </summary>
    Dim m_oShell As Object = Nothing

    ''' <summary>
    ''' Cached license object. ExtLicense creates it on first use.
    ''' </summary>
    Dim m_ExtLicense As M2FRoutines.M2FLicense = Nothing

    ''' <summary>
    ''' Creates the WScript.Shell object only when the cache is empty, then returns the cached one.
    ''' If creation fails it logs the error and returns Nothing, so callers such as ResolveShortcut
    ''' end up in their own Catch.
    ''' </summary>
    Friend Function oShell() As Object
        Try
            If (m_oShell Is Nothing) Then
                m_oShell = CreateObject("WScript.Shell")
            End If
            Return (m_oShell)
        Catch ex As Exception
            LogError(ex, "oShell")
            Return Nothing
        End Try
    End Function

    Public Sub Dispose_oShell()
        Try
            ' Clearing the reference makes the next oShell call create a fresh shell object.
            m_oShell = Nothing
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns the chosen folder path, or "" when the dialog is cancelled or fails.
    ''' </summary>
    Friend Function BrowseFolder(ByVal ParentObject As Form, ByVal BrowserObject As FolderBrowserDialog, ByVal InitialPath As String, ByVal DialogCaption As String) As String
        Try
            ' A major version below 6 goes straight to the FolderBrowserDialog path. Later systems
            ' try CFBrowser first.
            If System.Environment.OSVersion.Version.Major < 6 Then ' #### Code for Windows XP and older ##########################
                Return OldBrowser(ParentObject, BrowserObject, InitialPath, DialogCaption)
            End If

            '################## Code for Windows Vista and Windows 7 and later ###################################
            Dim CFBrowserDialog As CFBrowser = New CFBrowser(ParentObject.Handle.ToInt32, InitialPath, DialogCaption)
            If CFBrowserDialog.ShowDialog() Then
                BrowseFolder = CFBrowserDialog.SelectedPath
            Else
                ' If CFBrowser's ShowDialog returns False, the user is shown the
                ' FolderBrowserDialog as a second chance instead of getting an empty result.
                BrowseFolder = OldBrowser(ParentObject, BrowserObject, InitialPath, DialogCaption)
            End If

        Catch ex As Exception
            ' Any exception is shown to the user in a message box rather than logged, and the
            ' caller receives "".
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            BrowseFolder = ""
        End Try
    End Function 'BrowseFolder

    ''' <summary>
    ''' Fills the supplied dialog with the caption and start path, then shows it modally over
    ''' ParentObject. Both a cancel and an exception give "".
    ''' </summary>
    Private Function OldBrowser(ByVal ParentObject As Form, ByVal BrowserObject As FolderBrowserDialog, ByVal InitialPath As String, ByVal DialogCaption As String) As String
        Try
            With BrowserObject
                .Description = DialogCaption
                .SelectedPath = InitialPath
                .ShowNewFolderButton = True
                If .ShowDialog(ParentObject) = Windows.Forms.DialogResult.OK Then
                    Return .SelectedPath
                Else
                    Return ""
                End If
            End With

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Trims the path and then forces exactly the requested trailing-backslash state. For example,
    ''' " C:\Data " becomes "C:\Data\" with the default of True. "C:\Data\" becomes "C:\Data" when
    ''' False is passed. Only one trailing backslash is removed. An input that is blank after
    ''' trimming gives "". A Nothing input makes Trim throw, and the Catch returns the input
    ''' unchanged.
    ''' </summary>
    Friend Function GetDir(ByVal InitialDir As String, Optional IncludingBackSlash As Boolean = True) As String
        Dim RetStr As String
        Try
            RetStr = InitialDir.Trim
            '###
            If RetStr = "" Then
                Return ""
            End If

            If IncludingBackSlash Then
                If Not RetStr.EndsWith("\") Then
                    RetStr = RetStr & "\"
                End If
            Else
                If RetStr.EndsWith("\") Then
                    RetStr = RetStr.Substring(0, RetStr.Length - 1)
                End If
            End If
            Return RetStr

        Catch ex As Exception
            Return InitialDir
        End Try
    End Function 'GetDir

    Friend Function Is64BitWindows() As Boolean
        Try
            Return Environment.Is64BitOperatingSystem
        Catch ex As Exception
            Logger.ErrorR("Is64BitWindows: " & ex.Message, ex.HResult)
            Return False
        End Try
    End Function 'Is64BitWindows

    ''' <summary>
    ''' Builds a "lic=" string from the numeric license value. For example, &amp;H20000 gives
    ''' "lic=Full". Any unlisted value such as 5 gives "lic=&lt;Unknown&gt; (5)".
    ''' </summary>
    Function M2FLicense() As String
        Dim Response As String = "lic="
        Try
            Select Case LanReg.REG.MailToFileLicense
                Case &H2
                    Response = Response & "SaveAs"

                Case &H1000
                    ' The demo license is reported differently when the CopyPST setting is True.
                    ' The setting's default of False is used when it is absent.
                    If M2FRegSetting("CopyPST", False) = True Then
                        Response = Response & "Demo-PST-save"
                    Else
                        Response = Response & "Demo"
                    End If

                Case &H20000
                    Response = Response & "Full"

                Case Else
                    Response = Response & "<Unknown> (" & LanReg.REG.MailToFileLicense.ToString & ")"

            End Select
            Return Response
        Catch ex As Exception
            LogError(ex, "M2FLicense")
            ' The error text still includes the raw license value, so the log shows which value
            ' was being read.
            Response = Response & "<Unknown/error> (" & LanReg.REG.MailToFileLicense.ToString & ")"
            Return Response
        End Try
    End Function

    ''' <summary>
    ''' Maps the "major.minor" OS version to a short tag. For example, 6.1 gives "Win7" and 10.0
    ''' gives "W-10". An unlisted pair such as 6.4 falls through to "W" plus the pair, giving
    ''' "W6.4".
    ''' </summary>
    Function CurrentWindowsVersion() As String
        Try
            Dim osVersionInfo As OperatingSystem = Environment.OSVersion
            Dim myWinv As String = osVersionInfo.Version.Major.ToString & "." & osVersionInfo.Version.Minor.ToString

            Select Case myWinv
                Case "5.0" : Return "2000"
                Case "5.1" : Return "XP32"
                Case "5.2" : Return "XP64"
                Case "6.0" : Return "Vist"
                Case "6.1" : Return "Win7"
                Case "6.2" : Return "W8.0"
                Case "6.3" : Return "W8.1"
                Case "10.0" : Return "W-10"
                Case Else : Return "W" & myWinv
            End Select

        Catch ex As Exception
            Logger.ErrorR("CurrentWindowsVersion: " & ex.Message, ex.HResult)
            Return "??.??"
        End Try
    End Function

    Function GetWindowsVersion() As String

        Try
            Dim vi As Version = Environment.OSVersion.Version
            ' Gives a three-part version string, major.minor.build, without the revision.
            Return vi.Major.ToString & "." & vi.Minor.ToString & "." & vi.Build.ToString
        Catch ex As Exception
            Logger.ErrorR("GetWindowsVersion: " & ex.Message, ex.HResult)
            Return "?.?.? [Error]"
        End Try

    End Function


    Friend Function OutlookExplorerWindowCaption() As String
        ' The search is case-sensitive, so only window titles containing "Outlook" with that exact
        ' capitalisation match.
        Return SearchForWindow("Outlook", True)
    End Function

    ''' <summary>
    ''' Scans all running processes and returns the main window title of the first one that contains
    ''' the search text. It returns "" when none matches.
    ''' </summary>
    Friend Function SearchForWindow(ByVal searchWildCard As String, Optional MatchCase As Boolean = False) As String
        Dim myProc As New Process, iProc As Process, winCaption As String
        For Each iProc In Process.GetProcesses
            winCaption = iProc.MainWindowTitle
            ' A title must be strictly longer than the search text. A window titled exactly
            ' "Outlook" is therefore skipped, as is any process with no main window, whose title
            ' is empty.
            If winCaption.Length > searchWildCard.Length Then
                If MatchCase Then
                    If winCaption.Contains(searchWildCard) Then
                        Return iProc.MainWindowTitle
                    End If
                Else
                    If winCaption.ToLower.Contains(searchWildCard.ToLower) Then
                        Return iProc.MainWindowTitle
                    End If
                End If
            End If
        Next
        Return ""
    End Function

    Function GetFolderDate(ByRef Foldername As String) As DateTime
        Try
            '### Normally the date of a folder is always the date at which the most recent
            '    Subdirectory OR FILE is created or last updated.
            Dim DirInfo As DirectoryInfo = New DirectoryInfo(Foldername)
            Return DirInfo.LastWriteTime
        Catch ex As Exception
            Logger.ErrorR("GetFolderDate: " & ex.Message, ex.HResult)
            ' A fixed fallback date is returned on error. Callers cannot tell it apart from a real
            ' date other than by its value.
            Return CDate("1900-01-01")
        Finally
        End Try
    End Function

    Function SetFolderDate(ByRef Foldername As String, ByRef FolderDate As DateTime) As Boolean
        Try
            '### Normally the date of a folder is always the date at which the most recent
            '    Subdirectory OR FILE is created or last updated.
            Dim DirInfo As DirectoryInfo = New DirectoryInfo(Foldername)
            ' Writes the folder's last-write time directly. The result is False when the folder is
            ' missing or access is denied.
            DirInfo.LastWriteTime = FolderDate
            Return True
        Catch ex As Exception
            Logger.ErrorR("SetFolderDate: " & ex.Message, ex.HResult)
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Formats the folder's last-write time as 14 digits: a four-digit year followed by two-digit
    ''' month, day, hour, minute and second, each zero-padded by the "0000"/"00" format strings.
    ''' This makes the strings sort chronologically. The error fallback from GetFolderDate is
    ''' formatted like any other date.
    ''' </summary>
    Function GetFolderDateGeneral(ByRef Foldername As String) As String
        Try
            Dim FolderDate As DateTime = GetFolderDate(Foldername)
            Return (Year(FolderDate)).ToString(New String("0", 4)) & Month(FolderDate).ToString(New String("0", 2)) &
                DateAndTime.Day(FolderDate).ToString(New String("0", 2)) & Hour(FolderDate).ToString(New String("0", 2)) &
                Minute(FolderDate).ToString(New String("0", 2)) & Second(FolderDate).ToString(New String("0", 2))
        Catch ex As Exception
            Logger.ErrorR("GetFolderDateGeneral: " & ex.Message, ex.HResult)
            Return ""
        End Try
    End Function

    Friend Function ResolveShortcut(ByVal ShortcutFullName As String) As String
        Logger.Value("ShortcutFullName", ShortcutFullName)
        ' Only paths ending in ".lnk" are resolved, ignoring case. Anything else returns ""
        ' without touching the shell object.
        If Not LCase(ShortcutFullName).EndsWith(".lnk") Then Return ""
        Try
            ' Uses the cached shell object to read the shortcut's target. A missing shell object
            ' or an unreadable link lands in the Catch and gives "".
            With oShell.CreateShortcut(ShortcutFullName)
                Return .TargetPath()
            End With
        Catch ex As Exception
            LogError(ex, "ResolveShortcut")
            Return ""
        Finally
        End Try
    End Function

    Public Sub ActivateExplorer(Optional ByVal InspectorCaption As String = "")
        Try
        Catch ex As Exception
            Logger.ErrorR("ActivateExplorer: " & ex.Message, ex.HResult)
        End Try
    End Sub 'ActivateExplorer

    Friend Function LongToHex(ByVal lValue As Integer) As String
        ' Hex prints the two's-complement form of the value. For example, 255 gives "0xFF" and -1
        ' gives "0xFFFFFFFF".
        LongToHex = "0x" & Hex(lValue)
    End Function 'LongToHex

    Friend Function ExtLicense() As M2FRoutines.M2FLicense
        Try
            ' Creates the license object once. Later calls share the same instance.
            If m_ExtLicense Is Nothing Then m_ExtLicense = New M2FRoutines.M2FLicense
            Return m_ExtLicense
        Catch ex As Exception
            LogError(ex, "ExtLicense")
            Return Nothing
        End Try
    End Function

    Friend Function GetBedrijfsExtensie() As String
        Try
            ' Reads CompanyDomainNames from the add-in settings, defaulting to "".
            Return GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "CompanyDomainNames", "")
        Catch ex As Exception
            LogError(ex, "GetBedrijfsExtensie")
            Return ""
        End Try
    End Function

    ' ###########################################################################
    Public Function SetHKCURegistryValue(ByVal SectionName As String, ByVal KeyName As String, ByVal KeyValue As String, KeyType As RegistryValueKind) As Boolean
        ' Needs "Imports Microsoft.Win32"
        Try
            ' OpenSubKey does not create a missing key. It returns Nothing, SetValue then throws,
            ' and the function reports False.
            Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(SectionName, True)
                regKey.SetValue(KeyName, KeyValue, KeyType)
            End Using
            Return True
        Catch Ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' KeyValue is the default. It is returned when the value is absent, and also when the key
    ''' cannot be opened, which is handled through the Catch.
    ''' </summary>
    Public Function GetHKCURegistryValue(ByVal SectionName As String, ByVal KeyName As String, ByVal KeyValue As String) As String
        ' Needs "Imports Microsoft.Win32"
        Try
            Dim sResult As String = ""
            Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(SectionName, True)
                sResult = regKey.GetValue(KeyName, KeyValue).ToString

                LogValue("ReadingPaneCompose (inline replies)", sResult)
                Return sResult
            End Using
        Catch Ex As Exception
            Return KeyValue
        End Try
    End Function

    ''' <summary>
    ''' Writes DisableReadingPaneCompose=1 under the version-specific Outlook Message key. This
    ''' makes replies and forwards open in their own window, as the log texts state.
    ''' </summary>
    Friend Sub SetReadingPaneCompose()
        Try
            LogValue("Reading pane compose key", PaneKey())
            If SetHKCURegistryValue(PaneKey(), "DisableReadingPaneCompose", "1", RegistryValueKind.DWord) Then
                LogLog("DisableReadingPaneCompose set to 1 (inline replies = OFF)", LogCommandType.StandardLog_Command)
            Else
                LogError("New window for reply/forward mails not set (inline replies = still ON)", -2)
            End If
        Catch ex As Exception
            LogError("New window for reply/forward mails: " & ex.Message, -2)
        End Try
    End Sub

    Friend Function GetReadingPaneCompose() As Boolean
        ' The default of "-1" means a missing value reads as False. Only a stored "1" gives True.
        Return (GetHKCURegistryValue(PaneKey(), "DisableReadingPaneCompose", "-1") = "1")
    End Function

    Private Function PaneKey() As String
        ' Builds the per-user Outlook Message key path by appending ".0" to what
        ' OutlookVersion(False) returns.
        Return "Software\Microsoft\Office\" & OutlookVersion(False) & ".0\Outlook\Message"
    End Function

    ''' <summary>
    ''' Treats two IDs as equal when their string hash codes are equal. The MAPI comparison is
    ''' reached only when hashing throws, for example for a Nothing argument.
    ''' </summary>
    Friend Function MyCompareEntryIDs(StoreID1 As String, StoreID2 As String) As Boolean
        Try
            Return (StoreID1.GetHashCode = StoreID2.GetHashCode)
        Catch ex As Exception
            LogError(ex, "MyCompareEntryIDs")
            Return getMAPI.CompareEntryIDs(StoreID1, StoreID2) ' Original routine. Should not be needed.
        End Try
    End Function

    Friend Sub CreateStore()

    End Sub

    ''' <summary>
    ''' A file that does not exist counts as not in use. An existing file counts as in use when it
    ''' cannot be opened for read/write with no sharing allowed.
    ''' </summary>
    Public Function FileInUse(ByVal sFile As String) As Boolean
        Try
            Dim bInUse As Boolean = False
            If File.Exists(sFile) Then
                Try
                    Using f As New System.IO.FileStream(sFile, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None)
                        bInUse = False
                    End Using
                Catch
                    bInUse = True
                End Try
            End If
            Return bInUse
        Catch ex As Exception
            LogError(ex, "FileInUse")
            ' An unexpected error is reported as "in use", so callers lean toward not touching the
            ' file.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Shortens an over-long .msg path to 240 characters by cutting characters just before a marker
    ''' in the file name. It renames the file on disk to match and returns the new path.
    ''' </summary>
    Friend Function FixMsgFileLength(MsgFullName As String) As String
        Try
            Dim FolderName As String = MsgFullName.Substring(0, MsgFullName.LastIndexOf("\"))
            Dim ShortFileName As String = Mid(MsgFullName, InStrRev(MsgFullName, "\") + 1)
            ' Markers are tried in a fixed order, and the first one found wins. " Ref " is tried
            ' first, then the bracketed "A" sign, then the from and to signs. A marker at index 0
            ' counts as not found, because Pos must be above 0.
            Dim Pos As Integer = ShortFileName.IndexOf(" Ref ")
            If Pos <= 0 Then
                Pos = ShortFileName.IndexOf(PublicValues.SignOpen(False) & "A" & PublicValues.SignClose(False))
            End If
            If Pos <= 0 Then Pos = ShortFileName.IndexOf(PublicValues.SignOpen(True) & "A" & PublicValues.SignClose(True))
            If Pos <= 0 Then Pos = ShortFileName.IndexOf(PublicValues.SignOpen(False) & PublicValues.SignFrom(False))
            If Pos <= 0 Then Pos = ShortFileName.IndexOf(PublicValues.SignOpen(False) & PublicValues.SignFrom(True))
            If Pos <= 0 Then Pos = ShortFileName.IndexOf(PublicValues.SignOpen(False) & PublicValues.SignTo(False))
            If Pos <= 0 Then Pos = ShortFileName.IndexOf(PublicValues.SignOpen(False) & PublicValues.SignTo(True))
            If Pos > 0 Then
                ' The excess is the full length minus 240. The cut happens only when the text
                ' before the marker is longer than the excess. Worked case: a length of 260 gives
                ' an excess of 20; with Pos 50, the first 30 characters are kept and 20 are
                ' dropped, giving a 240-character path.
                If Pos > MsgFullName.Length - 240 Then
                    ' When the text before the marker ends in a space, one character fewer is kept
                    ' and the space is re-added. This keeps the separator while still removing
                    ' exactly the excess.
                    If ShortFileName.Substring(0, Pos).EndsWith(" ") Then
                        ShortFileName = ShortFileName.Substring(0, Pos - (MsgFullName.Length - 240) - 1) & " " & ShortFileName.Substring(Pos)
                    Else
                        ShortFileName = ShortFileName.Substring(0, Pos - (MsgFullName.Length - 240)) & ShortFileName.Substring(Pos)
                    End If

                    Try
                        If File.Exists(MsgFullName) Then System.IO.File.Move(MsgFullName, GetDir(FolderName) & ShortFileName)
                    Catch ex1 As Exception
                        LogError(ex1, "Rename failed. File=" & MsgFullName)
                    End Try
                    ' The shortened path is returned even if the move failed or the file did not
                    ' exist. The failure appears only in the log.
                    MsgFullName = GetDir(FolderName) & ShortFileName
                End If
            End If

            Return MsgFullName
        Catch ex As Exception
            LogError(ex, "FixMsgFileLength")
            Return MsgFullName
        End Try
    End Function

    Friend Sub SetResiliencyEtc()
        Try
            ' A RegistryChanges setting of "false", in any case, skips all the writes below. A
            ' missing setting defaults to "true", so the writes happen.
            If GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "RegistryChanges", "true").ToLower = "false" Then Exit Sub
            SetRegistryValue(RegistryHive.CurrentUser, "SOFTWARE\Microsoft\Office\" & GetOLVersion4Reg() & "\Outlook\Message",
                             "DisableReadingPaneCompose", RegistryValueKind.DWord, 1)
            ' Adds the add-ins to Outlook's DoNotDisableAddinList for this Outlook version, so
            ' Outlook's resiliency checks do not turn them off. The 32-bit, 64-bit and manager
            ' entries are all written regardless of bitness.
            SetRegistryValue(RegistryHive.CurrentUser, "SOFTWARE\Microsoft\Office\" & GetOLVersion4Reg() & "\Outlook\Resiliency\DoNotDisableAddinList",
                             "MailToFileXL32.Connect", RegistryValueKind.DWord, 1)
            SetRegistryValue(RegistryHive.CurrentUser, "SOFTWARE\Microsoft\Office\" & GetOLVersion4Reg() & "\Outlook\Resiliency\DoNotDisableAddinList",
                             "MailToFileXL64.Connect", RegistryValueKind.DWord, 1)
            SetRegistryValue(RegistryHive.CurrentUser, "SOFTWARE\Microsoft\Office\" & GetOLVersion4Reg() & "\Outlook\Resiliency\DoNotDisableAddinList",
                             "M2FManagerXL.Connect", RegistryValueKind.DWord, 1)
        Catch ex As Exception
            LogError(ex, "SetResiliencyEtc")
        End Try
    End Sub

    ''' <summary>
    ''' scPath is joined directly to the name, so it must already end in a backslash. For example,
    ''' "C:\Links\" and "Report" give "C:\Links\Report.lnk". Passing the folder through GetDir gives
    ''' that form.
    ''' </summary>
    Friend Function MakeShortcut(ByVal scPath As String, ByVal scName As String, ByVal scTarget As String) As Boolean
        Dim myWshell As IWshRuntimeLibrary.WshShell, myLink As IWshRuntimeLibrary.IWshShortcut
        Dim myLinkName As String
        Try
            LogMethodTrace("MakeShortcut", True)

            myWshell = New IWshRuntimeLibrary.WshShell
            myLinkName = scPath & scName & ".lnk"
            myLink = CType(myWshell.CreateShortcut(myLinkName), IWshRuntimeLibrary.IWshShortcut)
            LogValue("scPath", scPath)
            LogValue("scName", scName)
            LogValue("scTarget", scTarget)
            myLink.TargetPath = scTarget
            LogValue("myLink.TargetPath", myLink.TargetPath)
            ' Save writes the .lnk file. The check that follows only logs whether it now exists
            ' and never changes the result.
            myLink.Save()
            Try
                LogValue("Link file", myLinkName)
                LogValue("Link file exists", File.Exists(myLinkName).ToString)
            Catch
            End Try
            Return True
        Catch ex As Exception
            LogError(ex, "")
            Return False
        Finally
            ' The trace exit is logged in Finally, so it pairs with the entry trace on both
            ' success and failure.
            LogMethodTrace("MakeShortcut", False)
        End Try
    End Function

    ''' <summary>
    ''' Gets the window handle of an Outlook Explorer through a late-bound Redemption SafeExplorer.
    ''' It returns 0 if the object cannot be created or read.
    ''' </summary>
    Friend Function GetExplorerHandleLong3(ByRef Expl As Outlook.Explorer) As Long
        Dim sExpl As Object
        Try
            sExpl = CreateObject("Redemption.SafeExplorer")
            sExpl.item = Expl
            Return sExpl.HWnd

        Catch ex As Exception
            LogError(ex, "GetExplorerHandleLong")
            Return 0
        Finally
            sExpl = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Early-bound form of the same handle lookup. It also logs the handle it found. It returns 0
    ''' on failure.
    ''' </summary>
    Friend Function GetExplorerHandleLong1(ByRef Expl As Outlook.Explorer) As Long
        Dim sExpl As Redemption.SafeExplorer
        Try
            sExpl = New Redemption.SafeExplorer
            sExpl.Item = Expl
            LogLog("SAFE EXPLORER HANDLE = " & sExpl.HWnd.ToString, LogCommandType.StandardLog_Command)

            Return sExpl.HWnd

        Catch ex As Exception
            LogError(ex, "GetExplorerHandleLong")
            Return 0
        Finally
            sExpl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Late-bound form of the same lookup, without the log line. All three variants log errors
    ''' under the same "GetExplorerHandleLong" name, so log entries do not show which variant
    ''' failed.
    ''' </summary>
    Friend Function GetExplorerHandleLong2(ByRef Expl As Outlook.Explorer) As Long
        Dim sExpl As Object
        Try
            sExpl = CreateObject("Redemption.SafeExplorer")
            sExpl.item = Expl

            Return sExpl.HWnd

        Catch ex As Exception
            LogError(ex, "GetExplorerHandleLong")
            Return 0
        Finally
            sExpl = Nothing
        End Try

    End Function


End Module
