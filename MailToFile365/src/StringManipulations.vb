Imports System.Runtime.CompilerServices

''' <summary>
''' String helpers for subjects, addresses and file names. A "token" is searched as written; the
''' Boolean of the *FromWhere* functions says whether the token itself is part of the result.
''' Nothing counts as an empty string throughout.
''' </summary>
Module StringManipulations

    ''' <summary>
    ''' Replace that accepts an empty or Nothing text or search string and then returns the text
    ''' unchanged (Replace returns Nothing for an empty text).
    ''' </summary>
    <Extension()>
    Public Function MyReplace(ByVal Text As String, ByVal Find As String, ByVal ReplaceWith As String, Optional ByVal Compare As CompareMethod = CompareMethod.Binary) As String
        If Text Is Nothing Then Return ""
        If Text = "" Or Find Is Nothing OrElse Find = "" Then Return Text
        Return Replace(Text, Find, If(ReplaceWith, ""), 1, -1, Compare)
    End Function

    ''' <summary>
    ''' The text before the first token: "Offer >]D:\Klant" with " >]" gives "Offer". Without the
    ''' token the text comes back whole.
    ''' </summary>
    <Extension()>
    Public Function RemoveFromNew(ByVal Text As String, ByVal Token As String) As String
        Return RemoveFromWhere(Text, Token, False)
    End Function

    ''' <summary>
    ''' The text after the first token: "Offer >]D:\Klant" with " >]" gives "D:\Klant". Without the
    ''' token the result is "".
    ''' </summary>
    Public Function GetFromNew(ByVal Text As String, ByVal Token As String) As String
        Return GetFromWhere(Text, Token, False)
    End Function

    ''' <summary>
    ''' From the first token to the end: "piet@firma.nl" with "@" gives "@firma.nl" (True) or
    ''' "firma.nl" (False). Without the token the result is "".
    ''' </summary>
    Public Function GetFromWhere(ByVal Text As String, ByVal Token As String, ByVal WithToken As Boolean) As String
        Dim p As Integer = TokenPos(Text, Token, False)
        If p = 0 Then Return ""
        If WithToken Then Return Mid(Text, p)
        Return Mid(Text, p + Len(Token))
    End Function

    ''' <summary>
    ''' As GetFromWhere, from the last token: "a.b.msg" with "." and True gives ".msg".
    ''' </summary>
    Public Function GetFromWhereRev(ByVal Text As String, ByVal Token As String, ByVal WithToken As Boolean) As String
        Dim p As Integer = TokenPos(Text, Token, True)
        If p = 0 Then Return ""
        If WithToken Then Return Mid(Text, p)
        Return Mid(Text, p + Len(Token))
    End Function

    ''' <summary>
    ''' Cuts the text from the first token on; with True the token itself stays: "Offer Ref 12"
    ''' with " Ref " gives "Offer" (False) or "Offer Ref " (True). Without the token the text
    ''' comes back whole.
    ''' </summary>
    Public Function RemoveFromWhere(ByVal Text As String, ByVal Token As String, ByVal WithToken As Boolean) As String
        Dim p As Integer = TokenPos(Text, Token, False)
        If p = 0 Then Return If(Text, "")
        If WithToken Then Return Left(Text, p - 1 + Len(Token))
        Return Left(Text, p - 1)
    End Function

    ''' <summary>
    ''' As RemoveFromWhere, from the last token: "D:\Map\Mail.msg" with "\" and False gives the
    ''' folder "D:\Map".
    ''' </summary>
    Public Function RemoveFromWhereRev(ByVal Text As String, ByVal Token As String, ByVal WithToken As Boolean) As String
        Dim p As Integer = TokenPos(Text, Token, True)
        If p = 0 Then Return If(Text, "")
        If WithToken Then Return Left(Text, p - 1 + Len(Token))
        Return Left(Text, p - 1)
    End Function

    Private Function TokenPos(ByVal Text As String, ByVal Token As String, ByVal Reverse As Boolean) As Integer
        If Text Is Nothing OrElse Text = "" OrElse Token Is Nothing OrElse Token = "" Then Return 0
        If Reverse Then Return InStrRev(Text, Token, -1, CompareMethod.Binary)
        Return InStr(1, Text, Token, CompareMethod.Binary)
    End Function

    ''' <summary>
    ''' Drops what Windows does not allow in one part of a file name: control characters and
    ''' \ / : * ? " &lt; &gt; |. Other characters, accented ones included, stay.
    ''' </summary>
    Public Function FilterFileASCII(ByVal FileNamePart As String) As String
        If FileNamePart Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder(FileNamePart.Length)
        For Each c As Char In FileNamePart
            If AscW(c) >= 32 AndAlso "\/:*?""<>|".IndexOf(c) < 0 Then sb.Append(c)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' A name part (title, sender, recipients) made fit for a file name: as FilterFileASCII, with
    ''' runs of spaces made single and the ends trimmed.
    ''' </summary>
    Public Function FilterName(ByVal Name As String) As String
        Dim s As String = FilterFileASCII(Name)
        Do While s.Contains("  ")
            s = s.Replace("  ", " ")
        Loop
        Return s.Trim
    End Function

    ''' <summary>
    ''' Each control character (below a space) is replaced by ReplaceWith.
    ''' </summary>
    Public Function RemoveControlChars(ByVal Text As String, ByVal ReplaceWith As String) As String
        If Text Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder(Text.Length)
        For Each c As Char In Text
            If AscW(c) < 32 Then sb.Append(ReplaceWith) Else sb.Append(c)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Removes every occurrence of each phrase; empty or Nothing phrases are skipped.
    ''' </summary>
    Public Function RemoveMultiple(ByVal Text As String, ByVal Phrases() As String, Optional ByVal Compare As CompareMethod = CompareMethod.Binary) As String
        Dim s As String = If(Text, "")
        If Phrases Is Nothing Then Return s
        For Each Phrase As String In Phrases
            s = MyReplace(s, Phrase, "", Compare)
        Next
        Return s
    End Function

    ''' <summary>
    ''' Removes every occurrence of Part: Remove("a b c", " ") gives "abc".
    ''' </summary>
    Public Function Remove(ByVal Text As String, ByVal Part As String) As String
        Return MyReplace(Text, Part, "", CompareMethod.Binary)
    End Function

    ''' <summary>
    ''' Cuts the text into pieces of at most PartLength characters, at most MaxParts of them (0 or
    ''' less: no limit); the rest is dropped. An empty text gives one empty piece.
    ''' </summary>
    Public Function LenSplit(ByVal Text As String, ByVal PartLength As Integer, ByVal MaxParts As Integer) As String()
        Dim Parts As New List(Of String)
        Dim s As String = If(Text, "")
        Dim p As Integer = 0
        Do
            Parts.Add(s.Substring(p, Math.Min(PartLength, s.Length - p)))
            p += PartLength
        Loop While p < s.Length AndAlso (MaxParts <= 0 OrElse Parts.Count < MaxParts)
        Return Parts.ToArray
    End Function

    ''' <summary>
    ''' For display: a path with more than Levels folders below its root keeps the root and the
    ''' last Levels parts, with "..." between: "D:\A\B\C\D\E" with 3 gives "D:\...\C\D\E". A closing
    ''' backslash stays.
    ''' </summary>
    Public Function GetShortenedPath(ByVal FullPath As String, ByVal Levels As Integer) As String
        If FullPath Is Nothing Then Return ""
        Dim Closing As String = If(FullPath.EndsWith("\"), "\", "")
        Dim s As String = FullPath.TrimEnd("\"c)
        Dim Root As String = ""
        If s.StartsWith("\\") Then
            ' A UNC root is \\server\share.
            Dim p As Integer = s.IndexOf("\"c, 2)
            If p > 0 Then p = s.IndexOf("\"c, p + 1)
            If p < 0 Then Return FullPath
            Root = s.Substring(0, p)
            s = s.Substring(p + 1)
        ElseIf s.Contains("\") Then
            Root = s.Substring(0, s.IndexOf("\"c))
            s = s.Substring(s.IndexOf("\"c) + 1)
        Else
            Return FullPath
        End If
        Dim Parts() As String = s.Split("\"c)
        If Levels < 1 OrElse Parts.Length <= Levels Then Return FullPath
        Return Root & "\...\" & String.Join("\", Parts, Parts.Length - Levels, Levels) & Closing
    End Function

    ''' <summary>
    ''' Deletes from the end every character that occurs in Chars: "D:\Map\ \" with "\ " gives
    ''' "D:\Map".
    ''' </summary>
    Public Function DeleteAllCharsRev(ByVal Text As String, ByVal Chars As String, Optional ByVal Compare As CompareMethod = CompareMethod.Binary) As String
        Dim s As String = If(Text, "")
        Do While s <> "" AndAlso InStr(1, Chars, Right(s, 1), Compare) > 0
            s = Left(s, Len(s) - 1)
        Loop
        Return s
    End Function

End Module
