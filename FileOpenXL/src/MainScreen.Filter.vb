' Narrows the message grid to rows whose text fields contain a word the user types, and supplies a
' comparer for sorting grid rows. The click handler builds a filter expression and selects the
' matches from _DataFilter, which is seeded from _DataTable on first use. It copies those rows
' into a new table that replaces _DataFilter, then rebinds dgvMsgData while keeping its sort.
' Since each run starts from the last _DataFilter, repeated filters narrow the result further.
Imports System.ComponentModel

Partial Public Class MainScreen
    Inherits Form


    Private Sub FilterDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FilterDataToolStripMenuItem.Click

        Try

            Logger.MethodTrace("FilterDataToolStripMenuItem_Click", True)

            Dim SearchWord As String = InputBox(My.Resources.EnterWords & vbCrLf & vbCrLf & My.Resources.ShowRows, "Filter Data")
            Dim SearchIn As List(Of String) = AddFields("mi_Subject", "mi_Title", "mi_Body", "mi_DBRef", "mi_From", "mi_To", "mi_CC", "mi_BCC", "mi_Attachments", "", "", "")
            Dim Filter As String = ""

            Dim SearchItems As New List(Of String)

            ' Cancel or an empty answer gives "", so nothing changes; the Finally block still
            ' writes the closing trace.
            If SearchWord = "" Then Exit Sub
            _LastFilter = SearchWord
            Logger.Value("Filter text", SearchWord)

            If _DataFilter Is Nothing Then _DataFilter = _DataTable
            _FindText = SearchWord

            ' Quotes are stripped because the word goes inside a single-quoted literal in the
            ' filter expression, where a stray quote would end the literal early.
            SearchWord = SearchWord.Replace(ControlChars.Quote, "")
            SearchWord = SearchWord.Replace("'", "")
            SearchWord = "'%" & SearchWord & "%'"

            ' One LIKE clause per field, joined by OR: fields a and b with the word cat give "(a
            ' LIKE '%cat%') OR (b LIKE '%cat%')" once the trailing " OR " is cut off.
            For ndx As Integer = 0 To SearchIn.Count - 1
                Filter = Filter & "(" & SearchIn(ndx) & " LIKE " & SearchWord & ") OR "
            Next

            If Filter.Length > 4 Then Filter = Filter.Substring(0, Filter.Length - 4)

            Dim FoundRows() As DataRow = _DataFilter.Select(Filter)

            Dim TempDT As DataTable = _DataFilter.Copy
            Logger.Value("RowCount BEFORE", TempDT.Rows.Count.ToString)

            TempDT.Rows.Clear()
            For Each singleRow As DataRow In FoundRows
                TempDT.ImportRow(singleRow)
            Next

            _DataFilter = TempDT

            Logger.Value("RowCount AFTER", TempDT.Rows.Count.ToString)

            With dgvMsgData

                ' The sort column and direction in effect before the new DataSource is assigned
                ' are captured here and reapplied to the filtered rows after binding.
                Dim SortColumn As DataGridViewColumn = .SortedColumn
                Dim SortOrder As ListSortDirection = ListSortDirection.Descending
                If .SortOrder = Windows.Forms.SortOrder.Ascending Then
                    SortOrder = ListSortDirection.Ascending
                End If

                .AutoGenerateColumns = False
                .DataSource = _DataFilter

                If SortColumn IsNot Nothing AndAlso (SortOrder = ListSortDirection.Ascending Or SortOrder = ListSortDirection.Descending) Then
                    .Sort(SortColumn, SortOrder)
                End If

                .AutoGenerateColumns = True
                ' Mono's grid drops its columns when bound with AutoGenerateColumns off: bind again.
                If .Columns.Count = 0 Then .DataSource = Nothing : SetDgvDataSource(_DataFilter)
                .Refresh()

            End With

            DisplaySearchResults(_SaveStartDir, "")

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, My.Application.Info.ProductName)
            Logger.Error_("", ex.Message)
        Finally
            Logger.MethodTrace("FilterDataToolStripMenuItem_Click", False)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the error text: a heading, a blank line, the expression, then Info on its own line
    ''' only when it is given.
    ''' </summary>
    Private Function InvalidFilter(ByVal FString As String, Optional ByVal Info As String = "") As String
        Try
            Dim Message As String = "Invalid filter expression" & vbCrLf & vbCrLf & FString
            If Info <> "" Then Message = Message & vbCrLf & Info
            Return Message
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Orders DataGridViewRow objects by the text of one named cell, ignoring case; descending
    ''' order negates the result through _Modifier.
    ''' </summary>
    Friend Class RowComparer
        Implements IComparer

        Dim _Modifier As Integer = 1
        Dim _SortCol As String = ""

        Friend Sub New(ByVal SortColumn As String, ByVal Order As SortOrder)
            _SortCol = SortColumn
            If Order = SortOrder.Descending Then _Modifier = -1
        End Sub

        Friend Overloads Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare

            Dim dgvr1 As DataGridViewRow = CType(x, DataGridViewRow)
            Dim dgvr2 As DataGridViewRow = CType(y, DataGridViewRow)

            Dim CompVal As Integer = String.Compare(dgvr1.Cells(_SortCol).Value.ToString, dgvr2.Cells(_SortCol).Value.ToString, True)

            ' Ties fall back to mi_MailID. The swapped arguments for ascending and the -1 for
            ' descending cancel out, so tied rows always end in descending mi_MailID order;
            ' sorting by mi_MailID itself has no tie-break.
            If CompVal = 0 Then
                If _SortCol <> "mi_MailID" Then
                    If _Modifier = 1 Then
                        CompVal = String.Compare(dgvr2.Cells("mi_MailID").Value.ToString, dgvr1.Cells("mi_MailID").Value.ToString)
                    Else
                        CompVal = String.Compare(dgvr1.Cells("mi_MailID").Value.ToString, dgvr2.Cells("mi_MailID").Value.ToString)
                    End If
                End If
            End If

            Return CompVal * _Modifier

        End Function

    End Class

    Friend Enum CheckXml
        Unknown
        IsXml
        NotXml
    End Enum


End Class
