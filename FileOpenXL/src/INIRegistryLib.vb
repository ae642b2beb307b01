' Reads and writes settings for two applications, MailToFile and FileOpen, and fills toolbar combo
' boxes with folders, recent folders and shortcuts. Each RegType value picks a subkey under
' HKEY_CURRENT_USER through GetSubKey, and also an INI file and section through GetINIValue.
' GetRegINIValue is the main read path: it checks the registry first and falls back to the INI
' file. The directory, MRU and shortcut loaders build on that lookup, and each one adds items
' straight into a ToolStripComboBox. Two results are cached in Static locals, so a later call can
' return a value without reading anything again.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Collections.Generic

Module INIRegistryLib
#Region "REGISTRY FUNCTIONS"
    ''' <summary>
    ''' Selects both the product (MailToFile or FileOpen) and the section (SETTINGS or
    ''' USER_SETTINGS). GetSubKey turns it into a registry path, and GetINIValue turns it into an
    ''' INI file and section name.
    ''' </summary>
    Enum RegType
        MailToFile_SETTINGS = 0
        MailToFile_USER_SETTINGS = 1
        FileOpen_SETTINGS = 2
        FileOpen_USER_SETTINGS = 3
    End Enum

    ''' <summary>
    ''' The four Sign fields are set only by LoadRegValues. Each comes from a USER_SETTINGS key and
    ''' has a one-character default when nothing is stored.
    ''' </summary>
    Friend SignFrom As String
    Friend SignTo As String
    Friend SignOpen As String
    Friend SignClose As String

    ''' <summary>
    ''' A non-empty registry value wins; an empty or missing one falls through to the INI file with
    ''' the same default. For example, if the registry has "X" the result is "X", and if it has ""
    ''' the INI is read. Any exception is logged and the default is returned, so callers never see
    ''' an exception from this function.
    ''' </summary>
    Friend Function GetRegINIValue(ByVal RegKey As RegType, ByVal KeyName As String, Optional ByVal DefaultValue As String = "") As String
        Try
            Dim sValue As String = GetRegValue(RegKey, KeyName, DefaultValue)
            If sValue <> "" Then
                ' When the registry value equals the default, DelRegKey runs before that value is
                ' returned.
                If sValue = DefaultValue Then DelRegKey(RegKey, KeyName)
                Return sValue
            End If
            Return GetINIValue(RegKey, KeyName, DefaultValue)
        Catch ex As Exception
            MainScreen.Logger.Error_("GetRegINIValue", ex.Message)
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' A missing key or missing value both yield DefaultValue. An exception is logged and also ends
    ''' in DefaultValue, through sReturn after the Finally block. The key is opened with
    ''' ReadWriteSubTree even though it is only read here.
    ''' </summary>
    Private Function GetRegValue(ByVal RegKey As RegType, ByVal KeyName As String, Optional ByVal DefaultValue As String = "") As String
        Dim key As RegistryKey = Nothing
        Dim sReturn As String = DefaultValue
        Try
            key = Registry.CurrentUser.OpenSubKey(GetSubKey(RegKey), RegistryKeyPermissionCheck.ReadWriteSubTree)
            If key Is Nothing Then Return DefaultValue
            Dim value As Object = key.GetValue(KeyName)
            If value Is Nothing Then Return DefaultValue
            Return value.ToString
        Catch ex As Exception
            MainScreen.Logger.Error_("GetRegValue", ex.Message)
        Finally
            If key IsNot Nothing Then
                key.Close()
                key = Nothing
            End If
        End Try
        Return sReturn
    End Function

    ''' <summary>
    ''' Reads the Explorer policy value NoDrives from the current user hive. It returns 0 when the
    ''' policy key is absent or on any error, and that error is not logged.
    ''' </summary>
    Friend Function GetNoDrives() As Integer
        Try
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Policies\Explorer")
                If key Is Nothing Then Return 0
                Return CInt(key.GetValue("NoDrives", 0))
            End Using
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Reads from the .DEFAULT hive under HKEY_USERS, opened read-only, instead of from the current
    ''' user. Missing data and errors both return DefaultValue, and errors are logged.
    ''' </summary>
    Friend Function GetUsersLangValue(ByVal KeyName As String, Optional ByVal DefaultValue As String = "") As String
        Dim key As RegistryKey = Nothing
        Dim sReturn As String = DefaultValue
        Try
            key = Registry.Users.OpenSubKey(".DEFAULT\\Software\\MailToFile", RegistryKeyPermissionCheck.ReadSubTree)
            If key Is Nothing Then Return DefaultValue
            Dim value As Object = key.GetValue(KeyName)
            If value Is Nothing Then Return DefaultValue
            Return value.ToString
        Catch ex As Exception
            MainScreen.Logger.Error_("GetUsersLangValue", ex.Message)
        Finally
            If key IsNot Nothing Then
                key.Close()
                key = Nothing
            End If
        End Try
        Return sReturn
    End Function

    ''' <summary>
    ''' Opens the subkey for writing and creates it if it does not exist yet, so the first SetValue
    ''' for a RegType also builds its path. KeyValue is passed as a String, so it is stored as a
    ''' string value.
    ''' </summary>
    Friend Sub SetValue(ByVal RegKey As RegType, ByVal KeyName As String, ByVal KeyValue As String)
        Dim key As RegistryKey = Nothing
        Try
            key = Registry.CurrentUser.OpenSubKey(GetSubKey(RegKey), RegistryKeyPermissionCheck.ReadWriteSubTree)
            If key Is Nothing Then key = Registry.CurrentUser.CreateSubKey(GetSubKey(RegKey), RegistryKeyPermissionCheck.ReadWriteSubTree)
            If key IsNot Nothing Then key.SetValue(KeyName, KeyValue)
        Catch ex As Exception
            MainScreen.Logger.Error_("SetValue", ex.Message)
        Finally
            If key IsNot Nothing Then
                key.Close()
                key = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Any exception is swallowed without logging. Its only caller, GetRegINIValue, therefore never
    ''' fails because of a deletion.
    ''' </summary>
    Private Sub DelRegKey(ByVal RegKey As RegType, ByVal KeyName As String)
        Dim key As RegistryKey = Nothing
        Try
            key = Registry.CurrentUser.OpenSubKey(GetSubKey(RegKey) & KeyName, RegistryKeyPermissionCheck.ReadWriteSubTree)
            If key IsNot Nothing Then key.DeleteSubKey(GetSubKey(RegKey) & KeyName)
        Catch ex As Exception
        Finally
            If key IsNot Nothing Then
                key.Close()
                key = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Walks every subkey under Software\Microsoft\Office and returns the first non-empty
    ''' word\options DOC-PATH value it finds. The order follows the subkey names as GetSubKeyNames
    ''' reports them. It returns "" when Office is absent, when no version has the value, or on
    ''' error.
    ''' </summary>
    Private Function WordDocPath() As String
        Dim rootKey As RegistryKey = Nothing
        Dim officeKey As RegistryKey = Nothing
        Try
            rootKey = Registry.CurrentUser
            officeKey = rootKey.OpenSubKey("Software\Microsoft\Office", RegistryKeyPermissionCheck.ReadWriteSubTree)
            If officeKey Is Nothing Then Return ""
            For Each versionName As String In officeKey.GetSubKeyNames()
                Dim optionsKey As RegistryKey = officeKey.OpenSubKey(versionName & "\word\options")
                If optionsKey IsNot Nothing Then
                    Dim docPath As String = CStr(optionsKey.GetValue("DOC-PATH"))
                    ' CStr of a missing value gives Nothing, so the Nothing check keeps the
                    ' comparison from passing over an absent value.
                    If docPath IsNot Nothing AndAlso docPath <> "" Then
                        optionsKey.Close()
                        optionsKey = Nothing
                        Return docPath.ToString
                    End If
                    optionsKey.Close()
                End If
            Next
        Catch ex As Exception
        Finally
            If officeKey IsNot Nothing Then
                officeKey.Close()
                officeKey = Nothing
            End If
            If rootKey IsNot Nothing Then
                rootKey.Close()
                rootKey = Nothing
            End If
        End Try
        Return ""
    End Function

    Private Function GetINIValue(ByVal RegKey As RegType, ByVal KeyName As String, Optional ByVal DefaultValue As String = "") As String
        Dim sFolder As String
        Dim sFileName As String
        Dim sSection As String
        ' FileOpen settings come from FileOpen.ini in the folder of the running assembly.
        ' MailToFile settings come from mailtofile.ini in the first candidate folder that holds
        ' it.
        If RegKey = RegType.FileOpen_SETTINGS Or RegKey = RegType.FileOpen_USER_SETTINGS Then
            sFolder = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            sFileName = "FileOpen"
            If RegKey = RegType.FileOpen_SETTINGS Then
                sSection = "SETTINGS"
            Else
                sSection = "USER_SETTINGS"
            End If
        ElseIf RegKey = RegType.MailToFile_SETTINGS Or RegKey = RegType.MailToFile_USER_SETTINGS Then
            Dim folders As New List(Of String)
            ' Candidate order matters: Documents\MailToFile_App\ is checked before Program
            ' Files\MailToFile\dll\.
            folders.Add(Library.GetDir(Environment.GetFolderPath(Environment.SpecialFolder.Personal), True) & "MailToFile_App\")
            folders.Add(Library.GetDir(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), True) & "MailToFile\dll\")
            sFileName = "mailtofile"
            ' Reread is True here, so the Static cache in GetINIFileLocation is cleared and the
            ' folders are searched on every call.
            sFolder = GetINIFileLocation(folders, sFileName, True)
            If RegKey = RegType.MailToFile_SETTINGS Then
                sSection = "SETTINGS"
            Else
                sSection = "USER_SETTINGS"
            End If
        Else
            Return DefaultValue
        End If
        ' An empty folder means no INI file was found, so the default is returned without creating
        ' a reader.
        If sFolder = "" Then
            Return DefaultValue
        Else
            Dim reader As New INIReader(Library.GetDir(sFolder, True) & sFileName & ".ini")
            Dim sReturn As String
            ' If Read reports failure, the default is used in place of any key lookup.
            If reader.Read() Then
                sReturn = reader.GetKeyValue(sSection, KeyName, DefaultValue).ToString
            Else
                sReturn = DefaultValue
            End If
            reader = Nothing
            Return sReturn
        End If
    End Function

    ''' <summary>
    ''' The result is kept in a Static variable. With Reread False, the cached folder is returned as
    ''' long as that directory still exists. Otherwise the folders are tested in list order, and the
    ''' first one that exists and contains IniFileName plus ".ini" is returned with its trailing
    ''' separator intact. When nothing matches, the cache is reset to "" and "" is returned.
    ''' </summary>
    Private Function GetINIFileLocation(ByVal Folders As List(Of String), ByVal IniFileName As String, Optional ByVal Reread As Boolean = True) As String
        Static sLocation As String = ""
        If Reread Then
            sLocation = ""
        Else
            If sLocation <> "" Then
                If FileIO.FileSystem.DirectoryExists(sLocation) Then Return sLocation
            End If
        End If
        For i As Integer = 0 To Folders.Count - 1
            If FileIO.FileSystem.DirectoryExists(Folders(i)) Then
                If FileIO.FileSystem.FileExists(Folders(i) & IniFileName & ".ini") Then
                    sLocation = Folders(i)
                    Return sLocation
                End If
            End If
        Next
        sLocation = ""
        Return sLocation
    End Function

    ''' <summary>
    ''' An unknown value gives "", and callers then open a path relative to the hive root.
    ''' </summary>
    Private Function GetSubKey(ByVal RType As RegType) As String
        Select Case RType
            Case RegType.MailToFile_SETTINGS
                Return "Software\MailToFile\SETTINGS"
            Case RegType.MailToFile_USER_SETTINGS
                Return "Software\MailToFile\USER_SETTINGS"
            Case RegType.FileOpen_SETTINGS
                Return "Software\FileOpen\SETTINGS"
            Case RegType.FileOpen_USER_SETTINGS
                Return "Software\FileOpen\USER_SETTINGS"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Only 1 to 3 are accepted; anything else returns "" at once. For each number the newer key
    ''' name is tried first and then the older one. For example, 2 looks up "DefaultDirectory2" and
    ''' then "Correspondentiefolder".
    ''' </summary>
    Private Function RegINIDefaultDirectory(ByVal DefDirNr As Integer) As String
        If DefDirNr > 3 OrElse DefDirNr < 1 Then
            Return ""
        Else
            Try
                Dim sKeyName As String = "DefaultDirectory" & DefDirNr.ToString
                Dim sValue As String = GetRegINIValue(RegType.MailToFile_SETTINGS, sKeyName, "")
                If sValue = "" Then
                    Select Case DefDirNr
                        Case 1
                            sKeyName = "Klantenfolder"
                        Case 2
                            sKeyName = "Correspondentiefolder"
                        Case 3
                            sKeyName = "Anderefolder"
                    End Select
                    sValue = GetRegINIValue(RegType.MailToFile_SETTINGS, sKeyName, "")
                End If
                Return sValue
            Catch ex As Exception
                MainScreen.Logger.Error_("RegINIDefaultDirectory", ex.Message)
                Return ""
            End Try
        End If
    End Function

    ''' <summary>
    ''' Uses a Static cache, so the lookup runs only while the cache is empty or when Again is True.
    ''' The search order is 1, then 3, then 2, with "C:\" as the last fallback. A directory that
    ''' does not exist is replaced by "", and an empty result leaves the cache empty, so the next
    ''' call searches again.
    ''' </summary>
    Friend Function GetDefaultDirectory(Optional ByVal Again As Boolean = False) As String
        Static sDefaultDirectory As String = ""
        Try
            If Again Then sDefaultDirectory = ""
            If sDefaultDirectory <> "" Then Return sDefaultDirectory
            sDefaultDirectory = RegINIDefaultDirectory(1)
            If sDefaultDirectory = "" Then sDefaultDirectory = RegINIDefaultDirectory(3)
            If sDefaultDirectory = "" Then sDefaultDirectory = RegINIDefaultDirectory(2)
            If sDefaultDirectory = "" Then sDefaultDirectory = "C:\"
            If Not FileIO.FileSystem.DirectoryExists(sDefaultDirectory) Then sDefaultDirectory = ""
            MainScreen.Logger.Value("GetDefaultDirectory", sDefaultDirectory)
            Return sDefaultDirectory
        Catch ex As Exception
            sDefaultDirectory = ""
            ' The error path clears the cached value and returns "".
            MainScreen.Logger.Error_("GetDefaultDirectory (Retval=C:\)", ex.Message)
            Return sDefaultDirectory
        End Try
    End Function

    ''' <summary>
    ''' Adds up to three folders, one for each default-directory slot. A slot with no setting falls
    ''' back to Word's DOC-PATH and then to "C:\". Folders that do not exist are skipped.
    ''' FindStringExact keeps the same folder from being added twice, for example when two slots
    ''' both fall back to "C:\".
    ''' </summary>
    Friend Sub LoadDirs(ByVal dd As ToolStripComboBox)
        Try
            Dim sDir As String
            For i As Integer = 1 To 3
                sDir = RegINIDefaultDirectory(i)
                If sDir = "" Then
                    If WordDocPath() = "" Then
                        sDir = "C:\"
                    Else
                        sDir = WordDocPath()
                    End If
                End If
                If sDir <> "" Then
                    If FileIO.FileSystem.DirectoryExists(sDir) Then
                        If dd.FindStringExact(sDir) < 0 Then dd.Items.Add(sDir)
                    End If
                End If
            Next
        Catch ex As Exception
            MainScreen.Logger.Error_("LoadDirs", ex.Message)
        End Try
        MainScreen.Logger.Log("LoadDirs complete")
    End Sub

    ''' <summary>
    ''' Reads the "|"-separated MRUFolderList value and adds each entry in stored order. If the key
    ''' or the value is missing, the ToString call throws, and the outer catch logs that under
    ''' LoadMRU.
    ''' </summary>
    Friend Sub LoadMRU(ByVal dd As ToolStripComboBox)
        Try
            Dim vv As List(Of String)
            Using mruKey As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(GetSubKey(RegType.MailToFile_USER_SETTINGS), True)
                vv = mruKey.GetValue("MRUFolderList").ToString.Split("|").ToList
            End Using
            Dim tmpDropDownWidth As Integer = dd.DropDownWidth
            Dim itemLength As Integer = 0
            For i = 0 To vv.Count - 1
                dd.Items.Add(vv(i))
                ' The drop-down widens to fit the widest entry plus a scrollbar. For example, with
                ' a width of 200, entries measuring 180 and 240, and a scrollbar of 17, the new
                ' width is 257.
                itemLength = TextRenderer.MeasureText(vv(i), dd.Font).Width + SystemInformation.VerticalScrollBarWidth
                If (itemLength > tmpDropDownWidth) Then
                    tmpDropDownWidth = itemLength
                End If
            Next i
            ' Setting the width is wrapped in its own empty catch, so a failure there is ignored
            ' and the items already added stay in place.
            Try
                dd.DropDownWidth = tmpDropDownWidth
            Catch ex As Exception
            End Try
        Catch ex As Exception
            MainScreen.Logger.Error_("LoadMRU", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Refills the shared MainScreen._Shortcuts list from Shortcuts(), then sorts it by file name
    ''' with CompareShortcutsOnyByName. After that, each indexed item is added to the combo box. If
    ''' the list is empty, the method returns before anything is added.
    ''' </summary>
    Friend Sub LoadShortcuts(ByVal dd As ToolStripComboBox)
        Try
            Dim tmpShortcuts As ShortcutList = MainScreen._Shortcuts
            tmpShortcuts.Clear()
            tmpShortcuts.ListOfFullNames = Shortcuts()
            If tmpShortcuts.Count = 0 Then Exit Sub
            tmpShortcuts.ListOfFullNames.Sort(AddressOf CompareShortcutsOnyByName)

            For i = 0 To tmpShortcuts.ListOfFullNames.Count - 1
                dd.Items.Add(tmpShortcuts(i))
            Next
            tmpShortcuts = Nothing
        Catch ex As Exception
            MainScreen.Logger.Error_("LoadShortcuts", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Orders two paths by the text after their last backslash, and Nothing sorts before any
    ''' string. For example, "C:\Links\Alpha.lnk" and "D:\Beta.lnk" compare "Alpha.lnk" with
    ''' "Beta.lnk" and give a negative result. A backslash at index 0 is not stripped, because the
    ''' test requires an index greater than 0.
    ''' </summary>
    Private Function CompareShortcutsOnyByName(ByVal FullName1 As String, ByVal FullName2 As String) As Integer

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
                ' String.CompareTo compares using the current culture, not by ordinal value.
                Return name1.CompareTo(name2)
            End If

        End If

    End Function

    ''' <summary>
    ''' Loads the four separator characters through GetRegINIValue. Each can come from the registry,
    ''' from the INI file, or from its default.
    ''' </summary>
    Friend Sub LoadRegValues()
        Try

            SignFrom = GetRegINIValue(RegType.MailToFile_USER_SETTINGS, "TekenVan", "«")
            SignTo = GetRegINIValue(RegType.MailToFile_USER_SETTINGS, "TekenAan", "»")
            SignOpen = GetRegINIValue(RegType.MailToFile_USER_SETTINGS, "TekenOpen", "[")
            SignClose = GetRegINIValue(RegType.MailToFile_USER_SETTINGS, "TekenSluit", "]")

            Dim bMsgLibError As Boolean = DetectMsgLibError()
            MainScreen.Logger.Log("LoadRegValues complete" & IIf(bMsgLibError, " WITH ERROR!", ""))

        Catch ex As Exception
            MainScreen.Logger.Error_("LoadRegValues", ex.Message)
        End Try
    End Sub

    Private Function DetectMsgLibError() As Boolean
        Try
            Dim tst = SignFrom
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Lists the top-level .lnk files in the configured ShortcutFolder, or in Favorites when that
    ''' setting is empty or the folder does not exist. When the folder used is Favorites, the .lnk
    ''' files in Documents are added after it. On error, it logs and returns Nothing instead of a
    ''' list.
    ''' </summary>
    Friend Function Shortcuts() As List(Of String)
        Try
            Dim sReturn As New List(Of String)

            Dim sShortcutPath As String = GetRegINIValue(RegType.MailToFile_SETTINGS, "ShortcutFolder", "")
            If Not FileIO.FileSystem.DirectoryExists(sShortcutPath) Then sShortcutPath = ""
            If sShortcutPath = "" Then sShortcutPath = Environment.GetFolderPath(Environment.SpecialFolder.Favorites)
            For Each FileName In FileIO.FileSystem.GetFiles(Library.GetDir(sShortcutPath, True), FileIO.SearchOption.SearchTopLevelOnly, "*.lnk")
                sReturn.Add(FileName)
            Next
            ' Both paths are normalised through Library.GetDir before comparing, so the Favorites
            ' check does not depend on whether either path ends in a separator.
            If Library.GetDir(sShortcutPath, True) = Library.GetDir(Environment.GetFolderPath(Environment.SpecialFolder.Favorites), True) Then
                sShortcutPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                For Each FileName In FileIO.FileSystem.GetFiles(Library.GetDir(sShortcutPath, True), FileIO.SearchOption.SearchTopLevelOnly, "*.lnk")
                    sReturn.Add(FileName)
                Next
            End If
            Shortcuts = sReturn
        Catch ex As Exception
            MainScreen.Logger.Error_("_Shortcuts", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks for the Excel.Application ProgID under HKEY_CLASSES_ROOT. The key being present counts
    ''' as Excel being installed, and any error returns False after it is logged.
    ''' </summary>
    Friend Function ExcelInstalled() As Boolean
        Try
            Dim roo As RegistryKey
            Dim MyHnd As RegistryKey
            Dim boolExcelInstalled As Boolean
            roo = Registry.ClassesRoot
            MyHnd = roo.OpenSubKey("Excel.Application")
            boolExcelInstalled = MyHnd IsNot Nothing
            If MyHnd IsNot Nothing Then MyHnd.Close()
            roo.Close()
            ExcelInstalled = boolExcelInstalled
        Catch ex As Exception
            MainScreen.Logger.Error_("ExcelInstalled", ex.Message)
            Return False
        End Try
    End Function


#End Region
End Module
