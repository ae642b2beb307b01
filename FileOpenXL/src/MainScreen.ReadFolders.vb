' Loads mail index data for the folder tree into the shared _DataTable and runs the Find dialog
' over it. ReadMsgs walks a folder and, if asked, its subfolders. For each folder it takes rows
' from a gzipped index file, from the _DSList cache, or by parsing every .msg file. It then
' removes duplicate file names and merges the rows into _DataTable, keyed on mi_MsgFile.
' GetSubdirs takes the subfolder list from a gzipped directory file when one exists, or lists the
' disk. FindMsgs collects search criteria, optionally drops cached folders, then searches and
' shows the result or exports it.
Imports FileOpenDBLib
Imports System.IO
Imports System.Xml
Imports System.IO.Compression
Imports Microsoft.VisualBasic.FileIO

Partial Public Class MainScreen
    Inherits Form

#Region "Private Declarations"

#End Region

#Region "Declaraties die de Designer nodig heeft"
#End Region

#Region "Initialisatiecode"
#End Region

#Region "Public Methods"

#Region "Read from disk"

    ''' <summary>
    ''' True when the first character of Drive occurs anywhere in Exceptions, ignoring case. For
    ''' example, Drive "D:\" with Exceptions "cd" gives True. An empty Exceptions string never
    ''' excludes a drive.
    ''' </summary>
    Private Function DriveExcepted(Drive As String, Exceptions As String) As Boolean
        If Exceptions = "" Then Return False
        If Exceptions.ToLower.Contains(Drive.ToLower.Substring(0, 1)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Treats Excluded as a bit mask with one bit per drive letter: A is bit value 1, B is 2, C is
    ''' 4, D is 8. Only the first character of Drive counts, and it is expected to be an uppercase
    ''' letter.
    ''' </summary>
    Private Function DriveExcluded(Drive As String, Excluded As Integer) As Boolean
        Try
            If Excluded = 0 Then Return False

            Dim TestEx As Integer = 0
            Dim cDrive As Integer = Asc(Drive) - 64

            ' Leaves TestEx at 2^(cDrive-1). For "C", cDrive is 3 and the loop gives 1, 2, 4, so
            ' Excluded = 4 or 5 marks C as excluded.
            For i = 1 To cDrive
                If TestEx = 0 Then
                    TestEx = 1
                Else
                    TestEx = TestEx * 2
                End If
            Next

            Return ((TestEx And Excluded) <> 0)
        Catch ex As Exception
            Logger.Error_("DriveExcluded", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' With SubdirNameOnly only the node's own caption is returned. Otherwise the whole tree path
    ''' from the root is passed through GetDir.
    ''' </summary>
    Private Function Node2Path(tNode As TreeNode, Optional SubdirNameOnly As Boolean = False, Optional AddBackslash As Boolean = False) As String
        If SubdirNameOnly Then
            Node2Path = tNode.Text
            If AddBackslash Then Node2Path &= "\"
        Else
            Node2Path = GetDir(tNode.FullPath, AddBackslash)
        End If
    End Function

    ''' <summary>
    ''' Builds the empty schema of _DataTable by writing a one-item XML template and letting
    ''' DataSet.ReadXml infer the columns. Each column of dgvColInfo becomes a column, so the grid's
    ''' column names must be valid XML element names.
    ''' </summary>
    Friend Function InitDataTable() As Boolean
        Dim xmlTxt As XmlTextWriter = Nothing
        Dim xmlMemStream As MemoryStream = Nothing
        Dim xmlDs As New DataSet("Temp")
        Dim pKeyClm(1) As DataColumn

        ' Ensures _DataTable is not Nothing even when a later step throws before the inferred
        ' table replaces it.
        If _DataTable Is Nothing Then _DataTable = New DataTable("MailToFileInfo")

        Try
            ' Aanmaken van de xmlTextWriter die de output naar de Memorystream schrijft
            xmlMemStream = New MemoryStream
            xmlTxt = New XmlTextWriter(xmlMemStream, System.Text.Encoding.UTF8)
            ' XMLTextWriter proberen 
            With xmlTxt                          ' met With alleen . is voldoende om 
                .Formatting = Formatting.Indented    ' gebruik te maken van de opties  !
                .Indentation = 2
                .WriteStartDocument(True)
                .WriteStartElement("DirectoryInfo")
                .WriteStartElement("MailItem")
                ' One empty child element per grid column, so every column is inferred as a text
                ' column with the same name.
                For i = 0 To (dgvColInfo.Columns.Count - 1)
                    .WriteStartElement(dgvColInfo.Columns(i).Name)
                    .WriteEndElement()
                Next
                .WriteEndElement()   ' End Element
                .WriteEndElement()   ' End Element
                .WriteEndDocument()  ' End Document
                .Flush()
            End With
            ' The writer has filled the stream, so it is rewound before ReadXml reads it back.
            xmlMemStream.Position = 0 ' Helaas is sprake van een extra kopie
            xmlDs.ReadXml(xmlMemStream)
            _DataTable = xmlDs.Tables(0)

            ' mi_MsgFile must be one of the grid's column names, because it becomes the key that
            ' TryMerge uses to match rows.
            pKeyClm(0) = _DataTable.Columns("mi_MsgFile")

            ' Any constraints that inference created are removed first, so only the mi_MsgFile key
            ' remains.
            While _DataTable.Constraints.Count > 0
                _DataTable.Constraints.RemoveAt(0)
            End While
            _DataTable.PrimaryKey = pKeyClm

            Return True
        Catch ex As Exception
            Logger.Error_("InitDataTable", ex.Message)
            Return False
        Finally
            If xmlMemStream IsNot Nothing Then
                xmlMemStream.Close()
                xmlMemStream = Nothing
            End If
            If xmlTxt IsNot Nothing Then
                xmlTxt.Close()
                xmlTxt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads one folder into _DataTable and, when Subdirs is set, recurses into each subfolder that
    ''' is not in the skip list. aCounter collects one letter per checkpoint reached and is logged
    ''' in Finally to show how far the call got.
    ''' </summary>
    Private Function ReadMsgs(ByVal DirectoryName As String, Subdirs As Boolean) As Boolean
        Dim Dirname As String = Library.GetDir(DirectoryName, False)
        Dim DS As DataSet = New DataSet
        Dim DT As DataTable = Nothing
        Dim SubDirList As List(Of String) = New List(Of String)
        Dim DTFound As DataTable = Nothing
        Dim aCounter As String = "a"

        Dim tDS As M2FDataset = Nothing

        Try
            Application.DoEvents()
            If _Interrupt Then Return False
            aCounter &= "b"

            If DirectoryName = "" Then Return False
            aCounter &= "c"

            If Not Microsoft.VisualBasic.FileIO.FileSystem.DirectoryExists(Dirname) Then Return False
            aCounter &= "d"

            ' Only folders under the path of the selected tree node are read. An error in these
            ' checks, such as no selected node, is caught, marked with "f", and the read goes on.
            If Not Dirname.StartsWith(Node2Path(tv.SelectedNode)) Then Return False
            aCounter &= "e"
        Catch ex As Exception
            aCounter &= "f"
        End Try

        Try
            Dim MustRead As Boolean = False

            ' An existing index file is the fastest source. ReadCompressedXml may serve it from
            ' the _DSList cache unless the file on disk is newer.
            If FileIO.FileSystem.FileExists(Dirname & "\mailtofileindex.xml.gz") Then
                aCounter &= "g"

                DS = ReadCompressedXml(Dirname & "\mailtofileindex.xml.gz", True, False)
                If DS IsNot Nothing Then
                    aCounter &= "h"
                    If DS.Tables.Count > 0 Then DT = DS.Tables(0)
                End If
                If DT IsNot Nothing Then
                    aCounter &= "i"
                    ' The index rows pass the directory check and duplicate removal before
                    ' merging, so a duplicate mi_MsgFile does not break the primary key of
                    ' _DataTable.
                    DT = CheckXmlDirectory(Dirname, DT)
                    DT = CheckConstraint(DT)

                    _DataTable = TryMerge(DT)
                End If
            Else
                MustRead = True
            End If

            If MustRead Then
                ' With no index file, the _DSList cache for this folder is tried next, and the
                ' .msg files are parsed only when that also has no table.
                DS = _DSList.GetDS(GetDir(DirectoryName, False))
                If DS IsNot Nothing Then
                    If DS.Tables.Count > 0 Then
                        DT = DS.Tables(0)
                        MustRead = False
                    End If
                End If
                If MustRead Then
                    DT = MakeNewDataTable(Dirname)
                    Dim diI As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Dirname)
                    If diI.Exists Then
                        Dim f As System.IO.FileInfo
                        Dim m As MsgFile

                        ' Lees bestanden en voeg toe/append aan DataTable
                        For Each f In diI.GetFiles("*.msg", IO.SearchOption.TopDirectoryOnly)

                            m = MsgLib.ReadSingleFile(f.FullName)

                            tsStatusLabel.Text = My.Resources.ReadingFromDisk & " " & f.FullName & "..."
                            Application.DoEvents()
                            ' An interrupt stops parsing midway, and the rows read so far are
                            ' still merged below.
                            If _Interrupt Then Exit For

                            DT = AddMsg(DT, m)
                        Next
                    End If
                End If

                DT = CheckConstraint(DT)
                _DataTable = TryMerge(DT)

                ' A folder read only partly because of an interrupt is not cached, so a later read
                ' parses it again. Tables from an index file or the cache are not added a second
                ' time.
                If Not _Interrupt And MustRead Then
                    tDS = New M2FDataset(Dirname)
                    tDS.DataSetName = GetDir(Dirname, False)
                    tDS.Tables.Add(DT)
                    _DSList.AddDS(tDS)
                End If
            End If

            If Subdirs Then
                ' When rows came from the index or the cache, GetSubdirs may use the stored
                ' directory list. After a disk read the subfolders are listed straight from disk.
                If Not MustRead Then
                    SubDirList = GetSubdirs(Dirname)
                Else
                    For Each tSubDirName As String In Directory.GetDirectories(Dirname)
                        SubDirList.Add(tSubDirName)
                    Next
                End If
            End If

            aCounter &= "j"
            If Subdirs AndAlso (SubDirList IsNot Nothing) Then

                aCounter &= "k"
                For Each SubDirName As String In SubDirList
                    aCounter &= "l"

                    If Not Library.InSkipList(SubDirName) Then
                        aCounter &= "m"
                        ' The result of the recursive call is ignored, so a failing subfolder does
                        ' not stop its siblings. _Interrupt is checked after each subfolder to end
                        ' the whole walk.
                        ReadMsgs(SubDirName, Subdirs)
                        Application.DoEvents()
                        If _Interrupt Then Return False
                    End If
                Next
            End If

            Return True
        Catch ex As System.Data.ConstraintException
            Logger.Error_("ReadMsgs - Constraint Error in map '" & Dirname & "'", ex.Message)
            Return False
        Catch ex As Exception
            Logger.Error_("ReadMsgs", ex.Message)
            Return False
        Finally
            DT = Nothing
            DTFound = Nothing
            DS = Nothing

            Logger.Log("ReadMsgs (" & aCounter & ")")
        End Try
    End Function

    ''' <summary>
    ''' Merges into the shared _DataTable and returns that same instance. Because mi_MsgFile is the
    ''' primary key, a row with a known file name updates the existing row instead of being added
    ''' again. On an error the table is returned as it is, with the error logged.
    ''' </summary>
    Private Function TryMerge(DTMerge As DataTable) As DataTable
        Try
            Dim DT = _DataTable
            DT.Merge(DTMerge, True)
            Return DT
        Catch ex As Exception
            Logger.Error_("TryMerge", ex.Message)
            Return _DataTable
        End Try
    End Function

    ''' <summary>
    ''' Keeps one row per mi_MsgFile value, comparing case-sensitively, and returns the same table
    ''' instance.
    ''' </summary>
    Private Function CheckConstraint(DTIn As DataTable) As DataTable
        Try
            Dim DoubleTest As List(Of String) = New List(Of String)
            Dim MsgFileName As String
            Dim DoubleMap = ""
            Dim Deleted As Boolean = False
            ' The loop runs backwards, so the last occurrence is kept and earlier ones are
            ' deleted. For rows [a, b, a], index 2 keeps "a", index 1 keeps "b" and index 0
            ' deletes "a". Walking down also keeps the remaining indexes valid as rows go.
            For idx = DTIn.Rows.Count - 1 To 0 Step -1
                MsgFileName = DTIn.Rows(idx).Item("mi_MsgFile").ToString
                If DoubleTest.Contains(MsgFileName) Then
                    Deleted = True
                    DTIn.Rows(idx).Delete()
                    ' Ends up holding the duplicate with the lowest index, which is the one named
                    ' in the log.
                    DoubleMap = MsgFileName
                Else
                    DoubleTest.Add(MsgFileName)
                End If

            Next
            If Deleted Then Logger.Error_("CheckConstraint", "(First) double Msg in index=" & DoubleMap)

            Return DTIn
        Catch ex As Exception
            Logger.Error_("CheckConstraint", ex.Message)
            Return DTIn
        End Try
    End Function

    ''' <summary>
    ''' Always returns a new table, never _TableIn itself. When the table is empty or SubdirPath is
    ''' "", the new table is a full copy. Otherwise it holds only the rows whose mi_MsgFile passes
    ''' InSubdir.
    ''' </summary>
    Friend Function ReadFromDataTable(_TableIn As DataTable, SubdirPath As String, Optional ReadSubdirs As Boolean = False) As DataTable
        Try
            If _TableIn.Rows.Count = 0 Then
                Return _TableIn.Copy()
            End If

            If SubdirPath = "" Then
                Return _TableIn.Copy()
            End If

            Dim rows As IEnumerable(Of DataRow)
            rows = From singleRow In _TableIn Where InSubdir(CellValue:=singleRow.Item("mi_MsgFile").ToString, SubdirPath:=SubdirPath, ReadSubdirs:=ReadSubdirs)

            ' Copy followed by Rows.Clear keeps the columns and key of the source but drops its
            ' rows, so the matching rows can be imported into a table with the same schema.
            Dim _Table As DataTable = _TableIn.Copy
            _Table.Rows.Clear()
            For Each row As DataRow In rows
                _Table.ImportRow(row)
            Next
            Return _Table.Copy
        Catch ex As Exception
            Logger.Error_("ReadFromDataTable", ex.Message)
            Return _TableIn.Copy()
        End Try
    End Function

    ''' <summary>
    ''' Decides whether a stored .msg path lies in SubdirPath, directly or, with ReadSubdirs, at any
    ''' depth. Any exception, such as a cell value without a backslash, gives False.
    ''' </summary>
    Private Function InSubdir(CellValue As String, SubdirPath As String, Optional ReadSubdirs As Boolean = False) As Boolean
        Try
            Dim LCell As String = CellValue.ToLower
            ' The folder is compared in lowercase with a trailing backslash, so "C:\Mail" and
            ' "c:\mail\" count as equal.
            Dim LPath As String = GetDir(SubdirPath, True).ToLower

            If LCell.Length <= LPath.Length Then Return False

            ' The lowercased folder part of the cell is compared with SubdirPath as given. When
            ' they differ, the cell's file name is re-rooted under SubdirPath before the prefix
            ' test.
            If LCell.Substring(0, LCell.LastIndexOf("\")) <> SubdirPath Then
                LCell = GetDir(SubdirPath, False) & LCell.Substring(LCell.LastIndexOf("\"))
            End If

            If LCell.Substring(0, LPath.Length).ToLower <> LPath Then Return False

            ' The part after the folder prefix is the path relative to SubdirPath. Without a
            ' backslash the file lies directly in the folder, and deeper files pass only when
            ' ReadSubdirs is set.
            Return (ReadSubdirs Or (Not LCell.Substring(LPath.Length).Contains("\")))

        Catch ex As Exception
            Return False
        End Try
    End Function

#Region "Read Subdirectories"
    ''' <summary>
    ''' Gives the full paths of the subfolders of Dirname. The list comes from mailtofiledir.xml.gz
    ''' when that file is readable, and from disk otherwise. Returns Nothing when the file has no
    ''' table or on an error. The CheckSubdirs flag applies to one call only, because Finally clears
    ''' it.
    ''' </summary>
    Private Function GetSubdirs(Dirname As String) As List(Of String)
        Dim SubdirTable As DataTable = Nothing
        Dim SubdirKeys As String = ""
        Dim TempDS As DataSet = Nothing

        Try
            Application.DoEvents()

            ' The "Computer\" root has no subfolders of its own here.
            If Dirname = "Computer\" Then Return New List(Of String)

            Dim ResultPath As String = Library.GetDir(Dirname, True)
            If FileIO.FileSystem.FileExists(ResultPath & "mailtofiledir.xml.gz") Then ' read from (gzipped) XML

                ' The directory file is read straight from disk, bypassing the _DSList cache, and
                ' without a status text.
                TempDS = ReadCompressedXml(ResultPath & "mailtofiledir.xml.gz", False, True)
                If TempDS Is Nothing Then
                    Logger.Log("TempDs Is Nothing")
                    Return GetSubdirList(ResultPath, False)
                ElseIf TempDS.Tables.Count = 0 Then
                    Return Nothing
                Else
                    SubdirTable = TempDS.Tables(0)
                End If
                Logger.Value("SubdirTable", SubdirTable.ToString)
                SubdirKeys = ""
                If SubdirTable IsNot Nothing Then
                    Logger.Log("SubdirTable IsNot Nothing")
                    Logger.Value("SubdirTable.Rows.Count", SubdirTable.Rows.Count.ToString)
                    For i = 0 To (SubdirTable.Rows.Count - 1)
                        ' Each name from the first column is made a full path and appended to a
                        ' "|"-separated list. That is the format GetSubdirList splits.
                        SubdirKeys &= ResultPath & (SubdirTable.Rows(i).Item(0).ToString) & "|"
                        If _Interrupt Then Exit For

                        ' In check mode, a single listed folder missing from disk makes the stored
                        ' list stale. The file is deleted and the disk listing is used instead.
                        If CheckSubdirs Then ' read this dir for check mode only...
                            If Not FileIO.FileSystem.DirectoryExists(ResultPath & SubdirTable.Rows(i).Item(0).ToString) Then
                                SubdirKeys = ""
                                TryDelete(ResultPath & "mailtofiledir.xml.gz")
                                Exit For
                            End If
                        End If
                    Next
                Else
                    Logger.Log("SubdirTable Is Nothing; using GetDirectories...")
                End If
                If SubdirKeys = "" Then
                    Return GetSubdirList(ResultPath, False)
                Else
                    ' Drops the trailing "|".
                    SubdirKeys = SubdirKeys.Substring(0, SubdirKeys.Length - 1)
                End If
                Logger.Value("SubdirNames", SubdirKeys)
                ' A single folder gives a list with no "|", so SplitAnyway makes GetSubdirList
                ' treat it as a list. Otherwise GetSubdirList would list the folders inside that
                ' path.
                Return GetSubdirList(SubdirKeys, SubdirTable.Rows.Count = 1)
            Else
                Return GetSubdirList(ResultPath, False)
            End If
        Catch ex As Exception
            Logger.Error_("GetSubdirs", ex.Message)
            Return Nothing
        Finally
            SubdirTable = Nothing
            TempDS = Nothing
            CheckSubdirs = False
        End Try
    End Function

    ''' <summary>
    ''' DirInfo is either a "|"-separated list of paths or one folder whose subfolders are listed
    ''' from disk. Each entry goes through GetDir without a trailing backslash. On an error an empty
    ''' list is returned.
    ''' </summary>
    Private Function GetSubdirList(DirInfo As String, Optional SplitAnyway As Boolean = False) As List(Of String)
        Try
            Dim SubDirNames As New List(Of String)

            Dim SDirList() As String = Nothing
            If DirInfo.Contains("|") Or SplitAnyway Then
                SDirList = DirInfo.Split("|".ToCharArray)
            Else
                SDirList = Directory.GetDirectories(DirInfo)
            End If
            For Each F In SDirList
                SubDirNames.Add(GetDir(F, False))
            Next

            Return SubDirNames
        Catch ex As Exception
            Logger.Error_("GetSubdirs", ex.Message)
            Return New List(Of String)
        End Try
    End Function

    ''' <summary>
    ''' Deletes a file and only logs failures, so callers go on whether or not the file could be
    ''' removed.
    ''' </summary>
    Private Sub TryDelete(FullName As String)
        Try
            Logger.Log("Deleting " & FullName)
            System.IO.File.Delete(FullName)
            Application.DoEvents()
        Catch ex As Exception
            Logger.Error_("TryDelete (" & FullName & ")", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Joins folder names with "|", the format that GetSubdirList splits. An empty array gives "".
    ''' </summary>
    Private Function WriteSubdirs(Subdirs() As String) As String
        Try
            Dim AllNames As String = ""
            For Each SDir As String In Subdirs
                AllNames &= SDir & "|"
            Next
            If AllNames = "" Then Return ""
            AllNames = AllNames.Substring(0, AllNames.Length - 1)
            Return AllNames
        Catch ex As Exception
            Logger.Error_("WiteSubdirs", ex.Message)
            Return Subdirs.ToString
        End Try
    End Function
#End Region

#End Region

#Region "(De)Compress"

    ''' <summary>
    ''' With ReadFromList, the _DSList cache entry for the file's folder is used unless it is
    ''' missing or older than the file. A fresh read is put into the cache. Without ReadFromList the
    ''' file is always decompressed and the cache is left alone.
    ''' </summary>
    Private Function ReadCompressedXml(XmlFile As String, Optional ReadFromList As Boolean = True, Optional SkipStatusText As Boolean = False) As DataSet
        Dim ds As M2FDataset = Nothing
        Dim InfoFile As IO.FileInfo = New IO.FileInfo(XmlFile)

        ' A Static local, so the permission message box appears only once for this form however
        ' many files fail. Each failure is still logged.
        Static ErrorShown As Boolean = False

        Try
            Application.DoEvents()

            If ReadFromList Then
                If Not SkipStatusText Then tsStatusLabel.Text = My.Resources.ReadingFolder & " " & InfoFile.DirectoryName
                Application.DoEvents()
                ds = _DSList.GetDS(InfoFile.DirectoryName)
                ' FileDateTime is the file's last write time, so a rewritten index invalidates the
                ' cached copy.
                If (ds Is Nothing) OrElse (FileDateTime(XmlFile) > ds.Moment) Then
                    If Not SkipStatusText Then tsStatusLabel.Text = My.Resources.ReadingFromDisk & " " & InfoFile.DirectoryName
                    Application.DoEvents()
                    Logger.Log("Read mail from disk (" & InfoFile.DirectoryName & ")")
                    ds = Decompress(InfoFile)
                    _DSList.AddDS(ds)
                Else
                    Logger.Log("Read mail from list (" & InfoFile.DirectoryName & ")")
                End If
            Else
                If Not SkipStatusText Then tsStatusLabel.Text = My.Resources.ReadingFromDisk & " " & InfoFile.DirectoryName
                Application.DoEvents()
                ds = Decompress(InfoFile)
            End If

            Return ds
        Catch ex As Exception
            If Not ErrorShown Then
                MessageBox.Show(My.Resources.CannotRead & ":" & vbCrLf & XmlFile & vbCrLf & vbCrLf & My.Resources.AdequatePermissions & vbCrLf & My.Resources.HelpDesk, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ErrorShown = True
            End If
            Logger.Error_("ReadCompressedXml", (ex.Message & ". Bestand: " & XmlFile))
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Decompresses a gzipped XML file into a new M2FDataset, inferring the schema from the data.
    ''' Returns Nothing on any error.
    ''' </summary>
    Private Function Decompress(fi As FileInfo) As M2FDataset
        Try
            Dim ds As M2FDataset = New M2FDataset

            Using InStream As FileStream = fi.OpenRead()
                Using DecompressionStream As GZipStream = New GZipStream(InStream, CompressionMode.Decompress)
                    ds.ReadXml(DecompressionStream, XmlReadMode.InferSchema)
                End Using
            End Using
            ' The name becomes the folder path, the same string that ReadCompressedXml passes to
            ' _DSList.GetDS.
            ds.DataSetName = fi.DirectoryName
            Return ds
        Catch ex As Exception
            Logger.Error_("Decompress", ex.Message)
            Return Nothing
        End Try
    End Function
#End Region

#Region "Search functionality and filter"

#Region "Find Form"

    ''' <summary>
    ''' Runs one search session. It shows the Find dialog starting from the node's folder and
    ''' applies the chosen folder and reread options. It then searches and fills the grid or exports
    ''' to Excel. Returns True only when a search ran.
    ''' </summary>
    Private Function FindMsgs(StartNode As TreeNode) As Boolean

        Try
            Dim StartPath As String = GetNodePath(StartNode)
            ' An empty or unreachable start folder falls back to "C:\".
            If StartPath = "" Then StartPath = "C:\"
            If Not LocalNetwork.foDirectoryExists(StartPath) Then StartPath = "C:\"
            Logger.MethodTrace("FindMsgs (" & StartPath & ")", True)

            _Interrupt = False
            Logger.Value("_Interrupt (Find)", "False")

            ' The dialog is created once and reused, so earlier entries stay in it. NewSession
            ' tells it a new search begins.
            If _FindForm Is Nothing Then _FindForm = New Find
            _FindForm.NewSession = True

            _FindForm.txtDirectory.Text = StartPath
            With _FindForm.txtFind
                .SelectionStart = 0
                .SelectionLength = .TextLength
            End With

            ' The Excel option is offered only when the user setting Extra/"" holds "true".
            _FindForm.chkExcel.Visible = (GetRegINIValue(RegType.FileOpen_USER_SETTINGS, "Extra", "").ToLower = "true")
            Dim fr As DialogResult = _FindForm.ShowDialog(Me)
            PushForm(Me)
            If fr = Windows.Forms.DialogResult.OK Then
                Cursor = Cursors.WaitCursor
                dgvMsgData.Cursor = Cursors.WaitCursor
                rtbBody.Cursor = Cursors.WaitCursor

                _DataFilter = Nothing

                If _Search Is Nothing Then _Search = New Search

                If _FindForm.txtDirectory.Text <> StartPath Then
                    Logger.Log("Zoekfolder gewijzigd van '" & StartPath & "' in '" & _FindForm.txtDirectory.Text & "'.")
                    StartPath = _FindForm.txtDirectory.Text
                    ExpandNode(StartPath)
                    tscbDirectories.Text = StartPath
                End If

                ' Reread drops the cached data for the start folder, and with subfolders for those
                ' below it too, so the search reads from disk again.
                If _FindForm.chkReread.Checked Then
                    _DSList.RemoveDS(StartPath)
                    If _FindForm.chkSubdirs.Checked Then
                        RemoveAllFromList(StartPath)
                    End If
                End If

                ' The date format is inferred once from the first row's mi_MailID and then kept
                ' for later searches. "yyyy-MM-dd" is the default when nothing can be inferred.
                If _DateTimeFormat = "" Then
                    If _DataTable.Rows.Count > 0 Then
                        _DateTimeFormat = InferDTFormat(_DataTable.Rows(0).Item("mi_MailID").ToString)
                    End If
                    If _DateTimeFormat = "" Then
                        _DateTimeFormat = "yyyy-MM-dd"
                    End If
                End If
                ' Invalid criteria end the session here. Finally still restores the cursors.
                If _Search.SetCriteria(_FindForm, _DateTimeFormat) Then
                    LogCriteria()
                Else
                    Return False
                End If

                ' Clearing can fail, for example when the grid has no bound table yet. The grid is
                ' emptied only as a courtesy, so the error is ignored.
                Try
                    dgvMsgData.DataSource.Rows.Clear()
                Catch ex As Exception
                    ' rubbish...
                End Try


                ' The Excel path runs the same search but sends the result to Excel instead of the
                ' grid, and only after the user confirms.
                If _FindForm.chkExcel.Checked Then
                    If MsgBox("Gegevens naar Excel exporteren?", MsgBoxStyle.YesNo, "Extra") = MsgBoxResult.Yes Then
                        DoSearch()
                        Export2Excel()
                    End If
                Else
                    DisplayScreenHeader(My.Resources.Searching)
                    DoSearch()

                    QueryToDatagrid()
                    If dgvMsgData.Rows.Count > 0 Then dgvMsgData.Rows(0).Selected = True
                    dgvMsgData.Focus()
                End If
                Return True
            Else
                ' On Cancel the main window is brought back to the front.
                Library.SetActiveWnd(CInt(Handle))
                Focus()
                Return False
            End If

        Catch ex As Exception
            Logger.Error_("FindMsgs", ex.Message)
            DisplayScreenHeader(My.Resources.ErrorOccurred & " " & My.Resources.HelpDesk)
            Return False
        Finally
            Cursor = Cursors.Default
            dgvMsgData.Cursor = Cursors.Default
            rtbBody.Cursor = Cursors.Default
            Logger.MethodTrace("FindMsgs", False)
        End Try

    End Function

#End Region

#End Region

#End Region

End Class
