' Lazily creates and caches single ILang and IReg objects for global use as LAN and REG. Creation
' failures are caught: the function returns Nothing and LastError keeps the message.
Option Explicit On
Module LanReg

    'Public instantiator for the global public variable LAN
    'Public instantiator for the global public variable REG

    Private m_LastError As String
    Private m_LAN As ILang
    Private m_REG As IReg

    Public Function LAN() As ILang
        Try
            If Not m_LAN Is Nothing Then
                Return m_LAN
            End If
            ' The error text is cleared only when a new object is built; returning the cached one
            ' leaves LastError as it was.
            ClearError()
            m_LAN = New ILang
            Return m_LAN
        Catch ex As Exception
            m_LastError = ex.Message
            Return Nothing
        End Try
    End Function

    Public Function REG() As IReg
        Try
            If Not m_REG Is Nothing Then
                Return m_REG
            End If
            ClearError()
            m_REG = New IReg
            Return m_REG
        Catch ex As Exception
            m_LastError = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Destroying only drops the cached reference; the next LAN call builds a fresh ILang, which
    ''' starts in English until DetermineLanguage runs again.
    ''' </summary>
    Public Function DestroyLAN() As Boolean
        Try
            ClearError()
            If Not m_LAN Is Nothing Then
                m_LAN = Nothing
            End If
            Return True
        Catch ex As Exception
            m_LastError = ex.Message
            Return False
        End Try
    End Function

    Public Function DestroyREG() As Boolean
        Try
            ClearError()
            If Not m_REG Is Nothing Then
                m_REG = Nothing
            End If
            Return True
        Catch ex As Exception
            m_LastError = ex.Message
            Return False
        End Try
    End Function

    Private Sub ClearError()
        m_LastError = ""
    End Sub

    Public Function LastError() As String
        Return m_LastError
    End Function
End Module
