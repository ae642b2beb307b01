' Keeps the layout of a list view's columns: a fixed catalogue of seventeen named columns, of
' which the seven marked visible are copied at construction into a second list that carries each
' one's visible order, display position and width. The DisplayIndices and ColumnWidths properties
' turn that second list into and out of compact strings (a seven-digit display order and a
' semicolon-separated width list), checking input first and falling back to defaults when it is
' malformed. Getters sort the shared display list in place, by visible order or by display
' position, so code that indexes it by position sorts it first. Exceptions are caught and their
' message kept in ErrorMsg rather than thrown to the caller.
Imports System.Collections.Generic

Friend Class ColumnInfo
    ''' <summary>
    ''' Fallback display order, a permutation of the digits 0 to 6 where position i is the display
    ''' slot of the visible column whose OrderIndex is i.
    ''' </summary>
    Private Const _DefaultDisplayIndices As String = "0134256"
    ''' <summary>
    ''' Fallback widths, seven values in OrderIndex order, used when a stored width string is empty
    ''' or does not have exactly six separators.
    ''' </summary>
    Private Const _DefaultColumnWidths As String = "120;270;200;200;60;60;60"
    ''' <summary>
    ''' Width GetColumnWidth returns for a name that is not among the visible columns.
    ''' </summary>
    Private Const _DefaultWidth As Integer = 100

    Private _DisplayIndices As String
    Private _ColumnWidths As String
    Private _SortColumn As String = ""
    Private _SortDirection As String = ""
    ''' <summary>
    ''' Stays empty until a caught exception or a rejected width string writes a message here;
    ''' callers read it through ErrorMsg.
    ''' </summary>
    Private _ErrorMsg As String = ""

    Private _AllColumns As New List(Of SingleColumnType)         'list of all columns of listview 0-n 
    ''' <summary>
    ''' OrderIndex is fixed at construction, while DisplayIndex and Width change through the setters
    ''' and SetColumnValues; the matching catalogue entries in _AllColumns keep their constructor
    ''' values.
    ''' </summary>
    Private _DisplayOrderColumns As New List(Of DisplayColumnType)    'list of only visible columns 0-6
    Private _DIComparer As New DIColumnComparer
    Private _OIComparer As New OIColumnComparer


    ''' <summary>
    ''' One catalogue entry; only entries with Visible set are copied into the display list, so
    ''' hidden ones carry DisplayIndex 0 and width 0 without effect.
    ''' </summary>
    Friend Class SingleColumnType
        Friend Name As String
        Friend DisplayIndex As Integer
        Friend Width As Integer
        Friend Visible As Boolean
        Friend HeaderText As String
        Friend OrderIndex As Integer
        Friend Sub New(scName As String, scDisplayIndex As Integer, scWidth As Integer, scVisible As Boolean, Optional ByVal scHeaderText As String = "")
            Name = scName
            DisplayIndex = scDisplayIndex
            Width = scWidth
            Visible = scVisible
            HeaderText = scHeaderText
        End Sub
    End Class

    ''' <summary>
    ''' OrderIndex is the column's position among the visible catalogue entries, counted in
    ''' catalogue order.
    ''' </summary>
    Friend Class DisplayColumnType
        Friend OrderIndex As Integer
        Friend Name As String
        Friend DisplayIndex As Integer
        Friend Width As Integer
        Friend Sub New(dtName As String, dtOrderIndex As Integer, dtDisplayIndex As Integer, dtWidth As Integer)
            Name = dtName
            OrderIndex = dtOrderIndex
            DisplayIndex = dtDisplayIndex
            Width = dtWidth
        End Sub
    End Class

    Private Class DIColumnComparer
        Implements IComparer(Of DisplayColumnType)
        Private Function Compare(ByVal x As DisplayColumnType, ByVal y As DisplayColumnType) _
              As Integer Implements IComparer(Of DisplayColumnType).Compare
            ' Compares the decimal text of the indices, which matches numeric order only while
            ' every value is a single digit, as the 0 to 6 range enforced by CheckDisplayIndices
            ' keeps them.
            Return x.DisplayIndex.ToString().CompareTo(y.DisplayIndex.ToString())
        End Function
    End Class

    Private Class OIColumnComparer
        Implements IComparer(Of DisplayColumnType)
        Private Function Compare(ByVal x As DisplayColumnType, ByVal y As DisplayColumnType) _
              As Integer Implements IComparer(Of DisplayColumnType).Compare
            ' Same text comparison as DIColumnComparer, applied to OrderIndex, whose values run 0
            ' to 6.
            Return x.OrderIndex.ToString().CompareTo(y.OrderIndex.ToString())
        End Function
    End Class

    '----------------------------------------------------------------------------------------------------------------------------------
    'populate AllColumns list
    'populate DisplayColumns list with visible columns
    Friend Sub New()
        Try
            _AllColumns.Add(New SingleColumnType("mi_MsgFile", 0, 0, False))                                                        '0
            _AllColumns.Add(New SingleColumnType("mi_MailID", 0, 120, True, My.Resources.Resources.ColDate))                         '2022-05-08
            _AllColumns.Add(New SingleColumnType("mi_Title", 1, 270, True, My.Resources.Resources.ColSubject))                       '2022-06-28
            _AllColumns.Add(New SingleColumnType("mi_Subject", 0, 0, False))                                                        '0
            _AllColumns.Add(New SingleColumnType("mi_From", 2, 200, True, My.Resources.Resources.ColFromTo))                         '2022-05-08
            _AllColumns.Add(New SingleColumnType("mi_To", 4, 200, True, My.Resources.Resources.ColBy))                               '2022-05-08
            _AllColumns.Add(New SingleColumnType("mi_CC", 0, 0, False))                                                             '0
            _AllColumns.Add(New SingleColumnType("mi_BCC", 0, 0, False))                                                            '0
            _AllColumns.Add(New SingleColumnType("mi_MailToFile", 0, 0, False))                                                     '0
            _AllColumns.Add(New SingleColumnType("mi_InOut", 3, 60, True, My.Resources.Resources.ColInOut))                         '2022-04-30
            _AllColumns.Add(New SingleColumnType("mi_OutlookVersion", 0, 0, False))                                                 '0
            _AllColumns.Add(New SingleColumnType("mi_WindowsVersion", 0, 0, False))                                                 '0
            _AllColumns.Add(New SingleColumnType("mi_Attachments", 5, 60, True, My.Resources.Resources.ColAttachments))             '2022-05-08
            _AllColumns.Add(New SingleColumnType("mi_DBRef", 6, 60, True, My.Resources.Resources.ColDBRef))                         '2022-05-25 
            _AllColumns.Add(New SingleColumnType("mi_Database", 0, 0, False))                                                       '0
            _AllColumns.Add(New SingleColumnType("mi_Body", 0, 0, False))                                                           '0
            _AllColumns.Add(New SingleColumnType("mi_Conversation", 0, 0, False))                                                   '0

            ' Counts only visible entries, so OrderIndex runs 0 to 6 without gaps: mi_MailID 0,
            ' mi_Title 1, mi_From 2, mi_To 3, mi_InOut 4, mi_Attachments 5, mi_DBRef 6.
            Dim m_itemOrder As Integer = 0

            For m_index As Integer = 0 To _AllColumns.Count - 1
                If _AllColumns(m_index).Visible Then
                    _DisplayOrderColumns.Add(New DisplayColumnType(_AllColumns(m_index).Name, m_itemOrder, _AllColumns(m_index).DisplayIndex, _AllColumns(m_index).Width))
                    m_itemOrder += 1
                End If
            Next
        Catch ex As Exception
            ' Construction never throws; if a header resource lookup fails, the lists keep only
            ' what was added before it and the message is stored.
            _ErrorMsg = ex.Message
        End Try

    End Sub

    Friend Property DisplayIndices As String
        Get
            ' Position i of the result is the DisplayIndex of the column with OrderIndex i; a
            ' fresh instance yields "0124356", because mi_To has display slot 4 and mi_InOut slot
            ' 3.
            _DisplayOrderColumns.Sort(_OIComparer)
            _DisplayIndices = ""
            For m_index As Integer = 0 To _DisplayOrderColumns.Count - 1
                _DisplayIndices += _DisplayOrderColumns(m_index).DisplayIndex.ToString
            Next
            Return _DisplayIndices
        End Get
        Set(value As String)
            _DisplayIndices = value

            'replace any corrupted string with default value
            CheckDisplayIndices(_DisplayIndices)

            'save new display indices back to display order columns
            _DisplayOrderColumns.Sort(_OIComparer)
            ' Characters are read by position after sorting by OrderIndex, so "1023456" gives
            ' mi_MailID slot 1 and mi_Title slot 0; the string holds exactly seven digits here
            ' because it either passed the check or was replaced by the default.
            For m_index As Integer = 0 To _DisplayOrderColumns.Count - 1
                _DisplayOrderColumns(m_index).DisplayIndex = CInt(_DisplayIndices.Substring(m_index, 1))
            Next
        End Set
    End Property

    Friend Property ColumnWidths As String
        Get
            _DisplayOrderColumns.Sort(_OIComparer)
            _ColumnWidths = ""
            For m_index As Integer = 0 To _DisplayOrderColumns.Count - 1
                _ColumnWidths += _DisplayOrderColumns(m_index).Width.ToString & ";"
            Next
            ' Drops the trailing separator, so a fresh instance returns
            ' "120;270;200;200;60;60;60".
            _ColumnWidths = _ColumnWidths.Substring(0, _ColumnWidths.Length - 1)
            Return _ColumnWidths
        End Get
        Set(value As String)
            Try
                _ColumnWidths = value
                'replaces any corrupted string with default value
                CheckColumnWidths(_ColumnWidths)
                Dim s_columnWidths As String() = _ColumnWidths.Split(";".ToCharArray)
                ' The check guarantees seven fields, so this mismatch arises only if the display
                ' list does not hold seven columns; widths are then left unchanged.
                If s_columnWidths.Length <> _DisplayOrderColumns.Count Then
                    _ErrorMsg = "Invalid ColumnWidths: " & _ColumnWidths
                    Exit Property
                End If
                _DisplayOrderColumns.Sort(_OIComparer)
                ' CInt throws on a non-numeric field such as an empty one in
                ' "120;;200;200;60;60;60"; columns before it keep their new widths, later ones
                ' keep their old widths, and the message goes to ErrorMsg.
                For m_index As Integer = 0 To _DisplayOrderColumns.Count - 1
                    _DisplayOrderColumns(m_index).Width = CInt(s_columnWidths(m_index))
                Next
            Catch ex As Exception
                _ErrorMsg = ex.Message
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Matches only visible columns, updating the first with that name; hidden or unknown names are
    ''' ignored, _AllColumns is not touched, and the new display index is not checked against the
    ''' other columns.
    ''' </summary>
    Friend Sub SetColumnValues(Name As String, DisplayIndex As Integer, Width As Integer)
        For m_index As Integer = 0 To _DisplayOrderColumns.Count - 1
            If _DisplayOrderColumns(m_index).Name = Name Then
                _DisplayOrderColumns(m_index).DisplayIndex = DisplayIndex
                _DisplayOrderColumns(m_index).Width = Width
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hidden or unknown names fall through to the default of 100.
    ''' </summary>
    Friend Function GetColumnWidth(Name As String) As Integer
        Try
            For m_index As Integer = 0 To _DisplayOrderColumns.Count - 1
                If _DisplayOrderColumns(m_index).Name = Name Then
                    Return _DisplayOrderColumns(m_index).Width
                End If
            Next
            Return _DefaultWidth
        Catch ex As Exception
            _ErrorMsg = ex.Message
            Return _DefaultWidth
        End Try
    End Function

    ''' <summary>
    ''' Stored as given; nothing in this class reads or checks the value.
    ''' </summary>
    Friend Property SortColumn As String
        Get
            Return _SortColumn
        End Get
        Set(value As String)
            _SortColumn = value
        End Set
    End Property

    Friend Property SortDirection As String
        Get
            Return _SortDirection
        End Get
        Set(value As String)
            _SortDirection = value
        End Set
    End Property

    Friend Property ErrorMsg As String
        Get
            Return _ErrorMsg
        End Get
        Set(value As String)
            _ErrorMsg = value
        End Set
    End Property

    ''' <summary>
    ''' Hands out the catalogue list itself, whose widths and display indices stay as set in the
    ''' constructor.
    ''' </summary>
    Friend ReadOnly Property Columns As List(Of SingleColumnType)
        Get
            Return _AllColumns
        End Get
    End Property

    'names of visible columns in display order
    Friend ReadOnly Property DisplayOrderColumns As List(Of String)
        Get
            Try
                Dim m_List As New List(Of String)
                ' Sorting by display position reorders the shared list; the positional properties
                ' sort by OrderIndex again before indexing, so they are not disturbed.
                _DisplayOrderColumns.Sort(_DIComparer)
                For m_index As Integer = 0 To _DisplayOrderColumns.Count - 1
                    m_List.Add(_DisplayOrderColumns(m_index).Name)
                Next
                Return m_List
            Catch ex As Exception
                _ErrorMsg = ex.Message
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Lists the names of every catalogue entry, hidden ones included, in construction order.
    ''' </summary>
    Friend ReadOnly Property AllColumnsExceptBody As List(Of String)
        Get
            Try
                Dim m_List As New List(Of String)
                For m_index As Integer = 0 To _AllColumns.Count - 1
                    m_List.Add(_AllColumns(m_index).Name)
                Next
                Return m_List
            Catch ex As Exception
                _ErrorMsg = ex.Message
                Return Nothing
            End Try
        End Get
    End Property
    '------------------------------------------------------------------------------------------------------------------------------------------------------------
    'if corrupted or missing, resets using default DisplayIndices
    Private Sub CheckDisplayIndices(ByRef m_DisplayIndices As String)
        ' Length seven plus every digit 0 to 6 present means the string is exactly a permutation
        ' of 0 to 6; "0123455" has seven characters but lacks 6, so it is replaced by the default.
        If m_DisplayIndices.Length <> 7 Then m_DisplayIndices = _DefaultDisplayIndices : Exit Sub
        If m_DisplayIndices.Contains("0") = False Then m_DisplayIndices = _DefaultDisplayIndices : Exit Sub
        If m_DisplayIndices.Contains("1") = False Then m_DisplayIndices = _DefaultDisplayIndices : Exit Sub
        If m_DisplayIndices.Contains("2") = False Then m_DisplayIndices = _DefaultDisplayIndices : Exit Sub
        If m_DisplayIndices.Contains("3") = False Then m_DisplayIndices = _DefaultDisplayIndices : Exit Sub
        If m_DisplayIndices.Contains("4") = False Then m_DisplayIndices = _DefaultDisplayIndices : Exit Sub
        If m_DisplayIndices.Contains("5") = False Then m_DisplayIndices = _DefaultDisplayIndices : Exit Sub
        If m_DisplayIndices.Contains("6") = False Then m_DisplayIndices = _DefaultDisplayIndices : Exit Sub

        If m_DisplayIndices.Contains("7") Then m_DisplayIndices = _DefaultDisplayIndices : Exit Sub
        If m_DisplayIndices.Contains("8") Then m_DisplayIndices = _DefaultDisplayIndices : Exit Sub
        If m_DisplayIndices.Contains("9") Then m_DisplayIndices = _DefaultDisplayIndices : Exit Sub
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------
    'if corrupted, or missing resets to default ColumnWidths
    Private Sub CheckColumnWidths(ByRef m_ColumnWidths As String)
        ' The semicolon count is the length lost by removing them; "120;270;200" loses two and is
        ' replaced, while field contents are left for CInt in the setter to reject.
        If m_ColumnWidths = "" Then m_ColumnWidths = _DefaultColumnWidths : Exit Sub
        Dim m_String As String = m_ColumnWidths.Replace(";", "")
        If m_ColumnWidths.Length - m_String.Length <> 6 Then m_ColumnWidths = _DefaultColumnWidths : Exit Sub
    End Sub

End Class
