''' <summary>
''' The add-in's session log. It writes only while debug mode is on (LoggerOn); the file is
''' "MailToFile Session &lt;user&gt; &lt;timestamp&gt;.log" in UserM2FPath, the folder InitLogger has just
''' chosen. CreationError is True when that file could not be made, so that InitLogger can try
''' again in the MailToFile_App folder.
''' </summary>
Public Class CLogger

    Public Enum LogCommandType
        StandardLog_Command
        ValueTrace_Command
        ErrorDisplay_Command
    End Enum

    Private m_Writer As IO.StreamWriter = Nothing
    Private m_Indent As Integer
    Private m_Timer As New Diagnostics.Stopwatch

    Public ReadOnly Property CreationError As Boolean
    Public ReadOnly Property LoggerOn As Boolean
    ''' <summary>
    ''' Each line is flushed at once, so that the log still holds the last steps when Outlook
    ''' stops unexpectedly.
    ''' </summary>
    Public Property Flushing As Boolean = True
    Public ReadOnly Property LogFile As String = ""

    Public Sub New()
        Try
            ' REG reads DebugMode from the registry or mailtofile.ini; without REG there is no log.
            If LanReg.REG Is Nothing Then Exit Sub
            _LoggerOn = LanReg.REG.DebugMode
            If Not _LoggerOn Then Exit Sub
            Dim s As String = MailToFilePad.UserM2FPath() & "MailToFile Session "
            If Environment.UserName.Trim() <> "" Then s &= Environment.UserName.Replace("  ", " ") & " "
            ' The time uses hyphens because colons are not allowed in Windows file names.
            _LogFile = s & Now.ToString("yyyy-MM-dd HH-mm-ss") & ".log"
            m_Writer = New IO.StreamWriter(_LogFile, True)
            m_Timer.Start()
            m_Writer.WriteLine(A() & "BEGIN LOGGER")
            If Flushing Then m_Writer.Flush()
        Catch ex As Exception
            _CreationError = True
            m_Writer = Nothing
        End Try
    End Sub

    Public Sub Log(ByVal Message As String, Optional ByVal CommandType As LogCommandType = LogCommandType.StandardLog_Command)
        Select Case CommandType
            Case LogCommandType.ErrorDisplay_Command
                WriteLine("[Error] " & Message)
            Case LogCommandType.ValueTrace_Command
                WriteLine("  " & Message)
            Case Else
                WriteLine(Message)
        End Select
    End Sub

    Public Sub Value(ByVal Variabele As String, ByVal Waarde As String)
        WriteLine("The value of " & Variabele & " is: " & Waarde)
    End Sub

    Public Sub ErrorR(ByVal ErrorMsg As String, Optional ByVal ErrNr As Integer = 0)
        WriteLine("[Error " & ErrNr.ToString & "] " & ErrorMsg)
    End Sub

    Public Sub MethodTrace(ByVal ProcName As String, ByVal Start As Boolean)
        If Start Then
            WriteLine("Entering " & ProcName)
            ' Enter and Leave pairs line up: each nested entry indents three more places.
            m_Indent += 3
        Else
            ' The indent never drops below zero, even on an unmatched Leaving.
            If m_Indent >= 3 Then m_Indent -= 3
            WriteLine("Leaving " & ProcName)
        End If
    End Sub

    ''' <summary>
    ''' Starts the elapsed time shown on each line anew, at the start of a user action.
    ''' </summary>
    Public Sub TimerReset()
        m_Timer.Restart()
    End Sub

    Public Sub Close()
        If m_Writer Is Nothing Then Exit Sub
        m_Writer.WriteLine(A() & "END LOGGER")
        m_Writer.Close()
        m_Writer = Nothing
    End Sub

    Private Sub WriteLine(ByVal Line As String)
        If m_Writer Is Nothing Then Exit Sub
        m_Writer.WriteLine(A() & Line)
        If Flushing Then m_Writer.Flush()
    End Sub

    ''' <summary>
    ''' Time of day, milliseconds since TimerReset, then the indent of the method traces.
    ''' </summary>
    Private Function A() As String
        Return Now.ToString("HH:mm:ss") & " (" & m_Timer.ElapsedMilliseconds.ToString.PadLeft(6) & ") " & Space(m_Indent)
    End Function

End Class
