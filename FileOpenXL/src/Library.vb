''' <summary>
''' Collects helpers for the application's main window and the files it handles: Win32 calls that
''' tag, raise and activate windows, shell launching with readable error text, path normalising and
''' shortening, timestamp-string conversion, file-name cleaning, and DSOFile property editing
''' combined with rename, move and delete steps that retry before asking the user. Module state
''' links the methods. m_PropReader is one lazily created DSOFile reader that ModifyTitleProp and
''' ReadCustomProp open and close in turn. _ErrMsg carries the last TryDelete or TryMoveTo exception
''' text into MyMoveTo's log, _lastSEError keeps ShellExecAPI's last failure for
''' GetLastShellExecError, and _Activated limits ActivateForm's recursion. Several helpers cache a
''' computed value in a Static local on first use.
''' </summary>
Module Library
   ''' <summary>
   ''' Win32 show-window codes for the nShow field of SHELLEXECUTEINFO; ShellExecAPI uses SW_HIDE
   ''' when hidden and SW_SHOWMAXIMIZED otherwise.
   ''' </summary>
   Const SW_HIDE As Integer = 0
   Const SW_SHOWNORMAL As Integer = 1
   Const SW_NORMAL As Integer = 1
   Const SW_SHOWMINIMIZED As Integer = 2
   Const SW_SHOWMAXIMIZED As Integer = 3
   Const SW_MAXIMIZE As Integer = 3
   Const SW_SHOWNOACTIVATE As Integer = 4
   Const SW_SHOW As Integer = 5
   Const SW_MINIMIZE As Integer = 6
   Const SW_SHOWMINNOACTIVE As Integer = 7
   Const SW_SHOWNA As Integer = 8
   Const SW_RESTORE As Integer = 9
   Const SW_SHOWDEFAULT As Integer = 10
   Const SW_MAX As Integer = 10

   ''' <summary>
   ''' Result codes that ShellExecError turns into text; the numbers follow the Win32 ShellExecute
   ''' and system error codes, so a value from Marshal.GetLastWin32Error such as 2 or 5 maps to its
   ''' message.
   ''' </summary>
   Const ERROR_SUCCESS As Long = 0
   Const SE_ERR_FNF As Long = 2
   Const SE_ERR_PNF As Long = 3
   Const SE_ERR_ACCESSDENIED As Long = 5
   Const SE_ERR_OOM As Long = 8
   Const SE_ERR_DLLNOTFOUND As Long = 32

   Const SE_ERR_SHARE As Long = 26
   Const SE_ERR_ASSOCINCOMPLETE As Long = 27
   Const SE_ERR_DDETIMEOUT As Long = 28
   Const SE_ERR_DDEFAIL As Long = 29
   Const SE_ERR_DDEBUSY As Long = 30
   Const SE_ERR_NOASSOC As Long = 31
   Const ERROR_BAD_FORMAT As Long = 11

   ''' <summary>
   ''' Length limit for a full path built by CheckLength; when directory, title and name remainder
   ''' together exceed it, only the title is cut to fit.
   ''' </summary>
   Const MaxFileLength As Integer = 255

   ''' <summary>
   ''' Window-property functions: SetFormProp and RemoveFormProp attach and remove an integer value
   ''' under the name "M2F_FO" on a window handle passed as Integer.
   ''' </summary>
   <Runtime.InteropServices.DllImport("user32", CharSet:=Runtime.InteropServices.CharSet.Unicode)>
   Private Function GetProp(ByVal hWnd As Integer, ByVal lpString As String) As Integer
   End Function

   <Runtime.InteropServices.DllImport("user32", CharSet:=Runtime.InteropServices.CharSet.Unicode)>
   Private Function SetProp(ByVal hWnd As Integer, ByVal lpString As String, ByVal hData As Integer) As Integer
   End Function

   <Runtime.InteropServices.DllImport("user32", CharSet:=Runtime.InteropServices.CharSet.Unicode)>
   Private Function RemoveProp(ByVal hWnd As Integer, ByVal lpString As String) As Integer
   End Function

   <Runtime.InteropServices.DllImport("kernel32", CharSet:=Runtime.InteropServices.CharSet.Unicode)>
   Private Function GetCurrentProcessId() As Integer
   End Function

   ''' <summary>
   ''' Wrapped by SetFGWindow, BringToTop and SetActiveWnd, which ignore the returned success value.
   ''' </summary>
   <Runtime.InteropServices.DllImport("user32", CharSet:=Runtime.InteropServices.CharSet.Unicode)>
   Private Function SetForegroundWindow(ByVal hWnd As Integer) As Integer
   End Function

   <Runtime.InteropServices.DllImport("user32", CharSet:=Runtime.InteropServices.CharSet.Unicode)>
   Private Function BringWindowToTop(ByVal hWnd As Integer) As Integer
   End Function

   <Runtime.InteropServices.DllImport("user32", CharSet:=Runtime.InteropServices.CharSet.Unicode)>
   Private Function SetActiveWindow(ByVal hWnd As Integer) As Integer
   End Function

   ''' <summary>
   ''' SetLastError is set so ShellExecAPI can read the failure code with Marshal.GetLastWin32Error
   ''' right after a False return; CharSet.Auto matches the LPTStr string fields of the structure.
   ''' </summary>
   <Runtime.InteropServices.DllImport("Shell32", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
   Private Function ShellExecuteEx(ByRef lpExecInfo As SHELLEXECUTEINFO) As Boolean
   End Function

   ''' <summary>
   ''' Managed copy of the native SHELLEXECUTEINFO record; the fields must keep this order and these
   ''' types because the structure is marshalled by layout, and cbSize must be filled from
   ''' Marshal.SizeOf so the size fits both 32-bit and 64-bit processes.
   ''' </summary>
   Public Structure SHELLEXECUTEINFO
      Public cbSize As Integer
      Public fMask As Integer
      Public hwnd As IntPtr
      <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPTStr)> Public lpVerb As String
      <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPTStr)> Public lpFile As String
      <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPTStr)> Public lpParameters As String
      <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPTStr)> Public lpDirectory As String
      Public nShow As Integer
      Public hInstApp As IntPtr
      Public lpIDList As IntPtr
      <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPTStr)> Public lpClass As String
      Public hkeyClass As IntPtr
      Public dwHotKey As Integer
      Public hIcon As IntPtr
      Public hProcess As IntPtr
   End Structure

   ''' <summary>
   ''' Scroll-bar functions used by ScrollToTop; SetLastError lets a failed SetScrollPos be logged
   ''' through Marshal.GetLastWin32Error.
   ''' </summary>
   <System.Runtime.InteropServices.DllImport("user32.dll", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
   Private Function SetScrollPos(ByVal hWnd As IntPtr, ByVal nBar As Integer, ByVal nPos As Integer, ByVal bRedraw As Boolean) As Integer
   End Function

   <System.Runtime.InteropServices.DllImport("user32.dll", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
   Private Function GetScrollPos(ByVal hWnd As IntPtr, ByVal nBar As Integer) As Integer
   End Function

   <System.Runtime.InteropServices.DllImport("user32.dll", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
   Private Function PostMessageA(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
   End Function


   ''' <summary>
   ''' The returned value has its high bit set while the key is held down.
   ''' </summary>
   Public Declare Function GetAsyncKeyState Lib "user32.dll" (ByVal vKey As Integer) As UShort

   ''' <summary>
   ''' Text of the most recent exception caught by TryDelete or TryMoveTo; MyMoveTo reads it only
   ''' for logging after its silent retries fail, and each new failure overwrites it.
   ''' </summary>
   Private _ErrMsg As String
   ''' <summary>
   ''' Set by ActivateForm on its first pass so it calls itself once more and then stops; passing
   ''' Reset = True clears it and makes the next call recurse again.
   ''' </summary>
   Private _Activated As Boolean = False

   Public pSaveAsXml As Boolean = False
   ''' <summary>
   ''' Number of silent retries MyMoveTo makes for a delete or move before prompting; with the 20 ms
   ''' sleep between them a step gets six attempts over roughly a tenth of a second.
   ''' </summary>
   Private _MaxLoops As Integer = 5
   ''' <summary>
   ''' Message from the last failed ShellExecAPI call; a successful call leaves the previous text in
   ''' place.
   ''' </summary>
   Private _lastSEError As String = ""
   ''' <summary>
   ''' Single DSOFile reader shared by the property methods; PropReader creates it on demand, and
   ''' because ModifyTitleProp and ReadCustomProp both open a file on it and close it in Finally,
   ''' their calls must not overlap.
   ''' </summary>
   Private m_PropReader As DSOFile.OleDocumentProperties = Nothing

   ''' <summary>
   ''' Tags the window with the current process id under the name "M2F_FO", the same name
   ''' ActivateForm passes to its helper program. Returns SetProp's result, nonzero on success, or 0
   ''' when the call throws; the id is logged first for tracing.
   ''' </summary>
   Friend Function SetFormProp(ByVal Handle As Integer) As Integer
      Try
         Dim pid As Integer = GetCurrentProcessId()
         MainScreen.Logger.Value("GetCurrentProcessId()", pid.ToString)
         Return SetProp(Handle, "M2F_FO", pid)
      Catch ex As Exception
         MainScreen.Logger.Error_("SetFormProp", ex.Message)
         Return 0
      End Try
   End Function

   ''' <summary>
   ''' Removes the "M2F_FO" tag added by SetFormProp; errors are logged and otherwise ignored.
   ''' </summary>
   Friend Sub RemoveFormProp(ByVal Handle As Integer)
      Try
         RemoveProp(Handle, "M2F_FO")
      Catch ex As Exception
         MainScreen.Logger.Error_("RemoveFormProp", ex.Message)
      End Try
   End Sub

   Public Sub SetFGWindow(ByVal Handle As Integer)
      SetForegroundWindow(Handle)
   End Sub

   Public Sub BringToTop(ByVal WHandle As Integer)
      BringWindowToTop(WHandle)
   End Sub

   ''' <summary>
   ''' Exceptions from the call are swallowed, so ActivateForm continues even if activation fails.
   ''' </summary>
   Friend Sub SetActiveWnd(ByVal WHandle As Integer)
      Try
         SetActiveWindow(WHandle)
      Catch ex As Exception
      End Try
   End Sub

   ''' <summary>
   ''' Runs the shell verb Cmd (such as "open") on FileName through ShellExecuteEx, hidden or
   ''' maximized by the Hidden flag. Returns True on success; on failure it stores readable text for
   ''' GetLastShellExecError and returns False, so callers fetch the reason separately. A missing
   ''' file gives last error 2, which ShellExecError turns into "File not found".
   ''' </summary>
   Friend Function ShellExecAPI(ByVal Cmd As String, ByVal FileName As String, Optional ByVal Hidden As Boolean = True) As Boolean
      Try
         Dim exInfo As New SHELLEXECUTEINFO()
         exInfo.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(exInfo)
         exInfo.lpVerb = Cmd
         exInfo.lpFile = FileName
         If Hidden Then
            exInfo.nShow = SW_HIDE
         Else
            exInfo.nShow = SW_SHOWMAXIMIZED
         End If

         ' ShellExecuteEx reports failure by returning False, so the Win32 last error is read at
         ' once, before another API call can replace it; success maps to 0.
         Dim rc As Long = If(ShellExecuteEx(exInfo), 0, System.Runtime.InteropServices.Marshal.GetLastWin32Error())
         If rc <> 0 Then
            _lastSEError = ShellExecError(rc)
            Return False
         End If

         Return True
      Catch ex As Exception
         _lastSEError = "[Err] " & ex.Message
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Returns True for a path that is a case-insensitive prefix of the system directory, or that
   ''' sits at a drive root under Recycler, $Recycle.Bin or System Volume Information. With system
   ''' directory "C:\Windows\System32", "C:\Windows" (10 characters) equals its first 10 characters
   ''' and returns True; "C:\" matches too, so the system drive root is included. Empty input and
   ''' exceptions give False.
   ''' </summary>
   Friend Function InSkipList(ByVal SubDirName As String) As Boolean
      Try
         If SubDirName = "" Then Return False

         ' Only a path no longer than the system directory can be its prefix; the length check
         ' also keeps Substring in range.
         If SubDirName.Length <= GetSystemDir.Length Then
            If GetSystemDir.ToLower.Substring(0, SubDirName.Length) = SubDirName.ToLower Then Return True
         End If

         ' RootSubdir compares from the drive root, so the same folder names deeper in a path do
         ' not match.
         If RootSubdir(SubDirName, "Recycler") = True Then Return True
         If RootSubdir(SubDirName, "$Recycle.Bin") = True Then Return True
         If RootSubdir(SubDirName, "System Volume Information") = True Then Return True

         Return False
      Catch ex As Exception
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Reads Environment.SystemDirectory once and keeps it in a Static local for later calls.
   ''' </summary>
   Private Function GetSystemDir() As String
      Try
         Static SysDir As String = ""

         If SysDir = "" Then SysDir = Environment.SystemDirectory

         Return SysDir
      Catch ex As Exception
         Return ""
      End Try
   End Function

   ''' <summary>
   ''' Derives the drive root from the system directory by cutting after the first backslash:
   ''' "C:\Windows\System32" gives "C:\". The result is cached like GetSystemDir's.
   ''' </summary>
   Private Function GetSystemDrive() As String
      Try
         Static SysDrive As String = ""

         If SysDrive = "" Then
            SysDrive = GetSystemDir()
            SysDrive = SysDrive.Substring(0, SysDrive.IndexOf("\") + 1)
         End If

         Return SysDrive

      Catch ex As Exception
         Return ""
      End Try
   End Function

   ' Determines if RootSubdirName is same as root subdir in DirName.
   Private Function RootSubdir(ByVal DirName As String, ByVal RootSubdirName As String) As Boolean
      ' Empty arguments cannot match. The test is a case-insensitive prefix match of drive part
      ' plus name: "D:\$Recycle.Bin\S-1" with "$Recycle.Bin" builds "D:\$Recycle.Bin" and matches,
      ' while "D:\data\Recycler" passes the IndexOf check but fails the prefix comparison. Being a
      ' prefix test, "D:\RecyclerOld" also matches.
      If DirName = "" OrElse RootSubdirName = "" Then Return False

      ' Early exit when the name does not occur anywhere in the path.
      If DirName.ToLower.IndexOf(RootSubdirName.ToLower) = -1 Then Return False

      Dim p As Integer = DirName.IndexOf("\")
      ' A path starting with a backslash has no drive part and is rejected. With no backslash at
      ' all p is -1, the drive part becomes empty and the name is compared with the start of
      ' DirName itself.
      If p = 0 Then Return False

      Dim RootSubdirFQName As String = DirName.Substring(0, p + 1) & RootSubdirName
      If DirName.Length < RootSubdirFQName.Length Then Return False

      Return (RootSubdirFQName.ToLower = DirName.Substring(0, RootSubdirFQName.Length).ToLower)

   End Function

   ''' <summary>
   ''' Maps a numeric code to a message; -2 returns VB's current Err.Description, -1 a fixed
   ''' connection message, and codes not listed give "Unknown error".
   ''' </summary>
   Private Function ShellExecError(ByVal rc As Long) As String
      Dim strError As String = ""

      Select Case rc
         Case -2
            strError = Err.Description
         Case -1
            strError = "Failed to connect"
         Case SE_ERR_FNF     'File not Found
            strError = "File not found"
         Case SE_ERR_PNF     'Path not found
            strError = "Path not found"
         Case SE_ERR_ACCESSDENIED
            strError = "Access denied"
         Case SE_ERR_OOM
            strError = "Out of memory"
         Case SE_ERR_DLLNOTFOUND
            strError = "DLL not found"
         Case SE_ERR_SHARE
            strError = "A sharing violation occurred"
         Case SE_ERR_ASSOCINCOMPLETE
            strError = "Incomplete or invalid file association"
         Case SE_ERR_DDETIMEOUT
            strError = "DDE Time out"
         Case SE_ERR_DDEFAIL
            strError = "DDE transaction failed"
         Case SE_ERR_DDEBUSY
            strError = "DDE busy"
         Case SE_ERR_NOASSOC
            strError = "No association for file extension"
         Case ERROR_BAD_FORMAT
            strError = "Invalid EXE file or error in EXE image"
         Case Else
            strError = "Unknown error"
      End Select

      Return strError
   End Function

   Friend Function GetLastShellExecError() As String
      Return _lastSEError
   End Function

   ''' <summary>
   ''' Raises window Handle and, when the helper program from ActivateApp exists, runs it hidden
   ''' with the form title and "M2F_FO": once waiting for it to exit, then again without waiting
   ''' after reactivating MainScreen. On the first call (or after Reset) _Activated is False, so the
   ''' method sets it and calls itself once; the nested call does not recurse. That first call
   ''' therefore starts the helper four times, later calls twice.
   ''' </summary>
   Friend Sub ActivateForm(ByVal Handle As Integer, ByVal FormTitle As String, Optional ByVal Reset As Boolean = False)
      If Reset Then _Activated = False
      MainScreen.Logger.MethodTrace("ActivateForm", True)
      MainScreen.Logger.Value("Handle", Handle.ToString)
      SetFGWindow(Handle)
      BringToTop(Handle)

      If FileIO.FileSystem.FileExists(ActivateApp) Then
         ' put quotes (Ascii=34) around FormTitle when it contains a space
         Dim Arg1 As String = Trim(FormTitle)
         ' For example, My Form becomes "My Form",M2F_FO, so the helper sees the title as one
         ' argument.
         If InStr(Arg1, " ") > 0 Then Arg1 = Chr(34) & Arg1 & Chr(34)
         Arg1 += ",M2F_FO"

         Dim ShellArg As String = ActivateApp() & " " & Arg1

         MainScreen.Logger.Value("ShellArg", ShellArg)
         ' Wait = True with Timeout -1 blocks this thread until the helper exits, so its work is
         ' done before the code below runs.
         MyShell(ShellArg, AppWinStyle.Hide, True, -1)

         System.Windows.Forms.Application.DoEvents()

         ' The flag is set before recursing so the nested call falls through to the activation
         ' steps instead of recursing again.
         If _Activated = False Then
            _Activated = True
            MainScreen.Logger.Log("ActivateForm wordt opnieuw aangeroepen dus recursief! (alleen de eerste keer)")
            ActivateForm(Handle, FormTitle)
         End If

         MainScreen.Logger.Log("Voor Activate in ActivateForm")
         ' Activates this application's main form and its window before the second helper run;
         ' that run does not wait, so the window calls below follow at once.
         MainScreen.Activate()
         SetActiveWnd(MainScreen.Handle)
         MainScreen.Logger.Log("Na Activate in ActivateForm")
         MyShell(ShellArg, AppWinStyle.Hide, False, -1)

         ' The target window is raised again last, in reverse order of the opening calls.
         BringToTop(Handle)
         SetFGWindow(Handle)

      End If

      MainScreen.Logger.MethodTrace("ActivateForm", False)
   End Sub

   ''' <summary>
   ''' Builds the helper path once and caches it in a Static local: the application directory up to
   ''' and including its last backslash, plus "dll\ActivateM2F.exe". With application directory
   ''' "C:\Prog\App\bin" the result is "C:\Prog\App\dll\ActivateM2F.exe".
   ''' </summary>
   Private Function ActivateApp() As String
      Static ActivateAppName As String = ""

      If ActivateAppName = "" Then
         ActivateAppName = My.Application.Info.DirectoryPath
         If ActivateAppName.EndsWith("\") Then ActivateAppName.Remove(ActivateAppName.Length - 1)
         ActivateAppName = ActivateAppName.Remove(ActivateAppName.LastIndexOf("\") + 1) & "dll\ActivateM2F.exe"
      End If

      Return ActivateAppName
   End Function

   ''' <summary>
   ''' Starts FullName through the shell, so documents open in their associated program. A non-empty
   ''' argument string is wrapped in one pair of quotes and reaches the program as a single
   ''' argument, spaces included. An empty FullName returns False; a start failure shows a message
   ''' box with the error and path and returns False. Disposing the Process object releases its
   ''' handle; the started program keeps running.
   ''' </summary>
   Friend Function ShellExec(ByVal FullName As String, Optional ByVal fnArguments As String = "") As Boolean
      Dim prc As New Process

      If FullName = "" Then Return False

      Try
         prc.StartInfo.FileName = FullName
         If Not fnArguments = "" Then
            prc.StartInfo.Arguments = Chr(34) & fnArguments & Chr(34)
         End If
         prc.StartInfo.UseShellExecute = True
         prc.Start()
         Application.DoEvents()
         prc.Dispose()
         prc = Nothing
         Return True
      Catch ex As Exception
         MessageBox.Show(ex.Message & ControlChars.CrLf & FullName, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Wraps VB's Shell, which returns the new process id, or 0 when Wait is True and the program
   ''' ends within Timeout. Any exception is logged with the command line and turned into -1, so
   ''' callers such as ActivateForm continue.
   ''' </summary>
   Friend Function MyShell(ByVal PathName As String, Optional ByVal Style As AppWinStyle = AppWinStyle.MinimizedFocus, Optional ByVal Wait As Boolean = False, Optional ByVal Timeout As Integer = -1) As Integer
      Try
         Return Shell(PathName, Style, Wait, Timeout)
      Catch ex As Exception
         MainScreen.Logger.Error_("MyShell", ex.Message)
         MainScreen.Logger.Value("PathName", PathName)
         Return -1
      End Try
   End Function

   ''' <summary>
   ''' Turns a compact timestamp whose first 14 characters hold year (4 digits), month, day, hour,
   ''' minute and second (2 each) into text in the current culture using strFormat; "G" gives short
   ''' date plus long time. Characters after the 14th are ignored. Empty input returns MsgUnknown,
   ''' shorter input MsgUnknown with " #1#", and a value CDate cannot parse keeps the preset
   ''' MsgUnknown with " #e#".
   ''' </summary>
   Friend Function RegionalDate(ByVal strDateTime As String, Optional ByVal strFormat As String = "G") As String
      Dim V_Date As String = My.Resources.MsgUnknown & " #e#"
      Dim DateTimeRegional As String

      Try
         If strDateTime = "" Then Return My.Resources.MsgUnknown

         If strDateTime.Length < 14 Then Return My.Resources.MsgUnknown & " #1#"

         ' Inserts separators to form a yyyy-MM-dd HH:mm:ss string for CDate.
         DateTimeRegional = strDateTime.Substring(0, 4) & "-" & strDateTime.Substring(4, 2) & "-" & strDateTime.Substring(6, 2) & " " _
                            & strDateTime.Substring(8, 2) & ":" & strDateTime.Substring(10, 2) & ":" & strDateTime.Substring(12, 2)
         V_Date = CDate(DateTimeRegional).ToString(strFormat, System.Globalization.CultureInfo.CurrentCulture)

      Catch ex As Exception
         MainScreen.Logger.Error_("RegionalDate", ex.Message)
      End Try
      Return V_Date
   End Function

   ''' <summary>
   ''' Converts an identifier that starts with a date and a time into one string: year, month and
   ''' day followed by the time. The date ends at the first space and the time at the next space;
   ''' dashes, spaces and dots are removed from the time. For text laid out as "dd-mm-yyyy hh.mm.ss
   ''' ..." the dash at index 2 selects day-first and the result is yyyymmdd followed by hhmmss.
   ''' Strings under 19 characters, without an inner space, or with another layout return "".
   ''' </summary>
   Friend Function MailID2DateTime(ByVal M_ID As String) As String
      Dim DateStr, TimeStr As String
      Dim Yr, Mth, Dy As String
      Dim LkI As Integer

      Try
         If M_ID.Length < 19 Then
            Return ""
         End If

         ' Kijk in M_ID string waar eerste spatie staat.
         LkI = M_ID.IndexOf(" ")
         ' LkI of 0 means a leading space and -1 no space; neither leaves a date part.
         If LkI <= 0 Then
            Return ""
         End If

         DateStr = M_ID.Substring(0, LkI)
         TimeStr = M_ID.Substring(LkI + 1)

         ' Kijk voorbij de tijd aan of er een tweede spatie volgt, en negeer dan deze string
         LkI = TimeStr.IndexOf(" ")
         If LkI > 0 Then
            TimeStr = TimeStr.Substring(0, LkI)
         End If

         ' Verwijder elk streepje en punt in TimeStr
         TimeStr = TimeStr.Replace("-", "").Replace(" ", "").Replace(".", "")

         ' The separator is searched as dash, then dot, then slash; only the index of the first
         ' kind found decides the layout.
         LkI = DateStr.IndexOf("-")
         If LkI = -1 Then LkI = DateStr.IndexOf(".")
         If LkI = -1 Then LkI = DateStr.IndexOf("/")

         Select Case LkI
            Case 2  ' Verwacht hier dd-mm-yyyy formaat.
               Dy = DateStr.Substring(0, 2)
               Mth = DateStr.Substring(3, 2)
               Yr = DateStr.Substring(6, 4)
            ' Year-first layout: day and month are read at fixed offsets 8 and 5, so the date must
            ' use two-digit fields.
            Case 4  ' YYYY-MM-DD format
               Dy = DateStr.Substring(8, 2)
               Mth = DateStr.Substring(5, 2)
               Yr = DateStr.Substring(0, 4)
            Case Else
               Return ""
         End Select
         Return Yr & Mth & Dy & TimeStr

      Catch ex As Exception
         MainScreen.Logger.Error_("MailID2DateTime", ex.Message)
         Return ""
      End Try
   End Function

   ''' <summary>
   ''' Normalises a directory string: strips a leading "Computer\" label, converts Mono-style
   ''' slashes, turns a lone drive letter into its root, collapses doubled backslashes except a
   ''' leading UNC pair, and adds or removes the trailing backslash by EndingBackSlash. Empty input
   ''' returns "".
   ''' </summary>
   Friend Function GetDir(ByVal Input As String, Optional ByVal EndingBackSlash As Boolean = True) As String
      Dim Dir As String = Input

      If Dir = "" Then Return ""

      ' Under Mono paths use "/" and the root drive is "/": "Computer\/\home\a", "/\home\a",
      ' "\home\/a" and "/home/a" all become "\home\a" (MONO_IOMAP reads backslashes).
      If Dir.StartsWith("Computer\/") Then Dir = Dir.Substring("Computer\".Length)
      If Dir.Contains("/") AndAlso Dir.Length > 1 Then Dir = Dir.Replace("/\", "/").Replace("\/", "/").Replace("/", "\")

      ' Als alleen de schijfletter is ingevuld, dan wordt de root van die schijf teruggegeven.
      If Dir.Length = 1 Then
         ' Under Mono the root drive is "/" itself.
         If Dir = "\" Then Return "" Else Return If(Dir = "/", Dir, Dir & ":\")
      End If

      ' Een kort pad zonder backslash krijgt een backslash achteraan.
      If Dir.Length <= 3 Then
         ' Paths of up to three characters return here before the trailing-backslash step: "C:"
         ' becomes "C:\", and "C:\" is returned unchanged even when EndingBackSlash is False.
         If Not Dir.Contains("\") Then
            Return Dir & "\"
         Else
            Return Dir
         End If
      End If

      ' Strips a plain "Computer\" prefix, so "Computer\D:\Data" becomes "D:\Data".
      If Dir.Length >= "Computer\".Length Then
         If Dir.StartsWith("Computer\") Then
            Dir = Dir.Substring("Computer\".Length)
         End If
      End If

      ' Er mogen geen dubbele backslashes voorkomen.
      ' Behalve als het begint met twee dubbele back slashes
      If Left(Dir, 2) = "\\" Then
         ' Keeps the leading UNC pair: "\\srv\\share" becomes "\\srv\share".
         Dir = "\\" & Dir.Substring(2).Replace("\\", "\")
      Else
         Dir = Dir.Replace("\\", "\")
      End If

      If Dir = "" Then Return ""

      ' Als EndingBackSlash True, dan moet er een backslash achteraan Dir
      If EndingBackSlash Then
         ' One trailing backslash is added or removed: "D:\Data" becomes "D:\Data\" when
         ' EndingBackSlash is True, and "D:\Data\" becomes "D:\Data" when it is False.
         If Dir.Substring(Dir.Length - 1, 1) <> "\"c Then Dir &= "\"
      Else
         If Dir.Substring(Dir.Length - 1, 1) = "\"c Then Dir = Dir.Substring(0, Dir.Length - 1)
      End If

      Return Dir

   End Function

   ''' <summary>
   ''' Appends a backslash to PathName in place unless it already ends with one; an empty string is
   ''' left empty.
   ''' </summary>
   Friend Sub FixName(ByRef PathName As String)
      If PathName.Length = 0 Then Exit Sub

      If Not PathName.Substring(PathName.Length - 1, 1) = "\" Then PathName &= "\"
   End Sub

   ''' <summary>
   ''' Formats the assembly version as major.minor.build; the revision number is dropped.
   ''' </summary>
   Friend Function GetVersion() As String
      Dim Ver As Version

      Ver = My.Application.Info.Version

      Dim VerNr As String = Ver.Major.ToString & "." & Ver.Minor.ToString & "." & Ver.Build.ToString

      Return VerNr
   End Function

   ''' <summary>
   ''' Chooses a support page by the first two letters of the UI culture name (nl, de, fr), with the
   ''' English page for others. If the name has fewer than two characters, as with the invariant
   ''' culture, Substring throws, the error is logged and "" is returned.
   ''' </summary>
   Friend Function SupportSite() As String
      Dim CultureName2 As String

      Try
         CultureName2 = System.Threading.Thread.CurrentThread.CurrentUICulture.Name.Substring(0, 2)

         Select Case CultureName2
            Case "nl"   ' Dutch
               Return "www.product-support.example/NL/Nederlands.html"
            Case "de"   ' German
               Return "www.product-support.example/DE/Deutsch.html"
            Case "fr"   ' French
               Return "www.product-support.example/FR/Francaise.html"
            Case Else   ' English
               Return "www.product-support.example/EN/English.html"
         End Select

      Catch ex As Exception
         MainScreen.Logger.Error_("SupportSite", ex.Message)
      End Try

      Return ""
   End Function

   ''' <summary>
   ''' Returns the target path of an existing file ending in ".lnk" (case-insensitive), or ""
   ''' otherwise. It uses the late-bound WScript.Shell COM object: CreateShortcut on an existing
   ''' path loads that shortcut without writing it, and TargetPath holds its target. Errors are
   ''' logged and give ""; both COM references are dropped in Finally.
   ''' </summary>
   Friend Function ResolveShortcut(ByVal ShortcutFullName As String) As String
      Dim Str As String
      Dim oShell As Object
      Dim oLink As Object

      If Not FileIO.FileSystem.FileExists(ShortcutFullName) Then Return ""

      If Not LCase(Right(ShortcutFullName, 4)) Like ".lnk" Then Return ""

      Try
         oShell = CreateObject("WScript.Shell")
         oLink = oShell.CreateShortcut(ShortcutFullName)
         System.Windows.Forms.Application.DoEvents()
         Str = oLink.TargetPath

         Return Str
      Catch ex As Exception
         MainScreen.Logger.Error_("ResolveShortcut", ex.Message)
         MainScreen.Logger.Value("ShortcutFullName", ShortcutFullName)
         Return ""
      Finally
         oLink = Nothing
         oShell = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Shortens a directory for display to about MaxChars by keeping its head (the "\\" of a UNC
   ''' path, a root such as "C:\", or the text before the first backslash) and as many trailing
   ''' folders as fit, with "..." marking the cut. With MaxChars 20, "C:\aaaa\bbbb\cccc\dddd\" (23
   ''' characters) gives "C:\...\bbbb\cccc\dddd\", 22 characters, since the marker is not counted.
   ''' Exceptions are logged and return the original PathName.
   ''' </summary>
   Friend Function ShortenedName(ByVal PathName As String, Optional ByVal MaxChars As Integer = 38) As String
      ' GetDir adds a trailing backslash, so the split below ends with an empty element that the
      ' loop skips.
      Dim Dir As String = GetDir(PathName)

      Try
         If Dir = "" Then Return ""

         If Dir.Length <= MaxChars Then Return Dir

         Dim HeadChars As Integer
         Dim Root As String

         ' Determine UNC and root
         If Dir.Substring(0, 2) = "\\" Then
            HeadChars = 2
            Root = Dir.Substring(2)
         ElseIf Dir.Substring(1, 2) = ":\" Then
            HeadChars = 3
            Root = Dir.Substring(3)
         ElseIf Dir.IndexOf("\") > 0 Then
            HeadChars = Dir.IndexOf("\")
            Root = Dir.Substring(Dir.IndexOf("\"))
         Else
            Return Dir.Substring(0, MaxChars) & ".."
         End If

         Dim s() As String = Dir.Substring(HeadChars).Split("\".ToCharArray)

         If s.Length = 0 Then
            Return Dir.Substring(43) & ".."
         End If

         Dim Rest As String = ""

         ' Folders are added from the last one backwards until an addition passes MaxChars.
         For i As Integer = s.Length - 1 To 0 Step -1
            If s(i) = "" Then Continue For
            Rest = s(i) & "\" & Rest
            ' When the limit is passed and Rest holds at least two folders, the oldest one is
            ' dropped. With a single folder the cut falls inside it: if Rest is longer than
            ' MaxChars plus HeadChars its tail is kept after "...", otherwise its first MaxChars
            ' minus HeadChars characters after "...\".
            If Rest.Length + HeadChars > MaxChars Then
               ' Rest is too long, so valid length is one less then current Rest length
               ' Further dirs in this array are longer names, so drop 'm  too.
               If Rest.IndexOf("\") < Rest.LastIndexOf("\") Then
                  ' Make sure the rest at least contains two \ elements
                  Return Dir.Substring(0, HeadChars) & "...\" & Rest.Substring(Rest.IndexOf("\") + 1)
               ElseIf MaxChars + HeadChars < Rest.Length Then
                  Return Dir.Substring(0, HeadChars) & "..." & Rest.Substring(Rest.Length - MaxChars - HeadChars)
               Else
                  Return Dir.Substring(0, HeadChars) & "...\" & Rest.Substring(0, MaxChars - HeadChars)
               End If
            End If
         Next

         ' Reached when no addition passed the limit; head and rebuilt folders are joined again.
         Return Dir.Substring(0, HeadChars) & Rest
      Catch ex As Exception
         MainScreen.Logger.Error_("ShortName", ex.Message)
      End Try

      Return PathName
   End Function

   ''' <summary>
   ''' Scrolls a control's vertical scroll bar to the top. SetScrollPos moves the bar's thumb, so a
   ''' WM_VSCROLL with SB_THUMBPOSITION and position 0 in the high word of wParam is posted to make
   ''' the control move its content as well. A control already at 0 is left alone; failures are
   ''' logged.
   ''' </summary>
   Friend Sub ScrollToTop(ByVal CtrlHandle As IntPtr)
      Dim PosV As Integer
      Const SBV_VERT As Integer = 1
      Const WM_HSCROLL As Integer = &H114
      Const WM_VSCROLL As Integer = &H115
      Const SB_THUMBPOSITION As Integer = 4
      Const SB_ENDSCROLL As Integer = 8

      Try
         PosV = GetScrollPos(CtrlHandle, SBV_VERT)

         If PosV = 0 Then Exit Sub

         ' Set position
         If SetScrollPos(CtrlHandle, SBV_VERT, 0, True) <> -1 Then

            ' Send top message
            PostMessageA(CtrlHandle, WM_VSCROLL, SB_THUMBPOSITION, 0)
         Else
            MainScreen.Logger.Error_("ScrollToTop", Runtime.InteropServices.Marshal.GetLastWin32Error().ToString)
         End If
      Catch ex As Exception
         MainScreen.Logger.Error_("ScrollToTop", ex.Message)
      End Try
   End Sub

   ''' <summary>
   ''' Sets the Title summary property of a file through DSOFile after changing its extension to
   ''' "m2f". It clears the read-only flag, captures the last write time as text in DateTimeString,
   ''' deletes any existing file with the new name and moves the file there, then opens, edits and
   ''' saves the properties. MsgFullName receives the new path; failures set ErrMsg and return
   ''' False.
   ''' </summary>
   Friend Function ModifyTitleProp(ByRef MsgFullName As String, ByVal NewTitle As String, ByRef DateTimeString As String, ByRef ErrMsg As String) As Boolean
      Dim oEmlFileInfo As IO.FileInfo = Nothing
      Dim oMsgFileInfo As IO.FileInfo = Nothing
      Dim SummaryProps As DSOFile.SummaryProperties = Nothing
      Dim f As String = ""

      Try
         oEmlFileInfo = New IO.FileInfo(MsgFullName)
         If Not oEmlFileInfo.Exists Then
            ErrMsg = My.Resources.FileNotFound & vbCrLf & oEmlFileInfo.FullName
            Return False
         End If

         oEmlFileInfo.IsReadOnly = False
         ' Captured before the property save changes the file; the current-culture text can be
         ' read back by DateTime.Parse in RenameAndSetMsgDateTime.
         DateTimeString = oEmlFileInfo.LastWriteTime.ToString

         ' For "C:\x\mail.eml" the target is "C:\x\mail.m2f"; a file already named .m2f compares
         ' equal and stays in place, since deleting the target would delete the file itself.
         oMsgFileInfo = New IO.FileInfo(RenameExtension(oEmlFileInfo.FullName, "m2f"))
         If Not String.Equals(oMsgFileInfo.FullName, oEmlFileInfo.FullName, StringComparison.OrdinalIgnoreCase) Then
            If oMsgFileInfo.Exists Then oMsgFileInfo.Delete()
            ' FileInfo.MoveTo updates the object to the new path, so the code below opens and
            ' reports the renamed file.
            oEmlFileInfo.MoveTo(oMsgFileInfo.FullName)
         End If
         ' f records how far the method got; its letters go into the log entry if an exception
         ' occurs.
         f &= "a"

         oMsgFileInfo = Nothing
         f &= "b"

         f &= "c"
         ' Opens for read/write, falling back to read-only when the file cannot be written.
         PropReader.Open(oEmlFileInfo.FullName, False, DSOFile.dsoFileOpenOptions.dsoOptionOpenReadOnlyIfNoWriteAccess)
         f &= "d"

         ' Verkrijg de summary property lijst
         If PropReader() IsNot Nothing Then SummaryProps = PropReader().SummaryProperties
         f &= "e"

         If SummaryProps Is Nothing Then
            ErrMsg = "No Document properties found in:" & vbCrLf & oEmlFileInfo.FullName
            Return False
         End If

         ' Pas de titel aan
         SummaryProps.Title = NewTitle
         f &= "f"

         ' Writes the changed properties into the file before the Finally block closes the reader.
         PropReader.Save()
         f &= "g"

         ' Herlees Props
         oEmlFileInfo.Refresh()
         f &= "h"

         ' Stel de out-parameter in op de nieuwe bestandsnaam
         MsgFullName = oEmlFileInfo.FullName
         f &= "i"

         Return True

      Catch ex As Exception
         MainScreen.Logger.Error_("ModifyTitleProp [f=" & f & "]", ex.Message)
         ErrMsg = "[Modify title] " & ex.Message
         Return False
      Finally
         If SummaryProps IsNot Nothing Then SummaryProps = Nothing
         ' The shared reader is closed without saving on every exit path, so the next
         ' ModifyTitleProp or ReadCustomProp call can open another file.
         If PropReader() IsNot Nothing Then PropReader.Close(False)
         oEmlFileInfo = Nothing
         oMsgFileInfo = Nothing
         GC.Collect()
      End Try

   End Function

   ''' <summary>
   ''' Returns the text of custom property PropName from FullName, read through the shared DSOFile
   ''' reader. Problems come back as text wrapped in "&lt;|" and "|&gt;" instead of exceptions, so
   ''' callers must test for that marker. MaxLen 0 returns the whole value; a positive MaxLen
   ''' returns the first MaxLen characters with CR and LF removed and trimmed, and a value shorter
   ''' than MaxLen makes Substring throw, giving the marker form of its message.
   ''' </summary>
   Friend Function ReadCustomProp(ByVal FullName As String, ByVal PropName As String, Optional MaxLen As Integer = 0) As String
      Dim oMsgFileInfo As IO.FileInfo = Nothing
      Dim CustProps As DSOFile.CustomProperties

      Try
         oMsgFileInfo = New IO.FileInfo(FullName)
         If Not oMsgFileInfo.Exists Then Return "<|file not found|>"

         ' Clears the file's read-only flag as a side effect, even though this method only reads.
         oMsgFileInfo.IsReadOnly = False

         PropReader.Open(oMsgFileInfo.FullName, False, DSOFile.dsoFileOpenOptions.dsoOptionOpenReadOnlyIfNoWriteAccess)
         If PropReader() Is Nothing Then Return "<|PropReader Is Nothing|>"

         CustProps = PropReader.CustomProperties
         If CustProps Is Nothing Then Return "<|CustProps Is Nothing|>"

         If MaxLen = 0 Then Return CustProps.Item(PropName).Value.ToString

         Return CustProps.Item(PropName).Value.ToString.Substring(0, MaxLen).Replace(vbLf, "").Replace(vbCr, "").Trim

      Catch ex As Exception
         Return "<|" & ex.Message & "|>"
      Finally
         CustProps = Nothing
         ' The reader is closed without saving on every exit, including the early marker returns,
         ' keeping it free for the next call.
         If PropReader() IsNot Nothing Then PropReader.Close(False)
         oMsgFileInfo = Nothing
         GC.Collect()
      End Try

   End Function

   ''' <summary>
   ''' Reports whether Item finds PropName, treating a throw from the lookup as absence.
   ''' </summary>
   Private Function CustPropExists(CustProps As DSOFile.CustomProperties, PropName As String) As Boolean
      Dim Value As String

      Try
         Value = CustProps.Item(PropName).ToString
         Return True
      Catch ex As Exception
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Moves MsgFullName to NewFullName with its extension changed to "m2f" (NewFullName is
   ''' updated), sets creation, last write and last access times to the parsed DateTimeString, and
   ''' marks the file read-only. A missing file or empty DateTimeString is logged and returns False
   ''' before anything changes. The string is parsed only after the move, so an unparsable value
   ''' leaves the file renamed but returns False.
   ''' </summary>
   Friend Function RenameAndSetMsgDateTime(ByRef MsgFullName As String, ByRef NewFullName As String, ByVal DateTimeString As String) As Boolean
      Dim oEmlFileInfo As IO.FileInfo = Nothing

      Try
         oEmlFileInfo = New IO.FileInfo(MsgFullName)
         If Not oEmlFileInfo.Exists Then
            MainScreen.Logger.Error_("RenameAndSetMsgDateTime", "File not found: " & oEmlFileInfo.FullName)
            Return False
         End If

         If DateTimeString = "" Then
            MainScreen.Logger.Error_("RenameAndSetMsgDateTime", "No datetime string given")
            Return False
         End If

         oEmlFileInfo.IsReadOnly = False
         NewFullName = RenameExtension(NewFullName, "m2f")
         MainScreen.Logger.Value("Old filename", MsgFullName)
         MainScreen.Logger.Value("New filename", NewFullName)
         oEmlFileInfo.MoveTo(NewFullName)
         Dim dt As DateTime = DateTime.Parse(DateTimeString)
         oEmlFileInfo.CreationTime = dt
         oEmlFileInfo.LastWriteTime = dt
         oEmlFileInfo.LastAccessTime = dt

         oEmlFileInfo.IsReadOnly = True
         oEmlFileInfo.Refresh()

         Return True
      Catch ex As Exception
         MainScreen.Logger.Error_("RenameAndSetMsgDateTime", ex.Message)
         Return False
      Finally
         oEmlFileInfo = Nothing
         GC.Collect()
      End Try
   End Function

   ''' <summary>
   ''' Builds a proposed full name: directory, cleaned NewTitle, then the part of the old name from
   ''' " Ref " (when DBRef is given and found) or from the first "[". With DBRef empty, "C:\x\Old
   ''' subject [abc].m2f" and title "New " give "C:\x\New [abc].m2f"; the old text before "[" is
   ''' replaced and no space is added. CheckLength fits the result to MaxFileLength; errors return
   ''' "" with ErrMsg set.
   ''' </summary>
   Friend Function GetProposedName(ByVal MsgFullName As String, ByVal NewTitle As String, ByVal TitleLength As Integer, ByVal DBRef As String, ByRef ErrMsg As String) As String
      Dim oEmlFileInfo As IO.FileInfo = Nothing
      Dim Confirmed As String = ""
      Dim Pos As Integer
      Dim Ref As String

      Try
         ErrMsg = ""
         oEmlFileInfo = New IO.FileInfo(MsgFullName)
         If Not oEmlFileInfo.Exists Then
            ErrMsg = "File not found: " & oEmlFileInfo.FullName
            Return ""
         End If

         NewTitle = CheckFilenameTitle(NewTitle)

         Pos = 0
         Ref = ""
         If DBRef = "" Then
            ' Zoek naar eerste '['
            Pos = oEmlFileInfo.Name.IndexOf("[")
         Else
            ' Zoek ofwel eerste verwijzing of eerste '['
            Pos = oEmlFileInfo.Name.IndexOf(" Ref ")
            If Pos <= 0 Then Pos = oEmlFileInfo.Name.IndexOf("[")
         End If
         ' Position 0 is rejected as well as -1, so a name needs title text before the marker.
         If Pos <= 0 Then
            ErrMsg = "Unexpected filename: " & oEmlFileInfo.Name
            Return ""
         End If

         Dim p As Integer = 0
         If DBRef = "" Then
            p = oEmlFileInfo.Name.IndexOf("[")
            If p > 0 Then
               Confirmed = CheckLength(GetDir(oEmlFileInfo.DirectoryName), oEmlFileInfo.Name.Substring(p), NewTitle)
            Else
               ErrMsg = "No '[' found in " & oEmlFileInfo.Name
               Return ""
            End If
         Else
            ' Zoek eerste verwijzing
            p = oEmlFileInfo.Name.IndexOf(" Ref ")
            ' Ref is the text between " Ref " and DBRef. With "Subj Ref A1 B2 [x].m2f" and DBRef
            ' "B2", Ref is "A1 " and the remainder is " Ref A1 B2 [x].m2f", the whole tail from "
            ' Ref ". If DBRef does not occur there, IndexOf gives -1, Substring throws, and the
            ' method returns "" with an "(Exception)" message.
            If p > 0 Then
               Ref = oEmlFileInfo.Name.Substring(p + " Ref ".Length)

               p = Ref.IndexOf(DBRef)
               If p = 0 Then
                  Ref = ""
               Else
                  Ref = Ref.Substring(0, p)
               End If
               Confirmed = CheckLength(GetDir(oEmlFileInfo.DirectoryName), " Ref " & Ref & oEmlFileInfo.Name.Substring(Pos + " Ref ".Length + Ref.Length), NewTitle)
            Else
               ' Reached when " Ref " is absent but Pos found a "[", keeping the tail from that
               ' bracket.
               Confirmed = CheckLength(GetDir(oEmlFileInfo.DirectoryName), oEmlFileInfo.Name.Substring(Pos), NewTitle)
            End If
         End If
         Return Confirmed
      Catch ex As Exception
         ErrMsg = "(Exception) " & ex.Message
         Return ""
      Finally
         oEmlFileInfo = Nothing
      End Try
   End Function

   ''' <summary>
   ''' Joins PathName, TitlePart and Remainder and, when the total exceeds MaxFileLength, shortens
   ''' only the title. RestLen leaves one character spare: with a 100-character path, a 20-character
   ''' remainder and a 200-character title (320 in total), RestLen is 255 - 100 - 20 - 1 = 134 and
   ''' the result has 254 characters. When path and remainder leave no room the title is dropped;
   ''' exceptions return the unshortened join.
   ''' </summary>
   Private Function CheckLength(ByVal PathName As String, ByVal Remainder As String, ByVal TitlePart As String) As String
      Dim RestLen As Integer

      Try
         If (PathName & TitlePart & Remainder).Length <= MaxFileLength Then
            Return PathName & TitlePart & Remainder
         End If

         RestLen = MaxFileLength - PathName.Length - Remainder.Length - 1
         If RestLen <= 0 Then
            Return PathName & Remainder
         End If

         Return PathName & TitlePart.Substring(0, RestLen) & Remainder
      Catch ex As Exception
         MainScreen.Logger.Error_("CheckLength", ex.Message)
         Return PathName & TitlePart & Remainder
      End Try
   End Function

   ''' <summary>
   ''' Reports True when FullName cannot be opened. It first clears the read-only flag, so a
   ''' read-only file is not counted as in use. FileMode.Open without an access argument requests
   ''' read/write access, so CanWrite is True whenever the stream opens and the method returns
   ''' False; any exception, including a missing file or a lock held elsewhere, is logged and
   ''' returns True.
   ''' </summary>
   Friend Function FileInUse(ByVal FullName As String) As Boolean
      Dim Allowed As Boolean

      Try
         Allowed = True
         Dim oEmlFileInfo As New IO.FileInfo(FullName)
         oEmlFileInfo.IsReadOnly = False
         oEmlFileInfo = Nothing
         Using f As New IO.FileStream(FullName, IO.FileMode.Open)
            Allowed = f.CanWrite
         End Using

         Return Not Allowed
      Catch ex As Exception
         MainScreen.Logger.Error_("FileInUse", ex.Message)

         Return True
      End Try
   End Function

   ''' <summary>
   ''' Makes a title usable in a file name: quotes, slashes, colon, wildcards, angle brackets, pipe,
   ''' semicolon and tab become spaces, doubled spaces are reduced, and device names followed by a
   ''' dot are altered by FixReservedWords. For example "a:b?c" becomes "a b c". Exceptions return
   ''' an empty title.
   ''' </summary>
   Private Function CheckFilenameTitle(ByVal Title As String) As String
      Dim Value As String

      Try
         Value = Title

         ' Double quotes cannot be used. Also reserved for extension "dotted" names
         Value = Value.Replace("""", Space(1))

         ' Slash chars cannot be used.
         Value = Value.Replace("\", Space(1))
         Value = Value.Replace("/", Space(1))

         ' Colon char cannot be used.
         Value = Value.Replace(":", Space(1))

         ' Wildcard and other stuff not allowed, too:
         Value = Value.Replace("*", Space(1))
         Value = Value.Replace("?", Space(1))
         Value = Value.Replace("<", Space(1))
         Value = Value.Replace(">", Space(1))
         Value = Value.Replace("|", Space(1))

         Value = Value.Replace(";", Space(1))

         Value = Value.Replace(vbTab, Space(1))
         ' Two halving passes: a run of four spaces becomes two and then one, while a run of five
         ' ends as two.
         Value = Value.Replace(Space(2), Space(1))
         Value = Value.Replace(Space(2), Space(1))

         ' Filename alle gereserveerde filenames afwijzen
         Value = FixReservedWords(Value, 0)     ' CLOCK$
         Value = FixReservedWords(Value, 3)     ' CON, PRN, AUX, NUL
         Value = FixReservedWords(Value, 4)     ' COM1 thru COM9 and LPT1 thru LPT9

         Return Value
      Catch ex As Exception
         MainScreen.Logger.Error_("CheckFilenameTitle", ex.Message)
         Return ""
      End Try
   End Function

   ''' <summary>
   ''' Replaces everything after the last dot with Extension: ("report.eml", "m2f") gives
   ''' "report.m2f". With no dot after the first character, a dot and the extension are appended and
   ''' a doubled dot is collapsed, so ("name", ".m2f") also gives "name.m2f". The last dot anywhere
   ''' in the string counts, including one in a folder name of a full path. Exceptions return
   ''' FileName unchanged.
   ''' </summary>
   Friend Function RenameExtension(ByVal FileName As String, ByVal Extension As String) As String
      Try

         ' If either part is empty the two are simply joined, so an empty Extension returns
         ' FileName.
         If FileName = "" Or Extension = "" Then Return FileName & Extension

         ' Extension's first character will be a dot.
         If FileName.LastIndexOf(".") <= 0 Then Return (FileName & "." & Extension).Replace("..", ".")

         Return FileName.Substring(0, FileName.LastIndexOf(".") + 1) & Extension
      Catch ex As Exception
         MainScreen.Logger.Error_("RenameExtension", ex.Message)
         Return FileName
      End Try
   End Function

   ''' <summary>
   ''' Moves SourceFile to TargetFile, deleting an existing target first, and returns whether every
   ''' step succeeded. With DontOverride and an existing target it keeps the target (read-only when
   ''' SetReadOnly), deletes the source instead and returns that deletion's result. Each delete or
   ''' move gets one try plus up to _MaxLoops retries 20 ms apart, then a Retry/Cancel prompt
   ''' repeated until success or Cancel. A target equal to the source ignoring case returns True at
   ''' once.
   ''' </summary>
   Friend Function MyMoveTo(ByRef SourceFile As IO.FileInfo, ByVal TargetFile As String, Optional ByVal SetReadOnly As Boolean = True, Optional ByVal DontOverride As Boolean = False, Optional ByRef UserMessage As Boolean = False) As Boolean
      Dim TargetFTInfo As IO.FileInfo
      Dim Loops As Integer = 0
      Dim success As Boolean
      Dim BackupSuccess As Boolean = True

      Try
         MainScreen.Logger.MethodTrace("MyMoveTo", True)
         MainScreen.Logger.Value("SourceFile", SourceFile.FullName)
         MainScreen.Logger.Value("TargetFile", TargetFile)

         If SourceFile.FullName.ToLower = TargetFile.ToLower Then Return True

         ' Verwijder bestemmingsfile indien aanwezig
         TargetFTInfo = New IO.FileInfo(TargetFile)
         If TargetFTInfo.Exists Then
            If DontOverride Then
               If SetReadOnly Then
                  TargetFTInfo.IsReadOnly = True
               End If

               MainScreen.Logger.Log("Deleting SourceFile...")
               success = TryDelete(SourceFile)
               ' Silent retries: one attempt plus up to _MaxLoops more, 20 ms apart.
               While Not success And Loops < _MaxLoops
                  Loops += 1
                  Threading.Thread.Sleep(20)
                  success = TryDelete(SourceFile)
               End While
               If Not success Then
                  MainScreen.Logger.Error_("TryDelete", "Trying to delete _NOT_succeeded: " & _ErrMsg)
                  ' Brute-Force-Try-Method: op elke manier onthief hij de file
                  While Not success
                     ' The prompt blocks until the user chooses; Retry tries again and Cancel
                     ' leaves success False.
                     If MsgBox(My.Resources.Deleting & SourceFile.Name & My.Resources.NotSuccessful & " " & My.Resources.FileOpened, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton1, My.Application.Info.ProductName) = MsgBoxResult.Cancel Then
                        Exit While
                     End If
                     success = TryDelete(SourceFile)
                  End While
               End If
               BackupSuccess = success
               Return BackupSuccess
            End If

            MainScreen.Logger.Log("Deleting TargetFile...")
            Loops = 0
            success = TryDelete(TargetFTInfo)
            While Not success And Loops < _MaxLoops
               Loops += 1
               Threading.Thread.Sleep(20)
               success = TryDelete(TargetFTInfo)
            End While
            If Not success Then
               MainScreen.Logger.Error_("TryDelete", "Trying to delete _NOT_succeeded: " & _ErrMsg)
               ' Brute-Force-Try-Method: op elke manier onthief hij de file
               While Not success
                  If MsgBox(My.Resources.Deleting & TargetFTInfo.Name & My.Resources.NotSuccessful & " " & My.Resources.FileOpened, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton1, My.Application.Info.ProductName) = MsgBoxResult.Cancel Then
                     Exit While
                  End If
                  success = TryDelete(TargetFTInfo)
               End While
            End If
            ' A failed target delete is recorded but the move is still tried; FileInfo.MoveTo
            ' throws while a file exists at the target.
            If BackupSuccess And Not success Then BackupSuccess = False
         End If

         ' Setting the flag before the move means the moved file arrives read-only.
         If SetReadOnly Then SourceFile.IsReadOnly = True

         MainScreen.Logger.Log("Moving SourceFile to TargetFile...")
         Loops = 0
         ' On success MoveTo points SourceFile at the target path, so the caller's FileInfo then
         ' refers to the moved file.
         success = TryMoveTo(SourceFile, TargetFTInfo.FullName)
         While Not success And Loops < _MaxLoops
            Loops += 1
            Threading.Thread.Sleep(20)
            success = TryMoveTo(SourceFile, TargetFTInfo.FullName)
         End While
         If Not success Then
            MainScreen.Logger.Error_("TryMoveTo", "Trying to move _NOT_succeeded: " & _ErrMsg)

            ' Brute-Force-Try-Method: op elke manier onthief hij de file
            While Not success
               If MsgBox(My.Resources.Moving & SourceFile.Name & My.Resources.NotSuccessful & " " & My.Resources.FileOpened, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton1, My.Application.Info.ProductName) = MsgBoxResult.Cancel Then
                  Exit While
               End If
               success = TryMoveTo(SourceFile, TargetFTInfo.FullName)
            End While
         End If
         If BackupSuccess And Not success Then BackupSuccess = False

         Return BackupSuccess
      Catch ex As Exception
         MainScreen.Logger.Error_("MyMoveTo", ex.Message)
         ' UserMessage works in both directions: the error is shown only when it is True, and it
         ' comes back True if the user chose OK and False for Cancel.
         If UserMessage Then UserMessage = MsgBox(My.Resources.ActionWith & SourceFile.Name & My.Resources.NotSuccessful & " " & My.Resources.ErrorMsg & vbCrLf & ex.Message & vbCrLf & My.Resources.CancelNoMsg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, My.Application.Info.ProductName) = MsgBoxResult.Ok
         Return False
      Finally
         TargetFTInfo = Nothing
         MainScreen.Logger.MethodTrace("MyMoveTo", False)
      End Try

   End Function

   ''' <summary>
   ''' Replaces all attributes with Archive, clearing read-only, hidden and system flags, before
   ''' deleting; any failure stores its message in _ErrMsg and returns False.
   ''' </summary>
   Private Function TryDelete(ByVal FullName As String) As Boolean
      Try
         IO.File.SetAttributes(FullName, IO.FileAttributes.Archive)
         Threading.Thread.Sleep(1)
         IO.File.Delete(FullName)
         Return True
      Catch ex As Exception
         _ErrMsg = ex.Message
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Overload used by MyMoveTo; clears the read-only flag before deleting.
   ''' </summary>
   Private Function TryDelete(ByVal FInfo As IO.FileInfo) As Boolean
      Try
         FInfo.IsReadOnly = False
         Threading.Thread.Sleep(1)
         FInfo.Delete()
         Return True
      Catch ex As Exception
         _ErrMsg = ex.Message
         Return False
      End Try
   End Function

   ''' <summary>
   ''' MoveTo takes the full destination file path; it throws if a file already exists there, and
   ''' the message lands in _ErrMsg.
   ''' </summary>
   Private Function TryMoveTo(ByVal FInfo As IO.FileInfo, ByVal DestinationFolder As String) As Boolean
      Try
         FInfo.MoveTo(DestinationFolder)
         Return True
      Catch ex As Exception
         _ErrMsg = ex.Message
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Alters a title that starts with a reserved device name followed by a dot by replacing that
   ''' dot with "_". ReservedWordsLength selects the check: 0 for "clock$.", 3 for CON, PRN, AUX and
   ''' NUL, and 4 for COM or LPT plus one digit. "CLOCK$.txt" becomes "CLOCK$_txt", "nul.x" becomes
   ''' "nul_x", "LPT1.doc" becomes "LPT1_doc". A name without the dot, such as "CON" alone, is
   ''' returned unchanged. Matching ignores case and keeps the original letters.
   ''' </summary>
   Private Function FixReservedWords(ByVal SubjectString As String, Optional ByVal ReservedWordsLength As Integer = 0) As String
      Dim Value As String = SubjectString
      Dim tstr As String

      If ReservedWordsLength = 0 Then
         If Value.Length >= 7 Then
            ' Check CLOCK$
            If Value.ToLower.StartsWith("clock$.") Then
               tstr = Value
               Value = Value.Substring(0, 6) & "_"
               If tstr.Length > 7 Then Value &= tstr.Substring(7)
            End If
         End If
      Else
         If Value.Length >= (ReservedWordsLength + 1) Then
            ' Mid is 1-based, so position ReservedWordsLength + 1 is the character right after the
            ' name; Like "." without wildcards is a plain comparison.
            If Mid(Value, ReservedWordsLength + 1, 1) Like "." Then
               Select Case Value.ToLower.Substring(0, ReservedWordsLength)
                  Case "con", "prn", "aux", "nul"
                     tstr = Value
                     Value = Value.Substring(0, ReservedWordsLength) & "_"
                     If tstr.Length >= (ReservedWordsLength + 2) Then Value &= Mid(tstr, ReservedWordsLength + 2)
               End Select
            End If

            If ReservedWordsLength = 4 Then
               ' Check COM1 thru COM9 and LPT1 thru LPT9
               Select Case Value.ToLower.Substring(0, 3)
                  Case "com", "lpt"
                     ' Digits 0 to 9 are accepted after COM or LPT, and character 5 must be the
                     ' dot.
                     If Asc(Mid(Value, 4, 1)) >= Asc("0") And Asc(Mid(Value, 4, 1)) <= Asc("9") Then
                        If Len(Value) >= 5 Then
                           If Mid(Value, 5, 1) Like "." Then
                              tstr = Value
                              Value = Value.Substring(0, 4) & "_"
                              If tstr.Length >= 6 Then Value &= Mid(tstr, 6)
                           End If
                        End If
                     End If
               End Select
            End If
         End If
      End If

      Return Value
   End Function

   Friend Function MinVal(ByVal Val1 As Integer, Val2 As Integer) As Integer
      If Val1 <= Val2 Then Return Val1
      Return Val2
   End Function

   ''' <summary>
   ''' Shows a folder picker and returns the chosen path or "". On Windows with major version below
   ''' 6, or once a CFBrowser call has thrown, it uses the FolderBrowserDialog through OldBrowser;
   ''' otherwise it tries CFBrowser and falls back to OldBrowser when CFBrowser's ShowDialog returns
   ''' False, so cancelling the first dialog opens the second. The Static flag Modern, once set by
   ''' an exception, stays set for the rest of the process.
   ''' </summary>
   Friend Function BrowseFolder(ByVal ParentObject As Form, ByVal BrowserObject As FolderBrowserDialog, ByVal InitialPath As String, ByVal DialogCaption As String) As String
      Static Modern As Boolean = False

      Try
         If Environment.OSVersion.Version.Major < 6 Or Modern = True Then
            Return OldBrowser(ParentObject, BrowserObject, InitialPath, DialogCaption)
         End If

         Dim BrDlg As New CFBrowser(ParentObject.Handle, InitialPath, DialogCaption)

         If BrDlg.ShowDialog Then
            Return BrDlg.SelectedPath
         End If

         If Not BrDlg.ErrorMsg = "" Then MainScreen.Logger.Error_("BrowseFolder", BrDlg.ErrorMsg)

         Return OldBrowser(ParentObject, BrowserObject, InitialPath, DialogCaption)

      Catch ex As Exception
         MainScreen.Logger.Error_("BrowseFolder", ex.Message)
         Modern = True

         Return OldBrowser(ParentObject, BrowserObject, InitialPath, DialogCaption)
      End Try

   End Function

   ''' <summary>
   ''' Configures the supplied FolderBrowserDialog with caption, start path and a New Folder button,
   ''' and returns the selection on OK; Cancel or an exception returns "".
   ''' </summary>
   Private Function OldBrowser(ByVal ParentObject As Form, ByVal BrowserObject As FolderBrowserDialog, ByVal InitialPath As String, ByVal DialogCaption As String) As String
      Try
         With BrowserObject
            .Description = DialogCaption
            .SelectedPath = InitialPath
            .ShowNewFolderButton = True

            If .ShowDialog(ParentObject) = System.Windows.Forms.DialogResult.OK Then
               Return .SelectedPath
            End If
         End With
         Return ""
      Catch ex As Exception
         Return ""
      End Try
   End Function


   Public Sub UpdateDriveInfo(ByRef dList As List(Of IO.DriveInfo))
      Try
         If dList.Count = 0 Then Exit Sub
         Dim netProcess As New Process()
         With netProcess.StartInfo
            .FileName = "net"
            .UseShellExecute = False
            .RedirectStandardOutput = True
            .CreateNoWindow = True
         End With

      Catch ex As Exception
      End Try
   End Sub

   ''' <summary>
   ''' Returns the UNC path mapped to a drive letter by running "net use X:" without a window and
   ''' reading its output; the first line starting with "Remote name" gives the text after that
   ''' label, trimmed. Letters outside A to Z in either case throw ArgumentOutOfRangeException, and
   ''' Nothing is returned when no such line appears, as for an unmapped letter or output in another
   ''' language.
   ''' </summary>
   Public Function GetUncSourcePath(ByVal driveLetter As Char) As String

      If String.IsNullOrEmpty(driveLetter) Then
         Throw New ArgumentNullException("driveLetter")
      End If

      If (driveLetter < "a"c OrElse driveLetter > "z") _
         AndAlso (driveLetter < "A"c OrElse driveLetter > "Z") Then
         Throw New ArgumentOutOfRangeException("driveLetter", "driveLetter must be a letter from A to Z")
      End If

      Dim netProcess As New Process()

      With netProcess.StartInfo
         .FileName = "net"
         .Arguments = String.Format("use {0}:", driveLetter)
         .UseShellExecute = False
         .RedirectStandardOutput = True
         .CreateNoWindow = True
      End With


      netProcess.Start()

      ' The output is read to the end before WaitForExit; waiting first could block if the process
      ' fills the redirected pipe.
      Dim result As String = netProcess.StandardOutput.ReadToEnd()

      netProcess.WaitForExit()
      netProcess.Dispose()

      Dim lines() As String = Split(result, vbCrLf)

      For Each line As String In lines
         ' Return the first "remote name" found in the output
         ' We don't know if there are multiple, but if there are, ignore all but
         ' the first.
         If line.StartsWith("Remote name") Then
            Dim unc2 = line.Replace("Remote name", "")
            Return unc2.Trim
         End If
      Next

      ' No "remote name" was found in the command line output, return null
      Return Nothing

   End Function

   ''' <summary>
   ''' Fills DrvUNCPath in dList from WMI: for each Win32_LogicalDisk with DriveType 4 (a network
   ''' drive), its Caption such as "Z:" is matched case-insensitively against the start of each
   ''' entry's DrvName, and the first matching entry of network type receives the ProviderName path.
   ''' An empty list returns at once; an exception is logged and stops the update, leaving entries
   ''' already set.
   ''' </summary>
   Public Sub AddUncPaths(ByRef dList As List(Of MyDriveInfo))
      If dList.Count = 0 Then Exit Sub

      Dim i As Integer
      Dim drvName, uncPath As String
      Dim TopQuery As New System.Management.ObjectQuery("select * from Win32_LogicalDisk")

      Try
         Using searcher As New System.Management.ManagementObjectSearcher(TopQuery)
            For Each LogicalDrive As System.Management.ManagementObject In searcher.Get
               If LogicalDrive("DriveType").ToString = "4" Then
                  drvName = LogicalDrive("Caption").ToString
                  uncPath = LogicalDrive("ProviderName").ToString
                  For i = 0 To dList.Count - 1
                     ' Substring throws when DrvName is shorter than the caption, which ends the
                     ' whole loop through the Catch.
                     If dList(i).DrvName.ToLower.Substring(0, drvName.Length) = drvName.ToLower And dList(i).DrvType = IO.DriveType.Network Then
                        dList(i).DrvUNCPath = uncPath
                        Exit For
                     End If
                  Next
               End If
            Next
         End Using

      Catch ex As Exception
         MainScreen.Logger.Error_("AddUNCPaths", ex.Message)
      End Try
   End Sub

   ''' <summary>
   ''' Returns the shared DSOFile reader, creating it on the first call and after DestroyReaders; if
   ''' creation throws, the error is logged, Nothing is returned and the next call tries again.
   ''' </summary>
   Friend Function PropReader() As DSOFile.OleDocumentProperties
      Try
         If m_PropReader Is Nothing Then
            m_PropReader = New DSOFile.OleDocumentProperties
         End If

         Return m_PropReader
      Catch ex As Exception
         MainScreen.Logger.Error_("PropReader", ex.Message)
         Return Nothing
      End Try
   End Function

   ''' <summary>
   ''' Closes the shared reader without saving and drops it so PropReader builds a new one next
   ''' time; errors are ignored.
   ''' </summary>
   Friend Sub DestroyReaders()
      Try
         If m_PropReader IsNot Nothing Then
            m_PropReader.Close(False)
            m_PropReader = Nothing
         End If
      Catch
      End Try
   End Sub

   ''' <summary>
   ''' Raises a form above other windows by making it topmost, letting messages run so the change
   ''' takes effect, then clearing TopMost in Finally, so the form ends up in front without staying
   ''' topmost.
   ''' </summary>
   Friend Sub PushForm(ByVal theForm As Form)
      Try

         theForm.TopMost = True
         Application.DoEvents()
         MainScreen.Logger.Value("theForm.TopMost", theForm.TopMost.ToString)

      Catch ex As Exception
         MainScreen.Logger.Error_("PushForm", ex.Message)
      Finally
         theForm.TopMost = False
      End Try
   End Sub

   Friend Function MyWindowText() As String
      Return "FileOpen XL"
   End Function


End Module
