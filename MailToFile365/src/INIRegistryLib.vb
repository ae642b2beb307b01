' Reads and writes the application's settings from the registry and from INI files next to the
' program, and uses them to fill toolbar combo boxes with folders and to resolve a default
' directory, a language and the license level. Most setting lookups go through GetM2FRegINIValue.
' It takes the INI value from GetM2FINIValue as the fallback for GetM2FRegValue, so a non-empty
' registry entry overrides the INI file, which in turn overrides the caller's default. M2FRegType
' selects both the registry subkey, through GetSubKey, and the INI file and section. Registry and
' file errors are generally caught and turned into a default, an empty string or False rather than
' thrown. GetLanguage, GetDefaultDirectory and GetINIFileLocation keep their results in Static
' locals between calls.
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports M2FRoutines

Module INIRegistryLib

    ''' <summary>
    ''' File name of the application's INI file; GetM2FINIValue and RegINIDefaultDirectory look for
    ''' it in the application base directory.
    ''' </summary>
    Friend Const M2F_IniFile As String = "mailtofile.ini"

    ''' <summary>
    ''' Resolves a setting in three layers: the caller's default, overridden by the INI value from
    ''' GetM2FINIValue, overridden in turn by a non-empty registry value from GetM2FRegValue. Any
    ''' exception is logged and yields DefaultValue.
    ''' </summary>
    Friend Function GetM2FRegINIValue(ByVal RegKey As M2FRegType, _
                                      ByVal KeyName As String, _
                                      Optional ByVal DefaultValue As String = "") As String

        Dim strRetVal As String

        Try
            Dim strIniValue As String

            strIniValue = GetM2FINIValue(RegKey, KeyName, DefaultValue)
            ' An INI value containing '%' is not expanded here. When a default exists, it replaces
            ' the INI value and is written to the registry, overwriting any value already there,
            ' so the registry read below returns it. RegINIDefaultDirectory relies on this by
            ' passing an already expanded path as the default. With an empty default, the raw text
            ' stays as the fallback.
            If strIniValue.Contains("%") AndAlso DefaultValue <> "" Then
                strIniValue = DefaultValue
                SetM2FRegValue(RegKey, KeyName, DefaultValue)
            End If

            ' An empty or missing registry value falls back to strIniValue.
            strRetVal = GetM2FRegValue(RegKey, KeyName, strIniValue)

        Catch ex As Exception
            LogError(ex, "GetM2FRegINIValue")
            strRetVal = DefaultValue
        End Try

        Return strRetVal

    End Function

    ''' <summary>
    ''' Removes KeyName from the RegKey subkey under the current user; DelRegValue already ignores a
    ''' missing key or value.
    ''' </summary>
    Friend Sub DeleteM2FRegValue(ByVal RegKey As M2FRegType, _
                                 ByVal KeyName As String)

        Try
            DelRegValue(RegKey, KeyName)

        Catch ex As Exception
            LogError(ex, "DeletM2FRegValue")

        End Try

    End Sub

    ''' <summary>
    ''' True when the RegKey subkey exists under the current user and holds at least one value. The
    ''' key is opened with write access, so an access denial also reads as False.
    ''' </summary>
    Friend Function M2FRegHasValues(RegKey As M2FRegType) As Boolean

        Try
            Using rk As RegistryKey = Registry.CurrentUser.OpenSubKey(GetSubKey(RegKey), RegistryKeyPermissionCheck.ReadWriteSubTree)
                If rk Is Nothing Then Return False
                Return (rk.ValueCount > 0)
            End Using
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads a value from the RegKey subkey under rk, or under the current user hive when rk is
    ''' Nothing. A missing key, a missing value and an empty string all give DefaultValue, because
    ''' CStr turns a missing value's Nothing into an empty string. A value CStr cannot convert
    ''' raises an exception that is logged, after which DefaultValue is returned through strRetVal.
    ''' For UsersMailToFile_SETTINGS the subkey path starts with .DEFAULT, so reaching it needs
    ''' Registry.Users passed as rk.
    ''' </summary>
    Friend Function GetM2FRegValue(ByVal RegKey As M2FRegType, _
                                   ByVal KeyName As String, _
                                   Optional ByVal DefaultValue As String = "", _
                                   Optional ByVal rk As RegistryKey = Nothing) As String

        Dim regKeyVar As RegistryKey = Nothing
        Dim strRetVal As String = DefaultValue
        Dim strValue As String

        Try
            If rk Is Nothing Then
                rk = Registry.CurrentUser
            End If

            regKeyVar = rk.OpenSubKey(GetSubKey(RegKey), RegistryKeyPermissionCheck.ReadSubTree)
            If regKeyVar Is Nothing Then Return DefaultValue
            strValue = CStr(regKeyVar.GetValue(KeyName))
            If strValue = "" Then Return DefaultValue
            Return strValue

        Catch ex As Exception
            LogError(ex, "GetM2FRegValue")
        Finally
            ' Finally runs on the early Returns too, so the opened subkey is closed on every path.
            If Not regKeyVar Is Nothing Then
                regKeyVar.Close()
                regKeyVar = Nothing
            End If
        End Try
        Return strRetVal

    End Function

    ''' <summary>
    ''' Reads ValueName from any subkey path under rk, or under the current user when rk is Nothing.
    ''' Unlike GetM2FRegValue, a value that exists but is empty comes back as an empty string. Only
    ''' a missing key or value gives DefaultValue, and any value kind is turned into text with
    ''' ToString.
    ''' </summary>
    Friend Function GetAnyRegValue(ByVal rk As Microsoft.Win32.RegistryKey, _
                                 ByVal KeyName As String, _
                                 ByVal ValueName As String, _
                                 Optional ByVal DefaultValue As String = "") As String
        Dim regKeyVar As RegistryKey = Nothing
        Dim strRetVal As String = DefaultValue

        Try
            If rk Is Nothing Then rk = Registry.CurrentUser
            regKeyVar = rk.OpenSubKey(KeyName, Microsoft.Win32.RegistryKeyPermissionCheck.ReadSubTree)
            If regKeyVar Is Nothing Then Return DefaultValue
            Dim strRetObj As Object = regKeyVar.GetValue(ValueName)
            If strRetObj Is Nothing Then Return DefaultValue
            Return strRetObj.ToString

        Catch ex As Exception
            LogError(ex, "GetAnyRegValue")
        Finally
            If Not regKeyVar Is Nothing Then
                regKeyVar.Close()
                regKeyVar = Nothing
            End If
        End Try
        Return strRetVal
    End Function

    ''' <summary>
    ''' Stores KeyValue with the given kind, opening the RegKey subkey or creating it when absent.
    ''' UsersMailToFile_SETTINGS is written under the Users hive, since its path already carries
    ''' .DEFAULT; every other type goes under the current user. Returns False only when an exception
    ''' was caught and logged.
    ''' </summary>
    Friend Function SetM2FRegValue(ByVal RegKey As M2FRegType, _
                                   ByVal KeyName As String, _
                                   ByVal KeyValue As String, _
                                   Optional ByVal ValueKind As Microsoft.Win32.RegistryValueKind = Microsoft.Win32.RegistryValueKind.String) As Boolean

        Dim rk As RegistryKey = Nothing
        Try

            If (RegKey = M2FRegType.UsersMailToFile_SETTINGS) Then
                rk = Registry.Users.OpenSubKey(GetSubKey(RegKey), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                If rk Is Nothing Then
                    rk = Registry.Users.CreateSubKey(GetSubKey(RegKey), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                End If
            Else
                rk = Registry.CurrentUser.OpenSubKey(GetSubKey(RegKey), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                If rk Is Nothing Then
                    rk = Registry.CurrentUser.CreateSubKey(GetSubKey(RegKey), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                End If
            End If
            If Not (rk Is Nothing) Then

                ' ValueKind defaults to String. With another kind, KeyValue must be text that
                ' SetValue can convert to it; otherwise SetValue throws and the method returns
                ' False.
                rk.SetValue(KeyName, KeyValue, ValueKind)
            End If
            Return True

        Catch ex As Exception
            LogError(ex, "SetM2FRegValue")
            Return False
        Finally
            If Not rk Is Nothing Then
                rk.Close()
                rk = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reads the NoDrives DWORD from the current user's Explorer policies key, returning 0 when the
    ''' key or value is absent or the read fails.
    ''' </summary>
    Friend Function GetNoDrives() As Integer

        Try
            Const SubKey As String = "Software\Microsoft\Windows\CurrentVersion\Policies\Explorer"

            Using rkv As RegistryKey = Registry.CurrentUser.OpenSubKey(SubKey)
                If rkv Is Nothing Then Return 0
                Return CInt(rkv.GetValue("NoDrives", 0))
            End Using

        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Deletes KeyName only when it exists, which is tested by reading it with the sentinel default
    ''' "-x", so DeleteValue is not called for a missing name. A stored value whose text is exactly
    ''' "-x" is therefore left in place. Exceptions are swallowed and the key is closed in Finally.
    ''' </summary>
    Private Sub DelRegValue(ByVal RegKey As M2FRegType, _
                            ByVal KeyName As String)

        Dim rk As RegistryKey = Nothing

        Try
            rk = Registry.CurrentUser.OpenSubKey(GetSubKey(RegKey), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            If Not rk Is Nothing Then
                If rk.GetValue(KeyName, "-x") <> "-x" Then
                    rk.DeleteValue(KeyName)
                End If
            End If

        Catch ex As Exception

        Finally
            If Not rk Is Nothing Then
                rk.Close()
                rk = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Walks the subkeys of Software\Microsoft\Office in the order GetSubKeyNames gives them.
    ''' Returns the first non-empty DOC-PATH under a subkey's word\options key, or an empty string
    ''' when none is found or an error occurs.
    ''' </summary>
    Private Function WordDocPath() As String

        Dim rk1 As RegistryKey = Nothing
        Dim rk2 As RegistryKey = Nothing

        Try
            rk1 = Registry.CurrentUser
            rk2 = rk1.OpenSubKey("Software\Microsoft\Office", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            If rk2 Is Nothing Then Return ""

            Dim strSubkeys() As String = rk2.GetSubKeyNames

            For Each strSubkey As String In strSubkeys
                Dim rk3 As RegistryKey = rk2.OpenSubKey(strSubkey + "\word\options")
                If Not IsNothing(rk3) Then
                    Dim strValue As String = rk3.GetValue("DOC-PATH").ToString
                    If strValue <> "" Then
                        ' Each per-version key is closed before returning or before moving on to
                        ' the next subkey.
                        rk3.Close()
                        rk3 = Nothing
                        Return strValue
                    End If
                    rk3.Close()
                End If
            Next

        Catch Exc As Exception
        Finally
            If Not rk2 Is Nothing Then
                rk2.Close()
                rk2 = Nothing
            End If
            If Not rk1 Is Nothing Then
                rk1.Close()
                rk1 = Nothing
            End If
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Picks the INI file and section from RegKey. The two FileOpen types read FileOpen.ini from
    ''' the folder of the executing assembly, the three MailToFile types read M2F_IniFile from the
    ''' application base directory, and UsersMailToFile_SETTINGS has no INI source. DefaultValue is
    ''' returned when the file is missing, INIReader.Read fails, or an exception occurs; an
    ''' exception is logged together with KeyName.
    ''' </summary>
    Friend Function GetM2FINIValue(ByVal RegKey As M2FRegType, _
                               ByVal KeyName As String, _
                               Optional ByVal DefaultValue As String = "") As String

        Dim iv As INIReader = Nothing

        Try
            Dim strFullName As String = ""
            Dim strIniFile As String = ""
            Dim strSection As String = ""

            If RegKey = M2FRegType.FileOpen_SETTINGS Or RegKey = M2FRegType.FileOpen_USER_SETTINGS Then
                strFullName = Path.GetDirectoryName(
                          System.Reflection.Assembly.GetExecutingAssembly().Location)
                strIniFile = "FileOpen.ini"
                ' Clearing strFullName marks the file as absent, which the check below turns into
                ' DefaultValue.
                If Not File.Exists(GetDir(strFullName, True) & strIniFile) Then strFullName = ""
                If RegKey = M2FRegType.FileOpen_SETTINGS Then
                    strSection = "SETTINGS"
                ElseIf RegKey = M2FRegType.FileOpen_USER_SETTINGS Then
                    strSection = "USER_SETTINGS"
                End If
            ElseIf RegKey = M2FRegType.MailToFile_SETTINGS Or RegKey = M2FRegType.MailToFile_USER_SETTINGS Or RegKey = M2FRegType.MailToFile_EMAIL_INFO Then
                strFullName = (GetDir(AppDomain.CurrentDomain.BaseDirectory, True))
                strIniFile = M2F_IniFile
                If Not File.Exists(strFullName & strIniFile) Then strFullName = ""
                If RegKey = M2FRegType.MailToFile_SETTINGS Then
                    strSection = "SETTINGS"
                ElseIf RegKey = M2FRegType.MailToFile_USER_SETTINGS Then
                    strSection = "USER_SETTINGS"
                ElseIf RegKey = M2FRegType.MailToFile_EMAIL_INFO Then
                    strSection = "EMAIL_INFO"
                End If
            Else
                Return DefaultValue
            End If

            ' In practice this catches a missing file, because both branches that reach here set
            ' strSection for each of their types.
            If strFullName = "" Or strSection = "" Then
                Return DefaultValue
            End If

            iv = New INIReader(GetDir(strFullName, True) & strIniFile)
            Dim strReturn As String = DefaultValue
            If iv.Read() Then
                ' The value is returned raw, with '%' references left unexpanded, unlike
                ' GetINIFileValue.
                strReturn = iv.GetKeyValue(strSection, KeyName, DefaultValue).ToString
            End If
            Return strReturn

        Catch ex As Exception
            PublicValues.LogValue("KeyName", KeyName)
            PublicValues.LogError(ex, "GetM2FINIValue")
            Return DefaultValue
        Finally
            iv = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads Section/KeyName from any INI file through INIReader and expands one %NAME% environment
    ''' variable reference in the result. Values without '%' are returned untouched. DefaultValue is
    ''' used when the file cannot be read or an exception occurs.
    ''' </summary>
    Friend Function GetINIFileValue(ByVal INIFileName As String, _
                                    ByVal Section As String, _
                                    ByVal KeyName As String, _
                                    Optional ByVal DefaultValue As String = "") As String

        Dim iv As INIReader = Nothing

        Try

            iv = New INIReader(INIFileName)

            Dim strReturn As String = DefaultValue
            If iv.Read() Then
                strReturn = iv.GetKeyValue(Section, KeyName, DefaultValue).ToString
            End If

            If strReturn.Contains("%") Then
                LogValue("INIFileValue (1)", strReturn)
                ' Counts the '%' signs by comparing lengths before and after removing them. Only
                ' exactly two are expanded, so 'a%b' or '%A%%B%' is logged and returned as read.
                If strReturn.Length - strReturn.Replace("%", "").Length <> 2 Then
                    LogError("INI Value appears may only contain exactly 0 or 2 '%' characters (" & strReturn & ")", -293)
                    Return strReturn
                End If

                Dim FirstPercent As Integer = strReturn.IndexOf("%")
                If FirstPercent < 0 Then Return strReturn

                Dim EnvStr = strReturn.Substring(FirstPercent + 1)
                Dim SecondPercent As Integer = EnvStr.IndexOf("%")
                If SecondPercent < 0 Then
                    LogError("INI Value appears to be invalid: '" & strReturn & "'", -294)
                    Return strReturn
                End If

                EnvStr = EnvStr.Substring(0, SecondPercent)
                EnvStr = Environment.GetEnvironmentVariable(EnvStr)

                ' Rebuilds the text as prefix, variable value and tail. Example:
                ' '%USERPROFILE%\Docs' gives FirstPercent 0, EnvStr 'USERPROFILE%\Docs' and
                ' SecondPercent 11, so the name is 'USERPROFILE' and the tail starts at 0 + 11 + 2
                ' = 13, giving '\Docs'. An undefined variable yields Nothing, which VB
                ' concatenation treats as empty, leaving '\Docs'.
                strReturn = strReturn.Substring(0, FirstPercent) & EnvStr & strReturn.Substring(FirstPercent + SecondPercent + 2)
                ' Collapses the doubled backslash produced when the variable ends in one and the
                ' tail starts with one. A leading pair is kept for UNC paths: '\\srv\share'
                ' becomes '\srv\share' after Replace, and the prefix restores '\\srv\share'.
                strReturn = If(strReturn.StartsWith("\\"), "\", "") & strReturn.Replace("\\", "\")

                LogValue("INIFileValue (2)", strReturn)

            End If

            Return strReturn

        Catch ex As Exception
            LogError(ex, "GetINIFileValue")
            Return DefaultValue
        Finally
            iv = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Thin wrapper over the Win32 private profile functions for one INI file, whose path is set at
    ''' construction in Path.
    ''' </summary>
    Friend Class IniFile
        Friend Path As String

        'Deze API functies zijn noodzakelijk:
        Private Declare Function WritePrivateProfileString Lib "kernel32" _
                   Alias "WritePrivateProfileString" ( _
                   ByVal section As String, _
                   ByVal key As String, _
                   ByVal val As String, _
                   ByVal filePath As String) As Long

        ''' <summary>
        ''' Fills retVal with the value, or with def when the key is missing; size is the buffer
        ''' capacity in characters.
        ''' </summary>
        Private Declare Function GetPrivateProfileString Lib "kernel32" _
                   Alias "GetPrivateProfileString" ( _
                   ByVal section As String, _
                   ByVal key As String, _
                   ByVal def As String, _
                   ByVal retVal As StringBuilder, _
                   ByVal size As Integer, _
                   ByVal filePath As String) As Integer

        Friend Sub New(ByVal INIPath As String)
            Path = INIPath
        End Sub

        ''' <summary>
        ''' The API creates the file, section or key when absent; its return value is discarded.
        ''' </summary>
        Friend Sub IniWriteValue(ByVal Section As String, ByVal Key As String, ByVal Value As String)
            WritePrivateProfileString(Section, Key, Value, Path)
        End Sub

        ''' <summary>
        ''' Returns an empty string for a missing key; values that do not fit the 255-character
        ''' buffer come back cut short by the API.
        ''' </summary>
        Friend Function IniReadValue(ByVal Section As String, ByVal Key As String) As String
            Dim sb As New StringBuilder(255)
            GetPrivateProfileString(Section, Key, "", sb, 255, Path)
            Return sb.ToString()
        End Function

    End Class

    ''' <summary>
    ''' Selects a settings area; GetSubKey maps each member to a registry subkey and GetM2FINIValue
    ''' maps it to an INI file and section.
    ''' </summary>
    Friend Enum M2FRegType
        MailToFile_SETTINGS
        MailToFile_USER_SETTINGS
        MailToFile_EMAIL_INFO
        FileOpen_SETTINGS
        FileOpen_USER_SETTINGS
        UsersMailToFile_SETTINGS
    End Enum

    ''' <summary>
    ''' Returns the first folder in Folders that exists and contains IniFileName plus '.ini', or an
    ''' empty string. Folder entries are joined directly to the file name, so they must end in a
    ''' path separator. The hit is kept in a Static local: with Reread False, a kept folder that
    ''' still exists is returned without scanning, while the default Reread True rescans every time.
    ''' </summary>
    Private Function GetINIFileLocation(ByVal Folders As List(Of String), _
                                        ByVal IniFileName As String, _
                                        Optional ByVal Reread As Boolean = True) As String

        Static strFound As String = ""

        If Reread Then
            strFound = ""
        ElseIf strFound <> "" AndAlso FileIO.FileSystem.DirectoryExists(strFound) Then
            Return strFound
        End If

        ' Eerste file prefered dan de 'volgende' ...
        For intCnt = 0 To Folders.Count - 1
            If FileIO.FileSystem.DirectoryExists(Folders.Item(intCnt)) AndAlso FileIO.FileSystem.FileExists(Folders.Item(intCnt) & IniFileName & ".ini") Then
                strFound = Folders.Item(intCnt)
                Return strFound
            End If
        Next

        ' A failed scan clears the kept value, so a later call with Reread False scans again.
        strFound = ""
        Return strFound

    End Function

    ''' <summary>
    ''' Maps a settings type to its subkey path. Every type except UsersMailToFile_SETTINGS is
    ''' relative to the current user hive; that one is relative to the Users hive and points into
    ''' the .DEFAULT profile. An unknown type gives an empty string.
    ''' </summary>
    Private Function GetSubKey(ByVal RType As M2FRegType) As String

        Select Case RType
            Case M2FRegType.MailToFile_SETTINGS
                Return "Software\MailToFile\SETTINGS"
            Case M2FRegType.MailToFile_USER_SETTINGS
                Return "Software\MailToFile\USER_SETTINGS"
            Case M2FRegType.MailToFile_EMAIL_INFO
                Return "Software\MailToFile\EMAIL_INFO"
            Case M2FRegType.FileOpen_SETTINGS
                Return "Software\FileOpen\SETTINGS"
            Case M2FRegType.FileOpen_USER_SETTINGS
                Return "Software\FileOpen\USER_SETTINGS"
            Case M2FRegType.UsersMailToFile_SETTINGS
                Return ".DEFAULT\Software\MailToFile\SETTINGS"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Returns configured default directory 1 to 3, or an empty string for a number outside that
    ''' range or on error.
    ''' </summary>
    Private Function RegINIDefaultDirectory(ByVal DefDirNr As Integer) As String

        Try
            If DefDirNr > 3 OrElse DefDirNr < 1 Then
                Return ""
            End If

            ' DefaultDirectory Keyname in Reg Structure
            Dim KeyName = "DefaultDirectory" & DefDirNr.ToString

            Dim strINIFolder As String = GetDir(AppDomain.CurrentDomain.BaseDirectory, True) & M2F_IniFile
            ' The INI value is read with environment expansion and passed as the default.
            ' GetM2FRegINIValue can then replace a raw '%' entry with the expanded path and store
            ' that path in the registry.
            Dim strINIValue As String = GetINIFileValue(strINIFolder, "SETTINGS", KeyName, "")

            Dim strValue As String = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, KeyName, strINIValue)
            ' When the numbered key yields nothing, a second key name per number is tried through
            ' the registry and then the INI file, with no default.
            If strValue = "" Then
                Select Case DefDirNr
                    Case 1 : KeyName = "Klantenfolder"
                    Case 2 : KeyName = "Correspondentiefolder"
                    Case 3 : KeyName = "Anderefolder"
                End Select
                strValue = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, KeyName)
            End If

            Return strValue

        Catch ex As Exception
            LogError(ex, "RegINIDefaultDirectory")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Adds up to three default directories to dd. An empty configured directory falls back to the
    ''' DOC-PATH found by WordDocPath, then to C:\. Only directories that exist and are not already
    ''' listed (exact text match) are added, so duplicates among the three collapse into one entry.
    ''' </summary>
    Friend Sub LoadDirs(ByVal dd As ToolStripComboBox)

        Try
            For intCnt As Integer = 1 To 3
                Dim strDefaultDir = RegINIDefaultDirectory(intCnt)
                If strDefaultDir = "" Then
                    If WordDocPath() = "" Then
                        strDefaultDir = "C:\"
                    Else
                        strDefaultDir = WordDocPath()
                    End If
                End If

                If strDefaultDir <> "" Then
                    If (FileIO.FileSystem.DirectoryExists(strDefaultDir)) Then
                        If dd.FindStringExact(strDefaultDir) < 0 Then
                            dd.Items.Add(strDefaultDir)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            LogError(ex, "LoadDirs")
        End Try

        LogLog("LoadDirs complete")

    End Sub

    ''' <summary>
    ''' Appends the recently used folders from RegMRUList to dd in stored order, skipping empty
    ''' entries and ones already listed. Unlike LoadDirs, it does not check that each folder still
    ''' exists.
    ''' </summary>
    Friend Sub LoadMRU(ByVal dd As ToolStripComboBox)

        Try
            LogMethodTrace("LoadMRU", True)
            Dim strMru() As String = RegMRUList()
            LogLog("After RegMRUList()...")
            If Not strMru Is Nothing Then
                If strMru.Length > 0 Then
                    For intCnt As Integer = strMru.GetLowerBound(0) To strMru.GetUpperBound(0)
                        If strMru(intCnt) <> "" Then
                            LogLog("Before 'DirectoryExists(" & strMru(intCnt) & ")'")
                            If dd.FindStringExact(strMru(intCnt)) < 0 Then
                                dd.Items.Add(strMru(intCnt))
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            LogError(ex, "LoadMRU")
        End Try

        LogLog("LoadMRU complete")
        LogMethodTrace("LoadMRU", False)

    End Sub

    ''' <summary>
    ''' Compares paths by the part after the last backslash for sorting; Nothing sorts before any
    ''' string, and two Nothing values are equal. Example: 'C:\x\b.lnk' against 'D:\a.lnk' compares
    ''' 'b.lnk' with 'a.lnk' and returns a positive number. A backslash found only at index 0 is not
    ''' treated as a separator, so '\a' is compared whole. CompareTo follows the current culture.
    ''' </summary>
    Private Function CompareShortcutsOnyByName(ByVal FullName1 As String, _
                                               ByVal FullName2 As String) As Integer

        If FullName1 Is Nothing Then
            If FullName2 Is Nothing Then
                Return 0
            Else
                Return -1
            End If
        Else
            If FullName2 Is Nothing Then
                Return 1
            Else

                Dim name1 As String
                If FullName1.LastIndexOf("\") > 0 Then
                    name1 = FullName1.Substring(FullName1.LastIndexOf("\") + 1)
                Else
                    name1 = FullName1
                End If

                Dim name2 As String
                If FullName2.LastIndexOf("\") > 0 Then
                    name2 = FullName2.Substring(FullName2.LastIndexOf("\") + 1)
                Else
                    name2 = FullName2
                End If

                Return name1.CompareTo(name2)

            End If
        End If

    End Function

    ''' <summary>
    ''' Splits the MRUFolderList value of the USER_SETTINGS key on '|'. When the key or value is
    ''' missing, the call chain throws and the Catch returns Nothing, as it does for an empty list.
    ''' 'a||b' gives an empty middle entry, which LoadMRU skips.
    ''' </summary>
    Private Function RegMRUList() As String()

        Try
            Dim strList As String = Nothing
            Using rkMru As RegistryKey = Registry.CurrentUser.OpenSubKey(GetSubKey(M2FRegType.MailToFile_USER_SETTINGS), True)
                strList = rkMru.GetValue("MRUFolderList").ToString
            End Using

            If strList Is Nothing OrElse strList = "" Then Return Nothing

            Return Split(strList, "|")

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' True only when the GebruikDataBase setting equals 'true' in any letter case; a missing
    ''' setting or any other text gives False.
    ''' </summary>
    Friend Function UseDB() As Boolean
        Try
            Dim sUseDB As String = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "GebruikDataBase", "").ToString
            If sUseDB Is Nothing OrElse sUseDB = "" Then Return False
            Return (sUseDB.ToLower = "true")
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the DataBaseLocatie setting, or an empty string when unset or on error.
    ''' </summary>
    Friend Function DBName() As String
        Try
            Return GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "DataBaseLocatie", "").ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads ColDisplay7 from the FileOpen user settings in the registry only, without the INI
    ''' fallback. A non-empty value gives True, and so does an exception.
    ''' </summary>
    Friend Function Column7Exists() As Boolean
        Try
            Dim sColType As String = GetM2FRegValue(M2FRegType.FileOpen_USER_SETTINGS, "ColDisplay7").ToString
            Return (sColType <> "")
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns a language number and keeps it in a Static local after the first success. The
    ''' current user's Lang setting is tried first. Failing that, Lang under the Users hive's
    ''' .DEFAULT profile is copied into the current user's settings and used. DefaultLanguage is
    ''' returned without being kept when neither qualifies, so later calls try again.
    ''' </summary>
    Public Function GetLanguage(ByVal DefaultLanguage As Short) As Short
        Try

            Static shLanguage As Short = -1
            If shLanguage >= 0 Then Return shLanguage

            Dim strLanguage = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "Lang", "")
            ' The range test is an ordinal text comparison between '0' and '4'. An empty string
            ' and the '-' default of the second lookup both sort before '0' and fail it.
            If String.CompareOrdinal(strLanguage, "0") >= 0 And String.CompareOrdinal(strLanguage, "4") <= 0 Then
                shLanguage = CShort(strLanguage)
                Return shLanguage
            End If

            Dim strToUpdate = GetRegistryValue(RegistryHive.Users, _
                    ".DEFAULT\Software\MailToFile\SETTINGS", _
                    "Lang", "-")
            If String.CompareOrdinal(strToUpdate, "0") >= 0 And String.CompareOrdinal(strToUpdate, "4") <= 0 Then
                SetM2FRegValue(M2FRegType.MailToFile_SETTINGS, "Lang", strToUpdate)
                shLanguage = CShort(strToUpdate)
                Return shLanguage
            End If

            Return DefaultLanguage

        Catch ex As Exception
            LogError(ex, "GetLanguage")
            Return DefaultLanguage
        End Try
    End Function
    ''' <summary>
    ''' Reads a boolean setting. The default is passed down as the text 'true' or 'false', so it
    ''' only applies when both the registry and the INI file lack the key. Like without wildcards is
    ''' an exact match here, so only 'true' in any letter case gives True.
    ''' </summary>
    Function M2FRegSetting(ByRef RegKey As String, Optional ByRef DefaultValue As Boolean = False) As Boolean
        Try
            Dim strTrueFalse As String = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, RegKey, CStr(IIf(DefaultValue, "true", "false"))).ToLower
            Return strTrueFalse Like "true"
        Catch ex As Exception
            LogError(ex, "M2FRegSetting")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps an IReg.RegKey member to the matching section name supplied by REG(); any other member
    ''' gives an empty string.
    ''' </summary>
    Friend Function GetM2FSection(ByRef M2FSection As IReg.RegKey) As String

        Try

            Dim strArgument As String = ""

            Select Case M2FSection
                Case IReg.RegKey.Settings
                    strArgument = REG().StrRegSection
                Case IReg.RegKey.User_Settings
                    strArgument = REG().StrRegUserSection
                Case IReg.RegKey.Email_Info
                    strArgument = REG().StrRegInfoSection
            End Select

            Return strArgument

        Catch ex As Exception
            LogError(ex, "GetM2FSection")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Reads a value under the given hive. A missing subkey or value gives DefaultValue, and any
    ''' value kind is turned into text with ToString. An exception is logged and gives an empty
    ''' string rather than DefaultValue.
    ''' </summary>
    Friend Function GetRegistryValue(ByVal rHive As Microsoft.Win32.RegistryHive, _
                                     ByVal SectionName As String, _
                                     ByVal KeyName As String, _
                                     Optional ByVal DefaultValue As String = "") As String

        Try
            Dim strRetValue As String = ""

            Using rk As RegistryKey = GetHive(rHive).OpenSubKey(SectionName)

                If rk Is Nothing Then
                    strRetValue = DefaultValue
                Else
                    strRetValue = rk.GetValue(KeyName, DefaultValue).ToString
                End If

            End Using

            Return strRetValue

        Catch ex As Exception
            LogError(ex, "GetRegistryValue")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Same lookup relative to a key that is already open; here an exception returns DefaultValue
    ''' and is not logged.
    ''' </summary>
    Friend Function GetRegistryValue(ByVal localKey As Microsoft.Win32.RegistryKey, _
                                     ByVal SectionName As String, _
                                     ByVal KeyName As String, _
                                     Optional ByVal DefaultValue As String = "") As String

        Try
            Dim strRetValue As String = ""

            Using rk As RegistryKey = localKey.OpenSubKey(SectionName)

                If rk Is Nothing Then
                    strRetValue = DefaultValue
                Else
                    strRetValue = rk.GetValue(KeyName, DefaultValue).ToString
                End If

            End Using

            Return strRetValue

        Catch ex As Exception
            Return DefaultValue
        End Try

    End Function

    ''' <summary>
    ''' Opens SectionName under the hive for writing, or creates it, then stores KeyValue as
    ''' KeyType. Returns False when no key is obtained or an exception is logged; the key is closed
    ''' in Finally.
    ''' </summary>
    Friend Function SetRegistryValue(ByVal rHive As Microsoft.Win32.RegistryHive, _
                                     ByVal SectionName As String, _
                                     ByVal KeyName As String, _
                                     ByVal KeyType As RegistryValueKind, _
                                     ByVal KeyValue As Object) As Boolean

        Dim rk As RegistryKey = Nothing

        Try

            rk = GetHive(rHive).OpenSubKey(SectionName, RegistryKeyPermissionCheck.ReadWriteSubTree)
            If rk Is Nothing Then
                rk = GetHive(rHive).CreateSubKey(SectionName, RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If
            If Not rk Is Nothing Then
                rk.SetValue(KeyName, KeyValue, KeyType)
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            LogError(ex, "SetRegistryValue")
            Return False
        Finally
            If Not rk Is Nothing Then
                rk.Close()
                rk = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Maps a RegistryHive to its base key. A member not listed gives Nothing, which makes
    ''' GetRegistryValue and SetRegistryValue throw inside their own Try and return their fallback.
    ''' </summary>
    Private Function GetHive(ByVal rHive As RegistryHive) As RegistryKey

        Try
            Dim myKey As RegistryKey = Nothing

            Select Case rHive
                Case RegistryHive.ClassesRoot : myKey = Registry.ClassesRoot
                Case RegistryHive.CurrentConfig : myKey = Registry.CurrentConfig
                Case RegistryHive.CurrentUser : myKey = Registry.CurrentUser
                Case RegistryHive.LocalMachine : myKey = Registry.LocalMachine
                Case RegistryHive.Users : myKey = Registry.Users
                Case RegistryHive.PerformanceData : myKey = Registry.PerformanceData
            End Select

            Return myKey

        Catch ex As Exception
            LogError(ex, "GetHive")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds the options key from the version text returned by OutlookVersion(False) with '.0'
    ''' appended, so a returned 'N' reads Software\Microsoft\Office\N.0\Word\Options. Returns its
    ''' DOC-PATH, or an empty string.
    ''' </summary>
    Public Function GetWordDocPath() As String

        Try

            Dim OlVersion As String = OutlookVersion(False)
            Dim strSubkey As String = "Software\Microsoft\Office\" & OlVersion & ".0\Word\Options"

            Return GetRegistryValue(RegistryHive.CurrentUser, strSubkey, "DOC-PATH")

        Catch ex As Exception
            LogError(ex, "GetHive")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Chooses the starting directory once and keeps it in a Static local; Again True forces a new
    ''' choice. With a full license, InitialSelection picks the slot: '1' and '2' map to directories
    ''' 1 and 2, '4' maps to directory 3, and anything else to directory 1. Without a full license,
    ''' directory 3 is used. An empty result or an exception gives C:\, which is kept as well.
    ''' </summary>
    Friend Function GetDefaultDirectory(Optional ByVal Again As Boolean = False) As String

        Static strDefaultDir As String = ""

        Try

            If Again Then strDefaultDir = ""
            ' Skips the lookup and returns the value already kept.
            If strDefaultDir <> "" Then GoTo NotAgain

            If IsFullLicense() Then
                LogValue("IsFullLicense()", "True")

                Dim strInitDir As String = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "InitialSelection")
                LogValue("InitDir", strInitDir)
                Select Case strInitDir
                    Case "1"
                        strDefaultDir = RegINIDefaultDirectory(1)
                    Case "2"
                        strDefaultDir = RegINIDefaultDirectory(2)
                    Case "4"
                        strDefaultDir = RegINIDefaultDirectory(3)
                    Case Else
                        strDefaultDir = RegINIDefaultDirectory(1)
                End Select
            Else
                LogValue("IsFullLicense()", "False")
                strDefaultDir = RegINIDefaultDirectory(3)
            End If

            LogValue("ReturnDir", "'" & strDefaultDir & "'")
            If strDefaultDir = "" Then strDefaultDir = "C:\"

            LogValue("GetDefaultDirectory", strDefaultDir)

        Catch ex As Exception
            strDefaultDir = "C:\"
            LogError(ex, "GetDefaultDirectory (Retval=C:\)")
        End Try

NotAgain:
        Return strDefaultDir

    End Function

    ''' <summary>
    ''' True only for the listed license strings from REG(), and then only when the ConfigKey
    ''' setting is neither 'Easy' nor 'SaveAs'. Exceptions from REG() are not caught here.
    ''' </summary>
    Friend Function IsFullLicense() As Boolean

        Select Case REG().LicenseString()
            Case "Full", "Relatie", "Vriend", "EvsaDex"
                Dim strConfigKey As String = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "ConfigKey")
                If strConfigKey = "Easy" OrElse strConfigKey = "SaveAs" Then
                    Return False
                Else
                    Return True
                End If
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Reads the whole file as UTF-16, though a byte order mark in the file takes precedence, since
    ''' this StreamReader constructor detects one. Any error is logged and gives an empty string,
    ''' the same result as an empty file.
    ''' </summary>
    Friend Function ReadTextFile(ByVal FullName As String) As String

        Try
            Using myReader As StreamReader = New StreamReader(FullName, System.Text.Encoding.Unicode)
                Return myReader.ReadToEnd
            End Using
        Catch ex As Exception
            LogError(ex, "ReadTextFile")
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Creates FullName, or overwrites it, with Contents in UTF-16 preceded by a byte order mark,
    ''' matching ReadTextFile. Returns False after logging any error.
    ''' </summary>
    Friend Function WriteTextFile(ByVal FullName As String, _
                                  ByVal Contents As String) As Boolean
        Try
            Using myWriter As StreamWriter = New StreamWriter(FullName, False, Encoding.Unicode)
                myWriter.Write(Contents)
            End Using

            Return True
        Catch ex As Exception
            LogError(ex, "ReadTextFile")
            Return False
        End Try

    End Function

End Module
