''' <summary>
''' Reads the license name and the interface language from the program's settings through
''' INIRegistryLib.GetRegINIValue. IsFullLicense builds on MyLicense and a second ConfigKey setting.
''' MyLanguage wraps the private RegLanguage, which maps a numeric language setting to a culture
''' code. When a read fails, the failure is logged through MainScreen.Logger where the code does so,
''' and the Unknown or English defaults are returned.
''' </summary>
Module RegModule
    Friend Const Unknown As String = "<Unknown>"
    Friend Const DefLan As String = "en"
    Friend M2FLicense As String = Unknown
    Friend M2FLanguage As String = DefLan
    ''' <summary>
    ''' Returns whatever the RegINaam setting holds, which may be the empty default. Unknown comes
    ''' back only when the read throws.
    ''' </summary>
    Friend Function MyLicense() As String
        Try
            Dim s As String = INIRegistryLib.GetRegINIValue(INIRegistryLib.RegType.MailToFile_SETTINGS, "RegINaam", "")
            Return s
        Catch ex As Exception
            MainScreen.Logger.Error_("MyLicense", ex.Message)
        End Try
        Return Unknown
    End Function

    ''' <summary>
    ''' True only when the license is one of the four listed names and ConfigKey is neither Easy nor
    ''' SaveAs. For example, Full with ConfigKey Easy gives False. Any other license name gives
    ''' False without reading ConfigKey.
    ''' </summary>
    Friend Function IsFullLicense() As Boolean
        Select Case MyLicense()
            Case "Full", "Relatie", "Vriend", "EvsaDex"
                Dim ConfigKey As String = INIRegistryLib.GetRegINIValue(INIRegistryLib.RegType.MailToFile_SETTINGS, "ConfigKey", "")
                If ConfigKey = "Easy" OrElse ConfigKey = "SaveAs" Then Return False
                Return True
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Never throws: any failure is logged and answered with DefLan, even when a specific culture
    ''' was requested.
    ''' </summary>
    Friend Function MyLanguage(Optional GetSpecificCulture As Boolean = False) As String
        Try
            Return RegLanguage(GetSpecificCulture)
        Catch ex As Exception
            MainScreen.Logger.Error_("MyLanguage", ex.Message)
            Return DefLan
        End Try
    End Function

    Private Function RegLanguage(Optional GetSpecificCulture As Boolean = False) As String
        Try
            Dim Lang As String = INIRegistryLib.GetRegINIValue(INIRegistryLib.RegType.MailToFile_SETTINGS, "Lang", "")
            MainScreen.Logger.Value("Registry > Lang", Lang)
            ' Lang holds a digit from 0 to 4, and any other value, including an empty one, falls
            ' to Case Else and gives English. GetSpecificCulture chooses the regional form, so 2
            ' yields de-DE when true and de when false.
            Select Case Lang
                Case "0" ' Nederlands '
                    If GetSpecificCulture Then
                        Return "nl-NL"
                    Else
                        Return "nl"
                    End If
                Case "1" ' English '
                    If GetSpecificCulture Then
                        Return "en-US"
                    Else
                        Return DefLan
                    End If


                Case "2" ' Deutsch '
                    If GetSpecificCulture Then
                        Return "de-DE"
                    Else
                        Return "de"
                    End If
                Case "3" ' Français '
                    If GetSpecificCulture Then
                        Return "fr-FR"
                    Else
                        Return "fr"
                    End If
                Case "4" ' Polski '
                    If GetSpecificCulture Then
                        Return "pl-PL"
                    Else
                        Return "pl"
                    End If

                Case Else
                    If GetSpecificCulture Then
                        Return "en-US"
                    Else
                        Return DefLan
                    End If
            End Select
        Catch ex As Exception
            ' A failed read gives the same English answer as an unknown value, without logging.
            If GetSpecificCulture Then Return "en-US" Else Return DefLan
        End Try
    End Function

End Module
