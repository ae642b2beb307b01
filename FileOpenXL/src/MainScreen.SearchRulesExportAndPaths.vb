' Part of the main form that matches message rows against search text and date bounds, exports the
' loaded rows to Excel, shows one row's details, and loads or maps folders selected in the tree.
' Search checks read string columns from a DataRow, and every text test goes through MyContains.
' Export and folder loading share the form's _DataTable and the _Interrupt flag. Both reset
' _Interrupt when they finish, so a stop request lasts for only one run. Path helpers compare tree
' node paths with file system paths case-insensitively, so a message file can be placed under the
' current tree root.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports FileOpenXL.LocalNetwork

Partial Public Class MainScreen
    Inherits Form

#Region "Check Fields"

    ''' <summary>
    ''' Returns True when the row matches SearchString in any of the named columns. Text with no
    ''' space is one term that any column must contain. Otherwise the words are tested under
    ''' Condition, checked in this order: Whole, then Or, then And. If none of these is set the
    ''' result is False. Errors are logged and give False.
    ''' </summary>
    Private Function ContainsWords(r As DataRow,
                                   Fields As List(Of String),
                                   SearchString As String,
                                   Condition As Search.ConditionType) As Boolean
        ' MethName collects one letter or index per step and is logged on exit as a trail of the
        ' path taken. For example, a single-word search that first matches in column 1 logs
        ' "abc0xy1xy!".
        Dim MethName As String = "a"
        Dim Retval As Boolean = False
        Try
            logger.MethodTrace("ContainsWords2", True)
            If r Is Nothing Then
                logger.Value("r Is Nothing", "True")
                Return False
            End If

            ' An empty column list or empty search text can never match, so both return before any
            ' column is read.
            If Fields.Count = 0 Or SearchString = "" Then
                Return False
            End If

            MethName += "b"

            ' InStr returns 0 when no space is present, which selects the single-term path.
            If InStr(SearchString, " ") = 0 Then
                'Single search string. Walk through all relevant fields:
                MethName += "c"
                For ix1 As Integer = 0 To Fields.Count - 1
                    MethName += ix1.ToString
                    logger.Value("Fields.Item(" & ix1.ToString & ").Name", Fields(ix1))

                    'Get the field from the DB:

                    Dim fldValue = ""
                    Try
                        ' A missing or non-string column throws here and the error is logged;
                        ' fldValue then stays "" and cannot match. A DBNull value gives Nothing,
                        ' which MyContains also treats as no match.
                        fldValue = r.Field(Of String)(Fields(ix1))
                        MethName += "x"
                    Catch ex As Exception
                        logger.Error_("ContainsWords > fldValue", ex.Message)
                    End Try

                    MethName += "y"
                    ' The first matching column ends the search, so later columns are never read.
                    If MyContains(fldValue, SearchString) Then
                        MethName += "!"
                        Retval = True
                        Return Retval
                    End If
                Next

                Retval = False
                Return Retval
            Else
                ' Splitting on single spaces gives an empty word for each extra adjacent space.
                ' MyContains never matches an empty word.
                Dim work = SearchString.Split(" ".ToCharArray())
                MethName += "c2"
                ' The phrase is rebuilt by joining the words with one space and dropping the
                ' trailing space. It must then appear as one piece inside a single column.
                If Condition.Cond_Whole Then
                    'Words should be an exact search string

                    MethName += "d"
                    Dim SearchWord = ""

                    For ix1 As Integer = 0 To work.Length - 1
                        MethName += "e"
                        SearchWord = SearchWord & work(ix1) & " "
                    Next
                    MethName += "f"
                    SearchWord = SearchWord.Substring(0, SearchWord.Length - 1)

                    MethName += "g"
                    'Find the exact search string in any relevant field
                    For ix1 As Integer = 0 To Fields.Count - 1
                        MethName += "1"

                        'Get the field from the DB:
                        Dim fldValue = ""
                        Try
                            fldValue = r.Field(Of String)(Fields(ix1))
                            MethName += "x"
                        Catch ex As Exception
                            logger.Error_("ContainsWords > fldValue", ex.Message)
                        End Try

                        If MyContains(fldValue, SearchWord) Then
                            'Found a field containing all words:
                            MethName += "!"
                            Retval = True
                            Return Retval
                        End If
                    Next

                    Retval = False
                    Return Retval
                Else
                    ' Or mode tries each word against every column and returns True at the first
                    ' hit.
                    If Condition.Cond_Or Then
                        '- Search for any word in the relevant fields:
                        MethName += "h"
                        For ix1 As Integer = 0 To work.Length - 1
                            For ix2 As Integer = 0 To Fields.Count - 1
                                MethName += ix2.ToString

                                'Get the field from the DB:
                                Dim fldValue = ""
                                Try
                                    fldValue = r.Field(Of String)(Fields(ix2))
                                    MethName += "x"
                                Catch ex As Exception
                                    logger.Error_("ContainsWords > fldValue", ex.Message)
                                End Try
                                logger.Value("Fields.Item(" & ix2.ToString & ").Value", fldValue)


                                If MyContains(fldValue, work(ix1)) Then
                                    'Found a field containing one of the words:
                                    MethName += "!"
                                    Retval = True
                                    Return Retval
                                End If
                            Next
                        Next

                        Retval = False
                        Return Retval
                    Else
                        ' In And mode every word must be found, but each word may be found in a
                        ' different column. Retval is reset for each word. A word found nowhere
                        ' leaves it False, which ends the outer loop, and that False is returned.
                        If Condition.Cond_And Then
                            ' And search for all words:
                            MethName += "i"
                            For ix1 As Integer = 0 To work.Length - 1
                                Retval = False
                                For ix2 As Integer = 0 To Fields.Count - 1
                                    MethName += ix2.ToString

                                    'Get the field from the DB:
                                    Dim fldValue = ""
                                    Try
                                        fldValue = r.Field(Of String)(Fields(ix2))
                                        MethName += "x"
                                    Catch ex As Exception
                                        logger.Error_("ContainsWords > fldValue", ex.Message)
                                    End Try

                                    'Find current word...
                                    If MyContains(fldValue, work(ix1)) Then
                                        'Found the current string. Goto next word:
                                        logger.Value("Field " & Fields(ix2) & " contains words", "True")
                                        MethName += "y"
                                        Retval = True
                                        MethName += "!"
                                        Exit For
                                    End If
                                Next
                                'Not found:
                                If Retval = False Then Exit For
                            Next
                            Return Retval
                        Else
                            ' No condition flag is set, so a multi-word search matches nothing.
                            MethName += "j"
                            Retval = False
                            Return Retval
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            logger.Error_("ContainsWords2", ex.Message)
            Retval = False
            Return Retval
        Finally
            ' The Finally block logs the result and the trail on every return path, including the
            ' early returns inside the loops.
            logger.Value("Return value", Retval.ToString)
            logger.MethodTrace("ContainsWords2 (" + MethName + ")", False)
        End Try
    End Function

    ''' <summary>
    ''' Checks whether the first 10 characters of a string column fall between DateFrom and
    ''' DateTill, with both bounds included.
    ''' </summary>
    Private Function WithinRange(r As DataRow,
                                 Field As String,
                                 DateFrom As String,
                                 DateTill As String) As Boolean
        Try
            Dim TryValue = r.Field(Of String)(Field)
            ' A null value has no Length and throws, so it lands in the Catch and returns False,
            ' just like values shorter than 10 characters.
            If TryValue.Length < 10 Then
                Return False
            Else
                ' This is a text comparison, not a date comparison. It orders correctly only when
                ' the stored prefix and both bounds use the same fixed-width layout with the
                ' largest unit first. The non-short-circuit And evaluates both sides every time.
                Return TryValue.Substring(0, 10) >= DateFrom And TryValue.Substring(0, 10) <= DateTill
            End If
        Catch ex As Exception
            logger.Error_("WithinRange", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Case-insensitive substring test that uses the current culture's comparison rules. An empty
    ''' or null string on either side gives False, so blank fields and blank search words never
    ''' match.
    ''' </summary>
    Private Function MyContains(String1 As String,
                                String2 As String) As Boolean
        Try
            If String1 = "" OrElse String2 = "" Then Return False
            Return (String1.IndexOf(String2,
                                    0,
                                    StringComparison.CurrentCultureIgnoreCase) > -1)
        Catch ex As Exception
            logger.Error_("MyContains", ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region "Excel"

    ''' <summary>
    ''' Writes the rows of _DataTable into a new workbook through late-bound COM automation, one
    ''' sheet row per data row under a header row. Excel stays hidden while it is filled and is
    ''' shown at the end. It is also shown on failure, so no hidden instance is left behind.
    ''' </summary>
    Private Sub Export2Excel()
        Dim LastCC = Thread.CurrentThread.CurrentCulture
        Dim ExcelObject As Object = Nothing
        logger.Log("Exporting names to Excel (Extra)")

        Try
            If Not INIRegistryLib.ExcelInstalled() Then
                logger.Log("Excel not installed!")
                MsgBox(My.Resources.InstallExcel,
                       MsgBoxStyle.Critical,
                       My.Application.Info.ProductName)
                Exit Sub
            End If

            ' _BusyExporting and the wait cursor are set only after the install check, and the
            ' Finally block clears them again.
            _BusyExporting = True
            Cursor = Cursors.WaitCursor

            ' PreserveChanges merges the saved query rows into _DataTable without overwriting
            ' values already changed there.
            _SaveQuery.CopyToDataTable(_DataTable, LoadOption.PreserveChanges)
            ' The thread culture is set to en-US for the COM calls and restored from LastCC in the
            ' Finally block, so the rest of the form keeps the user's culture.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            'http://www.java2s.com/Code/ASPNet/MSOffice/DatareaderexporttoMicrosoftExcel.htm

            ExcelObject = CreateObject("Excel.Application", "")
            Dim objWorkBook = ExcelObject.Workbooks.Add
            Dim objWorkSheets = objWorkBook.Worksheets
            Dim objWorkSheet = objWorkBook.Worksheets.Item(1)
            Dim Range = objWorkSheet.Range("A1")

            Dim XLRow As Integer = 1
            Dim XLCol As Integer = 1

            ' UserControl set to True hands the Excel instance to the user, so it is not closed
            ' when the last reference is released.
            ExcelObject.Visible = False
            ExcelObject.UserControl = True

            Me.Focus()

            Dim ColsToExport =
                    dgvColInfo.AllColumnsExceptBody

            ' The count is read after the CopyToDataTable merge, so merged rows are included.
            Dim RowsToExport = _DataTable.Rows.Count

            'Write column headers:
            For ix As Integer = 0 To ColsToExport.Count - 1
                ' The body column is left out of the header. Fatsoeneer strips the "mi_" prefix
                ' from each header text.
                If Not ColsToExport.Item(ix) = "mi_Body" Then
                    Range.Cells(XLRow,
                                XLCol).Value = Fatsoeneer(dgvMsgData.Columns(ColsToExport.Item(ix)) _
                                                                    .HeaderText _
                                                                    .ToString)
                    XLCol += 1
                End If
            Next

            'Write the rows:
            XLRow = 2
            Dim TotLen = 0
            ' Values are read from _DataTable by column position ixRes while the output is chosen
            ' by the name at ColsToExport(ixRes). The two column orders therefore have to match.
            For ixRow As Integer = 0 To RowsToExport - 1
                ' The counter shows rows already started, numbered from 1; XLRow - 1 equals the
                ' data row number, because sheet row 1 holds the headers.
                tsStatusLabel.Text = My.Resources.BusyExporting & " (" & (XLRow - 1).ToString &
                                                                     "/" & RowsToExport.ToString & ")"

                XLCol = 1
                For ixRes As Integer = 0 To ColsToExport.Count - 1
                    Dim v = _DataTable _
                        .Rows(ixRow)(ixRes) _
                        .ToString
                    Select Case ColsToExport.Item(ixRes)
                        ' The body column is skipped. Decrementing XLCol here cancels the
                        ' increment after the Select, so no empty sheet column is left.
                        Case "mi_Body"
                            'Do not write in Excel
                            XLCol -= 1
                        ' Only the first 19 characters of the mail ID are written.
                        Case "mi_MailID"
                            'Only write first X chars:
                            TotLen += SetXlValue(ColsToExport.Item(ixRes),
                                                 Range,
                                                 XLRow,
                                                 XLCol,
                                                 v.Substring(0, 19))
                        Case "mi_DBRef"
                            ' A leading apostrophe makes Excel store the reference as text instead
                            ' of converting it to a number.
                            TotLen += SetXlValue(ColsToExport.Item(ixRes),
                                                 Range,
                                                 XLRow,
                                                 XLCol,
                                                 "'" + v)
                        Case "mi_Attachments"
                            ' An empty attachment value stays empty, and any other value becomes
                            ' the localized "yes" text.
                            If v = "" Then
                                TotLen += SetXlValue(ColsToExport.Item(ixRes),
                                                     Range,
                                                     XLRow,
                                                     XLCol,
                                                     "")
                            Else
                                TotLen += SetXlValue(ColsToExport.Item(ixRes),
                                                     Range,
                                                     XLRow,
                                                     XLCol,
                                                     My.Resources.ColYes)
                            End If
                        Case "mi_InOut"
                            ' Direction values other than "In" or "Out" are written as "<?>".
                            If v = "In" Then
                                TotLen += SetXlValue(ColsToExport.Item(ixRes),
                                                     Range,
                                                     XLRow,
                                                     XLCol,
                                                     My.Resources.ColIn)
                            ElseIf v = "Out" Then
                                TotLen += SetXlValue(ColsToExport.Item(ixRes),
                                                     Range,
                                                     XLRow,
                                                     XLCol,
                                                     My.Resources.ColOut)
                            Else
                                TotLen += SetXlValue(ColsToExport.Item(ixRes),
                                                     Range,
                                                     XLRow,
                                                     XLCol,
                                                     "<?>")
                            End If
                        Case Else
                            TotLen += SetXlValue(ColsToExport.Item(ixRes),
                                                 Range,
                                                 XLRow,
                                                 XLCol,
                                                 v)
                    End Select
                    XLCol += 1
                Next

                XLRow += 1

                ' _Interrupt is checked only after a whole row is written, so a stop request takes
                ' effect between rows.
                If _Interrupt Then Exit For
            Next

            tsStatusLabel.Text = My.Resources.Ready

            ' XLRow started at 2 and moved up once per written row, so XLRow - 2 is the number of
            ' rows exported. For example, three rows leave XLRow at 5 and report 3.
            DisplaySearchResults(_SaveStartDir,
                                 (XLRow - 2).ToString & " emailgegevens geëxporteerd naar Excel")

            ExcelObject.Visible = True

            ActivateProcess("excel")

            Me.ShowInTaskbar = True
            ' DoEvents lets the form repaint and handle pending input before the method returns.
            Application.DoEvents()
        Catch ex As Exception
            logger.Error_("tsBtnExcel_Click", ex.Message)
            If ExcelObject IsNot Nothing Then
                Try
                    ' Making Excel visible may fail itself, so any error from it is ignored and
                    ' the original error is still reported.
                    ExcelObject.Visible = True
                Catch
                End Try
            End If
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message,
                    MsgBoxStyle.Critical,
                    My.Application.Info.ProductName)
        Finally
            ' The Finally block clears _Interrupt for the next run and restores the culture and
            ' cursor whether the export finished, was stopped, or failed.
            _BusyExporting = False
            _Interrupt = False
            logger.Value("_Interrupt (Excel)", "False")
            Thread.CurrentThread.CurrentCulture = LastCC
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Removes a leading "mi_" so a header such as "mi_From" is written as "From". Any other text
    ''' is returned unchanged.
    ''' </summary>
    Private Function Fatsoeneer(InputStr As String) As String
        Dim Retval = InputStr

        If Retval.StartsWith("mi_") Then
            Retval = Retval.Substring(3)
        End If

        Return Retval
    End Function

