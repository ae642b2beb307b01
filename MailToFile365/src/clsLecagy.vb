''' <summary>
''' Dialog for the legacy run: the Windows folder whose earlier filed files are processed again,
''' with or without its subfolders, and the Fast and Files options. The caller sets the texts and
''' values, calls Initialize and ShowDialog, and reads the values back when OK is True.
''' </summary>
Public Class clsLecagy
    Private m_OK As Boolean = False

    'Language
    Private m_BrowseFolderCaption As String = "Select a directory..."
    Private m_ExternalErrorMsg As String = "Error has occurred. Please contact Helpdesk."
    Private m_InvalidPathErrorMsg As String = "Enter a Windows folder."
    Private m_NotFoundErrorMsg As String = "The folder has not been found."

    ''' <summary>
    ''' Resets the outcome of an earlier show; the values set by the caller stay.
    ''' </summary>
    Public Sub Initialize()
        ' Without this reset, a form shown again after an earlier OK would still report OK when
        ' the user closes it with the window button.
        m_OK = False
        txtWindowsFolder.Select()
    End Sub

#Region " Values"
    ''' <summary>
    ''' False after Cancel, closing the window, or an error.
    ''' </summary>
    Public ReadOnly Property OK() As Boolean
        Get
            Return m_OK
        End Get
    End Property

    ''' <summary>
    ''' The folder typed or browsed to; it stays for the next show of the same form.
    ''' </summary>
    Public ReadOnly Property WindowsFolderPath() As String
        Get
            ' Because of the trim, a folder of only spaces counts as empty in btnOK_Click, while
            ' the text box itself keeps the spaces the user typed.
            Return txtWindowsFolder.Text.Trim
        End Get
    End Property

    Public ReadOnly Property Subdirs() As Boolean
        Get
            Return chkSubdirs.Checked
        End Get
    End Property

    Public Property Fast() As Boolean
        Get
            Return chkFast.Checked
        End Get
        Set(ByVal value As Boolean)
            chkFast.Checked = value
        End Set
    End Property

    Public Property Files() As Boolean
        Get
            Return chkFiles.Checked
        End Get
        Set(ByVal value As Boolean)
            chkFiles.Checked = value
        End Set
    End Property

    Public WriteOnly Property AttachmentsSave() As Boolean
        Set(ByVal value As Boolean)
            chkAttachments.Checked = value
        End Set
    End Property

    Public WriteOnly Property SimpleFolderBrowser() As Boolean
        Set(ByVal value As Boolean)
            ' The choice is stored in M2FLib rather than on this form, so it stays after the form
            ' closes.
            M2FLib.SimpleFldBrowser = value
        End Set
    End Property
#End Region

#Region " Texts"
    Public WriteOnly Property FormTitle() As String
        Set(ByVal value As String)
            Me.Text = " " & value
        End Set
    End Property

    Public WriteOnly Property WindowsFolderLabel() As String
        Set(ByVal value As String)
            lblWindowsFolder.Text = value
        End Set
    End Property

    Public WriteOnly Property BrowseFolderCaption() As String
        Set(ByVal value As String)
            m_BrowseFolderCaption = value
        End Set
    End Property

    Public WriteOnly Property FastLabel() As String
        Set(ByVal value As String)
            chkFast.Text = value
        End Set
    End Property

    Public WriteOnly Property FilesLabel() As String
        Set(ByVal value As String)
            chkFiles.Text = value
        End Set
    End Property

    Public WriteOnly Property AttachmentsSaveLabel() As String
        Set(ByVal value As String)
            chkAttachments.Text = value
        End Set
    End Property

    Public WriteOnly Property AttachmentsSaveTooltip() As String
        Set(ByVal value As String)
            LegacyToolTips.SetToolTip(chkAttachments, value)
        End Set
    End Property

    Public WriteOnly Property SubdirsLabel() As String
        Set(ByVal value As String)
            chkSubdirs.Text = value
        End Set
    End Property

    Public WriteOnly Property OKBtn() As String
        Set(ByVal value As String)
            btnOK.Text = value
        End Set
    End Property

    Public WriteOnly Property CancelBtn() As String
        Set(ByVal value As String)
            btnCancel.Text = value
        End Set
    End Property

    Public WriteOnly Property InvalidPathErrorMsg() As String
        Set(ByVal value As String)
            m_InvalidPathErrorMsg = value
        End Set
    End Property

    Public WriteOnly Property NotFoundErrorMsg() As String
        Set(ByVal value As String)
            m_NotFoundErrorMsg = value
        End Set
    End Property

    Public WriteOnly Property ExternalErrorMsg() As String
        Set(ByVal value As String)
            m_ExternalErrorMsg = value
        End Set
    End Property
#End Region

#Region " Events"
    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        ' The browser starts at whatever is typed so far; a cancel returns an empty path, which
        ' leaves the typed text unchanged.
        Dim newpath As String = M2FLib.BrowseFolder(Me, FolderBrowserDialog1, txtWindowsFolder.Text, m_BrowseFolderCaption)
        If newpath <> "" Then txtWindowsFolder.Text = newpath
    End Sub

    ''' <summary>
    ''' OK needs a folder that exists.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Try
            ' Emptiness is checked before existence so each case gets its own message, and focus
            ' goes back to the text box so the user can correct the folder without closing the
            ' form.
            If WindowsFolderPath = "" Then
                MsgBox(m_InvalidPathErrorMsg, MsgBoxStyle.Exclamation, "MailToFile")
                txtWindowsFolder.Focus()
                Exit Sub
            End If
            ' Directory.Exists is also False for a path that names a file or that cannot be read,
            ' so those cases get the not-found message too.
            If Not IO.Directory.Exists(WindowsFolderPath) Then
                MsgBox(m_NotFoundErrorMsg & vbCrLf & vbCrLf & WindowsFolderPath, MsgBoxStyle.Exclamation, "MailToFile")
                txtWindowsFolder.Focus()
                Exit Sub
            End If
            ' Set before Close, so that when ShowDialog returns the caller reads OK as True.
            m_OK = True
            Me.Close()
        Catch ex As Exception
            ' On an exception m_OK keeps its earlier value, which is False after Initialize, and
            ' the form stays open; the user sees only the general message while the exception goes
            ' to the log.
            LogError(ex, "btnOK_Click")
            MsgBox(m_ExternalErrorMsg, MsgBoxStyle.Critical, "MailToFile")
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' Set again because a Cancel after a failed OK must still leave OK False, whatever
        ' happened before.
        m_OK = False
        Me.Close()
    End Sub
#End Region
End Class
