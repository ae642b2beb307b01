''' <summary>
''' Assigning Foldername fills three collections: subfolder names, all file names, and .msg file
''' names. Each is split from pipe-separated lists returned by EF. A value that EF does not
''' recognise as a folder leaves the name empty. The collections are not cleared first, so assigning
''' twice appends to the earlier entries. Each assignment resets FolderDateTime to the fixed default
''' date, which callers can compare against DefaultDateTime.
''' </summary>
Public Class cFolderModel
  Private Structure FILETIME
    Dim dwLowDateTime As System.Int32
    Dim dwHighDateTime As System.Int32
  End Structure

  Const MAX_PATH As Integer = 260  ' Max pathlength
  Const ALTERNATE As Integer = 14  ' 14 for alternate file name
  Const INVALID_HANDLE_VALUE As Integer = -1
  Const MAXDWORD As Double = 4294967295.0#

  Const vbAllFileSpec As String = "*.*"
  Const vbAscDot As Short = 46

  Private cFolderName As String
  Private cFolderDateTime As Date
  Public Files As New Collection
  Public FilteredFiles As New Collection
  Public Folders As New Collection
  Public FileFilter_Renamed As String = vbAllFileSpec  'can be ..........msg

  Public Property Foldername() As String
    Get
      Return cFolderName
    End Get
    Set(ByVal Value As String)
      Dim X() As String
      Dim i As Short

      cFolderDateTime = cDefDate

      If EF.IsAFolder(Value) Then
        X = Split(EF.GetDirectoryList(Value), "|")
        For i = LBound(X) To UBound(X)
          ' Like "" matches only the empty string, so empty pieces from leading, trailing or
          ' doubled separators are skipped.
          If X(i) Like "" Then
            ' win32api sometimes returns empty string as a name
          Else
            Folders.Add(X(i))
          End If
        Next
        X = Split(EF.GetFileList(Value, vbAllFileSpec), "|")
        For i = LBound(X) To UBound(X)
          If X(i) Like "" Then
            ' win32api sometimes returns empty string as a name
          Else
            Files.Add(X(i))
          End If
        Next
        X = Split(EF.GetFileList(Value, "*.msg"), "|")
        For i = LBound(X) To UBound(X)
          If X(i) Like "" Then
            ' win32api sometimes returns empty string as a name
          Else
            FilteredFiles.Add(X(i))
          End If
        Next
        cFolderName = Value
      Else
        cFolderName = ""
      End If
    End Set
  End Property
  Public ReadOnly Property FolderDateTime() As Date
    Get
      Return cFolderDateTime
    End Get
  End Property
  Public ReadOnly Property DefaultDateTime() As Date
    Get
      Return cDefDate
    End Get
  End Property
  ''' <summary>
  ''' Collection indices start at 1, so repeatedly removing item 1 empties it. Errors are ignored,
  ''' and the reference is then dropped.
  ''' </summary>
  Private Sub TerminateFiles()
    On Error Resume Next
    Do Until Files.Count = 0
      Files.Remove(1)
    Loop
    Files = Nothing
  End Sub
  Private Sub TerminateFilteredFiles()
    On Error Resume Next
    Do Until FilteredFiles.Count = 0
      FilteredFiles.Remove(1)
    Loop
    FilteredFiles = Nothing
  End Sub
  Private Sub TerminateFolders()
    On Error Resume Next
    Do Until Folders.Count = 0
      Folders.Remove(1)
    Loop
    Folders = Nothing
  End Sub
  ''' <summary>
  ''' Returns True for any path carrying the Directory attribute. If GetAttr fails, the function
  ''' falls through and returns its default, False.
  ''' </summary>
  Private Function IsSystemFolder(ByRef Foldername As String) As Boolean
    On Error GoTo L0
    Return (GetAttr(Foldername) And FileAttribute.Directory) = FileAttribute.Directory
L0:
  End Function
  ''' <summary>
  ''' Returns True for an existing path without the Directory attribute. A failing GetAttr gives
  ''' False.
  ''' </summary>
  Private Function IsSystemFile(ByRef filename As String) As Boolean
    On Error GoTo L0
    Return (GetAttr(filename) And FileAttribute.Directory) = 0
L0:
  End Function
  ''' <summary>
  ''' Adds a trailing backslash only when one is missing. "C:\Temp" becomes "C:\Temp\", "C:\" stays
  ''' as it is, and an empty string becomes "\".
  ''' </summary>
  Public Function NormalizePath(ByRef sPath As String) As String
    If Right(sPath, 1) <> "\" Then
      NormalizePath = sPath & "\"
    Else
      NormalizePath = sPath
    End If
  End Function
  ''' <summary>
  ''' Fixed default date used as the starting value of FolderDateTime and exposed through
  ''' DefaultDateTime.
  ''' </summary>
  Private Const cDefDate As Date = #1/1/0100 1:00:00 PM#

End Class
