Imports System.IO

''' <summary>
''' Shows the licence conditions read from the text file the caller names (theLicenseFile). When
''' the file cannot be read, the reason is shown in its place and kept in ErrMsg.
''' </summary>
Public Class clsLicenseInfo
    Private m_ErrMsg As String = ""

    Public ReadOnly Property ErrMsg() As String
        Get
            Return m_ErrMsg
        End Get
    End Property

    Public WriteOnly Property FormTitle() As String
        Set(ByVal value As String)
            Me.Text = " " & value
        End Set
    End Property

    Public WriteOnly Property ExitBtn() As String
        Set(ByVal value As String)
            btnExit.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the file at once. ErrMsg is cleared first, so a reused form reports only this file.
    ''' </summary>
    Public WriteOnly Property LicenseTextFile() As String
        Set(ByVal value As String)
            m_ErrMsg = ""
            Try
                txtLicense.Text = File.ReadAllText(value)
            Catch ex As Exception
                m_ErrMsg = ex.Message
                txtLicense.Text = ex.Message
            End Try
            txtLicense.Select(0, 0)
        End Set
    End Property

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub
End Class
