Imports System.Globalization

''' <summary>
''' Dialog for ManyToFile: the Outlook folder to file (with or without its subfolders), the Windows
''' folder to file it into, whether attachments are saved, and an optional period and range. The
''' caller sets the texts and values, calls Initialize and ShowDialog, and reads the values back
''' when OK is True.
''' </summary>
Public Class clsManyToFile
    Private m_OK As Boolean = False
    Private m_ErrorMsg As String = ""
    Private m_PickedFolderInfo As String = ""
    Private m_RangeVisible As Boolean = False

    'Language
    Private m_BrowseFolderCaption As String = "Select a directory..."
    Private m_ExternalErrorMsg As String = "Error has occurred. Please contact Helpdesk."
    Private m_InvalidPathErrorMsg As String = "Enter an existing Windows folder."
    Private m_PathTooLongErrorMsg As String = "The path of the Windows folder is too long."
    Private m_InvalidOutlookFolderMsg As String = "Choose an Outlook folder first."

    ''' <summary>
    ''' Resets the outcome of an earlier show; the values set by the caller stay.
    ''' </summary>
    Public Sub Initialize()
        m_OK = False
        m_ErrorMsg = ""
        chkRange.Visible = m_RangeVisible
        lblRangeFrom.Visible = m_RangeVisible
        txtRangeFrom.Visible = m_RangeVisible
        lblRangeTill.Visible = m_RangeVisible
        txtRangeTill.Visible = m_RangeVisible
        EnablePeriodRange()
        btnOutlookFolder.Select()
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

    Public ReadOnly Property ErrorMsg() As String
        Get
            Return m_ErrorMsg
        End Get
    End Property

    ''' <summary>
    ''' "name;path;EntryID" of the Outlook folder chosen, as GetPickedFolder reads it; "" while none
    ''' is chosen. It stays for the next show of the same form.
    ''' </summary>
    Public ReadOnly Property PickedFolderInfo() As String
        Get
            Return m_PickedFolderInfo
        End Get
    End Property

    Public Property IncludeSubfolders() As Boolean
        Get
            Return chkSubfolders.Checked
        End Get
        Set(ByVal value As Boolean)
            chkSubfolders.Checked = value
        End Set
    End Property

    Public Property AttachmentsSave() As Boolean
        Get
            Return chkAttachments.Checked
        End Get
        Set(ByVal value As Boolean)
            chkAttachments.Checked = value
        End Set
    End Property

    Public Property WindowsFolderPath() As String
        Get
            Return txtWindowsFolder.Text.Trim
        End Get
        Set(ByVal value As String)
            txtWindowsFolder.Text = value
        End Set
    End Property

    Public Property PeriodChecked() As Boolean
        Get
            Return chkPeriod.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPeriod.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' The first day of the period as "yyyyMMdd", the form CheckDate compares. A value that is not
    ''' such a date leaves the day shown.
    ''' </summary>
    Public Property PeriodDateFrom() As String
        Get
            Return dtpPeriodFrom.Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
        End Get
        Set(ByVal value As String)
            SetDate(dtpPeriodFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' The last day of the period as "yyyyMMdd".
    ''' </summary>
    Public Property PeriodDateTill() As String
        Get
            Return dtpPeriodTill.Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
        End Get
        Set(ByVal value As String)
            SetDate(dtpPeriodTill, value)
        End Set
    End Property

    ''' <summary>
    ''' Shows or hides the range controls. Read back as set, whether or not the form is shown.
    ''' </summary>
    Public Property RangeVisible() As Boolean
        Get
            Return m_RangeVisible
        End Get
        Set(ByVal value As Boolean)
            m_RangeVisible = value
        End Set
    End Property

    Public ReadOnly Property RangeChecked() As Boolean
        Get
            Return chkRange.Checked
        End Get
    End Property

    ''' <summary>
    ''' The name of the first subfolder of the chosen Outlook folder to file.
    ''' </summary>
    Public ReadOnly Property RangeStart() As String
        Get
            Return txtRangeFrom.Text.Trim
        End Get
    End Property

    ''' <summary>
    ''' The name of the last subfolder of the chosen Outlook folder to file.
    ''' </summary>
    Public ReadOnly Property RangeEnd() As String
        Get
            Return txtRangeTill.Text.Trim
        End Get
    End Property

    Public WriteOnly Property SimpleFolderBrowser() As Boolean
        Set(ByVal value As Boolean)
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

    Public WriteOnly Property OutlookFolderButton() As String
        Set(ByVal value As String)
            btnOutlookFolder.Text = value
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

    Public WriteOnly Property OutlookFolderLabel() As String
        Set(ByVal value As String)
            lblOutlookFolder.Text = value
        End Set
    End Property

    Public WriteOnly Property OutlookSubfoldersCheckbox() As String
        Set(ByVal value As String)
            chkSubfolders.Text = value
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

    Public WriteOnly Property AttachmentsSaveCheckbox() As String
        Set(ByVal value As String)
            chkAttachments.Text = value
        End Set
    End Property

    Public WriteOnly Property AttachmentsSaveTooltip() As String
        Set(ByVal value As String)
            ManyToFileToolTips.SetToolTip(chkAttachments, value)
        End Set
    End Property

    Public WriteOnly Property PeriodCheckbox() As String
        Set(ByVal value As String)
            chkPeriod.Text = value
        End Set
    End Property

    Public WriteOnly Property PeriodFromLabel() As String
        Set(ByVal value As String)
            lblPeriodFrom.Text = value
        End Set
    End Property

    Public WriteOnly Property PeriodTillLabel() As String
        Set(ByVal value As String)
            lblPeriodTill.Text = value
        End Set
    End Property

    Public WriteOnly Property RangeLabel() As String
        Set(ByVal value As String)
            chkRange.Text = value
        End Set
    End Property

    Public WriteOnly Property RangeFromLabel() As String
        Set(ByVal value As String)
            lblRangeFrom.Text = value
        End Set
    End Property

    Public WriteOnly Property RangeTillLabel() As String
        Set(ByVal value As String)
            lblRangeTill.Text = value
        End Set
    End Property

    Public WriteOnly Property ExternalErrorMsg() As String
        Set(ByVal value As String)
            m_ExternalErrorMsg = value
        End Set
    End Property

    Public WriteOnly Property InvalidPathErrorMsg() As String
        Set(ByVal value As String)
            m_InvalidPathErrorMsg = value
        End Set
    End Property

    Public WriteOnly Property PathTooLongErrorMsg() As String
        Set(ByVal value As String)
            m_PathTooLongErrorMsg = value
        End Set
    End Property

    Public WriteOnly Property InvalidOutlookFolderMsg() As String
        Set(ByVal value As String)
            m_InvalidOutlookFolderMsg = value
        End Set
    End Property
#End Region

#Region " Events"
    Private Sub btnOutlookFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOutlookFolder.Click
        Try
            Dim Folder As Microsoft.Office.Interop.Outlook.MAPIFolder = FolderManipulation.getMAPI().PickFolder()
            ' A cancel keeps the folder chosen before.
            If Folder Is Nothing Then Exit Sub
            m_PickedFolderInfo = Folder.Name & ";" & Folder.FolderPath & ";" & Folder.EntryID
            txtOutlookFolder.Text = Folder.FolderPath
        Catch ex As Exception
            LogError(ex, "btnOutlookFolder_Click")
            m_ErrorMsg = ex.Message
            MsgBox(m_ExternalErrorMsg, MsgBoxStyle.Critical, "MailToFile")
        End Try
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        Dim newpath As String = M2FLib.BrowseFolder(Me, FolderBrowserDialog1, txtWindowsFolder.Text, m_BrowseFolderCaption)
        ' An empty result leaves the current path as it is.
        If newpath <> "" Then txtWindowsFolder.Text = newpath
    End Sub

    Private Sub chkPeriod_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPeriod.CheckedChanged, chkRange.CheckedChanged
        EnablePeriodRange()
    End Sub

    ''' <summary>
    ''' OK needs a chosen Outlook folder and an existing Windows folder whose path leaves room for
    ''' the file names (195 characters, as CheckPathLen).
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Try
            If m_PickedFolderInfo = "" Then
                MsgBox(m_InvalidOutlookFolderMsg, MsgBoxStyle.Exclamation, "MailToFile")
                btnOutlookFolder.Focus()
                Exit Sub
            End If
            If WindowsFolderPath = "" OrElse Not IO.Directory.Exists(WindowsFolderPath) Then
                MsgBox(m_InvalidPathErrorMsg, MsgBoxStyle.Exclamation, "MailToFile")
                txtWindowsFolder.Focus()
                Exit Sub
            End If
            If M2FLib.GetDir(WindowsFolderPath, True).Length > 195 Then
                MsgBox(m_PathTooLongErrorMsg, MsgBoxStyle.Critical, "MailToFile")
                txtWindowsFolder.Focus()
                Exit Sub
            End If
            m_OK = True
            Me.Close()
        Catch ex As Exception
            LogError(ex, "btnOK_Click")
            m_ErrorMsg = ex.Message
            MsgBox(m_ExternalErrorMsg, MsgBoxStyle.Critical, "MailToFile")
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        m_OK = False
        Me.Close()
    End Sub
#End Region

#Region " Private Methods"
    Private Sub EnablePeriodRange()
        dtpPeriodFrom.Enabled = chkPeriod.Checked
        dtpPeriodTill.Enabled = chkPeriod.Checked
        txtRangeFrom.Enabled = chkRange.Checked
        txtRangeTill.Enabled = chkRange.Checked
    End Sub

    Private Sub SetDate(ByVal Picker As DateTimePicker, ByVal yyyyMMdd As String)
        Dim PickedDay As Date
        If Date.TryParseExact(yyyyMMdd, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, PickedDay) Then Picker.Value = PickedDay
    End Sub
#End Region
End Class
