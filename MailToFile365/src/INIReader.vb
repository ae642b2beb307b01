' Loads an INI file once into a list of section, key and value entries, then answers
' case-insensitive lookups from that list. Read must run before GetKeyValue, which otherwise finds
' nothing and returns the default.
Option Explicit On

Imports System.IO
Class INIReader
    Private _INIFile As String = ""
    Private Structure INIValue
        Public INI_Section As String
        Public INI_Key As String
        Public INI_Value As String
    End Structure
    Dim _Find As INIValue
    Private _INIValues As New List(Of INIValue)

    Sub New()

    End Sub
    Sub New(ByVal INIFile As String)
        _INIFile = INIFile
    End Sub
    Friend Function Read() As Boolean
        ' An empty path or a missing file returns False without touching the list; a second Read
        ' appends to the existing entries.
        If _INIFile = "" Then Return False
        If Not FileIO.FileSystem.FileExists(_INIFile) Then Return False
        Dim Reader As IO.StreamReader
        Dim Line As String
        Dim INISection As String = ""

        Try


            Reader = New IO.StreamReader(_INIFile)
            Do
                Line = Reader.ReadLine
                If Line = "" Then Continue Do
                ' A line starting with [ opens a section only if it also holds ]: "[Main]" gives
                ' Main, while a line with no ] keeps the earlier section.
                If Line.Substring(0, 1) = "[" Then
                    'New Section
                    If Line.Contains("]") Then INISection = Line.Substring(1, Line.IndexOf("]") - 1)
                Else
                    ' Lines before any section, rem and ' comments, and lines without = are
                    ' skipped. The text is split at the first = without trimming, so "a=b=c" gives
                    ' key a and value b=c.
                    If INISection = "" Then Continue Do
                    If Line.ToLower.StartsWith("rem ", StringComparison.Ordinal) OrElse Line.Substring(0, 1) = "'" Then Continue Do
                    If Not Line.Contains("=") Then Continue Do
                    Try

                        _INIValues.Add( _
                                       New INIValue With { _
                                           .INI_Section = INISection _
                                       , .INI_Key = Line.Substring(0, Line.IndexOf("=")), _
                                       .INI_Value = Line.Substring(Line.IndexOf("=") + 1)})

                    Catch ex As Exception

                    End Try
                End If
            Loop Until Reader.EndOfStream
            Reader.Close()
            Return True
        Catch ex As Exception
            Logger.ErrorR("INIReader.Read: " & ex.Message, ex.HResult)
            Return False
        End Try

    End Function

    Friend Function GetKeyValue(ByVal Section As String, ByVal KeyName As String, _
                                Optional ByVal DefaultValue As String = "") As String
        ' _Find carries the search target into FindElement, because List.Find takes a one-argument
        ' predicate.
        _Find.INI_Section = Section
        _Find.INI_Key = KeyName
        ' With no match, Find returns an empty INIValue whose value is Nothing, and Nothing equals
        ' "" in VB, so a missing key and an empty value both yield DefaultValue. With duplicate
        ' keys, the first one read wins.
        Dim Fnd As String = _INIValues.Find(AddressOf FindElement).INI_Value
        If Fnd = "" Then
            Return DefaultValue
        End If
        Return Fnd
    End Function
    Private Function FindElement(ByVal FindIni As INIValue) As Boolean
        If FindIni.INI_Section.ToLower = _Find.INI_Section.ToLower Then
            If FindIni.INI_Key.ToLower = _Find.INI_Key.ToLower Then Return True
        End If
        Return False
    End Function

End Class
