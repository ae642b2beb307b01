' Checks that configured folders can be reached and reconnects mapped network drives when a drive
' root is missing. CheckDrives walks the list built by DriveList: UNC paths are only tested for
' existence, and drive paths are tested through RootPath and RootPathExists. When a root is
' missing, ForceMapping falls back to looking up the drive's stored remote path via GetMapping and
' GetRegKeyValue under HKEY_CURRENT_USER\Network. It then runs net.exe hidden and polls until the
' drive letter appears. GetNetworkPath and CheckNetworkPath reduce a UNC path to its
' \\server\share\ root and test it.
Imports System.IO
Imports System.Diagnostics

Module LocalNetwork
#Region "Constants"
    Private Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Private Const HKEY_CURRENT_USER As Integer = &H80000001
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Private Const HKEY_USERS As Integer = &H80000003
#End Region
#Region "Map Drives"
    ''' <summary>
    ''' Returns True when at least one entry is reachable, not all of them. Every entry is still
    ''' processed after a success, so each missing drive gets its mapping attempt. For
    ''' {"\\srv\gone", "H:\Mail"} with H: present, the result is True.
    ''' </summary>
    Public Function CheckDrives(ByRef DrivesAndPaths As List(Of String)) As Boolean
        Dim success As Boolean = True
        Try
            Dim HasSucceeded As Boolean = False

            If DrivesAndPaths Is Nothing OrElse DrivesAndPaths.Count = 0 Then
                PublicValues.LogLog("Argument 'DrivesAndPaths' is Empty or Nothing!!", CLogger.LogCommandType.ErrorDisplay_Command)
                Return False
            End If
            For Each PathName As String In DrivesAndPaths
                If PathName.StartsWith("\\") Then
                    HasSucceeded = HasSucceeded Or Directory.Exists(PathName)
                    Continue For
                End If
                If RootPathExists(PathName) Then
                    ' success is never changed from True here, so an existing root simply marks
                    ' the call as succeeded.
                    HasSucceeded = HasSucceeded Or success
                Else
                    'pad bestaat niet. We gaan dan lokaal aantekenen dat deze niet meer geprobeerd moet worden
                    'voorlopig worden ze altijd geprobeerd
                    PublicValues.LogValue("CheckDrives > PathName (DOES NOT EXIST)", PathName)
                    HasSucceeded = HasSucceeded Or ForceMapping(PathName)
                End If
            Next
            Return HasSucceeded
        Catch ex As Exception
            PublicValues.LogError(ex, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Keeps the given order and skips empty arguments, giving zero to five items; Nothing also
    ''' compares equal to "" in VB, so it is skipped as well.
    ''' </summary>
    Public Function DriveList(Drive1 As String, Optional Drive2 As String = "", Optional Drive3 As String = "", Optional Drive4 As String = "", Optional Drive5 As String = "") As List(Of String)
        Dim ReturnList As New List(Of String)
        Try
            If Drive1 <> "" Then
                ReturnList.Add(Drive1)
            End If
            If Drive2 <> "" Then
                ReturnList.Add(Drive2)
            End If
            If Drive3 <> "" Then
                ReturnList.Add(Drive3)
            End If
            If Drive4 <> "" Then
                ReturnList.Add(Drive4)
            End If
            If Drive5 <> "" Then
                ReturnList.Add(Drive5)
            End If
            Return ReturnList
        Catch ex As Exception
            PublicValues.LogError(ex, "DriveList")
            Return New List(Of String)
        End Try
    End Function
    ''' <summary>
    ''' PathName is only read, despite ByRef. Only paths of the form "X:\..." go on to a mapping
    ''' attempt; a UNC path just gets an existence check.
    ''' </summary>
    Friend Function ForceMapping(ByRef PathName As String) As Boolean
        Try
            Dim command As String
            ' Taken before the length checks, so an empty PathName throws here and ends in the
            ' Catch block with False.
            Dim DriveLetter As String = PathName.Substring(0, 1)
            Dim returnValue As Double
            Dim loops As Integer = 0
            PublicValues.LogMethodTrace("ForceMapping", True)
            PublicValues.LogValue("PathName", PathName)
            If Directory.Exists(PathName) Then
                PublicValues.LogLog("Folder '" & PathName & "' bestaat gewoon!!", CLogger.LogCommandType.StandardLog_Command)
                Return True
            End If
            If PathName.Length < 3 Then
                Return False
            End If
            If PathName.StartsWith("\\") Then
                Return Directory.Exists(PathName)
            End If
            ' "H:\Mail" passes because characters 1–2 are ":\"; "H:Mail" or "HM\x" return False.
            If PathName.Substring(1, 2) <> ":\" Then
                Return False
            End If

            PublicValues.LogValue("DriveLetter", DriveLetter)
            Dim NetworkPath As String = GetMapping(DriveLetter)
            If NetworkPath = "" Then
                PublicValues.LogLog(("Drive '" & DriveLetter & "' niet gevonden in registry!!"), CLogger.LogCommandType.StandardLog_Command)
                Return False
            End If

            command = M2FLib.GetDir(Environment.GetFolderPath(Environment.SpecialFolder.System), True)
            ' Quotes are stripped from the stored remote path before it is wrapped in quotes, so
            ' it stays one argument; drive H with \\srv\share gives net.exe use H: "\\srv\share".
            command = command & "net.exe use " & DriveLetter & ": """ & NetworkPath.Replace("""", "") & """"
            PublicValues.LogLog("EXECUTING: " & command, CLogger.LogCommandType.StandardLog_Command)
            ' Shell does not wait here. A non-zero value is the started process; net.exe is
            ' launched once and polled until the drive letter appears or the process has ended,
            ' for about a minute at most.
            returnValue = Shell(command, AppWinStyle.Hide, False)
            Do
                If returnValue = 0 Then
                    'foutsituatie
                    Exit Do
                Else
                    If LogicalDriveExists(DriveLetter) OrElse NetProcessEnded(returnValue) Then
                        Exit Do
                    End If
                End If
                Threading.Thread.Sleep(100)
                ' Keeps the host UI responsive during the waiting.
                System.Windows.Forms.Application.DoEvents()
                loops += 1
            Loop Until loops = 600

            PublicValues.LogValue("TaskID", returnValue.ToString)
            PublicValues.LogValue("loops", (loops + 1).ToString)
            PublicValues.LogValue("Directory.Exists(" & PathName.Substring(0, 3).ToString & ")", Directory.Exists(PathName.Substring(0, 3)).ToString)
            ' The outcome depends only on whether the drive letter is now mounted, not on
            ' net.exe's exit code or on PathName itself existing.
            Dim resultDrive As Boolean = LogicalDriveExists(PathName.Substring(0, 1))
            PublicValues.LogValue("Drive.Exists(" & PathName.Substring(0, 1).ToString & ")", resultDrive.ToString)
            Return resultDrive
        Catch ex As Exception
            PublicValues.LogError(ex, "")
            Return False
        Finally
            PublicValues.LogMethodTrace("ForceMapping", False)
        End Try
    End Function
    ''' <summary>
    ''' A process id that no longer exists makes GetProcessById throw, which counts as ended so the
    ''' polling loop stops.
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
    ''' GetLogicalDrives returns roots such as "H:\", so the uppercased letter is matched against
    ''' their first character; "h" matches "H:\".
    ''' </summary>
    Private Function LogicalDriveExists(DriveLetter As Char) As Boolean
        Try
            DriveLetter = Char.ToUpper(DriveLetter)
            Return (From drive In System.Environment.GetLogicalDrives Where drive.StartsWith(DriveLetter)).Any
        Catch ex As Exception
            PublicValues.LogError(ex, "LogicalDriveExists")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The first lookup uses the argument exactly as given, e.g. "Network\h". A full path such as
    ''' "H:\x" normally misses, so the lower-case and then upper-case single-letter keys are tried
    ''' next. Returns "" for empty input, a first character outside A–Z, or no stored mapping.
    ''' </summary>
    Public Function GetMapping(ByRef PathOrDrive As String) As String
        Try
            Dim Drive As String = PathOrDrive
            Dim DrivePath As String = "Network\" & Drive
            Dim returnValue As String = ""

            If Drive = "" Then
                Return ("")
            End If
            Drive = Left(Drive, 1)
            ' String comparison, so digits or punctuation such as "1" or "\" fall outside the
            ' range and return "".
            If Drive.ToUpper < "A" Or Drive.ToUpper > "Z" Then
                Return ("")
            End If
            returnValue = GetRegKeyValue(DrivePath, "RemotePath", HKeys_Enum.CURRENT_USER, "")
            If returnValue = "" Then
                DrivePath = "Network\" & Drive.ToLower
                returnValue = GetRegKeyValue(DrivePath, "RemotePath", HKeys_Enum.CURRENT_USER, "")
            End If
            If returnValue = "" Then
                DrivePath = "Network\" & Drive.ToUpper
                returnValue = GetRegKeyValue(DrivePath, "RemotePath", HKeys_Enum.CURRENT_USER, "")
            End If
            GetMapping = returnValue
        Catch ex As Exception
            PublicValues.LogError(ex, "GetMapping")
            GetMapping = ""
        End Try
    End Function
    Public Function GetNetworkPath(NetworkPath As String) As String
        Try
            If NetworkPath.StartsWith("\\") = False Then
                Return ""
            End If
            ' "\\srv\share\dir\f.txt" splits into "", "", "srv", "share", ...; the first four
            ' parts rebuild "\\srv\share\", while "\\srv" alone has too few parts and yields "".
            Dim part() As String = NetworkPath.Split("\")
            Dim returnPath As String = ""
            If part.Length < 4 Then
                Return ""
            End If
            For i As Integer = 0 To 3
                returnPath &= part(i) & "\"
            Next
            Return returnPath
        Catch ex As Exception
            PublicValues.LogError(ex, "GetNetworkPath")
            Return ""
        End Try
    End Function
    Private Function CheckNetworkPath(NetworkPath As String) As Boolean
        Try
            ' Only the share root is tested, so a missing subfolder on a reachable share still
            ' counts as reachable.
            Dim TestPath As String = GetNetworkPath(NetworkPath)
            If TestPath = "" Then
                Return False
            End If
            Return Directory.Exists(TestPath)
        Catch ex As Exception
            PublicValues.LogError(ex, "CheckNetworkPath")
            Return False
        End Try
    End Function

    Friend Function RootPathExists(FullPath As String) As Boolean
        Try
            ' Any failure, including an empty root, counts as not existing.
            Return Directory.Exists(RootPath(FullPath))
        Catch ex As Exception
            PublicValues.LogError(ex, "RootPathExists")
            Return False
        End Try
    End Function
    Friend Function RootPath(FullPath As String) As String
        Try
            ' Keeps the text before the first backslash of the directory part, so a directory
            ' "H:\Mail" gives "H:". UNC paths would give "", which is why CheckDrives handles them
            ' first.
            Dim result As String = M2FLib.GetDir(FullPath, False)
            If result.Contains("\") Then
                result = result.Substring(0, result.IndexOf("\"))
            End If
            Return result
        Catch ex As Exception
            PublicValues.LogError(ex, "RootPath")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Leest een key uit de Windows-registry
    ''' </summary>
    ''' <param name="Key_Name">De naam van de key onder de opgegeven hKey</param>
    ''' <param name="Subkey_Name">The ene deel uit de key ValueNames</param>
    ''' <param name="hKey">De hoofdkey waaronder Key_Name wordt gezocht</param>
    ''' <param name="DefaultValue">De waarde welke terugkomt wanneer KEy of Subkey niet voorkomt</param>
    ''' <returns>Waarde uit Registry welke overeenkomt met, de key de waarde
    ''' welke is opgegeven achter "DefaultValue" wanneer de waarde niet werd
    ''' gevonden. </returns>
    Public Function GetRegKeyValue(ByVal Key_Name As String, ByVal Subkey_Name As String,
            Optional ByRef hKey As HKeys_Enum = HKeys_Enum.CURRENT_USER,
            Optional ByVal DefaultValue As String = "") As String

        ' The subkey is opened read-only. A missing key, a missing value, an unmapped hKey or any
        ' exception all give DefaultValue. Non-string values such as DWORDs come back as their
        ' text via CStr.
        Dim RegParentKey As Microsoft.Win32.RegistryKey = Nothing
        Dim RegSubKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            Select Case hKey
                Case HKeys_Enum.CLASSES_ROOT
                    RegParentKey = Microsoft.Win32.Registry.ClassesRoot
                Case HKeys_Enum.CURRENT_USER
                    RegParentKey = Microsoft.Win32.Registry.CurrentUser
                Case HKeys_Enum.LOCAL_MACHINE
                    RegParentKey = Microsoft.Win32.Registry.LocalMachine
                Case HKeys_Enum.Users
                    RegParentKey = Microsoft.Win32.Registry.Users
                Case Else
                    Return DefaultValue
            End Select
            RegSubKey = RegParentKey.OpenSubKey(Key_Name, False)
            If RegSubKey Is Nothing Then
                Return DefaultValue
            End If
            Return CStr(RegSubKey.GetValue(Subkey_Name, DefaultValue))
        Catch ex As Exception
            'Kan voorkomen dat Registry wordt aangevraagd: hoeft kein probleem te zijn!
            PublicValues.Logger.ErrorR("GetRegKeyValue: " & ex.Message, ex.HResult)
            Return DefaultValue
        Finally
            ' Both keys are closed in Finally so the handles are released on every return path,
            ' including the early Returns.
            If RegSubKey IsNot Nothing Then
                RegSubKey.Close()
                RegSubKey = Nothing
            End If
            If RegParentKey IsNot Nothing Then
                RegParentKey.Close()
                RegParentKey = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Values equal the Win32 predefined root key handles declared as constants above;
    ''' GetRegKeyValue maps only these four to .NET registry roots.
    ''' </summary>
    Public Enum HKeys_Enum
        CLASSES_ROOT = &H80000000I
        CURRENT_USER = &H80000001I
        LOCAL_MACHINE = &H80000002I
        Users = &H80000003I
    End Enum
#End Region
End Module
