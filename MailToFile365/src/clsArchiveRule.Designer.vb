<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsArchiveRule
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblOutlookFolder = New System.Windows.Forms.Label()
        Me.txtOutlookFolder = New System.Windows.Forms.TextBox()
        Me.btnOutlookFolder = New System.Windows.Forms.Button()
        Me.chkSubfolders = New System.Windows.Forms.CheckBox()
        Me.lblRuleDoc = New System.Windows.Forms.Label()
        Me.txtRuleDoc = New System.Windows.Forms.TextBox()
        Me.btnSelectRuleDoc = New System.Windows.Forms.Button()
        Me.btnOpenRuleDoc = New System.Windows.Forms.Button()
        Me.lblSchedule = New System.Windows.Forms.Label()
        Me.cboDay = New System.Windows.Forms.ComboBox()
        Me.lblAt = New System.Windows.Forms.Label()
        Me.dtpTime = New System.Windows.Forms.DateTimePicker()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'lblOutlookFolder
        '
        Me.lblOutlookFolder.AutoSize = True
        Me.lblOutlookFolder.Location = New System.Drawing.Point(12, 15)
        Me.lblOutlookFolder.Name = "lblOutlookFolder"
        Me.lblOutlookFolder.TabIndex = 0
        Me.lblOutlookFolder.Text = "Outlook folder:"
        '
        'txtOutlookFolder
        '
        Me.txtOutlookFolder.Location = New System.Drawing.Point(120, 12)
        Me.txtOutlookFolder.Name = "txtOutlookFolder"
        Me.txtOutlookFolder.ReadOnly = True
        Me.txtOutlookFolder.Size = New System.Drawing.Size(270, 20)
        Me.txtOutlookFolder.TabIndex = 1
        Me.txtOutlookFolder.TabStop = False
        '
        'btnOutlookFolder
        '
        Me.btnOutlookFolder.Location = New System.Drawing.Point(396, 10)
        Me.btnOutlookFolder.Name = "btnOutlookFolder"
        Me.btnOutlookFolder.Size = New System.Drawing.Size(90, 23)
        Me.btnOutlookFolder.TabIndex = 2
        Me.btnOutlookFolder.Text = "Choose..."
        Me.btnOutlookFolder.UseVisualStyleBackColor = True
        '
        'chkSubfolders
        '
        Me.chkSubfolders.AutoSize = True
        Me.chkSubfolders.Location = New System.Drawing.Point(120, 40)
        Me.chkSubfolders.Name = "chkSubfolders"
        Me.chkSubfolders.TabIndex = 3
        Me.chkSubfolders.Text = "Include subfolders"
        Me.chkSubfolders.UseVisualStyleBackColor = True
        '
        'lblRuleDoc
        '
        Me.lblRuleDoc.AutoSize = True
        Me.lblRuleDoc.Location = New System.Drawing.Point(12, 73)
        Me.lblRuleDoc.Name = "lblRuleDoc"
        Me.lblRuleDoc.TabIndex = 4
        Me.lblRuleDoc.Text = "Rule document:"
        '
        'txtRuleDoc
        '
        Me.txtRuleDoc.Location = New System.Drawing.Point(120, 70)
        Me.txtRuleDoc.Name = "txtRuleDoc"
        Me.txtRuleDoc.ReadOnly = True
        Me.txtRuleDoc.Size = New System.Drawing.Size(270, 20)
        Me.txtRuleDoc.TabIndex = 5
        Me.txtRuleDoc.TabStop = False
        '
        'btnSelectRuleDoc
        '
        Me.btnSelectRuleDoc.Location = New System.Drawing.Point(396, 68)
        Me.btnSelectRuleDoc.Name = "btnSelectRuleDoc"
        Me.btnSelectRuleDoc.Size = New System.Drawing.Size(90, 23)
        Me.btnSelectRuleDoc.TabIndex = 6
        Me.btnSelectRuleDoc.Text = "Select..."
        Me.btnSelectRuleDoc.UseVisualStyleBackColor = True
        '
        'btnOpenRuleDoc
        '
        Me.btnOpenRuleDoc.Enabled = False
        Me.btnOpenRuleDoc.Location = New System.Drawing.Point(396, 97)
        Me.btnOpenRuleDoc.Name = "btnOpenRuleDoc"
        Me.btnOpenRuleDoc.Size = New System.Drawing.Size(90, 23)
        Me.btnOpenRuleDoc.TabIndex = 7
        Me.btnOpenRuleDoc.Text = "Open"
        Me.btnOpenRuleDoc.UseVisualStyleBackColor = True
        '
        'lblSchedule
        '
        Me.lblSchedule.AutoSize = True
        Me.lblSchedule.Location = New System.Drawing.Point(12, 135)
        Me.lblSchedule.Name = "lblSchedule"
        Me.lblSchedule.TabIndex = 8
        Me.lblSchedule.Text = "Schedule:"
        '
        'cboDay
        '
        Me.cboDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDay.Items.AddRange(New Object() {"Daily", "Weekdays", "Weekend days", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "Sunday"})
        Me.cboDay.Location = New System.Drawing.Point(120, 132)
        Me.cboDay.Name = "cboDay"
        Me.cboDay.Size = New System.Drawing.Size(140, 21)
        Me.cboDay.TabIndex = 9
        '
        'lblAt
        '
        Me.lblAt.AutoSize = True
        Me.lblAt.Location = New System.Drawing.Point(268, 135)
        Me.lblAt.Name = "lblAt"
        Me.lblAt.TabIndex = 10
        Me.lblAt.Text = "at"
        '
        'dtpTime
        '
        Me.dtpTime.CustomFormat = "HH:mm"
        Me.dtpTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTime.Location = New System.Drawing.Point(292, 132)
        Me.dtpTime.Name = "dtpTime"
        Me.dtpTime.ShowUpDown = True
        Me.dtpTime.Size = New System.Drawing.Size(70, 20)
        Me.dtpTime.TabIndex = 11
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(330, 172)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 12
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(411, 172)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 13
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Word documents (*.docx;*.doc)|*.docx;*.doc|All files (*.*)|*.*"
        '
        'clsArchiveRule
        '
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(498, 207)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.dtpTime)
        Me.Controls.Add(Me.lblAt)
        Me.Controls.Add(Me.cboDay)
        Me.Controls.Add(Me.lblSchedule)
        Me.Controls.Add(Me.btnOpenRuleDoc)
        Me.Controls.Add(Me.btnSelectRuleDoc)
        Me.Controls.Add(Me.txtRuleDoc)
        Me.Controls.Add(Me.lblRuleDoc)
        Me.Controls.Add(Me.chkSubfolders)
        Me.Controls.Add(Me.btnOutlookFolder)
        Me.Controls.Add(Me.txtOutlookFolder)
        Me.Controls.Add(Me.lblOutlookFolder)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "clsArchiveRule"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Auto Archive Rule"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblOutlookFolder As System.Windows.Forms.Label
    Friend WithEvents txtOutlookFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnOutlookFolder As System.Windows.Forms.Button
    Friend WithEvents chkSubfolders As System.Windows.Forms.CheckBox
    Friend WithEvents lblRuleDoc As System.Windows.Forms.Label
    Friend WithEvents txtRuleDoc As System.Windows.Forms.TextBox
    Friend WithEvents btnSelectRuleDoc As System.Windows.Forms.Button
    Friend WithEvents btnOpenRuleDoc As System.Windows.Forms.Button
    Friend WithEvents lblSchedule As System.Windows.Forms.Label
    Friend WithEvents cboDay As System.Windows.Forms.ComboBox
    Friend WithEvents lblAt As System.Windows.Forms.Label
    Friend WithEvents dtpTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
