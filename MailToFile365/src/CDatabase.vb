' Wraps one DAO database connection that is opened from DBPath through DBE. Set DBPath, then call
' OpenDB, before using GetERecord or UpdERecord; while no connection exists, those calls return
' Nothing or False. Methods append progress letters to a local _diag string and log it on exit, so
' the log shows how far a call got. Errors are logged instead of thrown, apart from the message
' boxes OpenDB shows.
Imports MSAccessDB = Microsoft.Office.Interop.Access.Dao

Friend Class CDatabase
  Private DBObj As MSAccessDB.Database
  Public DBPath As String
  Public ExternalCall As Boolean   'Verhindert dat de MailitemWrapper deze variabele wegklikt

  Private Sub Class_Initialize()
    DBPath = ""
  End Sub

  Private Sub Class_Terminate()
    Try
      CloseDB()
      ' ExternalCall decides whether releasing DBObj is logged.
      If ExternalCall Then
        Unregister_Object(DBObj)
      Else
        Logged_Unregister_Object(DBObj, "CDatabase.DBObj")
      End If
    Catch ex As Exception
      LogError(ex, "CDatabase>Class_Terminate")
    End Try
  End Sub

  ''' <summary>
  ''' TableName is not used: the query always reads QryDocGeg where IDColumn equals ID, and ID is
  ''' inserted into the SQL text as-is. A non-empty result is returned still open, and the caller
  ''' must close it. An empty result (BOF and EOF both true) is closed here and reported as Nothing.
  ''' </summary>
  Public Function GetERecord(ByVal TableName As String, ByVal IDColumn As String, ByVal ID As String) As MSAccessDB.Recordset
    Dim DBRec As MSAccessDB.Recordset = Nothing
    Try
      LogMethodTrace("GetERecord", True)
      If Me.IsOpen Then
        DBRec = DBObj.OpenRecordset("SELECT * FROM QryDocGeg WHERE " & IDColumn & "=" & ID)
        If DBRec.BOF And DBRec.EOF Then
          DBRec.Close()
          Return Nothing
        Else
          Return DBRec
        End If
      Else
        LogValue("Me.IsOpen", "False")
        Return Nothing
      End If
    Catch ex As Exception
      LogError(ex, "")
      Return Nothing
    Finally
      ' Clearing the local variable does not affect the value already returned.
      DBRec = Nothing
      LogMethodTrace("GetERecord", False)
    End Try
  End Function
  ''' <summary>
  ''' Fetches the stored row that matches RecSet's IDColumn value and copies values by position,
  ''' only where the field names agree at that index. The ID column, Archief and DatumDocument are
  ''' never overwritten. For fields (ID, Onderwerp, Archief), only Onderwerp is copied. If the field
  ''' counts differ, nothing is written but True is still returned; False means no row was found or
  ''' an error occurred.
  ''' </summary>
  Public Function UpdERecord(ByVal TableName As String, ByVal IDColumn As String, ByVal RecSet As MSAccessDB.Recordset) As Boolean
    Dim _diag As String = "a"
    Dim DBRec As MSAccessDB.Recordset = Nothing
    Try
      LogMethodTrace("UpdERecord", True)
      DBRec = GetERecord(TableName, IDColumn, RecSet.Fields(IDColumn).Value)
      _diag = _diag & "b"
      If DBRec Is Nothing Then
        Return False
      End If
      _diag = _diag & "c"
      If DBRec.Fields.Count = RecSet.Fields.Count Then
        _diag = _diag & "d"
        Call DBRec.Edit
        _diag = _diag & "e"
        For j As Long = 0 To DBRec.Fields.Count - 1
          If StrComp(DBRec.Fields(j).Name, RecSet.Fields(j).Name) = 0 Then
            _diag = _diag & "f"
            If StrComp(DBRec.Fields(j).Name, IDColumn) <> 0 AndAlso (StrComp(DBRec.Fields(j).Name, "Archief") <> 0 And StrComp(DBRec.Fields(j).Name, "DatumDocument") <> 0) Then
              _diag = _diag & "g"
              DBRec.Fields(j).Value = RecSet.Fields(j).Value
            End If
          End If
        Next
        _diag = _diag & "h"
        DBRec.Update(, False)
        _diag = _diag & "i"
        DBRec.Close()
        DBRec = Nothing
      End If
      _diag = _diag & "j"
      Return True
    Catch ex As Exception
      LogError(ex, "")
      Return False
    Finally
      ' Reached with an open recordset only on the count-mismatch path or after an exception,
      ' because the success path already closed it and set it to Nothing.
      If DBRec IsNot Nothing Then
        Try
          DBRec.Close()
        Catch ex As Exception
          LogError(ex, "")
        End Try
        DBRec = Nothing
      End If
      LogMethodTrace("UpdERecord (" & _diag & ")", False)
    End Try
  End Function
  Public Sub CloseDB()
    Try
      If Not DBObj Is Nothing Then
        DBObj.Close()
      End If
    Catch ex As Exception
      LogError(ex, "CloseDB")
    End Try
  End Sub
  ''' <summary>
  ''' Setting True does nothing; setting False closes and drops the connection. CloseDB closes DBObj
  ''' but keeps the reference, so IsOpen still reads True after CloseDB.
  ''' </summary>
  Public Property IsOpen() As Boolean
    Get
      Return DBObj IsNot Nothing
    End Get
    Set(ByVal Value As Boolean)
      If Value = False Then
        Try
          LogValue("IsOpen>DBObj Is Nothing", (DBObj Is Nothing).ToString)
          If Not DBObj Is Nothing Then
            DBObj.Close()
            DBObj = Nothing
          End If
        Catch ex As Exception
          LogError(ex, "IsOpen [SET]")
        End Try
      End If
    End Set
  End Property

  Public Sub OpenDB(Optional ByVal Force As Boolean = False)
    Dim _diag As String = "a"
    Dim msg As String
    Try
      LogValue("OpenDB>DBPath", DBPath)
      ' With no path, the user gets a critical message unless LegacyBezig is set, and no
      ' connection is attempted.
      If DBPath = "" Then
        _diag = _diag & "b"
        If Not LegacyBezig Then
          _diag = _diag & "c"
          msg = LAN.ResString(27)
          LogLog("Critical User message display: " & msg)
          _diag = _diag & "d"
          Call MsgBox(msg, MsgBoxStyle.Critical, LAN.ResString(11))
        End If
        Exit Sub
      End If
      ' An existing connection is reused unless Force is given, in which case it is closed and
      ' reopened.
      If DBObj Is Nothing Or Force Then
        _diag = _diag & "e"
        LogLog("OpenDB 1")
        If Not DBObj Is Nothing Then
          LogLog("OpenDB 2")
          DBObj.Close()
        End If
        _diag = _diag & "f"
        DBObj = Nothing
        LogLog("OpenDB 3")
        _diag = _diag & "g"
        Try
          ' The existence check is only logged; the open is attempted whether or not the file
          ' exists.
          Dim lbox As Boolean = IO.File.Exists(DBPath)
          _diag = _diag & "1"
          LogValue("Database exists", lbox.ToString)
        Catch ex As Exception
          _diag = _diag & "2"
          LogError(ex, "Database exists")
        End Try
        LogLog("OpenDB 4 (voor Open '" & DBPath & "'")
        _diag = _diag & "h"
        DBObj = DBE.OpenDatabase(DBPath)
        LogLog("OpenDB 5")
        _diag = _diag & "i"
      End If

    Catch ex As Exception
      If Not LegacyBezig Then
        _diag = _diag & "J"
        ' The error box appears at most once while DBErrorMsgShown stays set, and never for forced
        ' opens or while LegacyBezig is set.
        If Not DBErrorMsgShown And Not Force Then
          msg = LAN.ResString(13, ILang.ResStringType.RSErrors, ex.HResult.ToString) & vbNewLine & ex.Message & vbNewLine & vbNewLine & LAN.ResString(186, ILang.ResStringType.RSCaptions)
          LogLog("Exclamation User message display: " & msg)
          Call MsgBox(msg, MsgBoxStyle.Exclamation, "MailToFile")
          DBErrorMsgShown = True
        End If
      End If
      LogError(ex, "OpenDB")
    Finally
      _diag = _diag & "k"
      LogLog("OpenDB (" & _diag & ")")
    End Try
  End Sub

End Class
