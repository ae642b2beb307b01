Imports System.Globalization
Imports System.IO

''' <summary>
''' Edits one auto-archive rule: the Outlook folder (its FolderPath, "\\Store\Folder"), whether its
''' subfolders are included, the rule document (a Word document with the rule table) and the
''' schedule "day@HH:MM". The caller calls Initialize, sets the values, shows the form and uses the
''' values only when Save is True.
''' </summary>
Public Class clsArchiveRule
    Private m_Save As Boolean = False
    Private m_TemplatesPath As String = ""
    Private m_RuleDocFolder As String = ""
    Private m_RuleDocName As String = ""

    ''' <summary>
    ''' TemplatesPath is where the rule document is looked for while the rule has none yet.
    ''' </summary>
    Public Sub Initialize(ByVal FormHeader As String, ByVal TemplatesPath As String, ByVal AddRule As Boolean)
        Me.Text = " " & FormHeader
        m_TemplatesPath = TemplatesPath
        m_Save = False
        ' A new rule starts at the Outlook folder, an existing one at its schedule.
        If AddRule Then btnOutlookFolder.Select() Else cboDay.Select()
    End Sub

#Region " Values"
    ''' <summary>
    ''' True only after Save was clicked and the rule passed CheckSingleRule.
    ''' </summary>
    Public ReadOnly Property Save() As Boolean
        Get
            Return m_Save
        End Get
    End Property

    Public Property OutlookFolder() As String
        Get
            Return txtOutlookFolder.Text
        End Get
        Set(ByVal value As String)
            txtOutlookFolder.Text = value
        End Set
    End Property

    Public Property IncludeSubfolders() As Boolean
        Get
            Return chkSubfolders.Checked
        End Get
        Set(ByVal value As Boolean)
            chkSubfolders.Checked = value
        End Set
    End Property

    Public Property RuleDocFolder() As String
        Get
            Return m_RuleDocFolder
        End Get
        Set(ByVal value As String)
            m_RuleDocFolder = value
            ShowRuleDoc()
        End Set
    End Property

    Public Property RuleDocName() As String
        Get
            Return m_RuleDocName
        End Get
        Set(ByVal value As String)
            m_RuleDocName = value
            ShowRuleDoc()
        End Set
    End Property

    ''' <summary>
    ''' "day@HH:MM", for example "Weekdays@17:30"; "00:00" never runs on schedule. The list holds
    ''' the days ExecuteNow knows. A day not in it, such as the empty day of a new rule "@09:05",
    ''' shows as Daily.
    ''' </summary>
    Public Property ScheduledDayTime() As String
        Get
            Return cboDay.Text & "@" & dtpTime.Value.ToString("HH:mm", CultureInfo.InvariantCulture)
        End Get
        Set(ByVal value As String)
            Dim Parts() As String = value.Split("@"c)
            cboDay.SelectedIndex = Math.Max(0, cboDay.Items.IndexOf(Parts(0)))
            Dim ScheduleTime As Date
            If Parts.Length > 1 AndAlso Date.TryParseExact(Parts(1), "HH:mm", CultureInfo.InvariantCulture, DateTimeStyles.None, ScheduleTime) Then
                dtpTime.Value = Date.Today.Add(ScheduleTime.TimeOfDay)
            End If
        End Set
    End Property
#End Region

#Region " Events"
    Private Sub btnOutlookFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOutlookFolder.Click
        Try
            Dim Folder As Microsoft.Office.Interop.Outlook.MAPIFolder = FolderManipulation.getMAPI().PickFolder()
            ' A cancel keeps the folder chosen before.
            If Folder IsNot Nothing Then txtOutlookFolder.Text = Folder.FolderPath
        Catch ex As Exception
            LogError(ex, "btnOutlookFolder_Click")
            MsgBox(ex.Message, MsgBoxStyle.Critical, AutoArchive.AAHeader)
        End Try
    End Sub

    Private Sub btnSelectRuleDoc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelectRuleDoc.Click
        Try
            With OpenFileDialog1
                .InitialDirectory = If(m_RuleDocFolder <> "", m_RuleDocFolder, m_TemplatesPath)
                .FileName = m_RuleDocName
                If .ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                m_RuleDocFolder = Path.GetDirectoryName(.FileName)
                m_RuleDocName = Path.GetFileName(.FileName)
            End With
            ShowRuleDoc()
        Catch ex As Exception
            LogError(ex, "btnSelectRuleDoc_Click")
        End Try
    End Sub

    Private Sub btnOpenRuleDoc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpenRuleDoc.Click
        AutoArchive.OpenWordDoc(M2FLib.GetDir(m_RuleDocFolder, True), m_RuleDocName)
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Try
            Dim ControlFocus As String = ""
            ' CheckSingleRule names the control to go back to when the folder or document is wrong.
            If Not AutoArchive.CheckSingleRule(OutlookFolder, M2FLib.GetDir(m_RuleDocFolder, True) & m_RuleDocName, ControlFocus) Then
                If ControlFocus <> "" Then Me.Controls(ControlFocus).Focus()
                Exit Sub
            End If
            m_Save = True
            Me.Close()
        Catch ex As Exception
            LogError(ex, "btnSave_Click")
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        m_Save = False
        Me.Close()
    End Sub
#End Region

    Private Sub ShowRuleDoc()
        txtRuleDoc.Text = If(m_RuleDocName = "", "", M2FLib.GetDir(m_RuleDocFolder, True) & m_RuleDocName)
        btnOpenRuleDoc.Enabled = (m_RuleDocName <> "")
    End Sub
End Class
