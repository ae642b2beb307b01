' Stand-in for Access's DAO (Microsoft.Office.Interop.Access.Dao): the database is an SQLite file,
' opened through Mono.Data.Sqlite. OpenRecordset runs the SQL; Edit/AddNew, field values and
' Update write the current row back to the table named after FROM (by its primary key).
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

<ComImport, Guid("00000100-0000-0010-8000-00AA006D2EA4"), CoClass(GetType(DBEngineClass))>
Public Interface DBEngine
    Function OpenDatabase(Name As String, Optional Options As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Connect As Object = Nothing) As Database
End Interface

Public Class DBEngineClass
    Implements DBEngine

    ' Opens an existing database file.
    Public Function OpenDatabase(Name As String, Optional Options As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Connect As Object = Nothing) As Database Implements DBEngine.OpenDatabase
        If Not IO.File.Exists(Name) Then Throw New COMException("Could not find file '" & Name & "'.", &H800A0BEB)
        Dim ReadOnlyFlag = [ReadOnly] IsNot Nothing AndAlso CBool([ReadOnly])
        Dim Connection As New SqliteConnection("Data Source=" & Name & ";Version=3;FailIfMissing=True" & If(ReadOnlyFlag, ";Read Only=True", ""))
        Connection.Open()
        Return New DatabaseClass(Connection, Name)
    End Function
End Class

Public Interface Database
    ReadOnly Property Name As String
    Function OpenRecordset(Name As String, Optional Type As Object = Nothing, Optional Options As Object = Nothing, Optional LockEdit As Object = Nothing) As Recordset
    Sub Execute(Query As String, Optional Options As Object = Nothing)
    Sub Close()
End Interface

Public Class DatabaseClass
    Implements Database

    Friend ReadOnly Connection As SqliteConnection

    Friend Sub New(Connection As SqliteConnection, Name As String)
        Me.Connection = Connection
        Me.Name = Name
    End Sub

    Public ReadOnly Property Name As String Implements Database.Name

    ' A table name or an SQL statement.
    Public Function OpenRecordset(Name As String, Optional Type As Object = Nothing, Optional Options As Object = Nothing, Optional LockEdit As Object = Nothing) As Recordset Implements Database.OpenRecordset
        ' Type, Options and LockEdit are ignored, so every recordset here behaves alike. In DAO
        ' these arguments choose the recordset kind (table, dynaset, snapshot, forward-only) and
        ' its locking.
        Dim Sql = If(Name.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase), Name, "SELECT * FROM [" & Name & "]")
        Return New RecordsetClass(Me, Sql)
    End Function

    Public Sub Execute(Query As String, Optional Options As Object = Nothing) Implements Database.Execute
        Using Command As New SqliteCommand(Query, Connection)
            Command.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Close() Implements Database.Close
        Connection.Close()
    End Sub
End Class

Public Interface Recordset
    ReadOnly Property BOF As Boolean
    ReadOnly Property EOF As Boolean
    ReadOnly Property Fields As Fields
    ReadOnly Property RecordCount As Integer
    Sub Edit()
    Sub AddNew()
    Sub Update(Optional UpdateType As Integer = 1, Optional Force As Boolean = False)
    Sub Delete()
    Sub MoveLast(Optional Options As Integer = 0)
    Sub Close()
End Interface

