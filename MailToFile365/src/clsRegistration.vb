''' <summary>
''' A dialog that collects a name and registration key, passes them with the stored version and
''' account strings to Registratie.EnterRegistration, shows the returned message, and reports the
''' outcome through OK and ErrMsg. The caller sets the captions, AccountInfo and MailToFileVersion,
''' and calls Initialize before showing the dialog. After the dialog closes, the caller reads OK and
''' ErrMsg. OK becomes True only when the user confirms the result message.
''' </summary>
Public Class clsRegistration

    Private m_OK As Boolean = False
    Private m_AccountInfo As String = ""
    Private m_MailToFileVersion As String = ""
    Private m_ErrMsg As String = ""


    Public Sub Initialize()

        txtName.Focus()
        ' Resets the result, so a dialog shown again after an earlier success reports failure
        ' unless the user confirms again.
        m_OK = False

    End Sub

    Public Sub ClearInfo()

        txtName.Text = ""
        txtRegKey.Text = ""

    End Sub

    Public ReadOnly Property ErrMsg As String
        Get
            ErrMsg = m_ErrMsg
        End Get
    End Property

    Public ReadOnly Property OK As Boolean
        Get
            OK = m_OK
        End Get
    End Property

    Public WriteOnly Property FormTitle As String
        Set(value As String)
            ' The title is always prefixed with one space.
            Me.Text = " " + value
        End Set
    End Property

    Public WriteOnly Property NameLabelCaption As String
        Set(value As String)
            lblName.Text = value
        End Set
    End Property

    Public WriteOnly Property RegKeyLabelCaption As String
        Set(value As String)
            lblRegKey.Text = value
        End Set
    End Property

    Public WriteOnly Property OKButtonLabel As String
        Set(value As String)
            btnOK.Text = value
        End Set
    End Property

    Public WriteOnly Property CancelButtonLabel As String
        Set(value As String)
            btnCancel.Text = value
        End Set
    End Property

    Public WriteOnly Property AccountInfo As String
        Set(value As String)
            m_AccountInfo = value
        End Set
    End Property

    Public WriteOnly Property MailToFileVersion As String
        Set(value As String)
            m_MailToFileVersion = value
        End Set
    End Property

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        m_OK = False
        Me.Close()

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        m_ErrMsg = ""
        Try
            ' Version and account info come from the write-only properties and stay empty strings
            ' if the caller never set them. The returned text becomes the message box body, and
            ' any exception goes to the Catch below.
            Dim RegMsg As String = Registratie.EnterRegistration(m_MailToFileVersion, m_AccountInfo, txtName.Text, txtRegKey.Text)
            Dim response As MsgBoxResult = MsgBox(RegMsg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "MailToFileXL")
            ' If the user chooses Cancel in the message box, the dialog stays open for another
            ' attempt and m_OK is left as it was.
            If response = MsgBoxResult.Ok Then
                m_OK = True
                Me.Close()
            End If
        Catch ex As Exception
            ' The error is only stored, not shown, and the dialog stays open; the caller learns of
            ' it only by reading ErrMsg.
            m_ErrMsg = ex.Message
        End Try

    End Sub

    Private Sub txtName_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged

        ' OK is enabled only once a name is typed; an empty registration key does not disable it.
        btnOK.Enabled = (txtName.Text <> "")

    End Sub

End Class
