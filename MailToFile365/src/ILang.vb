' Holds the current UI language as a number from 0 to 4 and looks up localized resource strings
' for it through LanguageController. It starts in English, can be reloaded from settings with
' DetermineLanguage, and changes through Language only when the new value is also written to the
' registry.
Option Explicit On

Public Class ILang

    Private m_CurrentLanguage As Int16

    Private Const cDefaultLanguage As Short = 1 'English

    Private m_INIValue As String

#Region "Constructor"

    ''' <summary>
    ''' Returns the shared instance kept in LanguageController, creating it on first call;
    ''' LanReg.LAN builds its own ILang and does not go through this.
    ''' </summary>
    Public Function GetILangInstance() As ILang
        If LanguageController.ILangInstance Is Nothing Then
            LanguageController.ILangInstance = New ILang
        End If
        Return LanguageController.ILangInstance
    End Function

    Public Sub DestroyILangInstance()
        If LanguageController.ILangInstance IsNot Nothing Then
            LanguageController.ILangInstance = Nothing
        End If
    End Sub
    ''' <remarks>ReadOnly!</remarks>
    Default Public ReadOnly Property ResStringOud(ByVal Nr As Short, ByVal ResType As ResStringType, Optional ByVal Tokens As Object = Nothing) As String
        Get
            Return LanguageController.GetResString(m_CurrentLanguage, Nr, ResType, Tokens)
        End Get
    End Property

    ''' <summary>
    ''' Same lookup as the default property, but ResType defaults to RSCaptions, so ResString(48)
    ''' alone reads caption 48.
    ''' </summary>
    Public ReadOnly Property ResString(
        ByVal Nr As Short, Optional ByVal ResType As ResStringType = ResStringType.RSCaptions, Optional ByVal Tokens As Object = Nothing) As String
        Get
            Return LanguageController.GetResString(m_CurrentLanguage, Nr, ResType, Tokens)
        End Get
    End Property

    Public Property Language() As Int16
        Get
            Language = m_CurrentLanguage
        End Get
        Set(ByVal NewLanguage As Int16)
            ' Values outside 0 to 4 are ignored, and a failed registry write leaves the current
            ' language unchanged.
            If NewLanguage >= 0 And NewLanguage <= 4 Then
                If SetM2FRegValue(M2FRegType.MailToFile_SETTINGS, "Lang", CStr(NewLanguage).ToString, Microsoft.Win32.RegistryValueKind.String) = True Then
                    m_CurrentLanguage = NewLanguage
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Codes follow the numbers: 0 NL, 1 EN, 2 DE, 3 FR, 4 PL; anything else gives an empty string.
    ''' </summary>
    Public ReadOnly Property LanguageCode() As String
        Get
            Select Case m_CurrentLanguage
                Case Is = 0
                    Return "NL"
                Case Is = 1
                    Return "EN"
                Case Is = 2
                    Return "DE"
                Case Is = 3
                    Return "FR"
                Case Is = 4
                    Return "PL"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public Sub DetermineLanguage()
        ' Replaces whatever Language held with the value GetLanguage returns, handing it the
        ' English default.
        m_CurrentLanguage = GetLanguage(cDefaultLanguage)
    End Sub

    Public Sub New()
        MyBase.New()
        m_CurrentLanguage = cDefaultLanguage
    End Sub
#End Region
    Public Enum ResStringType
        RSCaptions = 0
        RSConstants = 1000
        RSMsgBoxes = 2000
        RSInputBoxes = 3000
        RSErrors = 4000
        RSCommon = 5000
    End Enum
End Class
