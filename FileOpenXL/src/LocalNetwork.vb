' Checks whether local or network paths can be reached, and reconnects a missing drive letter
' using the remote path stored for it under the current user's Network registry key.
' foDirectoryExists and CheckDrives are the entry points. Paths starting with \\ are tested at
' their \\server\share\ root through GetNetworkPath and CheckNetworkPath. Lettered paths whose
' root is missing go to ForceMapping, which uses GetDriveLetter, GetMapping and GetRegKeyValue to
' build a net.exe command, then polls LogicalDriveExists and NetProcessEnded. CheckPath walks a
' missing folder back to its nearest existing ancestor; errors are logged through
' MainScreen.Logger and returned as False or "" rather than thrown.
Imports System.Threading

Module LocalNetwork

#Region " Win32 API Declaration "
    Private Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Private Const HKEY_CURRENT_USER As Integer = &H80000001
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Private Const HKEY_USERS As Integer = &H80000003

    ''' <summary>
    ''' Values match the predefined Win32 registry root handles. GetRegKeyValue and SetRegKeyValue
    ''' map each one to the matching Microsoft.Win32.Registry root, and any other value makes them
    ''' return the default or False.
    ''' </summary>
    Public Enum HKeys_Enum
        CLASSES_ROOT = &H80000000
        CURRENT_USER = &H80000001
        LOCAL_MACHINE = &H80000002
        Users = &H80000003
    End Enum
#End Region

    Public Const pComputer As String = "Computer\"

    ''' <summary>
    ''' Returns True if at least one entry is reachable. A \\ entry counts when its share root
    ''' exists. Any other entry counts when its first three characters (such as "C:\") exist as a
    ''' directory, or else when ForceMapping reconnects its drive. An entry shorter than three
    ''' characters makes Substring throw, which ends the whole check with False, as does a null or
    ''' empty list.
    ''' </summary>
    Public Function CheckDrives(ByRef DrivesAndPaths As List(Of String)) As Boolean
        Dim NORMAL_VALUE As Boolean = True
        Try
            Dim result As Boolean = False
            If DrivesAndPaths Is Nothing OrElse DrivesAndPaths.Count = 0 Then
                MainScreen.Logger.Error_("Argument 'DrivesAndPaths' is Empty or Nothing!!", -1)
                Return False
            End If
            For Each pathname In DrivesAndPaths
                If pathname.StartsWith("\\") Then 'Network Path
                    ' Or, unlike OrElse, evaluates both sides, so every entry is still checked and
                    ' may still be remapped after an earlier one has already succeeded.
                    result = result Or CheckNetworkPath(pathname)
                Else 'NOT a network Path
                    If IO.Directory.Exists(pathname.Substring(0, 3)) Then
                        result = result Or NORMAL_VALUE
                    Else
                        MainScreen.Logger.Value("CheckDrives > PathName (DOES NOT EXIST)", pathname)
                        result = result Or ForceMapping(pathname)
                    End If
                End If
            Next
            Return result
        Catch ex As Exception
            MainScreen.Logger.Error_("CheckDrives", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Collects the non-empty arguments in order, so DriveList("C:\a", "", "D:\b") gives two
    ''' entries. A Nothing argument compares equal to "" in VB string comparison and is skipped as
    ''' well.
    ''' </summary>
    Public Function DriveList(Drive1 As String, Optional Drive2 As String = "",
                              Optional Drive3 As String = "", Optional Drive4 As String = "", Optional Drive5 As String = "") As List(Of String)
        Const Empty As String = ""
        Dim lst As New List(Of String)
        Try
            If Drive1 <> Empty Then lst.Add(Drive1)
            If Drive2 <> Empty Then lst.Add(Drive2)
            If Drive3 <> Empty Then lst.Add(Drive3)
            If Drive4 <> Empty Then lst.Add(Drive4)
            If Drive5 <> Empty Then lst.Add(Drive5)
            Return lst
        Catch ex As Exception
            MainScreen.Logger.Error_("DriveList", ex.Message)
            Return lst
        End Try
    End Function

    ''' <summary>
    ''' Returns True at once if PathName already exists as a folder. It returns False if the path
    ''' has no drive letter: GetDriveLetter gives "", and GetMapping("") also gives "". It also
    ''' returns False when no RemotePath is stored for the letter. Otherwise it runs the net.exe
    ''' command hidden and reports whether the letter is then among the logical drives. PathName is
    ''' never reassigned here.
    ''' </summary>
    Friend Function ForceMapping(ByRef PathName As String) As Boolean
        Try
            Dim Command As String
            Dim TaskID As Double
            Dim DriveLetter As String = GetDriveLetter(PathName)
            Dim counter As Integer = 0
            MainScreen.Logger.MethodTrace("ForceMapping", True)
            MainScreen.Logger.Value("PathName", PathName)
            If IO.Directory.Exists(PathName) Then 'BUG! Jammer dat dit nodig is!
                MainScreen.Logger.Log("Folder '" & PathName & "' bestaat gewoon!!")
                Return True
            End If
            MainScreen.Logger.Value("DriveLetter", DriveLetter)
            Dim Mapping As String = GetMapping(DriveLetter)
            If Mapping = "" Then
                MainScreen.Logger.Log("Drive '" & DriveLetter & "' niet gevonden in registry!!")
                Return False
            End If
            ' net use x: \\SERVER
            Command = GetDir(Environment.GetFolderPath(Environment.SpecialFolder.System), True)
            Command = Command & "net.exe use " & DriveLetter & ": " & Mapping
            MainScreen.Logger.Log("EXECUTING: " & Command)
            ' The command is launched once and polled until the drive letter appears or the process
            ' has ended. The loop stops after 600 passes, with about 100 ms between them.
            TaskID = Shell(Command, AppWinStyle.Hide, False)
            ' Shell does not wait and returns the process id. If it returns 0, polling is skipped
            ' and the result rests only on the final drive check.
            While TaskID <> 0
                ' DoEvents keeps the UI responsive during the wait, which can last about a minute
                ' (600 passes of 100 ms).
                Application.DoEvents()
                ' NetProcessEnded counts a process that can no longer be found as ended, so a
                ' net.exe that exits quickly stops the wait on the next pass.
                If LogicalDriveExists(DriveLetter) OrElse NetProcessEnded(TaskID) Then Exit While
                Thread.Sleep(100)
                Application.DoEvents()
                counter += 1
                If counter = 600 Then Exit While
            End While
            MainScreen.Logger.Value("TaskID", TaskID.ToString)
            ' counter rises only after a sleep, so counter + 1 is the number of passes started;
            ' leaving on the first check logs 1.
            MainScreen.Logger.Value("loops", (counter + 1).ToString)
            ' These log lines take Substring(0, 3) of PathName, so a two-character value such as
            ' "X:" throws here and the method returns False through the catch.
            MainScreen.Logger.Value("Directory.Exists(" & PathName.Substring(0, 3).ToString & ")", IO.Directory.Exists(PathName.Substring(0, 3)).ToString)
            MainScreen.Logger.Value("Drive.Exists(" & PathName.Substring(0, 1).ToString & ")", LogicalDriveExists(PathName.Substring(0, 1)).ToString)
            ' The result reflects whether the drive letter now exists, not whether a launch
            ' returned a task id.
            Return LogicalDriveExists(DriveLetter)
        Catch ex As Exception
            MainScreen.Logger.Error_("", ex.Message)
            Return False
        Finally
            MainScreen.Logger.MethodTrace("ForceMapping", False)
        End Try
    End Function

    ''' <summary>
    ''' CInt rounds the id from Shell. Any exception, such as no running process having that id, is
    ''' treated as ended so that the caller stops waiting.
    ''' </summary>
    Private Function NetProcessEnded(ProcessId As Double) As Boolean
        Try
            Using netProcess As Process = Process.GetProcessById(CInt(ProcessId))
                Return netProcess.HasExited
            End Using
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' A string argument is narrowed to its first character, so "X" or "X:\data" checks drive X.
    ''' Upper-casing matches the form of the roots returned, such as "C:\", so 'c' still finds drive
    ''' C.
    ''' </summary>
    Private Function LogicalDriveExists(ByVal DriveLetter As Char) As Boolean
        Try
            DriveLetter = Char.ToUpper(DriveLetter)
            Dim Result As Boolean = Environment.GetLogicalDrives().Any(Function(drive) drive.StartsWith(DriveLetter))
            Return Result
        Catch ex As Exception
            MainScreen.Logger.Error_("LogicalDriveExists", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads RemotePath under HKCU\Network\&lt;name&gt;. KeyName is built before the argument is
    ''' cut to one character, so the first lookup uses the argument exactly as passed, then the
    ''' lower-case and the upper-case letter. From ForceMapping the argument is already an
    ''' upper-case letter such as "X". An empty argument, a first character outside A–Z, or no
    ''' stored value gives "".
    ''' </summary>
    Public Function GetMapping(ByRef PathOrDrive As String) As String
        Try
            Dim DriveLetter As String = PathOrDrive
            Dim KeyName As String = "Network\" & DriveLetter
            Dim Result As String = ""
            If DriveLetter = "" Then Return ""
            DriveLetter = Left(DriveLetter, 1)
            If Not (DriveLetter.ToUpper >= "A" And DriveLetter.ToUpper <= "Z") Then Return ""
            Result = GetRegKeyValue(KeyName, "RemotePath", HKeys_Enum.CURRENT_USER)
            If Result = "" Then
                KeyName = "Network\" & DriveLetter.ToLower
                Result = GetRegKeyValue(KeyName, "RemotePath", HKeys_Enum.CURRENT_USER)
            End If
            If Result = "" Then
                KeyName = "Network\" & DriveLetter.ToUpper
                Result = GetRegKeyValue(KeyName, "RemotePath", HKeys_Enum.CURRENT_USER)
            End If
            Return Result
        Catch ex As Exception
            MainScreen.Logger.Error_("GetMapping", ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Keeps the first four pieces split on backslashes. "\\srv\share\dir\f" splits into "", "",
    ''' "srv", "share", and so on, giving "\\srv\share\". "\\srv" has only three pieces and gives
    ''' "", as does any path not starting with \\.
    ''' </summary>
    Public Function GetNetworkPath(NetworkPath As String) As String
        Try
            If Not NetworkPath.StartsWith("\\") Then Return ""
            Dim lst As String() = NetworkPath.Split("\"c)
            Dim Result As String = ""
            Dim i As Integer
            If lst.Length < 4 Then Return ""
            For i = 0 To 3
                Result = Result & lst(i) & "\"
            Next
            Return Result
        Catch ex As Exception
            MainScreen.Logger.Error_("GetNetworkPath", ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Only the share root is tested, so \\srv\share\missing counts as reachable whenever
    ''' \\srv\share\ exists.
    ''' </summary>
    Private Function CheckNetworkPath(NetworkPath As String) As Boolean
        Try
            Dim Pad As String = GetNetworkPath(NetworkPath)
            If Pad = "" Then Return False
            Return IO.Directory.Exists(Pad)
        Catch ex As Exception
            MainScreen.Logger.Error_("CheckNetworkPath", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns PathName unchanged if its GetDir(False) form exists. Otherwise it sets Shortened and
    ''' cuts that form at its last backslash repeatedly until an existing folder is found, returning
    ''' it through GetDir with True. For a form of "C:\a\b" where only C:\a exists, one cut gives
    ''' "C:\a". Shortened is only ever set to True here, so callers must pass it in as False.
    ''' </summary>
    Friend Function CheckPath(ByVal PathName As String, Optional ByRef Shortened As Boolean = False) As String
        Try
            Dim Pad As String = GetDir(PathName, False)
            If IO.Directory.Exists(Pad) Then Return PathName
            Shortened = True
            Dim i As Integer = Pad.LastIndexOf("\")
            While i > 0
                Pad = Pad.Substring(0, i)
                If IO.Directory.Exists(Pad) Then
                    Return GetDir(Pad, True)
                End If
                i = Pad.LastIndexOf("\")
            End While
            Return GetDir(Pad, True)
        Catch ex As Exception
            MainScreen.Logger.Error_("CheckPath", ex.Message)
            Return PathName
        End Try
    End Function

    ''' <summary>
    ''' Opens Key_Name read-only under the chosen root and returns the value named Subkey_Name
    ''' through CStr. A missing key, a missing value, an unknown root or any exception gives
    ''' DefaultValue.
    ''' </summary>
    Function GetRegKeyValue(ByVal Key_Name As String, ByVal Subkey_Name As String, Optional ByRef hKey As HKeys_Enum = HKeys_Enum.CURRENT_USER, Optional DefaultValue As String = "") As String
        Dim objParentKey As Microsoft.Win32.RegistryKey = Nothing
        Dim objSubkey As Microsoft.Win32.RegistryKey = Nothing
        Try
            Select Case hKey
                Case HKeys_Enum.CLASSES_ROOT
                    objParentKey = Microsoft.Win32.Registry.ClassesRoot
                Case HKeys_Enum.CURRENT_USER
                    objParentKey = Microsoft.Win32.Registry.CurrentUser
                Case HKeys_Enum.LOCAL_MACHINE
                    objParentKey = Microsoft.Win32.Registry.LocalMachine
                Case HKeys_Enum.Users
                    objParentKey = Microsoft.Win32.Registry.Users
                Case Else
                    Return DefaultValue
            End Select
            objSubkey = objParentKey.OpenSubKey(Key_Name, False)
            If objSubkey Is Nothing Then Return DefaultValue
            Return CStr(objSubkey.GetValue(Subkey_Name, DefaultValue))
        Catch ex As Exception
            MainScreen.Logger.Error_("GetRegKeyValue", ex.Message)
            Return DefaultValue
        Finally
            ' The Finally runs after every return above, including the early ones, so an opened
            ' subkey is closed on each path.
            If objSubkey IsNot Nothing Then
                objSubkey.Close()
                objSubkey = Nothing
            End If
            If objParentKey IsNot Nothing Then
                objParentKey.Close()
                objParentKey = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes SetValue as a string (REG_SZ) value named Subkey_Name into an existing key opened for
    ''' writing. Key_Name is not created, so a missing key gives False, as does any exception, which
    ''' is logged with its HResult.
    ''' </summary>
    Function SetRegKeyValue(ByVal Key_Name As String, ByVal Subkey_Name As String, ByRef hKey As HKeys_Enum, ByVal SetValue As String) As Boolean

        Dim objParentKey As Microsoft.Win32.RegistryKey = Nothing
        Dim objSubkey As Microsoft.Win32.RegistryKey = Nothing
        Try
            Select Case hKey
                Case HKeys_Enum.CLASSES_ROOT
                    objParentKey = Microsoft.Win32.Registry.ClassesRoot
                Case HKeys_Enum.CURRENT_USER
                    objParentKey = Microsoft.Win32.Registry.CurrentUser
                Case HKeys_Enum.LOCAL_MACHINE
                    objParentKey = Microsoft.Win32.Registry.LocalMachine
                Case HKeys_Enum.Users
                    objParentKey = Microsoft.Win32.Registry.Users
                Case Else
                    Return False
            End Select
            objSubkey = objParentKey.OpenSubKey(Key_Name, True)
            If objSubkey Is Nothing Then Return False
            objSubkey.SetValue(Subkey_Name, SetValue, Microsoft.Win32.RegistryValueKind.String)
            Return True
        Catch ex As Exception
            MainScreen.Logger.Error_("SetRegKeyValue: " & ex.Message, ex.HResult)
            Return False
        Finally
            If objSubkey IsNot Nothing Then
                objSubkey.Close()
                objSubkey = Nothing
            End If
            If objParentKey IsNot Nothing Then
                objParentKey.Close()
                objParentKey = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' "x:\data" gives "X". An empty value, a non-letter first character, or anything but a colon
    ''' in second place gives "".
    ''' </summary>
    Friend Function GetDriveLetter(ByRef PathName As String, Optional ByRef UpperCase As Boolean = True) As String
        Try
            If PathName = "" Then Return ""
            Dim Result As String = Left(LCase(PathName), 1)
            ' The text was lower-cased first, so checking codes 97 to 122 ('a' to 'z') covers
            ' letters of both cases.
            If Asc(Result) < 97 Or Asc(Result) > 122 Then Return "" 'not a char
            ' A lone letter such as "d" passes, since the colon test applies only to longer
            ' values; "d" gives "D", or "d" when UpperCase is False.
            If Len(PathName) > 1 Then
                If Mid(PathName, 2, 1) <> ":" Then Return "" 'not a double char!
            End If
            If UpperCase Then
                Return UCase(Result)
            Else
                Return Result
            End If
        Catch ex As Exception
            MainScreen.Logger.Error_("GetDriveLetter", ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Falls back to CheckDrives with a one-item list only when the folder is missing. A lettered
    ''' path whose root exists then gives True even though the folder itself does not, and a missing
    ''' root triggers ForceMapping. An empty DirName yields an empty list, so CheckDrives logs the
    ''' empty list and the result is False.
    ''' </summary>
    Friend Function foDirectoryExists(DirName As String) As Boolean
        Try
            If FileIO.FileSystem.DirectoryExists(DirName) Then Return True
            Return CheckDrives(LocalNetwork.DriveList(DirName))
        Catch ex As Exception
            MainScreen.Logger.Error_("foDirectoryExists", ex.Message)
            Return False
        End Try
    End Function

End Module
