' Handles the main form's work around the message grid and the gzip-compressed XML index file kept
' in each message folder. The grid helpers bind a DataTable to dgvMsgData and reapply column
' visibility, order and sort from dgvColInfo. Other grid helpers save the scroll position, current
' row and selected rows before a rebind and restore them after it. The index helpers load the
' compressed XML into an XDocument, remove MailItem entries by file name, and write the file back
' compressed and hidden. The helpers share the fields _SkipEvent and _Interrupt with the event
' handlers: Escape in the tree view sets _Interrupt, and long loops check it.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Globalization
Imports System.Xml
Imports Microsoft.WindowsAPICodePack.Dialogs

Partial Public Class MainScreen
    Inherits System.Windows.Forms.Form

#Region " Declarations "

#End Region

#Region " Ribbon: File "

    ''' <summary>
    ''' When the MailToFile settings hold Test = True, the button downloads a text file over HTTP
    ''' into the local application data folder and shows either a success message or the error text.
    ''' Otherwise it opens message files through OpenMsgFiles.
    ''' </summary>
    Private Sub tsBtnOpenMsgs_Click(sender As Object, e As EventArgs) Handles tsBtnOpenMsgs.Click

        If INIRegistryLib.GetRegINIValue(INIRegistryLib.RegType.MailToFile_SETTINGS, "Test", "") = "True" Then

            Dim FName As String = "Allevik_Update_InformationNL.txt"

            Dim SourceURL As String = "https://www.vendor.example/" + FName
            Dim dft As String = Library.GetDir(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), True) + FName

            Try
                Using client As WebClient = New WebClient()
                    client.Credentials = New NetworkCredential("", "")
                    client.DownloadFile(SourceURL, dft)
                End Using

                ' A failed download throws and is handled by the catch blocks below, so this check
                ' only decides whether the success message is shown.
                If File.Exists(dft) Then
                    MsgBox("Gelukt", MsgBoxStyle.OkOnly)
                End If
            Catch ex As WebException
                MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            End Try

        Else
            OpenMsgFiles()
        End If

    End Sub


#End Region

#Region " DataGridView "

    ''' <summary>
    ''' Stores the grid's top visible row and the row index of the last entry in SelectedRows, for
    ''' SetDataGridViewIndexes to use after a rebind. With no selection, SelectedRows(-1) throws;
    ''' the error is only logged and the old values stay.
    ''' </summary>
    Private Sub GetDataGridViewIndexes()

        Try
            With dgvMsgData
                _FirstDisplayedScrollingRowIndex = .FirstDisplayedScrollingRowIndex
                _CurrentRowIndex = .SelectedRows(.SelectedRows.Count - 1).Cells("mi_MailID").RowIndex
            End With

        Catch ex As Exception
            Logger.Error_("GetDataGridViewIndexes", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Restores the saved top row and current row, limited to the rows that exist now. Example:
    ''' with _CurrentRowIndex = 12 and 5 rows, the loop steps YP down to 4. The saved top row goes
    ''' through Library.MinVal together with RowCount - 1.
    ''' </summary>
    Private Sub SetDataGridViewIndexes()

        Try
            Dim YP As Integer = _CurrentRowIndex
            With dgvMsgData
                ' An empty grid has no row that can be made current, so nothing is restored.
                If .RowCount = 0 Then Exit Sub
                .FirstDisplayedScrollingRowIndex = Library.MinVal(_FirstDisplayedScrollingRowIndex, .RowCount - 1)
                ' Steps YP down to the last existing row and stops at 0, so an index that is
                ' already in range is kept unchanged.
                While YP > 0 And YP >= .RowCount
                    YP -= 1
                End While
                .CurrentCell = .Rows(YP).Cells("mi_MailID")
            End With

        Catch ex As Exception
            Logger.Error_("SetDataGridViewIndexes", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns a copy of the table in which the mi_MsgFile paths point into FolderName. Only the
    ''' first row's directory is compared, ignoring case; if it matches, the copy is returned
    ''' untouched. Otherwise each row gets FolderName plus its own file name, the folder's index is
    ''' rewritten through XmlLibrary.ReplaceFolderXml, and the folder's entry is removed from
    ''' _DSList. On any exception the original table is returned.
    ''' </summary>
    Friend Function CheckXmlDirectory(ByVal FolderName As String, ByVal DataTableIn As DataTable) As DataTable

        Dim FirstFile As FileInfo
        Dim OldStatus As String = tsStatusLabel.Text
        Try
            ' Working on a copy means the caller's table stays unchanged if the rewrite throws
            ' partway through.
            Dim MsgListOut As DataTable = DataTableIn.Copy
            If MsgListOut.Rows.Count = 0 Then Return MsgListOut
            ' Example: a first row of C:\Old\a.msg with FolderName C:\New gives DirectoryName
            ' C:\Old, so the rewrite runs and the row becomes C:\New\a.msg.
            FirstFile = New FileInfo(MsgListOut.Rows(0)("mi_MsgFile").ToString)
            If FirstFile.DirectoryName.ToLower = FolderName.ToLower Then
                'If gz-file is OK, then return datatable. Else, it will be corrected.
                Return MsgListOut
            End If
            tsStatusLabel.Text = My.Resources.CorrectingFolder & " " + FolderName
            FirstFile = Nothing
            For i As Integer = 0 To MsgListOut.Rows.Count - 1
                FirstFile = New FileInfo(MsgListOut.Rows(i)("mi_MsgFile").ToString)
                MsgListOut.Rows(i)("mi_MsgFile") = FolderName + "\" + FirstFile.Name
                FirstFile = Nothing
                ' DoEvents keeps the UI responsive and lets an Escape press set _Interrupt, which
                ' ends the loop early. Rows not yet visited keep their old paths, and the index
                ' rewrite below still runs.
                Application.DoEvents()
                If _Interrupt Then Exit For
            Next
            If XmlLibrary.ReplaceFolderXml(FolderName) Then
                _DSList.RemoveDS(FolderName)
                Logger.Log("Correction of gz file succeeded! (" + FolderName + ")")
            Else
                Logger.Error_("CheckXmlDirectory", "Correction of foldername in gz file not succeeded or completed (" + FolderName + ")")
            End If
            Return MsgListOut

        Catch ex As Exception
            Logger.Error_("CheckXmlDirectory", ex.Message)
            Return DataTableIn

        Finally
            FirstFile = Nothing
            ' The status text is restored and _Interrupt is cleared on every exit path, so a stop
            ' request does not carry over into the next operation.
            tsStatusLabel.Text = OldStatus
            _Interrupt = False
        End Try
    End Function

    ''' <summary>
    ''' Turns a raw cell value into display text by column. mi_MailID becomes a regional date and
    ''' time built from its first 19 characters. Any non-empty mi_Attachments becomes the yes text,
    ''' and In and Out in mi_InOut map to resource texts. All other values pass through unchanged.
    ''' With ToExcel set, the date and mi_DBRef get a leading apostrophe, which spreadsheet programs
    ''' read as a mark to keep the value as text.
    ''' </summary>
    Private Function FormatCell(ByVal CellName As String, ByVal CellValue As Object, Optional ToExcel As Boolean = False) As String

        Try
            Dim V As String = If(CellValue Is Nothing, "", CellValue.ToString)
            If V = "" Then Return ""
            Select Case CellName
                Case "mi_MailID"
                    If ToExcel Then
                        ' Substring(0, 19) throws when the ID is shorter than 19 characters; the
                        ' handler then returns the raw value.
                        Return "'" + Library.RegionalDate(Library.MailID2DateTime(V.Substring(0, 19)), "G")
                    Else
                        Return Library.RegionalDate(Library.MailID2DateTime(V.Substring(0, 19)), "G")
                    End If
                Case "mi_Attachments"
                    If V <> "" Then Return My.Resources.ColYes
                Case "mi_InOut"
                    If V = "In" Then
                        Return My.Resources.ColIn
                    ElseIf V = "Out" Then
                        Return My.Resources.ColOut
                    End If
                Case "mi_DBRef"
                    If ToExcel Then
                        Return "'" + V
                    End If
            End Select

            Return V

        Catch ex As Exception
            Logger.Error_("FormatCell", ex.Message)
            Return If(CellValue Is Nothing, "", CellValue.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Asks Library.ShellExecAPI to run the print verb on the file name, quoted so that paths with
    ''' spaces stay whole. Returns True only on success. On failure, while _ShowErrors is set, the
    ''' last shell error is shown with OK and Cancel; Cancel clears _ShowErrors, so later failures
    ''' stay silent until it is set again.
    ''' </summary>
    Private Function PrintMsgFile(MsgFileName As String) As Boolean

        Try

            Dim ssMsgFileName As String = """" + MsgFileName + """"

            If Not Library.ShellExecAPI("print", ssMsgFileName, True) Then
                If _ShowErrors Then
                    Dim Q As MsgBoxResult = MsgBox(Library.GetLastShellExecError, MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel)
                    If Q = MsgBoxResult.Cancel Then
                        _ShowErrors = False
                    End If
                End If

                Return False
            End If

            Return True

        Catch ex As Exception
            Logger.Error_("PrintMsgFile", ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the system reports zero installed printers. If the query throws, it
    ''' returns False, so callers proceed as though printers exist.
    ''' </summary>
    Private Function NoPrinters() As Boolean

        Try
            Dim l As Integer = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count
            Return (l = 0)
        Catch ex As Exception
            Logger.Error_("NoPrinters", ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Binds DTable to the grid and reapplies the layout kept in dgvColInfo. If the bound column
    ''' count differs from dgvColInfo's, it returns False without applying the layout, because the
    ''' loops below pair columns by index. _SkipEvent stays True during the bind, so handlers that
    ''' check it, such as tv_KeyUp, skip their work. Finally resets _SkipEvent and
    ''' _DisplayIndexChanged.
    ''' </summary>
    Private Function SetDgvDataSource(DTable As DataTable, Optional OverrideColumns As Boolean = False) As Boolean

        Try
            With dgvMsgData

                .SuspendLayout()
                _SkipEvent = True
                .DataSource = DTable
                If .Columns.Count <> dgvColInfo.Columns.Count Then
                    Logger.Error_("SetDgvDataSource", "COLUMNS.COUNT DOES NOT MATCH! (" + .Columns.Count.ToString + " VS " + dgvColInfo.Columns.Count.ToString)
                    .ResumeLayout()
                    Return False
                End If

                ' Visibility, header text and widths are applied only on the first bind or on
                ' request. Display order and sort are reapplied on every bind.
                ' Mono's grid makes new columns on every bind (the hidden first column shows again):
                ' they are set up again as on the first bind.
                If _FirstTime2 Or OverrideColumns Or .Columns(0).Visible <> dgvColInfo.Columns(0).Visible Then
                    For i As Integer = 0 To dgvColInfo.Columns.Count - 1
                        .Columns(i).Visible = dgvColInfo.Columns(i).Visible
                        If .Columns(i).Visible Then
                            .Columns(i).HeaderText = dgvColInfo.Columns(i).HeaderText
                            .Columns(i).Width = dgvColInfo.GetColumnWidth(.Columns(i).Name)
                        End If
                    Next
                    .ColumnHeadersHeight = GetDesiredRowHeaderHeight()
                    _FirstTime2 = False
                End If

                Dim S As List(Of String) = dgvColInfo.DisplayOrderColumns
                ' Each shown column in turn goes last (just before the hidden last column under Mono,
                ' whose grid doesn't shift the other columns), so both give the saved order.
                For i As Integer = 0 To S.Count - 1
                    .Columns(S(i)).DisplayIndex = .Columns.Count - 1
                Next
                ' The sort glyph and DefaultView.Sort both come from dgvColInfo's saved sort
                ' column and direction; D means descending and any other value means ascending.
                If dgvColInfo.SortDirection = "D" Then .Columns(dgvColInfo.SortColumn).HeaderCell.SortGlyphDirection = SortOrder.Descending Else .Columns(dgvColInfo.SortColumn).HeaderCell.SortGlyphDirection = SortOrder.Ascending
                If .DataSource IsNot Nothing Then CType(.DataSource, DataTable).DefaultView.Sort = GetSortString(dgvColInfo.SortColumn, dgvColInfo.SortDirection)
                If .SelectedRows.Count > 0 Then .ClearSelection()
                ' The selection is cleared and the first row is made current, so each bind leaves
                ' the grid at a known position.
                If .Rows.Count > 0 Then .CurrentCell = .Rows(0).Cells("mi_MailID")
                Try
                    ' When an interrupt was requested, the bound table's rows are cleared, leaving
                    ' an empty grid. The inner handler stops a failure here from skipping
                    ' ResumeLayout and Refresh.
                    If _Interrupt Then .DataSource.rows.clear()
                Catch ex As Exception
                    Logger.Error_("SetDgvDataSource > Interrupt", ex.Message)
                End Try
                .ResumeLayout()
                .Refresh()

            End With

            Return True

        Catch ex As Exception
            Logger.Error_("SetDgvDataSource", ex.Message)
            dgvMsgData.ResumeLayout()
            Return False
        Finally
            _SkipEvent = False
            _DisplayIndexChanged = False
        End Try

    End Function

    ''' <summary>
    ''' Saves the current column layout into dgvColInfo. Hidden columns are first moved to the end
    ''' of the display order, working from the last index down, so the visible columns take display
    ''' indexes starting at 0. Then each visible column's name, display index and width is stored.
    ''' </summary>
    Private Sub UpdateColumnValues()

        Try
            With dgvMsgData
                .SuspendLayout()

                For i As Integer = .Columns.Count - 1 To 0 Step -1
                    If Not .Columns(i).Visible Then .Columns(i).DisplayIndex = .Columns.Count - 1
                Next

                For j As Integer = 0 To .Columns.Count - 1
                    If .Columns(j).Visible Then
                        dgvColInfo.SetColumnValues(.Columns(j).Name, .Columns(j).DisplayIndex, .Columns(j).Width)
                    End If
                Next
                .ResumeLayout()
            End With

        Catch ex As Exception
            Logger.Error_("UpdateColumnValues", ex.Message)
            dgvMsgData.ResumeLayout()
        End Try

    End Sub

    Private Function MinimumValue(int1 As Integer, int2 As Integer) As Integer
        If int1 > int2 Then
            Return int1
        End If
        Return int2
    End Function

#End Region

#Region " Menu Find "

    ''' <summary>
    ''' Find is enabled only while the grid or the message body box has focus; any exception is
    ''' ignored.
    ''' </summary>
    Private Sub EnableFindText()

        Try
            tsmiFindText.Enabled = (dgvMsgData.Focused Or rtbBody.Focused)
        Catch
        End Try

    End Sub

#End Region

#Region " Row selection save/restore "

    ''' <summary>
    ''' Replaces _SelectedRowKeys with the mi_MsgFile value of each selected row, so
    ''' RestoreRowSelection can match rows by file path after the grid is re-sorted or reloaded.
    ''' </summary>
    Private Sub SaveRowSelection()

        Try
            _SelectedRowKeys.Clear()
            If dgvMsgData.SelectedRows.Count = 0 Then Exit Sub
            For Each DGVR As DataGridViewRow In dgvMsgData.SelectedRows
                ' A null cell value makes ToString throw; the handler logs the error and keeps the
                ' keys gathered so far.
                _SelectedRowKeys.Add(DGVR.Cells("mi_MsgFile").Value.ToString)
            Next
        Catch ex As Exception
            Logger.Error_("SaveRowSelection", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reselects each row whose mi_MsgFile matches a saved key and scrolls so the lowest matching
    ''' row index is at the top. FirstRow starts at the last row, so when nothing matches the grid
    ''' scrolls to the end. Example: matches at rows 7 and 3 give FirstRow 3. The keys are cleared
    ''' in Finally, so a saved selection is restored only once.
    ''' </summary>
    Private Sub RestoreRowSelection()

        Try
            If _SelectedRowKeys.Count = 0 Then Exit Sub
            If dgvMsgData.Rows.Count = 0 Then Exit Sub
            dgvMsgData.ClearSelection()
            Dim K As String
            Dim FirstRow As Integer = dgvMsgData.Rows.Count - 1
            For i As Integer = dgvMsgData.Rows.Count - 1 To 0 Step -1
                K = dgvMsgData.Rows(i).Cells("mi_MsgFile").Value.ToString
                ' Compares every row with every key, so the work grows with rows times keys.
                For j As Integer = 0 To _SelectedRowKeys.Count - 1
                    If _SelectedRowKeys(j) = K Then
                        dgvMsgData.Rows(i).Selected = True
                        If i < FirstRow Then FirstRow = i
                        Exit For
                    End If
                Next
            Next
            dgvMsgData.FirstDisplayedScrollingRowIndex = FirstRow
        Catch ex As Exception
            Logger.Error_("RestoreRowSelection", ex.Message)
        Finally
            _SelectedRowKeys.Clear()
        End Try

    End Sub


    ''' <summary>
    ''' Writes an XML list of DirName's immediate subdirectories to Subdirs.m2fxml. It writes a
    ''' .m2ftmp file first and moves it into place only after the writer is closed. Both files are
    ''' deleted beforehand, so if writing fails, no Subdirs.m2fxml is left in the folder.
    ''' </summary>
    Private Sub RenewSubdirs(DirName As String)

        Dim writer As XmlWriter = Nothing
        Try

            Dim SubdirFile As String = Library.GetDir(DirName, True) + "Subdirs.m2fxml"
            Dim TmpFile As String = Library.GetDir(DirName, True) + "Subdirs.m2ftmp"
            If File.Exists(SubdirFile) Then File.Delete(SubdirFile)
            If File.Exists(TmpFile) Then File.Delete(TmpFile)

            writer = XmlWriter.Create(TmpFile, XmlLibrary.WriterSettings)

            writer.WriteStartDocument(True)
            writer.WriteComment("AlleVik Subdir Data")
            writer.WriteComment("----------------------")
            writer.WriteComment("This file should have been processed by the AlleVik Service Software.")
            writer.WriteComment("Please contact your helpdesk or ICT desk immediately!")
            writer.WriteComment("Or check www.vendor.example and send an email to helpdesk@vendor.example.")
            writer.WriteStartElement("Subdirs")

            For Each Subdir As String In System.IO.Directory.GetDirectories(DirName, "*.*", System.IO.SearchOption.TopDirectoryOnly)
                ' Stores each entry relative to DirName by cutting off its prefix. For DirName
                ' C:\Mail and C:\Mail\Sub the text is \Sub; the leading backslash stays when
                ' DirName has no trailing one.
                Subdir = Subdir.Substring(DirName.Length)
                writer.WriteElementString("Subdir", Subdir)
            Next
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Flush()
            ' Closing before File.Move releases the temp file; the later Close in Finally on the
            ' already closed writer does nothing more.
            writer.Close()
            File.Move(TmpFile, SubdirFile)

        Catch ex As Exception
            Logger.Error_("RenewSubdirs", ex.Message)
        Finally
            If writer IsNot Nothing Then writer.Close()
            writer = Nothing
        End Try

    End Sub