Public Class RecordsetClass
    Implements Recordset

    Private ReadOnly Db As DatabaseClass
    Friend ReadOnly Table As New DataTable()
    Private ReadOnly TableName As String
    ' The declared type of each column of the base table, e.g. "VARCHAR(50)".
    Friend ReadOnly Declared As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Keys As New List(Of String)
    Private Position As Integer
    ' The row being edited or added; Nothing outside Edit/AddNew.
    Friend Pending As DataRow
    Private PendingIsNew As Boolean

    Friend Sub New(Db As DatabaseClass, Sql As String)
        Me.Db = Db
        Using Adapter As New SqliteDataAdapter(Sql, Db.Connection)
            Adapter.Fill(Table)
        End Using
        Dim FromTable = Regex.Match(Sql, "\bFROM\s+\[?([\w ]+?)\]?(\s|$|;)", RegexOptions.IgnoreCase)
        If FromTable.Success Then
            TableName = FromTable.Groups(1).Value
            Using Command As New SqliteCommand("PRAGMA table_info([" & TableName & "])", Db.Connection)
                Using Reader = Command.ExecuteReader()
                    While Reader.Read()
                        Declared(CStr(Reader("name"))) = CStr(If(TypeOf Reader("type") Is DBNull, "", Reader("type")))
                        If CLng(Reader("pk")) > 0 Then Keys.Add(CStr(Reader("name")))
                    End While
                End Using
            End Using
        End If
    End Sub

    Public ReadOnly Property BOF As Boolean Implements Recordset.BOF
        Get
            Return Table.Rows.Count = 0 OrElse Position < 0
        End Get
    End Property

    Public ReadOnly Property EOF As Boolean Implements Recordset.EOF
        Get
            Return Table.Rows.Count = 0 OrElse Position >= Table.Rows.Count
        End Get
    End Property

    Public ReadOnly Property Fields As Fields Implements Recordset.Fields
        Get
            Return New FieldsClass(Me)
        End Get
    End Property

    Public ReadOnly Property RecordCount As Integer Implements Recordset.RecordCount
        Get
            ' This gives the full row count as soon as the recordset opens. In DAO a dynaset or
            ' snapshot reports only the records accessed so far, which is why callers often call
            ' MoveLast first.
            Return Table.Rows.Count
        End Get
    End Property

    ' The row the fields read: the one being edited or added, else the current one.
    Friend ReadOnly Property CurrentRow As DataRow
        Get
            If Pending IsNot Nothing Then Return Pending
            If EOF OrElse BOF Then Throw New COMException("No current record.", &H800A0BCD)
            Return Table.Rows(Position)
        End Get
    End Property

    Public Sub Edit() Implements Recordset.Edit
        Dim Row = CurrentRow
        Pending = Table.NewRow()
        Pending.ItemArray = Row.ItemArray
        PendingIsNew = False
    End Sub

    Public Sub AddNew() Implements Recordset.AddNew
        Pending = Table.NewRow()
        PendingIsNew = True
    End Sub

    ' Writes the edited or added row to the table; an added row becomes the current row (with
    ' its new key).
    Public Sub Update(Optional UpdateType As Integer = 1, Optional Force As Boolean = False) Implements Recordset.Update
        If Pending Is Nothing Then Throw New COMException("Update without AddNew or Edit.", &H800A0C4A)
        If TableName Is Nothing Then Throw New COMException("The recordset cannot be updated.", &H800A0CB3)
        Using Command As New SqliteCommand("", Db.Connection)
            Dim Columns = Table.Columns.Cast(Of DataColumn)().Select(Function(C) C.ColumnName).Where(Function(C) Declared.ContainsKey(C)).ToList()
            If PendingIsNew Then
                Dim Given = Columns.Where(Function(C) Not TypeOf Pending(C) Is DBNull).ToList()
                Command.CommandText = "INSERT INTO [" & TableName & "] (" & String.Join(", ", Given.Select(Function(C) "[" & C & "]")) & ") VALUES (" & String.Join(", ", Given.Select(Function(C, I) "@v" & I)) & ")"
                For I = 0 To Given.Count - 1
                    Command.Parameters.AddWithValue("@v" & I, Pending(Given(I)))
                Next
                If Given.Count = 0 Then Command.CommandText = "INSERT INTO [" & TableName & "] DEFAULT VALUES"
            Else
                Dim Old = Table.Rows(Position)
                Dim Changed = Columns.Where(Function(C) Not Equals(Old(C), Pending(C))).ToList()
                If Changed.Count = 0 Then
                    Pending = Nothing
                    Return
                End If
                Dim Where = If(Keys.Count > 0, Keys, Columns)
                Command.CommandText = "UPDATE [" & TableName & "] SET " & String.Join(", ", Changed.Select(Function(C, I) "[" & C & "] = @v" & I)) &
                    " WHERE " & String.Join(" AND ", Where.Select(Function(C, I) "([" & C & "] = @k" & I & " OR ([" & C & "] IS NULL AND @k" & I & " IS NULL))"))
                For I = 0 To Changed.Count - 1
                    Command.Parameters.AddWithValue("@v" & I, Pending(Changed(I)))
                Next
                For I = 0 To Where.Count - 1
                    Command.Parameters.AddWithValue("@k" & I, Old(Where(I)))
                Next
            End If
            Command.ExecuteNonQuery()
        End Using
        If PendingIsNew Then
            If Keys.Count = 1 AndAlso TypeOf Pending(Keys(0)) Is DBNull AndAlso Table.Columns.Contains(Keys(0)) Then
                Using Command As New SqliteCommand("SELECT last_insert_rowid()", Db.Connection)
                    Pending(Keys(0)) = Convert.ChangeType(Command.ExecuteScalar(), Table.Columns(Keys(0)).DataType)
                End Using
            End If
            Table.Rows.Add(Pending)
        Else
            Table.Rows(Position).ItemArray = Pending.ItemArray
        End If
        Table.AcceptChanges()
        Pending = Nothing
    End Sub

    Public Sub Delete() Implements Recordset.Delete
        Dim Old = CurrentRow
        Dim Where = If(Keys.Count > 0, Keys, Table.Columns.Cast(Of DataColumn)().Select(Function(C) C.ColumnName).ToList())
        Using Command As New SqliteCommand("DELETE FROM [" & TableName & "] WHERE " & String.Join(" AND ", Where.Select(Function(C, I) "[" & C & "] = @k" & I)), Db.Connection)
            For I = 0 To Where.Count - 1
                Command.Parameters.AddWithValue("@k" & I, Old(Where(I)))
            Next
            Command.ExecuteNonQuery()
        End Using
        ' Removing the row shifts the later rows up, so the next record becomes current at the
        ' same Position. In DAO the deleted record stays current, and reading it fails, until the
        ' code moves to another record.
        Table.Rows.Remove(Old)
    End Sub

    Public Sub MoveLast(Optional Options As Integer = 0) Implements Recordset.MoveLast
        ' On an empty recordset this sets Position to -1 and returns quietly. DAO raises "No
        ' current record" instead.
        Position = Table.Rows.Count - 1
    End Sub

    Public Sub Close() Implements Recordset.Close
        Pending = Nothing
        Table.Clear()
    End Sub
