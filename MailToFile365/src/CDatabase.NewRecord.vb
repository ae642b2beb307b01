Imports MSAccessDB = Microsoft.Office.Interop.Access.Dao

Partial Friend Class CDatabase

  ''' <summary>
  ''' The register table itself (a table-type recordset on TableName), to add a record to. Nothing
  ''' when the database is not open or on an error.
  ''' </summary>
  Public Function NewERecord(ByVal TableName As String) As MSAccessDB.Recordset
    Try
      If Not Me.IsOpen Then Return Nothing
      Return DBObj.OpenRecordset(TableName)
    Catch ex As Exception
      LogError(ex, "NewERecord")
      Return Nothing
    End Try
  End Function

End Class
