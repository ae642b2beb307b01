' Caches M2FDataset objects, a DataSet-based type, in a list kept sorted by case-insensitive
' DataSetName so that lookups and removals by name can use binary search. AddDS inserts at the
' sorted position or replaces an entry with the same name, then stamps it with the current time.
' Removal by directory builds a probe dataset named from Library.GetDir and searches for it; the
' variant with a file name deletes a matching row from the first table instead of the whole entry.
' Lookup by name uses a linear Find that reads the wanted name from a field set just before the
' call.
Imports System.Collections.Generic
Imports System.Data

Friend Class DatasetList

    Private _DatasetList As List(Of M2FDataset)
    Private _Comparer As New DSComparer
    Private _DirName As String

    Public Sub New()
        _DatasetList = New List(Of M2FDataset)
        _DatasetList.Sort(_Comparer)
    End Sub

#Region "private methods"
    Private Class DSComparer : Implements IComparer(Of M2FDataset)
        Friend Function Compare(ByVal x As M2FDataset, ByVal y As M2FDataset) _
            As Integer Implements IComparer(Of M2FDataset).Compare
            ' Lower-casing both names makes ordering and BinarySearch matches case-insensitive;
            ' every search must use this same comparer for the sorted order to hold.
            Return x.DataSetName.ToLower.CompareTo(y.DataSetName.ToLower)
        End Function
    End Class

    Private Function FindDS(ByVal dsFind As DataSet) As Boolean
        ' Predicate for List.Find, which passes only the element, so the wanted name comes from
        ' _DirName.
        Return dsFind.DataSetName.ToLower = _DirName.ToLower
    End Function

#End Region

#Region "public methods"
    Friend Sub AddDS(ByVal DS As M2FDataset)
        ' BinarySearch needs the list sorted by _Comparer, which this method keeps by inserting at
        ' the position the search reports.
        Dim m_Index As Integer = _DatasetList.BinarySearch(DS, _Comparer)
        If m_Index < 0 Then
            ' A negative result is the bitwise complement of the insertion point; Xor with all
            ' bits set undoes it, so -3 becomes 2.
            m_Index = m_Index Xor &HFFFFFFFF
            _DatasetList.Insert(m_Index, DS)
        Else
            _DatasetList.Item(m_Index) = DS
        End If
        _DatasetList.Item(m_Index).Moment = Now
    End Sub

    Friend Function GetDS(ByVal DirName As String) As M2FDataset
        If _DatasetList.Count = 0 Then Return Nothing
        _DirName = DirName   'field seen by FindDS
        ' Compares DirName as given, not passed through Library.GetDir as the removals do; returns
        ' Nothing when no name matches.
        Return _DatasetList.Find(AddressOf FindDS)
    End Function

    Friend Function GetDS(ByVal Index As Integer) As DataSet
        Try
            If Index < 0 Then Return Nothing
            If Index >= _DatasetList.Count Then Return Nothing
            Return _DatasetList.Item(Index)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Friend Sub RemoveDS(ByVal DirName As String)
        Dim m_DS As New M2FDataset(Library.GetDir(DirName, False))
        m_DS.DataSetName = Library.GetDir(DirName, False)
        ' Only DataSetName takes part in the comparison, so the probe finds the cached entry of
        ' the same name whatever its contents.
        Dim m_Index As Integer = _DatasetList.BinarySearch(m_DS, _Comparer)
        If m_Index < 0 Then Exit Sub
        _DatasetList.RemoveAt(m_Index)
    End Sub

    Friend Sub RemoveDS(ByVal DirName As String, ByVal FileName As String)
        Try
            Dim m_DS As New M2FDataset(Library.GetDir(DirName, False))
            m_DS.DataSetName = Library.GetDir(DirName, False)
            Dim m_Index As Integer = _DatasetList.BinarySearch(m_DS, _Comparer)
            If m_Index < 0 Then Exit Sub
            Try
                For Each m_DataRow As DataRow In _DatasetList.Item(m_Index).Tables(0).Rows
                    ' Only the first row whose first column equals the directory path joined with
                    ' the file name is deleted, and leaving the loop right after Delete stops the
                    ' enumeration; any error is ignored.
                    If m_DataRow.ItemArray(0) = Library.GetDir(DirName, True) & FileName Then
                        m_DataRow.Delete()
                        Exit For
                    End If
                Next
            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try
    End Sub

    Friend Sub RemoveDS(ByVal Index As Integer)
        Try
            If Index < 0 Then Exit Sub
            If Index >= _DatasetList.Count Then Exit Sub
            _DatasetList.RemoveAt(Index)
        Catch ex As Exception

        End Try
    End Sub

    Friend Sub RemoveAll()
        _DatasetList.Clear()
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Restores the order that BinarySearch relies on, for instance after a stored dataset's
    ''' DataSetName has changed.
    ''' </summary>
    Friend Sub Sort()
        _DatasetList.Sort(_Comparer)
    End Sub

    Friend ReadOnly Property Count As Integer
        Get
            Return _DatasetList.Count
        End Get
    End Property
#End Region

End Class