End Class

Public Interface Fields
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As Field
End Interface

Public Class FieldsClass
    Implements Fields

    Private ReadOnly Owner As RecordsetClass

    Friend Sub New(Owner As RecordsetClass)
        Me.Owner = Owner
    End Sub

    Public ReadOnly Property Count As Integer Implements Fields.Count
        Get
            Return Owner.Table.Columns.Count
        End Get
    End Property

    ' By name or by 0-based number.
    Default Public ReadOnly Property Item(Index As Object) As Field Implements Fields.Item
        Get
            Dim Column As DataColumn
            If TypeOf Index Is String Then
                Column = Owner.Table.Columns(CStr(Index))
                If Column Is Nothing Then Throw New COMException("Item not found in this collection.", &H800A0CC1)
            Else
                Column = Owner.Table.Columns(CInt(Index))
            End If
            Return New FieldClass(Owner, Column)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Owner.Table.Columns.Cast(Of DataColumn)().Select(Function(C) New FieldClass(Owner, C)).ToList().GetEnumerator()
    End Function
End Class

Public Interface Field
    ReadOnly Property Name As String
    ReadOnly Property Size As Integer
    Property Value As Object
End Interface

Public Class FieldClass
    Implements Field

    Private ReadOnly Owner As RecordsetClass
    Private ReadOnly Column As DataColumn

    Friend Sub New(Owner As RecordsetClass, Column As DataColumn)
        Me.Owner = Owner
        Me.Column = Column
    End Sub

    Public ReadOnly Property Name As String Implements Field.Name
        Get
            Return Column.ColumnName
        End Get
    End Property

    ' The largest value the column takes: for text its declared length (VARCHAR(n)), 255 for
    ' short text without one, 65535 for long text; for other types their size in bytes.
    Public ReadOnly Property Size As Integer Implements Field.Size
        Get
            Dim Type As String = Nothing
            If Not Owner.Declared.TryGetValue(Column.ColumnName, Type) Then Type = ""
            Dim Length = Regex.Match(Type, "\((\d+)\)")
            If Length.Success Then Return CInt(Length.Groups(1).Value)
            Dim Upper = Type.ToUpperInvariant()
            If Upper.Contains("MEMO") OrElse Upper.Contains("LONG") OrElse Upper = "TEXT" OrElse Upper = "" Then Return If(Column.DataType Is GetType(String), 65535, 8)
            If Upper.Contains("CHAR") Then Return 255
            If Upper.Contains("INT") Then Return 4
            Return 8
        End Get
    End Property

    ' The current row's value (DBNull for an empty one); setting needs Edit or AddNew.
    Public Property Value As Object Implements Field.Value
        Get
            Return Owner.CurrentRow(Column)
        End Get
        Set(value As Object)
            If Owner.Pending Is Nothing Then Throw New COMException("Update without AddNew or Edit.", &H800A0C4A)
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                Owner.Pending(Column) = DBNull.Value
                Return
            End If
            Try
                If Column.DataType Is GetType(Date) AndAlso TypeOf value Is String Then value = CDate(value)
                Owner.Pending(Column) = value
            Catch ex As Exception
                Throw New COMException("Data type conversion error.", &H800A0D5D)
            End Try
        End Set
    End Property
End Class
