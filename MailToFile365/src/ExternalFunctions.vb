' Provides a file-based bridge between a caller and a MailSave writer. A caller fills the mail
' description properties, directly or through LoadProps, then calls SaveFileAsXml to write them as
' an .m2fxml file beside a .msg or .m2f file, or brackets many saves between StartLegacy and
' StopLegacy so they collect in one legacy file. FindMail drops a request file into a watched
' folder and polls for an answer file that supplies DBRef and MsgFile. Other methods keep
' compressed XML folder listings and index files, set timestamps and attributes, and wrap registry
' and directory access. Most methods return False or an empty string on failure and leave the
' reason in _ErrMsg, which many of them clear first. The single _MailSave field is the shared
' state that ties these calls together.
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml
Imports MailToFile365.EFLibrary
Imports Microsoft.Win32

Public Class ExternalFunctions
	Inherits System.Object

    ''' <summary>
    ''' Text of the last failure, exposed as LastError. It is not a pure failure flag:
    ''' RenameFilenameExtension, WriteFolderDateTime and KillLegacyData can store text here and
    ''' still return True, and TryDelete writes here while its callers carry on.
    ''' </summary>
    Private _ErrMsg As String = String.Empty
    ''' <summary>
    ''' Informational text, exposed as LastMessage. Index2FileList and GetFieldValueList set it when
    ''' the index file is missing, which Index2FileList treats as success rather than as an error.
    ''' </summary>
    Private _LastMsg As String = String.Empty
    ''' <summary>
    ''' Running trace of FindMail's progress (steps, Dir results, loop timestamps), exposed as Flow.
    ''' FindMail resets it at the start of each call. It is also handed to FileFound in the file
    ''' methods, so it can hold text from those calls as well.
    ''' </summary>
    Private _Flow As String = String.Empty

    ''' <summary>
    ''' Shared writer instance. SaveFileAsXml creates a temporary one when none exists and drops it
    ''' again unless a legacy session was running. StartLegacy creates one that lives across calls.
    ''' KillLegacyData and WriteFolderDateTime always set it back to Nothing.
    ''' </summary>
    Private _MailSave As MailSave = Nothing

    ' properties from here
    ' --------------------
    ' Properties from MailToFile
    Dim _MsgFile As String = String.Empty

    ' Generic Properties
    Dim _SaveAsName As String = String.Empty
    ''' <summary>
    ''' FindMail refuses to run while this is empty, and it sends this value in the request file.
    ''' </summary>
    Dim _MailID As String = String.Empty
    Dim _Title As String = String.Empty

    ' Common properties
    Dim _Subject As String = String.Empty
    Dim _From As String = String.Empty
    Dim _To As String = String.Empty
    Dim _CC As String = String.Empty
    Dim _BCC As String = String.Empty
    Dim _MailToFile As String = String.Empty
    ''' <summary>
    ''' FindMail also requires this to be non-empty and passes it to CreateDBXml.
    ''' </summary>
    Dim _InOut As String = String.Empty
    Dim _OutlookVersion As String = String.Empty
    Dim _WindowsVersion As String = String.Empty
    Dim _Attachments As String = String.Empty

    ' Database properties
    Dim _DBRef As String = String.Empty
    Dim _Database As String = String.Empty

    ''' <summary>
    ''' Written as mi_Body after control characters are stripped by RemoveUnwantedControlChars.
    ''' </summary>
    Dim _Body As String = String.Empty
    Dim _Conversation As String = String.Empty

    ''' <summary>
    ''' Milliseconds that FindMail waits after placing the request file and before its first check
    ''' for an answer. It is set as text through SleepInMs.
    ''' </summary>
    Dim _Sleep As Integer = 10

    ' properties from this

    Dim m_UseSearchFunctions As Boolean = True ' pas op: versnellend, maar onhandig

    ''' <summary>
    ''' Read this right after the call that failed, because the next call that runs ResetErr clears
    ''' it.
    ''' </summary>
    Public ReadOnly Property LastError() As String
        Get
            Return _ErrMsg
        End Get
    End Property
    Public ReadOnly Property LastMessage() As String
        Get
            Return _LastMsg
        End Get
    End Property
    ''' <summary>
    ''' True whenever a MailSave instance is held, for example after StartLegacy and also after
    ''' WriteSubdirs. It says nothing about whether a legacy session is active; LegacyRunning does
    ''' that.
    ''' </summary>
    Public ReadOnly Property Check() As Boolean
        Get
            Return Not _MailSave Is Nothing
        End Get
    End Property
    Public ReadOnly Property Flow() As String
        Get
            Return _Flow
        End Get
    End Property

    ''' <summary>
    ''' Clears only the error text; _LastMsg and _Flow are left as they are.
    ''' </summary>
    Public Sub ResetErrorMsg()
        ResetErr()
    End Sub
    ''' <summary>
    ''' Stamps the same value on the creation, last-access and last-write times of one file. Returns
    ''' False with _ErrMsg set when the name is empty, the file is not found or an exception occurs.
    ''' </summary>
    Public Function FileSetDateTime(ByVal FullName As String, ByVal dtDateTime As Date) As Boolean
        Try
            ResetErr()

            If FullName = "" Then
                _ErrMsg = "Geen argument FullName"
                Return False
            End If
            If FileFound(FullName, _Flow) = False Then
                _ErrMsg = "Bestand '" & FullName & "' bestaat niet!"
                Return False
            End If
            Dim fi As New System.IO.FileInfo(FullName)
            ' A read-only flag is cleared while the times are written and then put back, so the
            ' file ends up with its original read-only state.
            Dim mReadOnly As Boolean = fi.IsReadOnly
            If mReadOnly Then fi.IsReadOnly = False
            fi.CreationTime = dtDateTime
            fi.LastAccessTime = dtDateTime
            fi.LastWriteTime = dtDateTime
            If mReadOnly Then fi.IsReadOnly = True
            fi = Nothing

            Return True
        Catch ex As Exception
            _ErrMsg = ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' File.SetAttributes replaces the whole attribute set, so after this call the file has exactly
    ''' ReadOnly and Archive. Any Hidden or System flag it had before is removed.
    ''' </summary>
    Public Function FileSetReadOnly(ByVal FullName As String) As Boolean
        Try
            ResetErr()

            If FullName = "" Then
                _ErrMsg = "Geen FullName argument"
                Return False
            End If
            If FileFound(FullName, _Flow) = False Then
                _ErrMsg = "Bestand '" & FullName & "' niet gevonden"
                Return False
            End If

            File.SetAttributes(FullName, FileAttributes.ReadOnly Or FileAttributes.Archive)

            Return True
        Catch ex As Exception
            _ErrMsg = ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' The Long is cast straight to FileAttributes flags and replaces all existing attributes. For
    ''' example, 1 is ReadOnly, 32 is Archive and 33 is both; 0 sets no flags at all.
    ''' </summary>
    Public Function FileSetAttribute(ByVal FullName As String, ByVal Attribute As Long) As Boolean
        Try
            ResetErr()

            If FullName = "" Then
                _ErrMsg = "Geen FullName argument"
                Return False
            End If
            If FileFound(FullName, _Flow) = False Then
                _ErrMsg = "Bestand '" & FullName & "' niet gevonden"
                Return False
            End If

            File.SetAttributes(FullName, CType(Attribute, FileAttributes))

            Return True
        Catch ex As Exception
            _ErrMsg = ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Changes only the part after the last dot. For example, C:\Mail\a.b.msg with ".m2f" or "m2f"
    ''' becomes C:\Mail\a.b.m2f. Two cases return True without moving anything, with a note left in
    ''' _ErrMsg: the name already ends with NewExtension, or the target already exists.
    ''' </summary>
    Public Function RenameFilenameExtension(ByVal FullName As String, ByVal NewExtension As String) As Boolean
        Try
            ResetErr()

            If FullName = "" Then
                _ErrMsg = "Geen FullName argument"
                Return False
            End If
            ' IndexOf of 0 or less rejects names with no dot and names that start with one, such
            ' as ".config", so there is always a base name before the extension.
            If Path.GetFileName(FullName).IndexOf(".") <= 0 Then
                _ErrMsg = "Geen punt in FullName dus geen extensie"
                Return False
            End If
            ' This is a case-sensitive suffix test on NewExtension exactly as it was passed in. So
            ' ".MSG" against a name ending in ".msg" does not stop here and goes on to the rename
            ' steps.
            If FullName.EndsWith(NewExtension) Then
                _ErrMsg = "Geen actie want '" & FullName & "' heeft reeds de extensie '" & NewExtension & "'"
                Return True
            End If

            Dim nxt As String = NewExtension
            If nxt.StartsWith(".") Then
                nxt = nxt.Substring(1)
            End If
            ' Keeps everything up to and including the last dot, then appends the extension with
            ' any leading dot removed, so the result never has a double dot.
            Dim NewFile As String = FullName.Substring(0, FullName.LastIndexOf(".") + 1) & nxt
            ' If a file with the new name already exists, the original is left untouched and the
            ' call still reports success.
            If FileFound(NewFile, _Flow) Then
                _ErrMsg = "Bestand '" & NewFile & "' bestaat al"
                Return True
            End If

            File.Move(FullName, NewFile)
            ' Success is confirmed by finding the new name after the move, not only by File.Move
            ' returning without an exception.
            If FileFound(NewFile, _Flow) Then
                Return True
            Else
                _ErrMsg = "'MoveFile' functie niet gelukt"
                Return False
            End If

        Catch ex As Exception
            _ErrMsg = ex.Message
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Path of the mail file. SaveFileAsXml builds its .m2fxml and .m2ftmp names from this, and
    ''' writes it as mi_MsgFile. FindMail clears it and fills it from the answer file.
    ''' </summary>
    Public Property pMsgFile() As String
        Get
            Return _MsgFile
        End Get
        Set(ByVal Value As String)
            _MsgFile = Value
        End Set
    End Property

    ''' <summary>
    ''' When it is set and differs from _MsgFile, SaveFileAsXml copies it into _MsgFile. This
    ''' happens after the XML file name has been taken from the original path, so only the
    ''' mi_MsgFile value changes.
    ''' </summary>
    Public Property pSaveAsName() As String
        Get
            Return _SaveAsName
        End Get
        Set(value As String)
            _SaveAsName = value
        End Set
    End Property

    ' Common properties
    Public Property pMailID() As String
        Get
            Return _MailID
        End Get
        Set(ByVal Value As String)
            _MailID = Value
        End Set
    End Property
    Public Property pTitle() As String
        Get
            Return _Title
        End Get
        Set(ByVal Value As String)
            _Title = Value
        End Set
    End Property
    Public Property pSubject() As String
        Get
            Return _Subject
        End Get
        Set(ByVal Value As String)
            _Subject = Value
        End Set
    End Property
    Public Property pFrom() As String
        Get
            Return _From
        End Get
        Set(ByVal Value As String)
            _From = Value
        End Set
    End Property
    Public Property pTo() As String
        Get
            Return _To
        End Get
        Set(ByVal Value As String)
            _To = Value
        End Set
    End Property
    Public Property pCC() As String
        Get
            Return _CC
        End Get
        Set(ByVal Value As String)
            _CC = Value
        End Set
    End Property
    Public Property pBCC() As String
        Get
            Return _BCC
        End Get
        Set(ByVal Value As String)
            _BCC = Value
        End Set
    End Property
    Public Property pMailToFile() As String
        Get
            Return _MailToFile
        End Get
        Set(ByVal Value As String)
            _MailToFile = Value
        End Set
    End Property
    Public Property pInOut() As String
        Get
            Return _InOut
        End Get
        Set(ByVal Value As String)
            _InOut = Value
        End Set
    End Property
    Public Property pOutlookVersion() As String
        Get
            Return _OutlookVersion
        End Get
        Set(ByVal Value As String)
            _OutlookVersion = Value
        End Set
    End Property
    Public Property pWindowsVersion() As String
        Get
            Return _WindowsVersion
        End Get
        Set(ByVal Value As String)
            _WindowsVersion = Value
        End Set
    End Property
    Public Property pAttachments() As String
        Get
            Return _Attachments
        End Get
        Set(ByVal Value As String)
            _Attachments = Value
        End Set
    End Property

    ' Database properties
    Public Property pDBRef() As String
        Get
            Return _DBRef
        End Get
        Set(ByVal Value As String)
            _DBRef = Value
        End Set
    End Property
    Public Property pDatabase() As String
        Get
            Return _Database
        End Get
        Set(ByVal Value As String)
            _Database = Value
        End Set
    End Property

    Public Property pBody() As String
        Get
            Return _Body
        End Get
        Set(ByVal Value As String)
            _Body = Value
        End Set
    End Property

    Public Property pConversation() As String
        Get
            Return _Conversation
        End Get
        Set(ByVal Value As String)
            _Conversation = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the value after passing it through GetDir. When the stored value is
    ''' non-empty, FindMail places its request and answer files here instead of in the DirectoryName
    ''' argument.
    ''' </summary>
    Public Property WatchDirectory As String
        Get
            Return _WatchDirectory
        End Get
        Set(value As String)
            _WatchDirectory = GetDir(value, True)
        End Set
    End Property

    ''' <summary>
    ''' Writes the current properties to &lt;mail base name&gt;.m2fxml. The data goes to an .m2ftmp
    ''' file first and is renamed only after MailSave.SaveFile succeeds, so a half-written file
    ''' never carries the final name. Any existing .m2fxml is replaced.
    ''' </summary>
    Public Function SaveFileAsXml(Optional ByVal MailID As String = "") As Boolean

        Dim OrgMsgFile As FileInfo
        ' Taken before anything else changes _MailSave. The Finally block uses it to decide
        ' whether to keep the instance, so a running legacy session survives this call.
        Dim isLegacy As Boolean = LegacyRunning()

        Try
            LogMethodTrace("SaveFileAsXml", True)

            ' Captured before the _SaveAsName swap below, so the XML file always sits beside the
            ' original mail path.
            Dim FullMailName As String = _MsgFile

            If _SaveAsName <> "" Then
                If _SaveAsName <> _MsgFile Then _MsgFile = _SaveAsName
            End If

            LogValue("FullMailName", FullMailName)
            LogValue("LegacyRunning", isLegacy.ToString())

            If FullMailName = "" Then
                _ErrMsg = "No Filename given!"
                Return False
            End If

            OrgMsgFile = New FileInfo(FullMailName)

            Dim XmlFilename As String
            Dim XmlTmpName As String
            ' The extension test ignores case. For example, C:\Mail\x.MSG gives C:\Mail\x.m2fxml
            ' and C:\Mail\x.m2ftmp, because the last four characters are cut and the new extension
            ' is appended.
            If OrgMsgFile.FullName.ToLower.EndsWith(".msg") Or OrgMsgFile.FullName.ToLower.EndsWith(".m2f") Then
                XmlFilename = OrgMsgFile.FullName.Substring(0, OrgMsgFile.FullName.Length - 4) & ".m2fxml"
                XmlTmpName = OrgMsgFile.FullName.Substring(0, OrgMsgFile.FullName.Length - 4) & ".m2ftmp"
            Else
                _ErrMsg = "Unexpected filename: " & OrgMsgFile.FullName
                Return False
            End If

            ' A path whose only backslash is at position 0 is rejected before any writer is
            ' created.
            If OrgMsgFile.FullName.LastIndexOf("\") = 0 Then
                _ErrMsg = "Unexpected full filename: " & OrgMsgFile.FullName
                Return False
            End If

            ' With no instance there is no legacy session. A temporary writer is made, and
            ' isLegacy is forced to False so the Finally block releases it.
            If _MailSave Is Nothing Then
                _MailSave = New MailSave
                isLegacy = False
            End If

            If _MailSave.CreateXmlFile(XmlTmpName) = False Then
                _ErrMsg = _MailSave.ErrorMsg
                _MailSave.CloseXmlWriter(True)
                Return False
            End If

            ' MailID goes to MailSave together with the property list built from the current
            ' fields. If either step fails, the writer is closed with True before returning.
            If _MailSave.AddProperties(MakeProplist(), MailID) = False Then
                _ErrMsg = _MailSave.ErrorMsg
                _MailSave.CloseXmlWriter(True)
                Return False
            End If

            LogValue("MailID", MailID)

            If _MailSave.SaveFile() = False Then
                _ErrMsg = _MailSave.ErrorMsg
                Return False
            End If

            ' The old final file is deleted first because File.Move does not overwrite an existing
            ' target.
            If FileFound(XmlFilename, _Flow) Then
                File.Delete(XmlFilename)
            End If

            File.Move(XmlTmpName, XmlFilename)

            Return True

        Catch exc As Exception
            _ErrMsg = exc.Message
            Return False

        Finally
            ' The instance is cleared on every exit path, including failures and exceptions,
            ' unless a legacy session was running when the call began.
            LogMethodTrace("SaveFileAsXml", False)

            OrgMsgFile = Nothing

            If isLegacy = False Then
                _MailSave = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Adds the current properties, with an empty MailID, to the writer that StartLegacy opened. No
    ''' file is created or renamed here; the legacy file is finished by StopLegacy. Fails when no
    ''' MailSave instance exists.
    ''' </summary>
    Public Function SaveAsXmlLegacy() As Boolean
        Try
            If _MailSave Is Nothing Then
                _ErrMsg = "MailSave object Is Nothing!!"
                Return False
            End If
            If _MailSave.AddProperties(MakeProplist(), "") Then
                Return True
            Else
                _ErrMsg = _MailSave.ErrorMsg
                Return False
            End If
        Catch ex As Exception
            _ErrMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the compressed folder listing mailtofiledir.xml.gz through MailSave. DirectoryName
    ''' is joined directly with the file name, so it must end in a backslash; otherwise the old
    ''' listing is looked for under a wrong name. DirectoryList is the pipe-separated list of
    ''' relative names that UpdateSubdirs passes in.
    ''' </summary>
    Public Function WriteSubdirs(ByVal DirectoryName As String, Optional DirectoryList As String = "") As Boolean

        ResetErr()

        Try
            If Directory.Exists(DirectoryName) = False Then
                _ErrMsg = "Directory not found: '" & DirectoryName & "'"
                Return False
            End If

            ' Removes the previous listing first. A failed delete only records a message in
            ' _ErrMsg and does not stop the rewrite.
            TryDelete(DirectoryName & "mailtofiledir.xml.gz")

            ' An existing instance, such as a legacy session's, is reused. A newly created one
            ' stays in _MailSave after the call.
            If _MailSave Is Nothing Then
                _MailSave = New MailSave()
            End If

            If _MailSave.WriteAllSubdirs(DirectoryName, DirectoryList) Then
                Return True
            End If
            _ErrMsg = _MailSave.ErrorMsg
            Return False
        Catch exc As Exception
            _ErrMsg = exc.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Compares the stored folder listing with the subfolders that exist now and rewrites it only
    ''' when they differ. It returns True only after a rewrite. It returns False both when nothing
    ''' changed and on error, so LastError is what tells those two cases apart.
    ''' </summary>
    Public Function UpdateSubdirs(ByVal DirectoryName As String) As Boolean

        Dim ds As DataSet = Nothing

        ResetErr()
        ResetMsg()

        Try
            Dim DirName As String = GetDir(DirectoryName.Trim, True)
            If DirName = "" Then
                _ErrMsg = "BaseDir is empty"
                Return False
            End If
            If Directory.Exists(DirName) = False Then
                _ErrMsg = "Directory does not exist: '" & DirName & "'"
                Return False
            End If

            Dim oldSubFolders As New List(Of String)
            Dim newSubFolders As New List(Of String)
            Dim newFolderList As String = ""

            ' When the listing file is missing or unreadable, the old list stays empty. Any
            ' existing subfolder then counts as a change and causes a rewrite.
            ds = LoadCompressedXml(DirName & "mailtofiledir.xml.gz", _ErrMsg)
            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                For Each dsRow As DataRow In ds.Tables(0).Rows
                    oldSubFolders.Add(dsRow.Item(0).ToString)
                Next
            End If

            For Each subDir As String In Directory.GetDirectories(DirName)
                ' Stored names are relative. With DirName C:\Mail\, the entry C:\Mail\Inbox
                ' becomes Inbox. The pipe list keeps a trailing separator, for example
                ' Inbox|Sent|.
                newSubFolders.Add(subDir.Substring(DirName.Length))
                newFolderList &= subDir.Substring(DirName.Length) & "|"
            Next

            ' Different counts are enough to rewrite. For example, a stored {Inbox, Sent} against
            ' {Inbox, Sent, Archive} on disk fails here.
            If oldSubFolders.Count <> newSubFolders.Count Then
                Return WriteSubdirs(DirName, newFolderList)
            End If

            Dim FoundDifference As Boolean = False
            ' With equal counts, every current name must appear in the stored list (List.Contains,
            ' case-sensitive). A renamed folder is therefore caught. An empty folder with no
            ' listing file compares 0 to 0 and writes nothing.
            For i As Integer = 0 To newSubFolders.Count - 1
                If Not oldSubFolders.Contains(newSubFolders.Item(i)) Then
                    FoundDifference = True
                    Exit For
                End If
            Next
            If FoundDifference Then
                Return WriteSubdirs(DirName, newFolderList)
            Else
                Return False
            End If

        Catch exc As Exception
            _ErrMsg = exc.Message
            Return False
        Finally
            ds = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns subfolder names as one pipe-joined string without a trailing pipe, for example
    ''' "Inbox|Sent". Names come from mailtofiledir.xml.gz when it exists. Otherwise they come from
    ''' the file system only when UseFileSystemIfNotFound is True; if not, the result is empty and
    ''' _ErrMsg names the missing file.
    ''' </summary>
    Public Function XmlSubdirList(ByVal DirectoryName As String, Optional UseFileSystemIfNotFound As Boolean = False) As String
        Dim ds As DataSet = Nothing
        Dim fiX As FileInfo = Nothing
        Try
            ResetErr()
            Dim DirName As String = DirectoryName.Trim
            If DirName = "" Then
                _ErrMsg = "BaseDir is empty"
                Return ""
            End If
            ' The backslash is added here so that both the listing file path and the prefix
            ' stripped from subfolder paths come out right.
            If Not DirName.EndsWith("\") Then
                DirName &= "\"
            End If
            If Directory.Exists(DirName) = False Then
                _ErrMsg = "Directory does not exist: '" & DirName & "'"
                Return ""
            End If
            Dim allFolders As String = ""

            fiX = New FileInfo(DirName & "mailtofiledir.xml.gz")
            If fiX.Exists Then
                ds = LoadCompressedXml(fiX.FullName, _ErrMsg)
                If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                    For Each dsRow As DataRow In ds.Tables(0).Rows
                        allFolders &= dsRow.Item(0).ToString & "|"
                    Next
                End If
            Else
                If UseFileSystemIfNotFound Then
                    For Each subDir As String In Directory.GetDirectories(DirName)
                        allFolders &= subDir.Substring(DirName.Length) & "|"
                    Next
                Else
                    _ErrMsg = "File does not exist: '" & fiX.FullName & "'"
                End If
            End If

            ' Removes the single trailing pipe left by the loops. An empty result stays empty.
            If allFolders <> "" Then allFolders = allFolders.Substring(0, allFolders.Length - 1)

            Return allFolders

        Catch exc As Exception
            _ErrMsg = exc.Message
            Return ""
        Finally
            ds = Nothing
            fiX = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets a folder's date. When PublicValues.pSaveAsXml is on, this goes through
    ''' MailSave.WriteFolderDate. If that fails, or when the option is off, it falls back to setting
    ''' the directory's LastWriteTime. After a failed MailSave step, _ErrMsg keeps MailSave's
    ''' message even when the fallback returns True.
    ''' </summary>
    Public Function WriteFolderDateTime(ByVal DirectoryName As String, ByVal MyDateTime As Date) As Boolean
        Try
            ResetErr()

            If DirectoryName = "" Then
                _ErrMsg = "No DirectoryName argument supplied"
                Return False
            End If

            If Directory.Exists(DirectoryName) = False Then
                _ErrMsg = "Directory not found: '" & DirectoryName & "'"
                Return False
            End If

            If PublicValues.pSaveAsXml Then
                ' Any existing instance is replaced, and the Finally block sets it to Nothing.
                ' Calling this during a legacy session therefore ends that session's writer.
                _MailSave = New MailSave
                If _MailSave.WriteFolderDate(DirectoryName, MyDateTime) = False Then
                    _ErrMsg = _MailSave.ErrorMsg
                    Return SetDateTime(DirectoryName, MyDateTime)
                End If
            Else
                Return SetDateTime(DirectoryName, MyDateTime)
            End If

            Return True

        Catch exc As Exception
            _ErrMsg = exc.Message
            Return False
        Finally
            _MailSave = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Changes only the directory's LastWriteTime. Failures are logged through LogError rather than
    ''' stored in _ErrMsg, so the caller gets False with no new error text.
    ''' </summary>
    Private Function SetDateTime(DirectoryName As Object, MyDateTime As Object) As Boolean
        Try
            Dim directoryInfo As New DirectoryInfo(DirectoryName.ToString())
            directoryInfo.LastWriteTime = Convert.ToDateTime(MyDateTime)
            Return True
        Catch ex As Exception
            LogError(ex, "SetDateTime (Directory=" & DirectoryName & ")")
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Opens a legacy session that collects many mails into one file. A new MailSave is bound to
    ''' legacy.m2ftmp in the given folder, and any leftover file with that name is deleted first.
    ''' The Legacy flag is set only after CreateLegacyXml succeeds, so LegacyRunning stays False
    ''' when opening fails.
    ''' </summary>
    Public Function StartLegacy(ByVal DirectoryName As String) As Boolean
        Dim fiTmp As FileInfo = Nothing

        Try
            ResetErr()

            If Not _MailSave Is Nothing Then
                _MailSave = Nothing
            End If
            _MailSave = New MailSave()

            _MailSave.LegacyFileName = GetDir(DirectoryName, True) & "legacy.m2ftmp"
            fiTmp = New FileInfo(_MailSave.LegacyFileName)
            If fiTmp.Exists Then
                LogLog("Legacy file '" & _MailSave.LegacyFileName & "' already exists. Trying to delete it...", CLogger.LogCommandType.StandardLog_Command)
                fiTmp.Delete()
                LogLog("Legacy file '" & _MailSave.LegacyFileName & "' deleted", CLogger.LogCommandType.StandardLog_Command)
            End If
            fiTmp = Nothing

            If _MailSave.CreateLegacyXml() = False Then
                _ErrMsg = _MailSave.ErrorMsg
                _MailSave.CloseXmlWriter(False)
                Return False
            End If
            LogLog("Legacy file '" & _MailSave.LegacyFileName & "' created", CLogger.LogCommandType.StandardLog_Command)
            _MailSave.Legacy = True
            Return True
        Catch ex As Exception
            _ErrMsg = ex.Message
            Return False
        Finally
            fiTmp = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Ends a legacy session. It closes the writer and then replaces legacy.m2fxml with the
    ''' finished legacy.m2ftmp in the same folder. A failed rename is only logged, and the call
    ''' still returns True. _MailSave is not cleared here, so LegacyRunning keeps returning True
    ''' until KillLegacyData or another method replaces the instance.
    ''' </summary>
    Public Function StopLegacy() As Boolean
        Dim fiTmp As FileInfo = Nothing
        Dim fiLegacy As FileInfo = Nothing
        Try
            If _MailSave Is Nothing Then
                _ErrMsg = "MailSave object Is Nothing!"
                Return False
            End If

            If _MailSave.CloseXmlWriter(False) = False Then
                _ErrMsg = _MailSave.ErrorMsg
                Return False
            End If

            fiTmp = New FileInfo(_MailSave.LegacyFileName)
            fiLegacy = New FileInfo(GetDir(fiTmp.DirectoryName, True) & "legacy.m2fxml")
            ' FileInfo.MoveTo does not overwrite, so an existing legacy.m2fxml is deleted before
            ' the move.
            If fiLegacy.Exists Then
                fiLegacy.Delete()
            End If
            Try
                fiTmp.MoveTo(fiLegacy.FullName)
            Catch exc As Exception
                LogError("fiTmp.MoveTo (index file probably not updated): " & exc.Message, -3829)
            End Try
            Thread.Sleep(100)

            fiTmp = Nothing
            fiLegacy = Nothing

            Return True
        Catch ex As Exception
            _ErrMsg = ex.Message
            Return False
        Finally
            fiTmp = Nothing
            fiLegacy = Nothing
        End Try
    End Function

    ''' <summary>
    ''' True only while an instance exists and its Legacy flag is set. SaveFileAsXml reads this to
    ''' decide whether to keep _MailSave.
    ''' </summary>
    Public Function LegacyRunning() As Boolean
        Return Not _MailSave Is Nothing AndAlso _MailSave.Legacy = True
    End Function

    ''' <summary>
    ''' Abandons a legacy session. It closes the writer, deletes the temporary legacy file and
    ''' always clears _MailSave. A failed close leaves its message in _ErrMsg but still returns
    ''' True, and having no instance at all also counts as success.
    ''' </summary>
    Public Function KillLegacyData() As Boolean
        Dim fiTmp As FileInfo = Nothing
        Try
            If _MailSave Is Nothing Then
                LogLog("_MailSave Is Nothing so cannot closexmlwriter and delete legacyfilename (if they exist)", CLogger.LogCommandType.StandardLog_Command)
                Return True
            End If

            fiTmp = New FileInfo(_MailSave.LegacyFileName)
            If _MailSave.CloseXmlWriter(False) = False Then
                _ErrMsg = _MailSave.ErrorMsg
            End If
            If fiTmp.Exists Then fiTmp.Delete()

            Return True
        Catch ex As Exception
            _ErrMsg = ex.Message
            Return False
        Finally
            _MailSave = Nothing
            fiTmp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Request and answer exchange through files. It writes m2fdb_&lt;user&gt;_&lt;timestamp to the
    ''' millisecond&gt; with RequestExtension into the watch folder and waits up to TimeOutInSecs
    ''' for the same base name with AnswerExtension. It then reads DBRef and MsgFile from the answer
    ''' and deletes it. It succeeds only when a non-empty MsgFile was read.
    ''' </summary>
    Public Function FindMail(ByVal DirectoryName As String,
                                ByVal UserName As String,
                                ByVal TimeOutInSecs As String,
                                Optional ByVal RequestExtension As String = ".m2fdbr",
                                Optional ByVal AnswerExtension As String = ".m2fdba") As Boolean
        Dim RequestDBFile As String
        Dim AnswerDBFile As String
        Dim TempDBFile As String
        Dim iExtIndex As Integer
        Dim dtStart As Date
        Dim DirName As String = GetDir(DirectoryName, True)
        Dim sCurrent As String = ""
        Dim sCurUser As String = UserName

        Try
            ' When the registry setting LogFindMail is "true" (in any case), SkipLog is switched
            ' on for the duration of this call. The Finally block switches it off again.
            Dim logFindMail As String = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "LogFindMail", "False")
            If logFindMail.ToLower = "true" Then
                SkipLog = True
            End If

            LogMethodTrace("FindMail", True)

            ResetErr()
            ResetMsg()

            ' Outputs are cleared first so that a failed search never leaves values from an
            ' earlier call.
            _Flow = ""
            _DBRef = ""
            _MsgFile = ""

            If _MailID = "" Then
                _ErrMsg = "MailID not set"
                Return False
            End If

            If _InOut = "" Then
                _ErrMsg = "InOut not set"
                Return False
            End If

            If sCurUser = "" Then
                sCurUser = "unknown_user"
            End If

            ' Request file
            RequestDBFile = "m2fdb_" & sCurUser & "_" & Now.ToString("yyyyMMddHHmmssfff")
            If _WatchDirectory = "" Then
                RequestDBFile = DirName & RequestDBFile
            Else
                RequestDBFile = _WatchDirectory & RequestDBFile
            End If
            LogValue("BasicFileName", RequestDBFile)
            AnswerDBFile = RequestDBFile & AnswerExtension
            TempDBFile = RequestDBFile & ".m2ftemp"
            RequestDBFile = RequestDBFile & RequestExtension
            ' The timeout arrives as text. A non-numeric value throws here, which the Catch turns
            ' into a False return.
            Dim mi As Integer = CInt(TimeOutInSecs)

            _Flow = "Voor CreateDB;"

            LogLog("Creating DBXml", CLogger.LogCommandType.StandardLog_Command)

            ' The request is written under the .m2ftemp name and only then renamed to the request
            ' extension, so the request extension never appears on a half-written file.
            If CreateDBXml(TempDBFile, _MailID, _Title, _InOut) Then
                Dim AnswerExists As Boolean = False

                LogLog("DBXml created", CLogger.LogCommandType.StandardLog_Command)

                _Flow &= "na CreateDB;"
                Thread.Sleep(10)
                ' CreateDBXml komt niet in Directory terecht
                Dim fiMMDir As FileInfo = New FileInfo(TempDBFile)
                fiMMDir.MoveTo(RequestDBFile)
                fiMMDir.Refresh()
                Dim MMDir As String = fiMMDir.DirectoryName

                LogLog("Before sleep", CLogger.LogCommandType.StandardLog_Command)
                LogValue("_Sleep", _Sleep.ToString)

                Thread.Sleep(_Sleep)

                LogLog("After sleep", CLogger.LogCommandType.StandardLog_Command)

                dtStart = Now
                Dim FoundFlow As String = ""

                iExtIndex = 1
                ' Dir with the exact answer path returns the file name when the file exists and an
                ' empty string when it does not. FileFound is tried only as a second check, and
                ' only when UseSearchFunctions is on.
                sCurrent = Dir(AnswerDBFile & "")

                _Flow &= "dr=" & sCurrent & ";"
                If sCurrent <> "" Then
                    AnswerExists = True
                ElseIf m_UseSearchFunctions = True Then
                    LogLog("Before FileFound", CLogger.LogCommandType.StandardLog_Command)
                    AnswerExists = FileFound(AnswerDBFile, FoundFlow)
                    LogLog("After FileFound", CLogger.LogCommandType.StandardLog_Command)
                    _Flow &= FoundFlow
                End If
                _Flow &= "Voor loop (" & Now.ToString("hh.mm.ss") & ");$ "

                ' Polls about every 100 ms. The timeout is measured in whole seconds from dtStart,
                ' which is set after the initial sleep, so "5" allows roughly 50 further checks. A
                ' timeout of 0 leaves the loop on its first pass, after only the initial check.
                Do While AnswerExists = False
                    LogLog("Do While " & iExtIndex.ToString(), CLogger.LogCommandType.StandardLog_Command)
                    If DateDiff(DateInterval.Second, dtStart, Now) >= mi Then Exit Do
                    Thread.Sleep(100)
                    sCurrent = Dir(AnswerDBFile & "")
                    _Flow &= "dr(" & iExtIndex.ToString & ")=" & sCurrent & ";"
                    iExtIndex += 1
                    If sCurrent <> "" Then
                        AnswerExists = True
                    ElseIf m_UseSearchFunctions = True Then
                        AnswerExists = FileFound(AnswerDBFile, FoundFlow)
                        _Flow &= "fl=" & FoundFlow & ";"
                    End If
                Loop
                LogLog("After Do While", CLogger.LogCommandType.StandardLog_Command)
                _Flow &= " $Na loop (" & Now.ToString("hh.mm.ss") & ");"
                If AnswerExists Then
                    _Flow &= "voor Using (" & Now.ToString("hh.mm.ss") & ");"

                    LogLog("Before Sleep(10) and GetRdr", CLogger.LogCommandType.StandardLog_Command)
                    Thread.Sleep(10)
                    ' GetXmlValuesXRdr fills _DBRef and _MsgFile and returns an error text or an
                    ' empty string. The answer file is deleted next whether or not reading
                    ' succeeded.
                    _ErrMsg = GetXmlValuesXRdr(AnswerDBFile)
                    LogLog("After Sleep(10) and GetRdr", CLogger.LogCommandType.StandardLog_Command)
                    _Flow &= "na Using (" & Now.ToString("hh.mm.ss") & ");"
                    LogLog("TryDelete answer file", CLogger.LogCommandType.StandardLog_Command)
                    TryDelete(AnswerDBFile)
                    If _MsgFile <> "" Then
                        Return True
                    Else
                        ' If the reader reported no error but found no MsgFile, the call returns
                        ' False with _ErrMsg left empty.
                        If _ErrMsg <> "" Then
                            _ErrMsg = "Iets fout gegaan met lezen xml: _MsgFile is leeg! ErrMsg: " & _ErrMsg
                        End If
                        Return False
                    End If
                Else
                    _ErrMsg = "File not found after " & TimeOutInSecs & " second(s): " & AnswerDBFile
                    _DBRef = ""
                    Return False
                End If
            Else
                _ErrMsg = "Error creating file: " & RequestDBFile
                _DBRef = ""
                Return False
            End If
        Catch exc As Exception
            _ErrMsg = exc.Message
            _DBRef = ""
            Return False
        Finally
            LogMethodTrace("FindMail", False)

            SkipLog = False
        End Try
    End Function
    ''' <summary>
    ''' Exposes _Sleep as text. The setter uses CInt, so a non-numeric value throws in the caller.
    ''' </summary>
    Public Property SleepInMs() As String
        Get
            Return _Sleep.ToString()
        End Get
        Set(ByVal Value As String)
            _Sleep = CInt(Value)
        End Set
    End Property

    ''' <summary>
    ''' Buttons holds MsgBoxStyle flags, and the MsgBoxResult is returned as a byte, for example 1
    ''' for OK, 2 for Cancel, 6 for Yes and 7 for No.
    ''' </summary>
    Public Function MsgBoxNET(ByVal Prompt As String, Optional Buttons As Integer = 0, Optional Title As String = "") As Byte
        Return CByte(MsgBox(Prompt, Buttons, Title))
    End Function

    ''' <summary>
    ''' A missing key makes OpenSubKey return Nothing, and the resulting exception is caught, so
    ''' DefaultValue comes back. A missing value inside an existing key also gives DefaultValue,
    ''' through GetValue.
    ''' </summary>
    Public Function GetHKCURegistryValue(SectionName As String, KeyName As String, Optional DefaultValue As String = "") As String
        Try
            Dim ret As String = ""
            Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(SectionName)
                ret = regKey.GetValue(KeyName, DefaultValue).ToString()
            End Using
            Return ret
        Catch exc As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' Unlike the HKCU reader, a missing key or any other exception returns an empty string here,
    ''' not DefaultValue. DefaultValue is used only when the key exists but the value does not.
    ''' </summary>
    Public Function GetHKLMRegistryValue(SectionName As String, KeyName As String, Optional DefaultValue As String = "") As String
        Try
            Dim ret As String = ""
            Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(SectionName)
                ret = regKey.GetValue(KeyName, DefaultValue).ToString()
            End Using
            Return ret
        Catch exc As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the HKLM reader: an empty string on a missing key, DefaultValue only for a
    ''' missing value.
    ''' </summary>
    Public Function GetHKCRRegistryValue(SectionName As String, KeyName As String, Optional DefaultValue As String = "") As String
        Try
            Dim ret As String = ""
            Using regKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(SectionName)
                ret = regKey.GetValue(KeyName, DefaultValue).ToString()
            End Using
            Return ret
        Catch exc As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Opens the key for writing but never creates it. A missing key, or no write access, ends in
    ''' the Catch and returns False.
    ''' </summary>
    Public Function SetHKCURegistryValue(SectionName As String, KeyName As String, KeyValue As String) As Boolean
        Try
            Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(SectionName, True)
                regKey.SetValue(KeyName, KeyValue)
            End Using
            Return True
        Catch exc As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as the HKCU writer but under LocalMachine. Without the needed rights the open or the
    ''' write throws, and the result is False.
    ''' </summary>
    Public Function SetHKLMRegistryValue(SectionName As String, KeyName As String, KeyValue As String) As Boolean
        Try
            Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(SectionName, True)
                regKey.SetValue(KeyName, KeyValue)
            End Using
            Return True
        Catch exc As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' A trailing backslash is added before Directory.Exists. Any exception, such as a Nothing
    ''' argument, gives False and is stored in _ErrMsg.
    ''' </summary>
    Public Function IsAFolder(SubDirectory As String) As Boolean
        Try
            Dim subDir As String = SubDirectory
            If Not (subDir.EndsWith("\")) Then
                subDir &= "\"
            End If

            Return System.IO.Directory.Exists(subDir)
        Catch ex As Exception
            _ErrMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns full paths of the files matching FileFilter (for example "*.msg"), joined with pipes
    ''' without a trailing one. It returns an empty string both when nothing matches and on error.
    ''' </summary>
    Public Function GetFileList(SubDirectory As String, FileFilter As String) As String
        Try
            Dim subDir As String = SubDirectory
            Dim allFiles As String = ""
            If Not (subDir.EndsWith("\")) Then
                subDir &= "\"
            End If
            For Each filename As String In System.IO.Directory.GetFiles(subDir, FileFilter)
                allFiles &= filename & "|"
            Next
            If allFiles.Length > 0 AndAlso allFiles.EndsWith("|") Then
                allFiles = allFiles.Substring(0, allFiles.Length - 1)
            End If
            Return allFiles
        Catch ex As Exception
            _ErrMsg = ex.Message
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Full paths of the direct subfolders only, joined with pipes. Unlike UpdateSubdirs, nothing
    ''' is made relative.
    ''' </summary>
    Public Function GetDirectoryList(SubDirectory As String) As String
        Try
            Dim subDir As String = SubDirectory
            Dim allDirs As String = ""
            If Not (subDir.EndsWith("\")) Then
                subDir &= "\"
            End If
            For Each directoryname As String In System.IO.Directory.GetDirectories(subDir, "*.*", SearchOption.TopDirectoryOnly)
                allDirs &= directoryname & "|"
            Next
            If allDirs.Length > 0 AndAlso allDirs.EndsWith("|") Then
                allDirs = allDirs.Substring(0, allDirs.Length - 1)
            End If
            Return allDirs
        Catch ex As Exception
            _ErrMsg = ex.Message
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Deletes the files matching FileMask in the top folder only. A missing folder counts as
    ''' success. Each failed delete overwrites _ErrMsg through TryDelete, but the call still returns
    ''' True, boxed as Object.
    ''' </summary>
    Public Function DeleteFiles(SubDirectory As String, FileMask As String) As Object
        Try
            ResetErr()
            ResetMsg()

            Dim subDir As String = SubDirectory
            If Not (subDir.EndsWith("\")) Then
                subDir &= "\"
            End If

            If Not Directory.Exists(subDir) Then
                Return True
            End If

            For Each p As String In System.IO.Directory.GetFiles(subDir, FileMask, SearchOption.TopDirectoryOnly)
                TryDelete(p)
            Next

            Return True
        Catch exc As Exception
            _ErrMsg = exc.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Path of the current user's Documents folder, or an empty string if it cannot be resolved.
    ''' </summary>
    Public Function MyDocs() As String
        Try
            Return FileIO.SpecialDirectories.MyDocuments
        Catch exc As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' When True, FindMail calls FileFound each time Dir does not see the answer file.
    ''' </summary>
    Public Property UseSearchFunctions() As Boolean
        Get
            Return m_UseSearchFunctions
        End Get
        Set(ByVal Value As Boolean)
            m_UseSearchFunctions = Value
        End Set
    End Property


    ''' <summary>
    ''' Lowercase comparisons run against this string: every mi_MsgFile from the index file, each
    ''' followed by _FLChar. For example, two rows give C:\M\a.msg&lt;C:\M\b.msg&lt;.
    ''' </summary>
    Dim _FileList As String = ""
    Dim _WatchDirectory As String = String.Empty
	''' <summary>
	''' The separator is "&lt;", a character Windows does not allow in file names, so it cannot
	''' occur inside a stored path. GetXmlValues also uses it to find where a closing tag starts.
	''' </summary>
	Private Const _FLChar As String = "<"

	''' <summary>
	''' Loads mailtofileindex.xml.gz from PathName into _FileList. A missing index returns True with
	''' only _LastMsg set and leaves _FileList unchanged, so a list from an earlier folder can
	''' remain. An index without tables empties the list.
	''' </summary>
	Public Function Index2FileList(ByVal PathName As String) As Boolean
		Dim dsXml As DataSet
		Dim dt As DataTable
        Dim fiIndex As FileInfo
		Try
			ResetErr()
			ResetMsg()

            Dim IndexFile As String = GetDir(PathName, True) & "mailtofileindex.xml.gz"

            Dim ErrMsg As String = ""

            fiIndex = New FileInfo(IndexFile)
            If Not fiIndex.Exists Then
                _LastMsg = "Indexfile not found in '" & PathName & "'"
                Return True
            End If

            dsXml = LoadCompressedXml(fiIndex.FullName, ErrMsg)
            If dsXml Is Nothing Then
                _ErrMsg = "Exception in LoadCompressedXml (" & fiIndex.FullName & "): " & ErrMsg
                Return False
            End If
            If dsXml.Tables.Count = 0 Then
                _FileList = ""
                Return True
            End If
            dt = dsXml.Tables(0)

            _FileList = ""
            For i As Integer = 0 To dt.Rows.Count - 1
                _FileList &= dt.Rows(i)("mi_MsgFile").ToString & _FLChar
            Next
            Return True

        Catch exc As Exception
			_ErrMsg = "Index2FileList: " & exc.Message
			Return False
		Finally
            fiIndex = Nothing
            dt = Nothing
            dsXml = Nothing
        End Try
	End Function
	''' <summary>
	''' Case-insensitive test whether a full path is in the loaded list. The trailing "&lt;" anchors
	''' only the end of the name, so C:\M\a.ms does not match C:\M\a.msg. An empty list always gives
	''' False.
	''' </summary>
	Public Function InIndexFileList(ByVal MsgFullName As String) As Boolean
		Try
			If _FileList = "" Then Return False
			Return _FileList.ToLower.Contains(MsgFullName.ToLower & _FLChar)
		Catch exc As Exception
			_ErrMsg = "InIndexFileList: " & exc.Message
			Return False
		End Try
	End Function
	Public Sub ResetFileList()
		Try
			_FileList = ""
		Catch exc As Exception
			_ErrMsg = "ResetFileList: " & exc.Message
		End Try
	End Sub

	''' <summary>
	''' Line-based reader for the same two values. It takes the text after &lt;mi_DBRef&gt; up to
	''' the next "&lt;" on that line. It stops at the first &lt;mi_MsgFile&gt; line, and its value
	''' is cut the same way. Returns an empty string or an error text; the StreamReader is closed in
	''' Finally either way.
	''' </summary>
	Private Function GetXmlValues(ByVal XmlFile As String, ByRef DBRef As String, ByRef MsgFile As String) As String
		Dim srXml As StreamReader = Nothing

		Try
			srXml = New StreamReader(XmlFile)
			Do While srXml.Peek() >= 0
				Dim MyString As String = srXml.ReadLine
				Dim CheckString As String = "<mi_DBRef>"
				If MyString.Contains(CheckString) Then
					MyString = MyString.Substring(MyString.IndexOf(CheckString) + CheckString.Length)
					DBRef = MyString.Substring(0, MyString.IndexOf(_FLChar))
				End If
				CheckString = "<mi_MsgFile>"
				If MyString.Contains(CheckString) Then
					MyString = MyString.Substring(MyString.IndexOf(CheckString) + CheckString.Length)
					MsgFile = MyString.Substring(0, MyString.IndexOf(_FLChar))
					Exit Do
				End If
			Loop

			Return ""
		Catch exc As Exception
			Return "GetXmlValues: " & exc.Message
		Finally
			If Not srXml Is Nothing Then
				srXml.Close()
				srXml = Nothing
			End If
		End Try
	End Function
	''' <summary>
	''' Moves to the first mi_DBRef element and reads its text, then reads forward until a node
	''' named mi_MsgFile. mi_MsgFile therefore has to come after mi_DBRef in the document. Without
	''' mi_DBRef neither field is set, so FindMail sees an empty _MsgFile.
	''' </summary>
	Private Function GetXmlValuesXRdr(ByVal FullName As String) As String
		Try

            Using infile As XmlReader = XmlReader.Create(FullName)
                If infile.ReadToDescendant("mi_DBRef") Then
                    _DBRef = infile.ReadString()
                    While infile.Read()
                        If infile.Name = "mi_MsgFile" Then
                            _MsgFile = infile.ReadString()
                            Exit While
                        End If
                    End While
                End If
            End Using
            Return ""
        Catch exc As Exception
            Return "GetXmlValuesXRdr: " & exc.Message
        End Try
	End Function

	''' <summary>
	''' FileInfo.Delete does not throw when the file is absent, so a missing file counts as success.
	''' Real failures go into _ErrMsg and return False, and the callers here ignore that result.
	''' </summary>
	Private Function TryDelete(ByVal FullName As String) As Boolean
		Try
            Dim fi As FileInfo = New FileInfo(FullName)
            fi.Delete()
            fi.Refresh()
			Return True
		Catch exc As Exception
			_ErrMsg = "Fout bij delete: " & exc.Message
			Return False
		Finally

		End Try
	End Function
	Private Sub ResetErr()
		_ErrMsg = ""
	End Sub
	Private Sub ResetMsg()
		_LastMsg = ""
	End Sub
	''' <summary>
	''' Copies every field from a PropertiesToUpdate object, using FullName when GP_FullName is
	''' empty. Exceptions are swallowed, so a failure part-way leaves the earlier fields updated and
	''' the later ones as they were.
	''' </summary>
	Friend Sub LoadProps(ByVal Props As DSO21Properties.PropertiesToUpdate, Optional ByVal FullName As String = "")
		Try
			_MsgFile = Props.GP_FullName
			If _MsgFile = "" Then _MsgFile = FullName
            _SaveAsName = Props.GP_DestinationName
            _MailID = Props.CP_MailID
			_Title = Props.DP_Title
			_Subject = Props.DP_Subject
			_From = Props.CP_From
			_To = Props.CP_To
			_CC = Props.CP_CC
			_BCC = Props.CP_BCC
			_MailToFile = Props.CP_MailToFile
			_InOut = Props.CP_InOut
			_OutlookVersion = Props.CP_OutlookVersion
			_WindowsVersion = Props.CP_WindowsVersion
			_Attachments = Props.CP_Attachments
			_DBRef = Props.CP_DBRef
			_Database = Props.CP_Database
			_Body = Props.CP_FullBody
            _Conversation = Props.CP_Conversation

        Catch
        End Try
	End Sub
    ''' <summary>
    ''' Builds the name and value pairs that MailSave writes, one per field, in a fixed order
    ''' starting with mi_MsgFile. Free-text fields are cleaned by RemoveUnwantedControlChars, while
    ''' paths, versions and database references are passed as they are. On an exception the list is
    ''' empty and _ErrMsg is set.
    ''' </summary>
    Private Function MakeProplist() As List(Of Values)
        Dim MyProps As New List(Of Values)

        Try
            ' Properties
            MyProps.Add(New Values("mi_MsgFile", _MsgFile))

            MyProps.Add(New Values("mi_MailID", RemoveUnwantedControlChars(_MailID)))
            MyProps.Add(New Values("mi_Title", RemoveUnwantedControlChars(_Title)))

            MyProps.Add(New Values("mi_Subject", RemoveUnwantedControlChars(_Subject)))
            MyProps.Add(New Values("mi_From", RemoveUnwantedControlChars(_From)))
            MyProps.Add(New Values("mi_To", RemoveUnwantedControlChars(_To)))
            MyProps.Add(New Values("mi_CC", RemoveUnwantedControlChars(_CC)))
            MyProps.Add(New Values("mi_BCC", RemoveUnwantedControlChars(_BCC)))
            MyProps.Add(New Values("mi_MailToFile", _MailToFile))
            MyProps.Add(New Values("mi_InOut", _InOut))
            MyProps.Add(New Values("mi_OutlookVersion", _OutlookVersion))
            MyProps.Add(New Values("mi_WindowsVersion", _WindowsVersion))
            MyProps.Add(New Values("mi_Attachments", RemoveUnwantedControlChars(_Attachments)))

            MyProps.Add(New Values("mi_DBRef", _DBRef))
            MyProps.Add(New Values("mi_Database", _Database))

            MyProps.Add(New Values("mi_Body", RemoveUnwantedControlChars(_Body)))
            MyProps.Add(New Values("mi_Conversation", _Conversation))

            Return MyProps

        Catch exc As Exception
            _ErrMsg = "MakeProplist: " & exc.Message
            Return New List(Of Values)
        Finally
            ' The return value is already evaluated before Finally runs, so clearing the local
            ' variable does not affect the list the caller receives.
            MyProps = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes character codes 0 to 31 except line feed (10) and carriage return (13), so a tab is
    ''' removed too. For example, a, tab, b, CR, LF, c becomes ab, CR, LF, c. Code 149 is also
    ''' removed, as produced by Chr through the system ANSI code page. Empty input returns an empty
    ''' string, and on an exception the input is returned unchanged.
    ''' </summary>
    Private Function RemoveUnwantedControlChars(ByVal Input As String) As String

        If Input = "" Then Return ""

        Try
            Dim MyResult As String = Input

            For i As Integer = 0 To 31
                If Not i = 10 And Not i = 13 Then
                    MyResult = MyResult.Replace(Chr(i), "")
                End If
            Next
            MyResult = MyResult.Replace(Chr(149), "")

            Return MyResult
        Catch
            Return Input
        End Try

    End Function

	''' <summary>
	''' Records a removed mail. The full path is written as UTF-8 into a hidden numbered file in the
	''' mail's folder, which is then renamed. For C:\M\a.msg with no earlier markers,
	''' deleted.m2ftmp_1 is written and becomes deleted.m2fxml_1. A path without a backslash throws
	''' in Substring, and the error ends up in _ErrMsg.
	''' </summary>
	Private Sub RemoveFromXml(ByVal MsgFullName As String)
        Dim fiX As FileInfo = Nothing

		Try
            Dim newFolderName As String = MsgFullName.Substring(0, MsgFullName.LastIndexOf("\"))

            fiX = New FileInfo(NextFile(GetDir(newFolderName, True) & "deleted.m2ftmp"))

            Using sWriter As FileStream = fiX.OpenWrite()
                Dim encoding As New System.Text.UTF8Encoding
                Dim contents As Byte() = encoding.GetBytes(MsgFullName)
                sWriter.Write(contents, 0, contents.Length)
            End Using

            ' The Hidden flag is set before the rename, and MoveTo keeps the attributes, so the
            ' final file is hidden as well.
            fiX.Attributes = fiX.Attributes Or FileAttributes.Hidden
            RenameToXml(fiX)
        Catch exc As Exception
            _ErrMsg = "RemoveFromXml: " & exc.Message
        Finally
            fiX = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Appends _1, _2 and so on, and returns the first name that is not an existing file. If x_1
    ''' and x_2 exist, it returns x_3. The bare name is returned only when an exception occurs.
    ''' </summary>
    Friend Function NextFile(ByVal FullName As String) As String
        Dim fiTmp As FileInfo
        Dim ext As Integer = 1

        Try
            fiTmp = New FileInfo(FullName & "_" & ext.ToString)

            Do While fiTmp.Exists
                ext += 1
                fiTmp = Nothing
                fiTmp = New FileInfo(FullName & "_" & ext.ToString)
            Loop

            Return fiTmp.FullName
        Catch exc As Exception
            _ErrMsg = "NextFile: " & exc.Message
            Return FullName
        Finally
            fiTmp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Replaces everything after the last dot with m2fxml and makes the name unique through
    ''' NextFile. MoveTo also updates the FileInfo the caller passed in to the new path.
    ''' </summary>
    Private Sub RenameToXml(ByRef xmlFile As FileInfo)
        Dim LongName As String = ""
        Try

            LongName = NextFile(xmlFile.FullName.Substring(0, xmlFile.FullName.LastIndexOf(".") + 1) & "m2fxml")
            xmlFile.MoveTo(LongName)
        Catch exc As Exception
            _ErrMsg = "RenameToXml: " & exc.Message
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns True as soon as any row of the index has an empty value (DBNull included) in any of
    ''' the listed fields. It returns False when every value is filled, when the index or its table
    ''' is missing, or on error. A field name that is not a column throws, which gives False with
    ''' _ErrMsg set.
    ''' </summary>
    Public Function GetFieldValueList(ByVal PathName As String, ByVal FieldList As List(Of String), Separator As String) As Boolean
        Dim dsXml As DataSet
        Dim dt As DataTable
        Dim fiIndex As FileInfo
        Try
            ResetErr()
            ResetMsg()

            Dim IndexFile As String = GetDir(PathName, True) & "mailtofileindex.xml.gz"

            Dim ErrMsg As String = ""
            Dim sRet As String = ""

            If Separator = "" Then Separator = _FLChar

            fiIndex = New FileInfo(IndexFile)
            If Not fiIndex.Exists Then
                _LastMsg = "Indexfile not found in '" & PathName & "'"
                Return False
            End If
            dsXml = LoadCompressedXml(fiIndex.FullName, ErrMsg)
            If dsXml Is Nothing Then
                _ErrMsg = "Exception in LoadCompressedXml (" & fiIndex.FullName & "): " & ErrMsg
                Return False
            End If
            If dsXml.Tables.Count = 0 Then
                Return False
            End If
            dt = dsXml.Tables(0)

            For i As Integer = 0 To dt.Rows.Count - 1
                For j As Integer = 0 To FieldList.Count - 1
                    If dt.Rows(i)(FieldList.Item(j)).ToString = "" Then
                        Return True
                    End If
                Next
            Next

            Return False

        Catch exc As Exception
            _ErrMsg = "GetFieldValueList: " & exc.Message
            Return False
        Finally
            fiIndex = Nothing
            dt = Nothing
            dsXml = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Joins one column of the index, putting Separator after each value (default "&lt;") and
    ''' keeping the trailing one. mi_MsgFile is reduced to the bare file name, so two rows give
    ''' a.msg&lt;b.msg&lt;. EmptyValues is only ever set to True here, so the caller must pass it in
    ''' as False.
    ''' </summary>
    Public Function GetFieldValueList(ByVal PathName As String, ByVal FieldName As String, Optional ByVal Separator As String = "", Optional ByRef EmptyValues As Boolean = False) As String
        Dim dsXml As DataSet
        Dim dt As DataTable
        Dim fiIndex As FileInfo
        Try
            ResetErr()
            ResetMsg()

            Dim IndexFile As String = GetDir(PathName, True) & "mailtofileindex.xml.gz"

            Dim ErrMsg As String = ""
            Dim sRet As String = ""
            Dim sVal As String = ""

            If Separator = "" Then Separator = _FLChar

            fiIndex = New FileInfo(IndexFile)
            If Not fiIndex.Exists Then
                _LastMsg = "Indexfile not found in '" & PathName & "'"
                Return ""
            End If
            dsXml = LoadCompressedXml(fiIndex.FullName, ErrMsg)
            If dsXml Is Nothing Then
                _ErrMsg = "Exception in LoadCompressedXml (" & fiIndex.FullName & "): " & ErrMsg
                Return ""
            End If
            If dsXml.Tables.Count = 0 Then
                Return ""
            End If
            dt = dsXml.Tables(0)

            sRet = ""
            For i As Integer = 0 To dt.Rows.Count - 1
                If FieldName = "mi_MsgFile" Then
                    sVal = OnlyFileName(dt.Rows(i)("mi_MsgFile").ToString)
                Else
                    sVal = dt.Rows(i)(FieldName).ToString
                End If
                sRet &= sVal & Separator
                If sVal = "" Then EmptyValues = True
            Next
            Return sRet

        Catch exc As Exception
            _ErrMsg = "GetFieldValueList: " & exc.Message
            Return ""
        Finally
            fiIndex = Nothing
            dt = Nothing
            dsXml = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The same "&lt;" that ends each entry in _FileList and is the default for GetFieldValueList.
    ''' </summary>
    Public ReadOnly Property Separator As String
        Get
            Return _FLChar
        End Get
    End Property

    ''' <summary>
    ''' InStrRev returns a 1-based position, which as a 0-based Substring start points just past the
    ''' separator. For C:\M\a.msg the last backslash is at 5, and Substring(5) gives a.msg. A
    ''' forward slash is used only when no backslash exists, and a name with neither is returned
    ''' unchanged.
    ''' </summary>
    Private Function OnlyFileName(ByVal FullName As String) As String
        Try
            Dim iPos As Integer = InStrRev(FullName, "\")
            If iPos = 0 Then iPos = InStrRev(FullName, "/")
            If iPos = 0 Then Return FullName
            Return FullName.Substring(iPos)

        Catch exc As Exception
            _ErrMsg = "OnlyFileName: " & exc.Message
            Return FullName
        End Try
    End Function
End Class
