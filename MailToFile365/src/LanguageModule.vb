''' <summary>
''' Provides language-related helpers. M2FSite builds the product web address and inserts the code
''' from LanReg.LAN() as a path segment when that code is non-empty. Errors are ignored, which
''' leaves the plain address. LangInfo builds its composite string once and caches it in Lang, or
''' stores a placeholder if an error occurs. LanguageUICode maps the stored "Lang" setting "0", "2",
''' "3" or "4" to a culture name, and any other value or an error gives en-US.
''' </summary>
Module LanguageModule

    Friend Const DefLan = "en"
    Private Lang As String

    Public Sub OpenM2FSite()
        Process.Start(M2FSite)
    End Sub

    Public Function M2FSite() As String
        Dim LangCode As String = ""
        On Error Resume Next
        If Not LanReg.LAN().LanguageCode Like "" Then LangCode = "/" & LanReg.LAN().LanguageCode & "/"
        M2FSite = "www.productsite.example" & LangCode
    End Function

    Public Function LangInfo(ByRef WILanguage As String, ByRef OLInfo As String) As String
        'Just for reference
        On Error GoTo L0
        If Lang Like "" Then Lang = "W" & WILanguage & "-OL" & OLInfo
        LangInfo = Lang
        Exit Function
L0:
        Lang = "[W????-OL????"
        LangInfo = Lang
    End Function

    Friend Function LanguageUICode() As String
        Dim Dir As String = ""
        Try
            Select Case INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "Lang", "")
                Case "0"
                    Dir = "nl-NL"
                Case "2"
                    Dir = "de-DE"
                Case "3"
                    Dir = "fr-FR"
                Case "4"
                    Dir = "pl-PL"
                Case Else
                    Dir = "en-US"
            End Select
            LanguageUICode = Dir
        Catch
            LanguageUICode = "en-US"
        End Try
    End Function

End Module
