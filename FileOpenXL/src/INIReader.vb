''' <summary>
''' Loads an INI-style text file into a flat list of section, key and value records, then answers
''' lookups against that list. Read must run before GetKeyValue can return anything but defaults,
''' and each call to Read appends to the list without clearing it. GetKeyValue puts its target in
''' the shared _Find field and passes FindElement to List.Find, so the first record whose section
''' and key match, ignoring case, wins.
''' </summary>
Friend Class INIReader
    Private Structure INIValue
        Dim INI_Section As String
        Dim INI_Key As String
        Dim INI_Value As String
    End Structure

    Private _INIFile As String = ""
    Private _Find As INIValue
    ''' <summary>
    ''' Holds records in file order, duplicates included.
    ''' </summary>
    Private _INIValues As New List(Of INIValue)
    Public Sub New()

    End Sub
    Public Sub New(INIFile As String)
        _INIFile = INIFile
    End Sub
    Friend Function Read() As Boolean
        If _INIFile = "" Then Return False

        If Not FileIO.FileSystem.FileExists(_INIFile) Then Return False
        Dim sr As IO.StreamReader = Nothing
        Dim Txt As String
        Dim Section As String = ""
        Try
            sr = New IO.StreamReader(_INIFile)
            Do
                Txt = sr.ReadLine.Trim
                If Txt <> "" Then
                    If Txt.Substring(0, 1) = "[" Then
                        'Section
                        If Txt.Contains("]") Then Section = Txt.Substring(1, Txt.IndexOf("]") - 1)
                    Else
                        If Section <> "" Then
                            ' Lines before the first section header are skipped, as are lines
                            ' starting with "rem " in any case or with an apostrophe.
                            If Not (Txt.ToLower.StartsWith("rem ", StringComparison.Ordinal) Or Txt.Substring(0, 1) = "'") Then
                                If Txt.Contains("=") Then
                                    Try
                                        Dim rValue As INIValue
                                        rValue.INI_Section = Section
                                        ' Splits at the first "=" and trims neither side, so
                                        ' "Path=C:\a=b" gives key "Path" and value "C:\a=b".
                                        rValue.INI_Key = Txt.Substring(0, Txt.IndexOf("="))
                                        rValue.INI_Value = Txt.Substring(Txt.IndexOf("=") + 1)
                                        _INIValues.Add(rValue)
                                    Catch ex As Exception

                                    End Try
                                End If
                            End If
                        End If
                    End If
                End If
            Loop Until sr.EndOfStream
            sr.Close()
            Return True
        Catch ex As Exception
            If sr IsNot Nothing Then sr.Close()
            MainScreen.Logger.Error_("INIReader.Read", ex.Message)
            Return False
        End Try

    End Function
    Friend Function GetKeyValue(Section As String, KeyName As String, Optional DefaultValue As String = "") As String
        _Find.INI_Section = Section
        _Find.INI_Key = KeyName
        ' With no match, Find returns a default record whose value is Nothing, and VB treats that
        ' as equal to "", so DefaultValue is returned; a stored empty value also falls back to it.
        Dim RC = _INIValues.Find(AddressOf FindElement).INI_Value
        If RC = "" Then
            Return DefaultValue
        Else
            Return RC
        End If
    End Function
    Private Function FindElement(FindIni As INIValue) As Boolean
        If FindIni.INI_Section.ToLower = _Find.INI_Section.ToLower Then
            If FindIni.INI_Key.ToLower = _Find.INI_Key.ToLower Then
                Return True
            End If
        End If
        Return False

    End Function
End Class
