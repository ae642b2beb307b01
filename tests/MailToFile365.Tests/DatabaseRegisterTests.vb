' These tests cover the database register. In the constructor each test turns on GebruikDataBase
' and points DBPath at its own .mdb path in the temp folder. MakeDatabase creates that file
' through DAO from the MailToFile.sql script, and Record reads rows back from the QryDocGeg query.
' Dispose closes the database, clears the controller's error status and deletes the file, so the
' next test starts without either.
Imports System.IO
Imports MailToFile365
Imports Microsoft.Office.Interop.Access.Dao
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32
Imports Mono.Data.Sqlite

' The database register (setting GebruikDataBase): a mail's reference is the number of the
' record DatabaseController.AddDBRecord adds for it.
Public Class DatabaseRegisterTests
    Inherits WithOutlook

    Private ReadOnly DBFile As String = Path.Combine(Path.GetTempPath(), "m2f-" & Guid.NewGuid.ToString("N") & ".mdb")

    Public Sub New()
        ' This runs before each test, so every mail filed in the test sees the register turned on.
        Registry.CurrentUser.CreateSubKey("Software\MailToFile\SETTINGS").SetValue("GebruikDataBase", "True")
        LanReg.REG().DBPath = DBFile
    End Sub

    Private Sub MakeDatabase()
        ' An empty file is written first, then the script in the test output folder creates the
        ' tables in it.
        File.WriteAllBytes(DBFile, New Byte() {})
        Dim Db As Database = New DBEngine().OpenDatabase(DBFile)
        Db.Execute(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MailToFile.sql")))
        Db.Close()
    End Sub

    ' The fields of one record, by name.
    Private Function Record(Number As Integer) As Dictionary(Of String, Object)
        Using Connection As New SqliteConnection("Data Source=" & DBFile), Command As New SqliteCommand("SELECT * FROM QryDocGeg WHERE Volgnummer = @Number", Connection)
            Connection.Open()
            Command.Parameters.AddWithValue("@Number", Number)
            Using Reader = Command.ExecuteReader()
                Reader.Read()
                ' The record is returned as a map from field name to value, for example "Betreft"
                ' to "Offer 12".
                Return Enumerable.Range(0, Reader.FieldCount).ToDictionary(Function(I) Reader.GetName(I), Function(I) Reader.GetValue(I))
            End Using
        End Using
    End Function

    <Fact>
    Public Sub EachMailGetsTheNumberOfItsNewRecordAsReference()
        MakeDatabase()
        ' The Inbox mail is referenced first and gets record 1, then the sent mail gets record 2.
        Dim Received As M2F_Mail.TypPostBoekInfo = FiledMail(OlDefaultFolders.olFolderInbox).Reference(True, "")
        Dim Sent As M2F_Mail.TypPostBoekInfo = FiledMail(OlDefaultFolders.olFolderSentMail).Reference(True, "")

        ' The prefix is the two-digit year and a dot, for example "26." in 2026.
        Assert.Equal(Now.ToString("yy") & ".", Received.VoorloopRef)
        Assert.Equal("1", Received.Referentie)
        Assert.Equal("", Received.AchterRef)
        Assert.Equal("2", Sent.Referentie)

        Dim First = Record(1)
        ' "i" marks the received mail; the sent one is "u".
        Assert.Equal("i", First("PostInUit"))
        Assert.Equal("Offer 12", First("Betreft"))
        Assert.Equal("Email", First("SoortDocument"))
        Assert.Contains("piet@klant.nl", CStr(First("Geadresseerde")))
        Dim Second = Record(2)
        Assert.Equal("u", Second("PostInUit"))
        Assert.Equal("Re: Offer 12", Second("Betreft"))
    End Sub

    <Fact>
    Public Sub WithoutTheDatabaseFileThereIsNoReference()
        ' MakeDatabase is not called, so the file is missing, no reference is produced and the
        ' controller stays in error status.
        Dim Ref As M2F_Mail.TypPostBoekInfo = FiledMail(OlDefaultFolders.olFolderInbox).Reference(True, "")
        Assert.True(String.IsNullOrEmpty(Ref.Referentie))
        Assert.True(DatabaseController.IsErrorStatus())
    End Sub

    ' What is stored for a mail reads back as written: a reference without a year prefix, and
    ' the save information behind the archive number.
    <Fact>
    Public Sub AReferenceAndTheSaveInformationReadBackAsWritten()
        Assert.Equal("1234", Conversions.StrToTPBI_M2F("1234").Referentie)
        ' A year prefix such as "24." is dropped when the reference is read.
        Assert.Equal("1234", Conversions.StrToTPBI_M2F("24.1234").Referentie)

        Dim Mail As M2F_Mail = FiledMail(OlDefaultFolders.olFolderInbox)
        Mail.FileTitle = "Offer 12"
        ' The save information is written to a string and parsed back, so the title must survive
        ' the round trip.
        Dim Info As M2F_Mail.SaveInformation = Conversions.Str2SaveInformation(Conversions.SaveInformation2Str(Mail))
        Assert.Equal("Offer 12", Info.Data.FileTitle)
        Assert.NotNull(Info.Data.Receivers)
    End Sub

    Public Overrides Sub Dispose()
        ' The database is closed and its status reset before the file is deleted.
        DatabaseController.CloseDataBase()
        DatabaseController.ResetDBStatus()
        If File.Exists(DBFile) Then File.Delete(DBFile)
        MyBase.Dispose()
    End Sub
End Class