#End Region

#Region " XML related "

    ''' <summary>
    ''' Escape sets _Interrupt, which stops loops that check it, such as the one in
    ''' CheckXmlDirectory. Up or Down sets _ArrowPressed, which tv_KeyUp clears. Other keys are only
    ''' logged.
    ''' </summary>
    Private Sub tv_KeyDown(sender As Object, e As KeyEventArgs) Handles tv.KeyDown
        Logger.Value("e.KeyValue (KeyDown)", String.Concat(e.KeyValue.ToString, " ", Chr(e.KeyValue)))
        If Not e.KeyValue = Keys.Escape Then
            If e.KeyValue = Keys.Up Or e.KeyValue = Keys.Down Then
                _ArrowPressed = True
            End If
            Exit Sub
        End If

        _Interrupt = True
        Logger.Log("Escape pressed (tv)")
    End Sub

    ''' <summary>
    ''' On key release, if a path selection was marked as skipped through _SelectSkipped, SelectPath
    ''' runs once unless _SkipEvent is set. The flag is cleared either way.
    ''' </summary>
    Private Sub tv_KeyUp(sender As Object, e As KeyEventArgs) Handles tv.KeyUp
        Logger.Value("e.KeyValue (KeyUp)", String.Concat(e.KeyValue.ToString, " ", Chr(e.KeyValue)))
        _ArrowPressed = False
        If _SelectSkipped Then
            If Not _SkipEvent Then SelectPath()
            _SelectSkipped = False
        End If
    End Sub

    ''' <summary>
    ''' Tries several ways in turn to activate and raise the form and _sScreen, then restores
    ''' _WindowState if the form is minimized. retStr gains one letter after each step, so the
    ''' logged flow shows how far it got. For example, abc means the failure happened in the
    ''' ActivateForm call.
    ''' </summary>
    Private Sub TryToBringToFront()
        Dim retStr As String = "a"
        Try
            Logger.Log("_Load > Finally")

            _SkipEvent = False

            Library.SetActiveWnd(CInt(Handle))
            retStr += "b"
            Logger.Log("_Load > after SetActiveWnd")
            _SkipActivateMainscreen = False
            Focus()
            Activate()
            retStr += "c"
            Logger.Log("_Load > after Me.Activate()")
            Library.ActivateForm(CInt(Handle), Text, False)
            retStr += "d"
            Logger.Log("_Load > after ActivateForm")
            _sScreen.Activate()
            retStr += "e"
            Logger.Log("_Load > after _sScreen.Activate()")

            BringToFront()
            retStr += "f"
            Logger.Log("_Load > after Me.BringToFront()")
            If WindowState = FormWindowState.Minimized Then
                retStr += "g"
                WindowState = _WindowState
                retStr += "h"
                Logger.Log("MainScreen_Load: WindowState set to " & _WindowState.ToString & " !")
            End If
        Catch
            Logger.Error_("TryToBringToFront (flow=" + retStr + ")", Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Removes from a folder's compressed index every MailItem whose mi_MsgFile ends in the file
    ''' name from FullNameMsgXml. The index file named by MailToFileXmlMail_File is loaded, and it
    ''' is saved back only if something was removed. Returns False when the index file is missing or
    ''' any step fails; otherwise True, including when nothing matched.
    ''' </summary>
    Public Function RemoveXmlData(ByVal FullNameMsgXml As String) As Boolean
        Dim FI As FileInfo
        Dim zipData As Xml.Linq.XDocument
        Try
            ' The path is split at its last backslash: C:\Mail\x.msg gives folder C:\Mail and name
            ' x.msg.
            Dim i As Integer = FullNameMsgXml.LastIndexOf("\")
            If i = 0 Then Return False
            Dim PfadName As String = FullNameMsgXml.Substring(0, i)
            Dim MsgName As String = FullNameMsgXml.Substring(i + 1)
            FI = New FileInfo(PfadName + "\" + MailToFileXmlMail_File)
            If Not FI.Exists Then Return False

            zipData = GZipXml2XDoc(FI.FullName)

            Dim MailToDeleteRef As Xml.Linq.XElement = Nothing
            ' An item without an mi_MsgFile child makes the lambda throw, and the whole call
            ' returns False.
            Dim IT As IEnumerable(Of Xml.Linq.XElement) = zipData.Root.Elements(Xml.Linq.XName.Get("MailItem", "")).Where(Function(xEl) xEl.Element(Xml.Linq.XName.Get("mi_MsgFile", "")).Value.Split("\"c).Last = MsgName)

            Dim Flag As Boolean = False
            ' ToList takes a snapshot first, so removing elements does not disturb the lazy Where
            ' query.
            For Each MailToDelete As Xml.Linq.XElement In IT.ToList()
                If Flag Then
                    MailToDelete.Remove()
                Else
                    MailToDeleteRef = MailToDelete
                    MailToDelete.Remove()
                    Flag = True
                End If
            Next

            If Flag AndAlso Not CloseAndSave(zipData, FI.FullName) Then Return False
            Return True
        Catch
            Return False
        Finally
            FI = Nothing
            zipData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Opens the file, decompresses it through a GZipStream and loads it as an XDocument. Any
    ''' failure, such as a missing file or bad gzip or XML data, returns Nothing.
    ''' </summary>
    Private Function GZipXml2XDoc(GZipXmlFile As String) As Xml.Linq.XDocument

        Dim GZipFile As New FileInfo(GZipXmlFile)

        Dim XDoc As Xml.Linq.XDocument = Nothing
        Dim XmlReader As Xml.XmlReader
        Try
            Using fs As FileStream = GZipFile.OpenRead
                Using GZipStr As New Compression.GZipStream(fs, Compression.CompressionMode.Decompress)
                    XmlReader = Xml.XmlReader.Create(GZipStr, New Xml.XmlReaderSettings)
                    XDoc = Xml.Linq.XDocument.Load(XmlReader)
                End Using
            End Using
            Return XDoc
        Catch
            Return Nothing
        Finally
            GZipFile = Nothing
            XDoc = Nothing
            XmlReader = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Serializes XDoc, gzip-compresses it into ZipFile and marks the file hidden. A null document
    ''' counts as success and nothing is written. The old file is deleted before the new one is
    ''' written, so a failure in between leaves no file and returns False.
    ''' </summary>
    Private Function CloseAndSave(ByVal XDoc As Xml.Linq.XDocument, ByVal ZipFile As String) As Boolean
        Try
            If XDoc Is Nothing Then Return True
            If File.Exists(ZipFile) Then File.Delete(ZipFile)
            Dim bytes As Byte() = XDocToByteArray(XDoc)
            Using fs As FileStream = File.Create(ZipFile)
                ' Disposing the GZipStream before the FileStream writes the gzip footer into the
                ' file.
                Using gzs As New Compression.GZipStream(fs, Compression.CompressionMode.Compress)
                    gzs.Write(bytes, 0, bytes.Length)
                End Using
            End Using
            MakeFileHidden(ZipFile)
            Return True
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Saves XDoc through an XmlWriter into memory and returns the stream's full contents. Close
    ''' has to come before ToArray so that buffered output reaches the stream.
    ''' </summary>
    Private Function XDocToByteArray(ByVal XDoc As Xml.Linq.XDocument) As Byte()
        Dim bytes() As Byte
        Using MS As New MemoryStream
            Dim xml As XmlWriter = XmlWriter.Create(MS)
            XDoc.Save(xml)
            xml.Close()
            MS.Position = 0
            ReDim bytes(MS.Length) 'precize aanduiding betekent precize resultaaten.
            bytes = MS.ToArray
        End Using
        Return bytes
    End Function

    Private Sub MakeFileHidden(ByVal Fullname As String)
        Try
            ' Hidden is combined with Or into the existing attributes, so the file's other
            ' attributes are kept.
            File.SetAttributes(Fullname, File.GetAttributes(Fullname) Or FileAttributes.Hidden)
        Catch
            'Ignore if setting fails
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty table named after PathName with 17 string columns, in the order that AddMsg
    ''' fills them. SetDgvDataSource requires the bound column count to match dgvColInfo's.
    ''' </summary>
    Private Function MakeNewDataTable(PathName As String) As DataTable
        Try
            Dim MsgTable As New DataTable(PathName)
            With MsgTable
                .Columns.Add("mi_MsgFile", GetType(String))
                .Columns.Add("mi_MailID", GetType(String))
                .Columns.Add("mi_Title", GetType(String))
                .Columns.Add("mi_Subject", GetType(String))
                .Columns.Add("mi_From", GetType(String))
                .Columns.Add("mi_To", GetType(String))
                .Columns.Add("mi_CC", GetType(String))
                .Columns.Add("mi_BCC", GetType(String))
                .Columns.Add("mi_MailToFile", GetType(String))
                .Columns.Add("mi_InOut", GetType(String))
                .Columns.Add("mi_OutlookVersion", GetType(String))
                .Columns.Add("mi_WindowsVersion", GetType(String))
                .Columns.Add("mi_Attachments", GetType(String))
                .Columns.Add("mi_DBRef", GetType(String))
                .Columns.Add("mi_Database", GetType(String))
                .Columns.Add("mi_Body", GetType(String))
                .Columns.Add("mi_Conversation", GetType(String))
            End With
            Return MsgTable
        Catch ex As Exception
            Logger.Error_("MakeNewDataTable", ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds one row from Msg by position, so the values must follow MakeNewDataTable's column
    ''' order: Too fills mi_To and Ref fills mi_DBRef. On failure the table is returned as it is.
    ''' </summary>
    Private Function AddMsg(TableIn As DataTable, Msg As MsgFile) As DataTable
        Try
            With TableIn
                .Rows.Add(Msg.FullName, Msg.MailID, Msg.Title, Msg.Subject, Msg.From, Msg.Too, Msg.CC, Msg.BCC, Msg.MailToFile, Msg.InOut, Msg.OutlookVersion, Msg.WindowsVersion, Msg.Attachments, Msg.Ref, Msg.Database, Msg.Body, Msg.Conversation)
                Return TableIn
            End With
        Catch
            Return TableIn
        End Try
    End Function

#End Region

#Region " Language "

    ''' <summary>
    ''' Switches the UI thread's culture, so resource lookups such as My.Resources use lan. An
    ''' invalid culture name throws and is only logged. Texts already on the form are not changed
    ''' here; the log records one menu text as it stands.
    ''' </summary>
    Private Sub SetLanguage(lan As String)

        Try
            Thread.CurrentThread.CurrentUICulture = New CultureInfo(lan)
            Application.DoEvents()
            Logger.Log("Trying to set language to '" + lan + "'")
            Logger.Value("FileToolStripMenuItem.Text", FileToolStripMenuItem.Text)

        Catch ex As Exception
            Logger.Error_("SetLanguage", ex.Message)
        End Try

    End Sub

#End Region

End Class
