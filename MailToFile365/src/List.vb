''' <summary>
''' Keeps an in-memory list of registry entries and converts registry values that hold several
''' separator-joined items into lists and back. SearchList scans the shared _RegList for an entry
''' whose section and key both match. RegToList reads one value through INIRegistryLib and splits
''' it. ListToReg joins a list and writes it back as a single string value. TestLists chains a read,
''' a join and a write, then runs an interactive prefix search over the resulting list.
''' </summary>
Module List
#Region "Variable Arrays"
#End Region
    Private Const ErrorRNO_MORE_ITEMS As Short = 259
    Private Const HKEY_CURRENT_CONFIG As Integer = &H80000005
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Private Const HKEY_CURRENT_USER As Integer = &H80000001
    Private RegBound As Integer
    Public Const AppSettings As String = "SETTINGS"
    Public Const UserSettings As String = "USER_SETTINGS"
    Public Const EmailInfoSettings As String = "EMAIL_INFO"
#Region "SearchList"
    ''' <summary>
    ''' Linear scan that returns the index of the first element matching both SectionName and
    ''' KeyName, or -1 when nothing matches or the list is empty; with duplicate pairs only the
    ''' earliest index is ever returned.
    ''' </summary>
    Public Function SearchList(ByRef SectionName As String, ByRef KeyName As String) As Integer
        Dim ret As Integer = -1
        For i As Integer = 0 To _RegList.Count - 1
            If _RegList.Item(i).SectionName = SectionName Then
                If _RegList.Item(i).KeyName = KeyName Then
                    ret = i
                    Exit For
                End If
            End If
        Next
        SearchList = ret
    End Function
    ''' <summary>
    ''' Shared by the whole module; indexes returned by SearchList point into this list, so removing
    ''' or reordering entries makes earlier results stale.
    ''' </summary>
    Friend _RegList As New List(Of RegElement)
#End Region
#Region "Test Lists"
    ''' <summary>
    ''' As a Structure this is a value type, so Item(i) yields a copy; changing a field means
    ''' reading the element, editing it and assigning it back to the list.
    ''' </summary>
    Friend Structure RegElement
        Dim SectionName As String
        Dim KeyName As String
        Dim KeyValue As String
        Dim DefaultValue As String
    End Structure
    ''' <summary>
    ''' Any exception ends the test silently, because the Catch block is empty.
    ''' </summary>
    Friend Sub TestLists()
        Try
            PublicValues.LogLog("voor opvragen myList", CLogger.LogCommandType.StandardLog_Command)
            Dim myList = RegToList(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "EmailFolderTest", "|", "")
            PublicValues.LogLog("na opvragen myList", CLogger.LogCommandType.StandardLog_Command)
            Dim myString As String = String.Join("|", myList.ToArray)
            PublicValues.LogLog("voor wegschrijven mystring in registry", CLogger.LogCommandType.StandardLog_Command)
            Dim success As Boolean = ListToReg(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "EmailFolderTest", "|", myList)
            PublicValues.LogLog("na wegschrijven mystring in registry", CLogger.LogCommandType.StandardLog_Command)
            MsgBox("myList.Count=" & myList.Count & vbCrLf & "myString.Length=" & myString.Length.ToString & "Wegschrijven gelukt=" & success.ToString)
            Dim zoek As String = ""
            Dim pos As Integer = -1
            Dim pos2 As Integer = -1
            Do
                zoek = InputBox("Zoek in lijst", zoek)
                ' An empty entry, which is also what InputBox returns on Cancel, is the only way
                ' out of the search loop.
                If zoek = "" Then
                    Exit Sub
                End If
                ' First and last case-insensitive prefix matches; equal indexes mean exactly one
                ' hit. For the list Inbox|Info|Sent and input "in", pos is 0 and pos2 is 1, so
                ' "more found" is shown.
                pos = myList.FindIndex(Function(ByVal element As String) element.ToLower.StartsWith(zoek.ToLower))
                pos2 = myList.FindLastIndex(Function(ByVal element As String) element.ToLower.StartsWith(zoek.ToLower))
                If pos < 0 Then
                    MsgBox("not found")
                Else
                    MsgBox(myList.Item(pos) & vbCrLf & IIf(pos = pos2, "1 found", "more found"), MsgBoxStyle.Information, "Result")
                End If
            Loop
        Catch ex As Exception
        End Try
    End Sub
#End Region
#Region "Listen vanuit en naar de registry"
    ''' <summary>
    ''' Convert a separated list from the registry to a List
    ''' </summary>
    ''' <param name="RegKey">The key to identify the AppSettings or User_Settings part in the registry</param>
    ''' <param name="KeyName">The value in the registry</param>
    ''' <param name="Separator">The character to use for separating in- and output</param>
    ''' <param name="DefaultValue">The default value to use if the key is not set in the registry</param>
    Friend Function RegToList(RegKey As INIRegistryLib.M2FRegType, KeyName As String, Separator As String, Optional DefaultValue As String = "") As List(Of String)
        Try
            Dim myString As String = INIRegistryLib.GetM2FRegINIValue(RegKey, KeyName, DefaultValue)
            ' An empty stored value still yields a one-item list holding an empty string, not an
            ' empty list; "a|b|c" with separator "|" gives three items.
            Return (myString.Split(Separator)).ToList
        Catch ex As Exception
            PublicValues.LogError(ex, "RegToList")
            Return Nothing
        End Try
    End Function
    Friend Function ListToReg(RegKey As INIRegistryLib.M2FRegType, KeyName As String, Separator As String, myList As List(Of String)) As Boolean
        Try
            ' Items must not contain the separator, or RegToList will split them into more items
            ' on the next read; a Nothing list throws here and the function returns False.
            Dim myString As String = String.Join(Separator, myList.ToArray)
            Return INIRegistryLib.SetM2FRegValue(RegKey, KeyName, myString, Microsoft.Win32.RegistryValueKind.String)
        Catch ex As Exception
            PublicValues.LogError(ex, "ListToReg")
            Return False
        End Try
    End Function
#End Region
End Module