#End Region

#Region "Display rows"

    ''' <summary>
    ''' Shortens Fullname to the part below RootPath when RootPath is its prefix (compared after
    ''' Library.GetDir and lowercasing). Blank input gives "", and a root longer than the name or
    ''' any error gives the name unchanged.
    ''' </summary>
    Private Function StripFullname(Fullname As String,
                                   RootPath As String) As String
        Try
            If Fullname.ToString().Trim() = "" Then
                Return ""
            End If

            If RootPath.ToString().Trim() = "" Then
                Return ""
            End If

            If RootPath.Length > Fullname.Length Then
                Return Fullname
            End If

            If Library.GetDir(Fullname.ToLower().Substring(0, RootPath.Length), True) = Library.GetDir(RootPath.ToLower(), True) Then
                ' The cut starts at the root's last character, so it is kept. With root "C:\Mail\"
                ' (8 characters) and name "C:\Mail\a.msg", Substring(7) returns "\a.msg".
                Return Fullname.Substring(RootPath.Length - 1)
            Else
                Return Fullname
            End If
        Catch ex As Exception
            Return Fullname
        End Try
    End Function


    ''' <summary>
    ''' Shows the chosen grid row's body, attachment list and message file name in the detail
    ''' controls.
    ''' </summary>
    Private Sub DisplaySingleRow(RowIndex As Integer)
        Try
            With dgvMsgData
                'Set body
                rtbBody.Text = .Rows(RowIndex).Cells("mi_Body").EditedFormattedValue.ToString
                ' The text box is scrolled back to the top, so a new body does not open at the
                ' previous scroll position.
                Library.ScrollToTop(rtbBody.Handle)

                'Set Attachments
                lblAttachments.Text = .Rows(RowIndex).Cells("mi_Attachments").Value.ToString
                'Set statusbar
                tsStatusLabel.Text = FixFilename(.Rows(RowIndex).Cells("mi_MsgFile").Value.ToString)
            End With
        Catch ex As Exception
            logger.Error_("DisplaySingleRow", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The Static variable keeps the first cursor read from rtbBody for the whole life of this form
    ''' instance. Later changes to rtbBody.Cursor do not change what this returns.
    ''' </summary>
    Private Function TextBoxCursor() As Cursor
        Static savedCursor As Cursor
        If savedCursor Is Nothing Then savedCursor = rtbBody.Cursor
        Return savedCursor
    End Function

    ''' <summary>
    ''' A name ending in ".m2f", in any case, is shown with ".msg" instead. For example, "x.M2F"
    ''' becomes "x.msg".
    ''' </summary>
    Private Function FixFilename(OriginalName As String) As String
        If OriginalName.ToLower.EndsWith(".m2f") Then
            Return OriginalName.Substring(0, OriginalName.Length - 4) + ".msg"
        Else
            Return OriginalName
        End If
    End Function

#End Region

#Region "Treeview"

    ''' <summary>
    ''' Builds a format pattern from the first 10 characters by copying separators and replacing
    ''' digits with the current unit letter. The unit moves y to M to d to h at each separator. For
    ''' example, four digits, a dash, two digits, a dash and two digits give "yyyy-MM-dd". Input
    ''' shorter than 10 characters returns "".
    ''' </summary>
    Private Function InferDTFormat(ByVal ColumnData As String) As String
        Dim Retval = ColumnData
        'WARNING: if US and EUR are mixed within a column, it can not be
        'used properly. This is most likely less of a problem then having to
        'convert all values to a specific format, which induces subsequent errors
        ' (ie. mixing dutch and US date format).
        Dim tmp = ""
        Dim c As Char
        Dim LastCharType As Char = "y"

        ' Input shorter than 10 characters cannot hold a full pattern, so "" is returned.
        If Retval.Length < 10 Then Return ""

        Retval = Retval.Substring(0, 10)

        For ix = 1 To 10
            c = Retval.Substring(ix - 1, 1)
            ' Each digit is written as the current unit letter, so the number of digits sets the
            ' width of each part.
            If c >= "0" And c <= "9" Then
                tmp += LastCharType
            Else
                tmp += c
                Select Case LastCharType
                    Case "y"
                        LastCharType = "M"
                    Case "M"
                        LastCharType = "d"
                    Case "d"
                        LastCharType = "h"
                    Case Else
                        ' A fourth separator or any later one marks the following digits as "?".
                        LastCharType = "?"
                End Select
            End If
        Next

        Return tmp
    End Function

    ''' <summary>
    ''' Both parameters are ByRef. A word starting with "\" is returned in Subdir, and the other
    ''' words are joined back into SearchString, lowercased and trimmed. For example, "Invoice
    ''' \archive" gives SearchString "invoice", Subdir "\archive" and True.
    ''' </summary>
    Private Function ContainsSubdir(ByRef SearchString As String,
                                    ByRef Subdir As String) As Boolean

        Dim Retval = False
        Try
            Dim tmp = SearchString.ToLower.Trim
            Dim words() = tmp.Split(" ".ToCharArray)

            'Contains subdir only if >1 words
            If words.Length <= 1 Then Return False

            tmp = ""
            'Find subdir
            Subdir = ""
            For i As Integer = 0 To words.Length - 1
                If words(i).StartsWith("\") Then
                    ' If several words start with "\", the last one wins.
                    Subdir = words(i)
                    Retval = True
                Else
                    tmp += words(i) + " "
                End If
            Next

            SearchString = tmp.Trim

            Return Retval
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reloads the message grid for the folder selected in the tree. It rebinds an emptied table,
    ''' reads the messages, and rebinds a copy with sender and recipient swapped on outgoing rows.
    ''' </summary>
    Private Sub SelectPath()
        Dim MethName As String = "a"
        Try
            logger.MethodTrace("SelectPath", True)
            _Interrupt = False

            MethName += "b"
            DisplayScreenHeader(My.Resources.Reading)

            MethName += "c"
            Application.DoEvents()

            MethName += "d"
            ' Pending column display changes are saved before the table is cleared and rebound.
            If _DisplayIndexChanged Then
                MethName += "e"
                UpdateColumnValues()
            End If

            _DataTable.Rows.Clear()
            MethName += "f"
            ' Binding the cleared table first empties the grid before the read starts.
            SetDgvDataSource(_DataTable,
                             False)

            ' Messages are read only when the selected node is not the first root node. A failed
            ' read, or selecting that node, clears the header instead.
            If tv.SelectedNode IsNot tv.Nodes(0) AndAlso ReadMsgs(Me.Node2Path(tv.SelectedNode, False, False), False) Then
            Else
                MethName += "g"
                DisplayScreenHeader("")
            End If

            tsStatusLabel.Text = ""

            MethName += "h"
            'Show read results:
            SetDgvDataSource(SwitchFromTo(_DataTable.Copy()), False)

            MethName += "i"
            DisplayScreenHeader("")

            MethName += "j"
            If dgvMsgData.Rows.Count > 0 Then
                MethName += "k"
                dgvMsgData.Rows(0).Selected = True
            End If

            ' The grid's LostFocus handler is called directly, so its work runs even though the
            ' focus never moved.
            dgvMsgData_LostFocus(Nothing, Nothing)

            MethName += "l"
            tv.Focus()

            MethName += "m"
        Catch cex As ConstraintException
            MethName += "n"
            DisplayScreenHeader("")
            logger.Error_("SelectPath - Constraint Error in map", cex.Message)
            MsgBox(My.Resources.XmlError,
                   MsgBoxStyle.Critical,
                   My.Application.Info.ProductName)
        Catch ex As Exception
            MethName += "o"
            logger.Error_("SelectPath", ex.Message)

        Finally
            ' _Interrupt and _SkipEvent are cleared on every exit path, so a stop request or an
            ' event skip does not carry over to the next action.
            _Interrupt = False
            _SkipEvent = False
            logger.MethodTrace("SelectPath (" + MethName + ")", False)
        End Try
    End Sub

#End Region

#Region "Treeview"

    ''' <summary>
    ''' Walks up from aNode until its path is an existing directory. It trims one path part and
    ''' moves one node up per step, which assumes each "\" part matches one tree level. For example,
    ''' a missing "C:\a\b" is trimmed to "C:\a" and the node moves to its parent.
    ''' </summary>
    Private Function GetHigherNode(aNode As TreeNode) As TreeNode
        Dim LocPath = Node2Path(aNode, False, False)
        Dim LastSlash As Integer

        Try
            LastSlash = LocPath.LastIndexOf("\")
            While LastSlash > 0 And Not FileIO.FileSystem.DirectoryExists(LocPath)
                LocPath = LocPath.Substring(0, LastSlash)
                LastSlash = LocPath.LastIndexOf("\")
                aNode = aNode.Parent
            End While

            ' Nothing is returned when the trimming reaches a path whose only backslash is its
            ' first character, and also on any error.
            If LastSlash = 0 Then Return Nothing

            Return aNode
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes every cached DataSet whose name starts with the folder path, case-insensitively, so
    ''' the folder's subfolders are removed too.
    ''' </summary>
    Private Sub RemoveAllFromList(FolderName As String)
        Dim Dir = Library.GetDir(FolderName, True)
        Dim ds As DataSet

        Try
            ds = New DataSet
            ' The loop runs from the end, so removing an entry does not shift the indexes still to
            ' be visited.
            For dslEntry = _DSList.Count - 1 To 0 Step -1
                ds = _DSList.GetDS(dslEntry)
                If ds Is Nothing Then
                    Continue For
                End If

                If ds.DataSetName.ToLower.StartsWith(Dir.ToLower) Then
                    _DSList.RemoveDS(dslEntry)
                End If
            Next
        Catch ex As Exception
            logger.Error_("RemoveAllFromList", ex.Message)
        Finally
            ds = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Swaps mi_From and mi_To on rows marked "Out", so the other party always shows in the same
    ''' column. The passed table is changed in place, and a copy is returned even when an error
    ''' stops the loop partway.
    ''' </summary>
    Private Function SwitchFromTo(MyTable As DataTable) As DataTable
        Dim Tmp As String

        Try
            For ix As Integer = 0 To MyTable.Rows.Count - 1
                If MyTable.Rows(ix)("mi_InOut").ToString = "Out" Then
                    Tmp = MyTable.Rows(ix)("mi_From").ToString
                    MyTable.Rows(ix)("mi_From") = MyTable.Rows(ix)("mi_To")
                    MyTable.Rows(ix)("mi_To") = Tmp
                End If
            Next

            Return MyTable.Copy
        Catch ex As Exception
            logger.Error_("SwitchFromTo", ex.Message)
            Return MyTable.Copy
        End Try
    End Function


    ''' <summary>
    ''' Accepts a message file only when its folder exists and lies under the folder of the selected
    ''' tree node. Each rejection shows a message and returns False.
    ''' </summary>
    Private Function CheckDirectory(MsgFullName As String) As Boolean
        Dim CheckDir As String
        Dim DirectoryName As String
        Dim fi As FileInfo

        Try
            logger.MethodTrace("CheckDirectory", True)
            'Root of the msg-file:
            fi = New FileInfo(MsgFullName)

            DirectoryName = Library.GetDir(fi.DirectoryName, True)
            If Not foDirectoryExists(DirectoryName) Then
                MessageBox.Show(My.Resources.DirNotFound & vbCrLf & DirectoryName,
                                My.Application.Info.ProductName,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
                Return False
            End If

            'Current tree (sub-)root directory:
            CheckDir = GetNodePath(tv.SelectedNode)

            logger.Value("DirectoryName",
                         DirectoryName)
            logger.Value("CheckDir",
                         CheckDir)

            ' The length test runs first, so Substring is never called with a length beyond
            ' DirectoryName. The prefix comparison ignores case.
            If CheckDir.Length > DirectoryName.Length OrElse
               Not (DirectoryName.Substring(0,
                                            CheckDir.Length).ToLower = CheckDir.ToLower) Then
                MsgBox(My.Resources.Manually,
                       MsgBoxStyle.Exclamation,
                       My.Application.Info.ProductName)
                Return False
            End If

            Return True

        Catch ex As Exception
            logger.Error_("CheckDirectory",
                          ex.Message)
            MsgBox("Error on checking directory:" & vbCrLf &
                   ex.Message)
            Return False
        Finally
            fi = Nothing
            logger.MethodTrace("CheckDirectory",
                               False)
        End Try
    End Function

    ''' <summary>
    ''' Moves the folder box and tree to PathName. On failure the box goes back to the last path
    ''' that worked, or to the default folder when that path no longer exists.
    ''' </summary>
    Private Function SetDirectoriesText(PathName As String) As Boolean
        Try
            Dim TempB = False

            Dim Drives = DriveList(PathName, "", "", "", "")
            CheckDrives(Drives)

            ' CheckPath may rewrite the path. When TempB comes back True, the user is told to
            ' refresh after the node has expanded.
            PathName = CheckPath(PathName,
                                 TempB)

            tscbDirectories.Text = PathName

            If ExpandNode(tscbDirectories.Text) Then
                ' Only a path that expanded in the tree becomes the fallback for later failures.
                _PreviousDirectoriesText = tscbDirectories.Text
                If TempB Then
                    MessageBox.Show(My.Resources.TryRefresh,
                                    My.Application.Info.ProductName,
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning)
                End If

                Return True
            Else
                If Not Directory.Exists(_PreviousDirectoriesText) Then
                    ' _DefaultDir is read again from INIRegistryLib only when the cached value no
                    ' longer exists.
                    If Not Directory.Exists(_DefaultDir) Then
                        _DefaultDir = INIRegistryLib.GetDefaultDirectory(True)
                    End If
                    _PreviousDirectoriesText = _DefaultDir
                End If

                tscbDirectories.Text = _PreviousDirectoriesText
                Return False
            End If

        Catch ex As Exception
            logger.Error_("SetDirectoriesText",
                          ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "Zooming and Export"

#End Region

End Class
