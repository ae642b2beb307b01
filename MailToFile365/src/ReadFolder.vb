''' <summary>
''' Counts the entries in a folder through the Win32 FindFirstFileW/FindNextFileW/FindClose calls,
''' reading only as many as a caller-given limit, and reads the OneDrive folder path from the
''' environment. _ReadFolder builds a search pattern from the folder and a filter, opens a find
''' handle, and walks the entries. The entries "." and ".." are skipped, and every other entry is
''' tallied as a file or a directory by its attribute bit. The loop stops once the limit is reached
''' or no entry is left, and the handle is then released. RemoveNulls cuts the name that the
''' fixed-size marshalled buffer returns at its first null character. The find calls share no state
''' between calls except the WIN32_FIND_DATA value that is passed by reference.
''' </summary>
Class ReadFolder
    ''' <summary>
    ''' Holds a 64-bit Win32 time as two 32-bit halves, so that WIN32_FIND_DATA has the same field
    ''' sizes as the native structure.
    ''' </summary>
    Private Structure FILETIME
        Dim dwLowDateTime As Integer
        Dim dwHighDateTime As Integer
    End Structure

    ''' <summary>
    ''' Sequential Unicode layout makes the fields line up with the native WIN32_FIND_DATAW in order
    ''' and size, so the find calls can fill this value in place.
    ''' </summary>
    <Serializable()>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
    Private Structure WIN32_FIND_DATA
        Public dwFileAttributes As System.IO.FileAttributes
        Public ftCreationTime As FILETIME
        Public ftLastAccessTime As FILETIME
        Public ftLastWriteTime As FILETIME
        Public nFileSizeHigh As Int32
        Public nFileSizeLow As Int32
        Public dwReserved0 As Int32
        Public dwReserved1 As Int32
        ''' <summary>
        ''' The 260 matches MAX_PATH below; the marshaller copies the name into a fixed buffer of
        ''' that size, and null padding then follows the name.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=260)>
        Public cFileName As String
        ''' <summary>
        ''' The 14-character buffer holds the short 8.3 form of the name, matching ALTERNATE below.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=14)>
        Public cAlternate As String
    End Structure
    <System.Runtime.InteropServices.DllImport("kernel32",
       CharSet:=System.Runtime.InteropServices.CharSet.Unicode,
       SetLastError:=True)>
    Private Shared Function FindFirstFileW(ByVal lpFileName As String, ByRef lpFindFileData As WIN32_FIND_DATA) As Int32
    End Function

    ''' <summary>
    ''' Returns nonzero while it loads the next entry into lpFindFileData, and zero when no entry is
    ''' left or the call fails.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32",
        CharSet:=System.Runtime.InteropServices.CharSet.Unicode,
        SetLastError:=True)>
    Private Shared Function FindNextFileW(ByVal hFindFile As Int32, ByRef lpFindFileData As WIN32_FIND_DATA) As Int32
    End Function

    ''' <summary>
    ''' Releases the handle returned by FindFirstFileW; _ReadFolder calls it only when that handle
    ''' was valid.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32",
    CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
    Private Shared Function FindClose(ByVal hFindFile As Int32) As Int32
    End Function

    Const FILE_ATTRIBUTE_DIRECTORY As Int32 = 16
    Const MAX_PATH As Int32 = 260
    Const ALTERNATE As Int32 = 14
    Const LB_SETTOPINDEX As Int32 = 407
    Const LB_GETCOUNT As Int32 = 395
    ''' <summary>
    ''' FindFirstFileW returns this value when nothing matches the pattern or the folder cannot be
    ''' read, and _ReadFolder then skips the loop and returns 0.
    ''' </summary>
    Const INVALID_HANDLE_VALUE = -1
    Friend Function getOneDriveFolderPath(Optional ByVal FilesPlusDirsCount As Integer = 3) As String
        Try
            ' A negative count returns the empty string without reading the environment; zero or
            ' more returns the variable, which can be Nothing when it is not set.
            If FilesPlusDirsCount < 0 Then
                Return ""
            End If
            Dim Path As String
            Path = System.Environment.GetEnvironmentVariable("OneDrive")
            LogValue("OneDrive environment variable", Path)
            Return Path
        Catch ex As System.Exception
            Return ""
        End Try
    End Function

    Private _TotalFiles As Integer

    ''' <summary>
    ''' Returns the number of files plus directories found, with "." and ".." not counted. Because
    ''' the Do body runs before the loop test, a limit of 0 still counts the first real entry. Any
    ''' exception is logged and gives 0.
    ''' </summary>
    Private Function _ReadFolder(ByRef FolderName As String, Optional ByVal FileFilter As String = "*", Optional ByVal FilesPlusDirsCount As Integer = 3) As Integer
        Dim ItemCount, DirCount, FileCount As Integer
        Dim RemPath As String
        Dim wfd As New WIN32_FIND_DATA
        Dim error_code, handle As Integer
        FileCount = 0
        DirCount = 0
        ' An empty result here makes the Substring call below throw, and the Catch then returns 0.
        RemPath = GetDir(FolderName, False)
        Try
            LogMethodTrace(NameOf(_ReadFolder))
            LogValue("PATH", RemPath)
            Dim PathwithFilter As String
            PathwithFilter = RemPath
            ' Adds a separator only when one is missing, so "C:\Data" with "*" becomes
            ' "C:\Data\*", and "C:\Data\" becomes "C:\Data\*" too. An empty filter searches for
            ' the path itself.
            If FileFilter <> "" Then
                If PathwithFilter.Substring(PathwithFilter.Length - 1, 1) = "\" Then
                    PathwithFilter = PathwithFilter & FileFilter
                Else
                    PathwithFilter = PathwithFilter & "\" & FileFilter
                End If
            End If
            handle = FindFirstFileW(PathwithFilter, wfd)
            If handle <> INVALID_HANDLE_VALUE Then
                Static Dim starttime As Date = Now
                Dim mfoldername As String
                Dim currentTime As Date = Now
                Do
                    If currentTime.Subtract(starttime).Seconds >= 1 Then
                        starttime = currentTime
                    End If
                    mfoldername = RemoveNulls(wfd.cFileName)
                    If mfoldername <> "." And mfoldername <> ".." Then
                        LogValue("ItemName", mfoldername)
                        ' An entry with the directory bit clear counts as a file, and any other
                        ' entry counts as a directory.
                        If (wfd.dwFileAttributes And System.IO.FileAttributes.Directory) = 0 Then
                            If mfoldername.Contains(":") Then
                                LogError("ItemName contains ':'!!", -8)
                            End If
                            FileCount += 1
                        Else
                            DirCount += 1
                        End If
                    End If
                Loop While FindNextFileW(handle, wfd) <> 0 And FileCount + DirCount < FilesPlusDirsCount   'minimize directory reading
                error_code = FindClose(handle)
            End If
            ItemCount = FileCount + DirCount
            Return ItemCount
        Catch ex As Exception
            LogError(ex)
            Return 0
        Finally
            LogMethodTrace(NameOf(_ReadFolder), False)
        End Try
    End Function
    ''' <summary>
    ''' Position is 1-based. For example, "abc" followed by nulls gives Position 4, and Left(…, 3)
    ''' returns "abc". A string with no null is returned unchanged.
    ''' </summary>
    Private Function RemoveNulls(ByRef OriginalString As String) As String
        Dim Position As Int32
        Position = Microsoft.VisualBasic.InStr(OriginalString, vbNullChar)
        If Position > 0 Then
            Return Microsoft.VisualBasic.Left(OriginalString, Position - 1)
        Else
            Return OriginalString
        End If
    End Function
End Class
