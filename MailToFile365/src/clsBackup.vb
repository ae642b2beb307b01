Imports System.IO
Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' Makes and restores a backup of the add-in's settings: the whole registry tree
''' HKEY_CURRENT_USER\Software\MailToFile (SETTINGS, USER_SETTINGS, EMAIL_INFO and their subkeys),
''' written to a file the user picks in the layout of a Windows .reg file. After a show, Statistics
''' tells what was written or restored (Nothing when nothing was done) and ErrorMsg holds the error
''' of a failed backup or restore.
''' </summary>
Public Class clsBackup
    Private Const RegHeader As String = "Windows Registry Editor Version 5.00"
    Private Const RegRoot As String = "HKEY_CURRENT_USER"
    Private Const M2FKey As String = "Software\MailToFile"
    Private Const MsgHeader As String = "MailToFile"

    Private m_ErrorMsg As String = ""
    Private m_Statistics As String = Nothing

    'Language
    Private m_TextErrOccurred As String = "An error has occurred:"
    Private m_TextbckQuestion As String = "Make a backup of the MailToFile settings?"
    Private m_TextbckCreated As String = "The backup has been created."
    Private m_TextbckNotCreated As String = "The backup has not been created."
    Private m_TextresCannot As String = "This file is not a backup of the MailToFile settings."
    Private m_TextresQuestion As String = "Restore the MailToFile settings from this backup? The current settings will be overwritten."
    Private m_TextresSuccess As String = "The settings have been restored. Restart Outlook to use them."
    Private m_TextresNoSuccess As String = "The settings have not been restored."

#Region " Properties"
    ''' <summary>
    ''' Kept until the form is shown again, so the caller can log a message left from the last show.
    ''' </summary>
    Public ReadOnly Property ErrorMsg() As String
        Get
            Return m_ErrorMsg
        End Get
    End Property

    ''' <summary>
    ''' For example "12 keys, 85 values: C:\Users\x\Documents\MailToFile settings 2024-01-10.reg".
    ''' </summary>
    Public ReadOnly Property Statistics() As String
        Get
            Return m_Statistics
        End Get
    End Property

    Public WriteOnly Property FormTitle() As String
        Set(ByVal value As String)
            Me.Text = " " & value
        End Set
    End Property

    Public WriteOnly Property GroupBoxCaption() As String
        Set(ByVal value As String)
            gbxBackup.Text = value
        End Set
    End Property

    Public WriteOnly Property MakeButtonCaption() As String
        Set(ByVal value As String)
            btnMake.Text = value
        End Set
    End Property

    Public WriteOnly Property RestoreButtonCaption() As String
        Set(ByVal value As String)
            btnRestore.Text = value
        End Set
    End Property

    Public WriteOnly Property ExitButtonCaption() As String
        Set(ByVal value As String)
            btnExit.Text = value
        End Set
    End Property

    Public WriteOnly Property TextErrOccurred() As String
        Set(ByVal value As String)
            m_TextErrOccurred = value
        End Set
    End Property

    Public WriteOnly Property TextbckQuestion() As String
        Set(ByVal value As String)
            m_TextbckQuestion = value
        End Set
    End Property

    Public WriteOnly Property TextbckCreated() As String
        Set(ByVal value As String)
            m_TextbckCreated = value
        End Set
    End Property

    Public WriteOnly Property TextbckNotCreated() As String
        Set(ByVal value As String)
            m_TextbckNotCreated = value
        End Set
    End Property

    Public WriteOnly Property TextresCannot() As String
        Set(ByVal value As String)
            m_TextresCannot = value
        End Set
    End Property

    Public WriteOnly Property TextresQuestion() As String
        Set(ByVal value As String)
            m_TextresQuestion = value
        End Set
    End Property

    Public WriteOnly Property TextresSuccess() As String
        Set(ByVal value As String)
            m_TextresSuccess = value
        End Set
    End Property

    Public WriteOnly Property TextresNoSuccess() As String
        Set(ByVal value As String)
            m_TextresNoSuccess = value
        End Set
    End Property
#End Region

#Region " Events"
    Private Sub clsBackup_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        ' The outcome of the previous show is cleared only when the form is shown again.
        If Me.Visible Then
            m_ErrorMsg = ""
            m_Statistics = Nothing
        End If
    End Sub

    Private Sub btnMake_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMake.Click
        Try
            LogMethodTrace("btnMake_Click", True)
            If MsgBox(m_TextbckQuestion, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, MsgHeader) <> MsgBoxResult.Yes Then Exit Sub
            With SaveFileDialog1
                .InitialDirectory = UserM2FPath()
                .FileName = "MailToFile settings " & Now.ToString("yyyy-MM-dd") & ".reg"
                If .ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                Try
                    m_Statistics = MakeBackup(.FileName)
                    LogValue("Backup", m_Statistics)
                    MsgBox(m_TextbckCreated & vbCrLf & vbCrLf & .FileName, MsgBoxStyle.Information, MsgHeader)
                Catch ex As Exception
                    m_ErrorMsg = "Backup: " & ex.Message
                    MsgBox(m_TextbckNotCreated & vbCrLf & vbCrLf & m_TextErrOccurred & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, MsgHeader)
                End Try
            End With
        Catch ex As Exception
            LogError(ex, "btnMake_Click")
        Finally
            LogMethodTrace("btnMake_Click", False)
        End Try
    End Sub

    Private Sub btnRestore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRestore.Click
        Try
            LogMethodTrace("btnRestore_Click", True)
            With OpenFileDialog1
                .InitialDirectory = UserM2FPath()
                .FileName = ""
                If .ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                If Not IsBackupFile(.FileName) Then
                    MsgBox(m_TextresCannot & vbCrLf & vbCrLf & .FileName, MsgBoxStyle.Exclamation, MsgHeader)
                    Exit Sub
                End If
                If MsgBox(m_TextresQuestion, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, MsgHeader) <> MsgBoxResult.Yes Then Exit Sub
                Try
                    m_Statistics = RestoreBackup(.FileName)
                    LogValue("Restore", m_Statistics)
                    MsgBox(m_TextresSuccess, MsgBoxStyle.Information, MsgHeader)
                Catch ex As Exception
                    m_ErrorMsg = "Restore: " & ex.Message
                    MsgBox(m_TextresNoSuccess & vbCrLf & vbCrLf & m_TextErrOccurred & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, MsgHeader)
                End Try
            End With
        Catch ex As Exception
            LogError(ex, "btnRestore_Click")
        Finally
            LogMethodTrace("btnRestore_Click", False)
        End Try
    End Sub

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub
#End Region

#Region " Backup and restore"
    ''' <summary>
    ''' Writes the MailToFile registry tree to FileName and returns the statistics. A missing tree
    ''' gives a file with the header only.
    ''' </summary>
    Friend Function MakeBackup(ByVal FileName As String) As String
        Dim Keys As Integer = 0
        Dim Values As Integer = 0
        ' Unicode, as regedit writes its exports.
        Using sw As New StreamWriter(FileName, False, Encoding.Unicode)
            sw.WriteLine(RegHeader)
            Using rk As RegistryKey = Registry.CurrentUser.OpenSubKey(M2FKey)
                If rk IsNot Nothing Then ExportKey(rk, RegRoot & "\" & M2FKey, sw, Keys, Values)
            End Using
        End Using
        Return Keys.ToString & " keys, " & Values.ToString & " values: " & FileName
    End Function

    Private Sub ExportKey(ByVal rk As RegistryKey, ByVal KeyPath As String, ByVal sw As StreamWriter, ByRef Keys As Integer, ByRef Values As Integer)
        sw.WriteLine()
        sw.WriteLine("[" & KeyPath & "]")
        Keys += 1
        For Each ValueName As String In rk.GetValueNames
            sw.WriteLine(RegLine(ValueName, rk.GetValue(ValueName, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames), rk.GetValueKind(ValueName)))
            Values += 1
        Next
        For Each SubKeyName As String In rk.GetSubKeyNames
            Using sk As RegistryKey = rk.OpenSubKey(SubKeyName)
                ExportKey(sk, KeyPath & "\" & SubKeyName, sw, Keys, Values)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' One value line: "name"="text" for a one-line string, "name"=dword:0000000a for a DWord,
    ''' and "name"=hex(kind):bytes for every other kind (a string with line breaks becomes hex(1)).
    ''' The default value is named @.
    ''' </summary>
    Private Function RegLine(ByVal ValueName As String, ByVal Value As Object, ByVal Kind As RegistryValueKind) As String
        Dim Name As String = If(ValueName = "", "@", """" & RegEscape(ValueName) & """")
        Dim Data() As Byte
        Select Case Kind
            Case RegistryValueKind.String
                If Not CStr(Value).Contains(vbCr) AndAlso Not CStr(Value).Contains(vbLf) Then
                    Return Name & "=""" & RegEscape(CStr(Value)) & """"
                End If
                Data = Encoding.Unicode.GetBytes(CStr(Value) & vbNullChar)
            Case RegistryValueKind.DWord
                Return Name & "=dword:" & CInt(Value).ToString("x8")
            Case RegistryValueKind.ExpandString
                Data = Encoding.Unicode.GetBytes(CStr(Value) & vbNullChar)
            Case RegistryValueKind.MultiString
                Data = Encoding.Unicode.GetBytes(String.Join(vbNullChar, CType(Value, String())) & vbNullChar & vbNullChar)
            Case RegistryValueKind.QWord
                Data = BitConverter.GetBytes(CLng(Value))
            Case Else
                Kind = RegistryValueKind.Binary
                Data = CType(Value, Byte())
        End Select
        Return Name & "=hex(" & Hex(CInt(Kind)).ToLower & "):" & BitConverter.ToString(Data).Replace("-", ",").ToLower
    End Function

    Private Function RegEscape(ByVal s As String) As String
        Return s.Replace("\", "\\").Replace("""", "\""")
    End Function

    ''' <summary>
    ''' True when the file starts with the .reg header and holds at least one key, all of them
    ''' inside the MailToFile tree, so a restore writes nowhere else.
    ''' </summary>
    Friend Function IsBackupFile(ByVal FileName As String) As Boolean
        Try
            Dim Lines() As String = File.ReadAllLines(FileName)
            If Lines.Length = 0 OrElse Lines(0).Trim <> RegHeader Then Return False
            Dim KeyFound As Boolean = False
            For Each Line As String In Lines
                If Line.StartsWith("[") Then
                    If Not InM2FTree(Line.Trim.TrimStart("["c).TrimEnd("]"c)) Then Return False
                    KeyFound = True
                End If
            Next
            Return KeyFound
        Catch ex As Exception
            LogError(ex, "IsBackupFile")
            Return False
        End Try
    End Function

    Private Function InM2FTree(ByVal KeyPath As String) As Boolean
        Dim Root As String = RegRoot & "\" & M2FKey
        Return KeyPath.Equals(Root, StringComparison.OrdinalIgnoreCase) OrElse KeyPath.StartsWith(Root & "\", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Writes every key and value of the backup back into the registry, as importing a .reg file
    ''' does: values that are not in the backup stay. Returns the statistics.
    ''' </summary>
    Friend Function RestoreBackup(ByVal FileName As String) As String
        Dim Keys As Integer = 0
        Dim Values As Integer = 0
        Dim rk As RegistryKey = Nothing
        Dim Lines() As String = File.ReadAllLines(FileName)
        Try
            For i As Integer = 1 To Lines.Length - 1
                Dim Line As String = Lines(i).Trim
                ' A hex value may go on over several lines, each ending in a backslash.
                Do While Line.EndsWith("\") AndAlso Line.Contains("=hex") AndAlso i < Lines.Length - 1
                    i += 1
                    Line = Line.Substring(0, Line.Length - 1) & Lines(i).Trim
                Loop
                If Line = "" OrElse Line.StartsWith(";") Then Continue For
                If Line.StartsWith("[") Then
                    Dim KeyPath As String = Line.TrimStart("["c).TrimEnd("]"c)
                    If rk IsNot Nothing Then rk.Close()
                    rk = Nothing
                    ' Keys outside the MailToFile tree are skipped, with their values.
                    If Not InM2FTree(KeyPath) Then Continue For
                    rk = Registry.CurrentUser.CreateSubKey(KeyPath.Substring(RegRoot.Length + 1))
                    Keys += 1
                ElseIf rk IsNot Nothing Then
                    ImportValue(rk, Line)
                    Values += 1
                End If
            Next
        Finally
            If rk IsNot Nothing Then rk.Close()
        End Try
        Return Keys.ToString & " keys, " & Values.ToString & " values: " & FileName
    End Function

    ''' <summary>
    ''' Reads one value line as RegLine writes it and sets the value in rk.
    ''' </summary>
    Private Sub ImportValue(ByVal rk As RegistryKey, ByVal Line As String)
        Dim Name As String = ""
        Dim Pos As Integer
        ' Pos ends on the last character of the name, which "=" follows.
        If Line.StartsWith("@=") Then
            Pos = 0
        Else
            Pos = ReadQuoted(Line, 0, Name)
        End If
        Dim Data As String = Line.Substring(Pos + 2)
        If Data.StartsWith("""") Then
            Dim Value As String = ""
            ReadQuoted(Data, 0, Value)
            rk.SetValue(Name, Value, RegistryValueKind.String)
        ElseIf Data.StartsWith("dword:") Then
            rk.SetValue(Name, Convert.ToInt32(Data.Substring(6), 16), RegistryValueKind.DWord)
        ElseIf Data.StartsWith("hex") Then
            Dim Kind As RegistryValueKind = RegistryValueKind.Binary
            If Data.StartsWith("hex(") Then Kind = CType(Convert.ToInt32(Data.Substring(4, Data.IndexOf(")") - 4), 16), RegistryValueKind)
            Dim HexBytes As String = Data.Substring(Data.IndexOf(":") + 1).Replace(" ", "")
            Dim Bytes As New List(Of Byte)
            If HexBytes <> "" Then
                For Each HexByte As String In HexBytes.Split(","c)
                    Bytes.Add(Convert.ToByte(HexByte, 16))
                Next
            End If
            Select Case Kind
                Case RegistryValueKind.String, RegistryValueKind.ExpandString
                    rk.SetValue(Name, Encoding.Unicode.GetString(Bytes.ToArray).TrimEnd(ChrW(0)), Kind)
                Case RegistryValueKind.MultiString
                    Dim Joined As String = Encoding.Unicode.GetString(Bytes.ToArray).TrimEnd(ChrW(0))
                    rk.SetValue(Name, If(Joined = "", New String() {}, Joined.Split(ChrW(0))), Kind)
                Case RegistryValueKind.QWord
                    rk.SetValue(Name, BitConverter.ToInt64(Bytes.ToArray, 0), Kind)
                Case RegistryValueKind.DWord
                    rk.SetValue(Name, BitConverter.ToInt32(Bytes.ToArray, 0), Kind)
                Case Else
                    rk.SetValue(Name, Bytes.ToArray, RegistryValueKind.Binary)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reads the quoted text that starts at Start, undoing RegEscape, and returns the position of
    ''' its closing quote.
    ''' </summary>
    Private Function ReadQuoted(ByVal Line As String, ByVal Start As Integer, ByRef Text As String) As Integer
        Dim sb As New StringBuilder
        Dim i As Integer = Start + 1
        Do While i < Line.Length AndAlso Line(i) <> """"c
            If Line(i) = "\"c AndAlso i < Line.Length - 1 Then i += 1
            sb.Append(Line(i))
            i += 1
        Loop
        Text = sb.ToString
        Return i
    End Function
#End Region
End Class
