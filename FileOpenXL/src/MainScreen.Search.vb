' Searches the messages in a chosen folder and shows the matches in the grid. DoSearch loads the
' messages into _DataTable, copies them aside and chains LINQ filters built from the search
' criteria into a deferred query. It stores that query in _SaveQuery along with the folder, find
' text and condition. QueryToDatagrid later runs the saved query back into _DataTable and binds
' the grid, so DoSearch must run first. ContainsWords is the shared row test, and the other
' functions supply field lists and folder-name matching.
Partial Public Class MainScreen
    Inherits System.Windows.Forms.Form

#Region "Variables"

    'Find form variables

    'Variables for re-search

    '** Workaround variable for bug in datagridview

#End Region

#Region "Assistant methods & functions"

#Region "Searching other methods"

    ''' <summary>
    ''' Runs the criteria in _Search.Criteria against the messages under _FindForm.txtDirectory, but
    ''' only builds the query. No row is tested until QueryToDatagrid enumerates _SaveQuery. The
    ''' directory and shortcut combos are disabled for the duration, and the Finally block turns
    ''' them back on on every path.
    ''' </summary>
    Private Sub DoSearch()
        Try
            tscbDirectories.Enabled = False
            tscbShortcuts.Enabled = False
            Me.SuspendLayout()

            '*** Transfer currently displayed column order
            If _DisplayIndexChanged Then UpdateColumnValues()

            '*** Assign Criteria to local variables
            With _Search.Criteria
                Dim SearchText As String = .CTText
                Dim SearchFromText As String = .CTFrom
                Dim SearchToText As String = .CTTo
                Dim SearchCCText As String = .CTCC
                Dim SearchBCCText As String = .CTBCC
                Dim SearchAnyText As Boolean = .CTAny
                Dim SearchAttachments As String = .CTAttachNames
                Dim SearchFromTime As String = .CTFromTime
                Dim SearchTillTime As String = .CTTillTime
                Dim SearchCondition As Search.ConditionType = .CTCondition
                Dim NameCondition As Search.ConditionType

                Dim SearchSent As Boolean = .CTSent
                Dim SearchRcvd As Boolean = .CTRcvd

                Dim SearchAllFields As Boolean = .CTAllFields

                Dim KEY_NAME As String = "Software\FileOpen\USER_SETTINGS"
                Dim VALUE_NAME As String = "SearchAll"
                ' A missing registry value falls back to "False", and the test ignores case. When
                ' it is true, the plain substring branch further down replaces the field-based
                ' text search.
                Dim FromFileNameOnly As Boolean = (LocalNetwork.GetRegKeyValue(KEY_NAME, VALUE_NAME, LocalNetwork.HKeys_Enum.CURRENT_USER, "False").ToLower = "true")

                Dim SearchSubject As Boolean = .CTSubject
                Dim SearchSubDirs As Boolean = .CTSubdirs
                Dim SearchBody As Boolean = .CTBody

                Dim Subdir As String = ""

                tsStatusLabel.Text = My.Resources.ReadingFolder & " " & _FindForm.txtDirectory.Text

                ' Emptied here so that ReadMsgs and ReadFromDataTable start from no rows.
                _DataTable.Rows.Clear()

                ReadMsgs(_FindForm.txtDirectory.Text, SearchSubDirs)

                tsStatusLabel.Text = ""

                '*** test interrupt button pressed
                If _Interrupt Then
                    Logger.Log("Interrupted")
                    ' Exit Sub still passes through Finally, so the controls come back. _SaveQuery
                    ' and the other saved values keep whatever they held before.
                    Exit Sub
                End If

                _DataTable = ReadFromDataTable(_DataTable, _FindForm.txtDirectory.Text, SearchSubDirs)

                ' The query reads from this copy, which leaves _DataTable free to be cleared and
                ' refilled by QueryToDatagrid with only the matching rows.
                Dim dtAll As DataTable = _DataTable.Copy
                _DataTable.Rows.Clear()
                Dim query As EnumerableRowCollection(Of DataRow) =
                    From msgRow As DataRow In dtAll.AsEnumerable()
                    Select msgRow

                If SearchText <> "" AndAlso SearchCondition.Cond_And Then
                    If ContainsSubdir(SearchText, Subdir) Then
                        ' The condition does not use the row, so it keeps either every row or
                        ' none. Because the query is deferred, the folder tree is scanned again
                        ' for each row when it is enumerated, using the directory text as it
                        ' stands at that moment.
                        query = From q In query Where MyFindInFolders(_FindForm.txtDirectory.Text, SearchText) Select q
                    End If
                End If

                If _FindForm.chkBetween.Checked Then
                    ' This compares text, not dates, so it holds only if mi_MailID and both bounds
                    ' use the same fixed-width format with the largest unit first.
                    query = From q In query
                            Where q.Field(Of String)("mi_MailID").ToString >= SearchFromTime AndAlso q.Field(Of String)("mi_MailID").ToString <= SearchTillTime
                            Select q
                End If

                ' Only one checked box filters anything. Sent alone keeps "Out" rows and Received
                ' alone keeps "In" rows, while both or neither leave the direction unfiltered.
                If Not (SearchSent And SearchRcvd) Then
                    If SearchSent Then
                        query = From q In query Where q.Field(Of String)("mi_InOut").ToString = "Out" Select q
                    End If
                    If SearchRcvd Then
                        query = From q In query Where q.Field(Of String)("mi_InOut").ToString = "In" Select q
                    End If
                End If

                ' Name and attachment fields always match on any one word, whatever condition was
                ' chosen for the main text.
                NameCondition.Cond_And = False
                NameCondition.Cond_Or = True
                NameCondition.Cond_Whole = False

                ' With "any text" set, the body is tested with the main condition and the From,
                ' To, CC and BCC filters are skipped entirely.
                If SearchAnyText Then
                    query = From q In query Where ContainsWords(q, "mi_Body", SearchText, SearchCondition) Select q
                Else
                    If SearchFromText <> "" Then
                        query = From q In query Where ContainsWords(q, "mi_From", SearchFromText, NameCondition) Select q
                    End If
                    If SearchToText <> "" Then
                        query = From q In query Where ContainsWords(q, "mi_To", SearchToText, NameCondition) Select q
                    End If
                    If SearchCCText <> "" Then
                        query = From q In query Where ContainsWords(q, "mi_CC", SearchCCText, NameCondition) Select q
                    End If
                    If SearchBCCText <> "" Then
                        query = From q In query Where ContainsWords(q, "mi_Bcc", SearchBCCText, NameCondition) Select q
                    End If
                End If

                ' ATWithout is checked first and wins if both flags are set. ATWith with no names
                ' just requires a non-empty attachment field.
                If .CTAttachments.ATWithout Then
                    query = From q In query Where q.Field(Of String)("mi_Attachments").ToString = "" Select q
                ElseIf .CTAttachments.ATWith Then
                    If .CTAttachNames = "" Then
                        query = From q In query Where q.Field(Of String)("mi_Attachments").ToString <> "" Select q
                    Else
                        query = From q In query Where ContainsWords(q, "mi_Attachments", SearchAttachments, NameCondition) Select q
                    End If
                End If

                If SearchText <> "" Then
                    ' This branch uses String.Contains, so it is case-sensitive and treats the
                    ' trimmed text as one phrase. It ignores the condition and passes a row when
                    ' the file name, folder or body holds it.
                    If FromFileNameOnly Then
                        query = From q In query
                                Where q.Field(Of String)("ms_FileName").ToString.Contains(SearchText.Trim) OrElse
                                      q.Field(Of String)("ms_Folder").ToString.Contains(SearchText.Trim) OrElse
                                      q.Field(Of String)("mi_Body").ToString.Contains(SearchText.Trim)
                                Select q
                    ElseIf SearchAllFields Then
                        ' The list from AddFields names the subject, title, body, reference,
                        ' address and attachment fields, and is tested with the user's condition.
                        query = From q In query Where ContainsWords(q, AddFields("mi_Subject", "mi_Title", "mi_Body", "mi_DBRef", "mi_From", "mi_To", "mi_CC", "mi_BCC", "mi_Attachments"), SearchText, SearchCondition) Select q
                    Else
                        ' Subject and body together are joined with OrElse, so a hit in either
                        ' keeps the row. If neither is set, no text filter is added.
                        If SearchSubject And SearchBody Then
                            query = From q In query Where ContainsWords(q, "mi_Subject", SearchText, SearchCondition) OrElse ContainsWords(q, "mi_Body", SearchText, SearchCondition) Select q
                        ElseIf SearchBody Then
                            query = From q In query Where ContainsWords(q, "mi_Body", SearchText, SearchCondition) Select q
                        ElseIf SearchSubject Then
                            query = From q In query Where ContainsWords(q, "mi_Subject", SearchText, SearchCondition) Select q
                        End If
                    End If
                End If

                ' These four values are the hand-off to QueryToDatagrid. The query still refers to
                ' dtAll and to the locals captured above.
                _SaveQuery = query
                _SaveStartDir = _FindForm.txtDirectory.Text
                _SaveFindText = _FindForm.txtFind.Text
                _SaveCondition = _FindForm.cboCondition.Text
            End With

        Catch ex As Exception
            Logger.Error_("DoSearch", ex.Message)
        Finally
            tscbDirectories.Enabled = True
            tscbShortcuts.Enabled = True
            Me.ResumeLayout()
        End Try
    End Sub

    Private Function AddFields(ByVal Field1 As String,
                               Optional ByVal Field2 As String = "",
                               Optional ByVal Field3 As String = "",
                               Optional ByVal Field4 As String = "",
                               Optional ByVal Field5 As String = "",
                               Optional ByVal Field6 As String = "",
                               Optional ByVal Field7 As String = "",
                               Optional ByVal Field8 As String = "",
                               Optional ByVal Field9 As String = "",
                               Optional ByVal Field10 As String = "",
                               Optional ByVal Field11 As String = "",
                               Optional ByVal Field12 As String = "") As List(Of String)

        ' Field1 is always added, even when empty, while later arguments are added only when
        ' non-empty, keeping their order. For example, AddFields("a", "", "b") gives a list of "a"
        ' and "b".
        Dim MyFields As New List(Of String)

        Try
            MyFields.Add(Field1)

            If Field2 <> "" Then MyFields.Add(Field2)
            If Field3 <> "" Then MyFields.Add(Field3)
            If Field4 <> "" Then MyFields.Add(Field4)
            If Field5 <> "" Then MyFields.Add(Field5)
            If Field6 <> "" Then MyFields.Add(Field6)
            If Field7 <> "" Then MyFields.Add(Field7)
            If Field8 <> "" Then MyFields.Add(Field8)
            If Field9 <> "" Then MyFields.Add(Field9)
            If Field10 <> "" Then MyFields.Add(Field10)
            If Field11 <> "" Then MyFields.Add(Field11)
            If Field12 <> "" Then MyFields.Add(Field12)

            Return MyFields

        Catch ex As Exception
            Logger.Error_("AddFields", ex.Message)
            Return MyFields
        End Try
    End Function

    Private Function FindInSubdir(ByVal PathString As String, ByRef SubDir As String) As Boolean
        Try
            ' This is a case-insensitive substring test. SubDir is trimmed but PathString is not,
            ' and SubDir is only read despite being ByRef. A Nothing argument throws, and the
            ' exception is logged and turned into False.
            Return PathString.ToLower.Contains(SubDir.ToLower.Trim)
        Catch ex As Exception
            Logger.Error_("FindInSubdir", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when a folder at or below StartDir has a path (below StartDir) that contains Text,
    ''' matched as FindInSubdir does.
    ''' </summary>
    Private Function MyFindInFolders(ByVal StartDir As String, ByVal Text As String) As Boolean
        Try
            ' Relative paths are cut from this root, so the root itself never takes part in the
            ' match.
            Dim Root As String = GetDir(StartDir, False)
            ' AllDirectories walks the whole tree. Any exception, such as an unreadable folder,
            ' ends the walk, and the Catch returns False.
            For Each d As String In IO.Directory.GetDirectories(Root, "*", IO.SearchOption.AllDirectories)
                ' With Root "C:\Mail", the folder "C:\Mail\Archive\Old" is tested as
                ' "\Archive\Old", so Text "arch" returns True.
                If FindInSubdir(d.Substring(Root.Length), Text) Then Return True
            Next
            Return False
        Catch ex As Exception
            Logger.Error_("MyFindInFolders", ex.Message)
            Return False
        End Try
    End Function

    Private Sub QueryToDatagrid()
        Try
            '*** Finally, create the datatable in the datagridview from the new rows
            Try
                If _SaveQuery IsNot Nothing Then
                    ' Enumerating the saved query here is what actually runs every filter built in
                    ' DoSearch. A failure is logged, and the grid is still bound to whatever
                    ' _DataTable holds.
                    _SaveQuery.CopyToDataTable(_DataTable, LoadOption.PreserveChanges)
                End If
            Catch ex As Exception
                Logger.Error_("Error in Query.CopyToDataTable", ex.Message)
            End Try

            SetDgvDataSource(SwitchFromTo(_DataTable), False)

            ' The results are shown against the folder saved by DoSearch, not the current text
            ' box.
            DisplaySearchResults(_SaveStartDir, "")

            ' The flag is cleared so that the next search is not cut short by an earlier
            ' interrupt.
            _Interrupt = False : Logger.Value("_Interrupt", "False (Q2D)")

            If dgvMsgData.RowCount > 0 Then
                ' When there are results, a multi-word find text is kept only if the saved
                ' condition equals the FindCond3 resource text. A single word is always kept.
                If InStr(Trim(_SaveFindText), " ") > 0 Then
                    If _SaveCondition = My.Resources.FindCond3 Then
                        _FindText = _SaveFindText
                    End If
                Else
                    _FindText = _SaveFindText
                End If
            End If

        Catch ex As Exception
            Logger.Error_("QueryToDatagrid", ex.Message)
        End Try
    End Sub

    Private Function ContainsWords(ByVal r As DataRow,
                                   ByVal FieldName As String,
                                   ByVal SearchString As String,
                                   ByVal Condition As Search.ConditionType) As Boolean
        ' Letters are appended to Position as the method moves along, and Finally logs the string.
        ' For example, a single-word hit leaves "a1bc" and an all-words test leaves "a1bc2i".
        Dim Position As String = "a"

        Dim Result As Boolean = False
        Dim FieldValue As String = ""
        Dim ParmName As String = ""
        Dim ParmValue As String = ""

        Dim TraceMe As Boolean = True
        Try
            ParmName = FieldName : FieldValue = r.Field(Of String)(ParmName)
            Position &= "1"

            ' Tracing is turned on only for non-empty fields, to keep the log small for a method
            ' that is called for every row and field.
            TraceMe = (FieldValue <> "")
            If TraceMe Then Logger.MethodTrace("ContainsWords", True)
            If TraceMe Then Logger.Value("FieldName", ParmName)
            If TraceMe Then Logger.Value("FieldValue", FieldValue)
            If TraceMe Then Logger.Value("SearchString", SearchString)

            ' A Nothing field compares equal to "" in Visual Basic, so empty and null fields, and
            ' an empty search string, never match.
            If FieldValue = "" Or SearchString = "" Then Return False

            Position &= "b"          ' (this trace is needed because sub is called a lot of times)
            ' A search string without a space is handed straight to MyContains, whatever the
            ' condition.
            If InStr(SearchString, " ") = 0 Then
                Position &= "c"
                Result = MyContains(FieldValue, SearchString)
                Return Result
            Else
                ' Splitting is done on single spaces, so two spaces in a row produce an empty word
                ' in parts.
                Dim parts() As String = SearchString.Split(" ".ToCharArray())
                Position &= "c2"
                ' The flags are checked in order, so Whole takes precedence over Or, and Or over
                ' And, when more than one is set.
                If Condition.Cond_Whole Then
                    '*** The words as one whole text
                    Position &= "d"
                    Dim SearchWords As String = ""
                    For w = 0 To parts.Length - 1
                        Position &= "e"
                        SearchWords &= parts(w) & " "
                    Next
                    Position &= "f"
                    ' Removing the last added space gives back the words joined by single spaces,
                    ' which is the original search string. That phrase is then searched as one
                    ' piece.
                    SearchWords = SearchWords.Substring(0, (SearchWords.Length - 1))
                    Position &= "g"
                    Result = MyContains(FieldValue, SearchWords)
                    Return Result

                ElseIf Condition.Cond_Or Then
                    '*** Any one of the words in the text
                    Position &= "h"
                    ' Returns at the first word found. For example, "red car" matches a field
                    ' holding only "car".
                    For w = 0 To parts.Length - 1
                        If MyContains(FieldValue, parts(w)) Then
                            Result = True
                            Return True
                        End If
                    Next
                    Return False

                ElseIf Condition.Cond_And Then
                    '*** All the words in the text
                    Position &= "i"
                    ' Returns False at the first word not found, so "red car" needs both words to
                    ' be present.
                    For w = 0 To parts.Length - 1
                        If Not MyContains(FieldValue, parts(w)) Then Return False
                    Next
                    Result = True
                    Return True

                Else
                    ' No condition flag is set, so a multi-word search matches nothing.
                    Position &= "j"
                    Return False
                End If
            End If
        Catch ex As Exception
            Logger.Error_("ContainsWords", ex.Message)
            Return False
        Finally

            ' Finally runs after each Return, so the logged value is the one set on the path that
            ' was taken. It stays False for early exits and errors.
            If TraceMe Then Logger.Value("Return value", Result.ToString)
            If TraceMe Then Logger.MethodTrace("ContainsWords (" & Position & ")", False)
        End Try

    End Function


#End Region


#End Region

End Class
