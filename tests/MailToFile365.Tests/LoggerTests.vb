' Both tests reach the logger only through PublicValues. The first turns debug mode on, starts the
' logger and writes an entering trace, a value, a leaving trace and an error, then closes the
' logger and reads its file back line by line. The second starts the logger with debug mode left
' as set by AddInState and checks that logging an error still sets no log file.
Imports System.IO
Imports MailToFile365

' The add-in's log (CLogger) as PublicValues starts and feeds it: only in debug mode, in the
' MailToFile_App folder under My Documents.
Public Class LoggerTests
    Inherits AddInState

    <Fact>
    Public Sub InDebugModeTheSessionLogHoldsTracesValuesAndErrors()
        LanReg.REG().DebugMode = True
        PublicValues.InitLogger()
        Assert.True(PublicValues.Logger.LoggerOn)
        Dim LogFile As String = PublicValues.Logger.LogFile
        Assert.StartsWith(MyDocuments & "\MailToFile_App\MailToFile Session ", LogFile)

        Dim Lines As String()
        Try
            PublicValues.LogMethodTrace("Outer")
            PublicValues.LogValue("Subject", "Offer")
            PublicValues.LogMethodTrace("Outer", False)
            PublicValues.LogError("No folder", 17)
            ' The logger is closed before the file is read, so the last line is END LOGGER. The
            ' Finally block closes it again, so a failure above still leaves it closed before the
            ' file is deleted.
            PublicValues.DestroyLogger()
            Lines = File.ReadAllLines(LogFile)
        Finally
            PublicValues.DestroyLogger()
            File.Delete(LogFile)
        End Try
        Assert.Contains(Lines, Function(L) L.EndsWith(" Entering Outer"))
        Assert.Contains(Lines, Function(L) L.EndsWith("    The value of Subject is: Offer"))
        Assert.Contains(Lines, Function(L) L.EndsWith(") Leaving Outer"))
        Assert.Contains(Lines, Function(L) L.EndsWith("[Error 17] No folder"))
        Assert.EndsWith("END LOGGER", Lines.Last())
    End Sub

    <Fact>
    Public Sub OutsideDebugModeNothingIsWritten()
        PublicValues.InitLogger()
        Assert.False(PublicValues.Logger.LoggerOn)
        Assert.False(PublicValues.Logger.CreationError)
        PublicValues.LogError("No folder", 17)
        Assert.Equal("", PublicValues.Logger.LogFile)
    End Sub
End Class
