' Builds localized texts from the application's resources. GetResString turns a language, a number
' and a string type into a resource name, fetches that resource, and then fills numbered
' placeholders with the given tokens. A placeholder is written as #n> followed by text and a
' closing #. ResFormat replaces placeholders one token at a time through ReplaceTokenPos and
' FindTokenPos.
Option Explicit On

Imports M2FRoutines.MIMETranslator

Module LanguageController
    Public ILangInstance As ILang
    Private UnicodeData As Byte()   'Long Data byte array

    Private Structure ResString
        Public StringType As ILang.ResStringType
        Public Nr As Short
    End Structure

    Private Structure ReplaceBounderies
        Public LeftBound As Short
        Public RightBound As Short
    End Structure

    Public Function GetResString(ByVal Lang As Short, ByRef Nr As Short, ByRef ResType As ILang.ResStringType, Optional ByRef Tokens As Object = Nothing) As String
        Dim ResS As ResString
        Dim Ret As String
        ResS.Nr = Nr
        ResS.StringType = ResType
        Ret = ResFormat(GetResourceString(Lang, ResS), Tokens)
        ' A resource made of a single space is returned as an empty string. This lets a blank text
        ' be stored in the resources.
        If Ret = " " Then Ret = ""
        GetResString = Ret
    End Function

    Private Function GetResourceString(ByRef Lang As Short, ByRef ID As ResString) As String
        On Error Resume Next
        ' The number is summed before the concatenation. For example, Lang 2 and Nr 5 give "str"
        ' followed by 20005 plus the ResStringType value.
        GetResourceString = My.Resources.ResourceManager.GetString("str" & Lang * 10000 + ID.StringType + ID.Nr)
        If Err.Number Then
            GetResourceString = ""
        End If
    End Function


    Private Function ResFormat(ByRef Expression As String, Optional ByRef Tokens As Object = Nothing) As String
        Dim TokenNr As Short
        Try
            ResFormat = Expression
            If IsNothing(Tokens) Then Exit Function
            If ResFormat = "" Then Exit Function
            If IsArray(Tokens) Then
                Dim Increase As Short
                Dim Token() As String = Tokens
                ' A zero-based token array is shifted by one, so Token(0) fills #1> and Token(1)
                ' fills #2>.
                If LBound(Token) = 0 Then Increase = 1
                For TokenNr = LBound(Token) To UBound(Token)
                    ResFormat = ReplaceTokenPos(ResFormat, Token(TokenNr), TokenNr + Increase)
                Next TokenNr
            Else
                Dim Token As String = CStr(Tokens)
                TokenNr = 1
                ResFormat = ReplaceTokenPos(ResFormat, Token, TokenNr)
            End If

        Catch
            ' Any failure, including a token number that does not appear in the text, makes the
            ' whole result empty.
            ResFormat = ""
        End Try
    End Function

    Private Function ReplaceTokenPos(ByRef Source As String, ByRef ReplaceWith As String, ByRef TokenNr As Short) As String
        Dim ReplaceBounderies As ReplaceBounderies
        ReplaceBounderies = FindTokenPos(Source, TokenNr)
        ReplaceTokenPos = Left(Source, ReplaceBounderies.LeftBound) & ReplaceWith & Right(Source, ReplaceBounderies.RightBound)
    End Function

    ''' <summary>
    ''' For "Hi #1&gt;name# ok" and token 1, LeftBound is 3 and the closing # is at position 11 of
    ''' 14, so RightBound is 3. The caller then keeps "Hi " and " ok" around the replacement. If the
    ''' token is missing, LeftBound is -1 and Left throws.
    ''' </summary>
    Private Function FindTokenPos(ByRef Source As String, ByRef TokenNr As Short) As ReplaceBounderies
        Dim Ret As ReplaceBounderies
        Ret.LeftBound = InStr(Source, "#" & TokenNr & ">") - 1
        Ret.RightBound = Len(Source) - InStr(Ret.LeftBound + 2, Source, "#")
        FindTokenPos = Ret
    End Function

    Private Function LenByte(ByRef bArray() As Byte) As Integer
        On Error GoTo L0
        ' An array with no bounds, such as Nothing, raises an error here and returns 0.
        LenByte = UBound(bArray) - LBound(bArray) + 1
        Exit Function
L0:
        LenByte = 0
    End Function

End Module
