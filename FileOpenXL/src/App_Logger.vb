''' <summary>
''' Writes a timestamped, indented session log to a text file while logging is switched on. Setting
''' LogIt to True builds a file name in the user's Documents folder, or its MailToFile_App subfolder
''' when that exists, and Start opens a new writer after closing any earlier one; setting it to
''' False calls ShutDown. Log, Value, MethodTrace and Error_ do nothing unless _On is set and a
''' writer exists. MethodTrace raises and lowers the indent that A puts before each line, and Value,
''' MethodTrace and Error_ flush at once when Direct is set.
''' </summary>
Class App_Logger
    Dim _Writer As IO.StreamWriter = Nothing
    Dim _Indent As Integer
    Dim _On As Boolean = False
    Dim _Direct As Boolean = False

    Friend Property LogIt() As Boolean
        Get
            Return _On
        End Get
        Set(value As Boolean)
            If value Then
                Dim s As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                If FileIO.FileSystem.DirectoryExists(s & "\MailToFile_App") Then s &= "\MailToFile_App"
                s &= "\FileOpenXL Session "
                ' A blank user name is left out of the file name; otherwise each pair of spaces in
                ' it becomes a single space.
                If System.Environment.UserName.Trim() <> "" Then s &= System.Environment.UserName.Replace("  ", " ") & " "
                ' The time uses hyphens rather than colons, because colons are not allowed in
                ' Windows file names.
                s &= Now.ToString("yyyy-MM-dd HH-mm-ss") & ".log"
                Start(s)
            Else
                ShutDown()
            End If
        End Set
    End Property

    Friend WriteOnly Property Direct As Boolean
        Set(value As Boolean)
            _Direct = value
        End Set
    End Property

    Friend Sub Log(LogLine As String)
        If Not _On Then Exit Sub
        If _Writer Is Nothing Then Exit Sub
        _Writer.WriteLine(A() & LogLine)
    End Sub

    Friend Sub Value(AVar As String, ItsValue As String)
        If Not _On Then Exit Sub
        If _Writer Is Nothing Then Exit Sub
        _Writer.WriteLine(A() & "The value of " & AVar & " is: " & ItsValue)
        If _Direct Then _Writer.Flush()
    End Sub

    Friend Sub MethodTrace(Routine As String, Entering As Boolean)
        If Not _On Then Exit Sub
        If _Writer Is Nothing Then Exit Sub
        Dim s As String
        If Entering Then
            s = A() & "Entering"
            _Indent += 3
        Else
            ' The indent never drops below zero. After one Entering the indent is 3, and the
            ' matching Leaving is written at 0, level with its Entering line.
            If _Indent >= 3 Then _Indent -= 3
            s = A() & "Leaving"
        End If
        _Writer.WriteLine(s & Space(1) & Routine)
        If _Direct Then _Writer.Flush()
    End Sub

    Friend Sub Error_(ProcedureName As String, ErrorMsg As String)
        If Not _On Then Exit Sub
        If _Writer Is Nothing Then Exit Sub
        _Writer.WriteLine(A() & "[Error in Procedure " & ProcedureName & "]: " & ErrorMsg)
        If _Direct Then _Writer.Flush()
    End Sub

    Private Function A() As String
        ' With an indent of 6, the prefix is the "HH:mm:ss" time followed by seven spaces: one
        ' separator plus six for the indent.
        Return Now.ToString("HH:mm:ss") & Space(1) & Space(_Indent)
    End Function

    Private Sub Start(ByVal FullName As String)
        ' Any open writer is closed first, so only one log file is held open at a time; the
        ' StreamWriter constructor creates the file or overwrites it.
        ShutDown()
        _Indent = 0
        _Writer = New IO.StreamWriter(FullName)
        _On = True
        _Writer.WriteLine(A() & "BEGIN LOGGER")
        _Writer.WriteLine(A() & My.Application.Info.AssemblyName & " - Version " & Library.GetVersion() & "; OS Version: " & System.Environment.OSVersion.ToString)
    End Sub

    Friend Sub ShutDown()
        ' _On is cleared before the writer check, so logging stops even when no writer was ever
        ' opened.
        _On = False
        If _Writer Is Nothing Then Exit Sub
        _Writer.WriteLine(A() & "END LOGGER")
        _Writer.Flush()
        _Writer.Close()
        _Writer = Nothing
    End Sub
End Class
