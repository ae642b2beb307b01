<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsAutoArchive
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(clsAutoArchive))
        Me.AutoArchiveToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnRulesRemove = New System.Windows.Forms.Button()
        Me.btnRulesEdit = New System.Windows.Forms.Button()
        Me.btnRulesRemoveAll = New System.Windows.Forms.Button()
        Me.btnRulesAdd = New System.Windows.Forms.Button()
        Me.dgvRules = New System.Windows.Forms.DataGridView()
        Me.OLFolder = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Subfolders = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.RuleDocFolder = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RuleDocName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Schedule = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnSaveClose = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.chkRunAgain = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.chkExecAtStartup = New System.Windows.Forms.CheckBox()
        Me.btnArchiveStop = New System.Windows.Forms.Button()
        Me.btnArchiveStart = New System.Windows.Forms.Button()
        Me.btnArchiveSelected = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2.SuspendLayout()
        CType(Me.dgvRules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        CType(Me.NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnRulesRemove)
        Me.GroupBox2.Controls.Add(Me.btnRulesEdit)
        Me.GroupBox2.Controls.Add(Me.btnRulesRemoveAll)
        Me.GroupBox2.Controls.Add(Me.btnRulesAdd)
        Me.GroupBox2.Controls.Add(Me.dgvRules)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(760, 199)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Auto Archive Rules"
        '
        'btnRulesRemove
        '
        Me.btnRulesRemove.Enabled = False
        Me.btnRulesRemove.Location = New System.Drawing.Point(549, 164)
        Me.btnRulesRemove.Name = "btnRulesRemove"
        Me.btnRulesRemove.Size = New System.Drawing.Size(75, 23)
        Me.btnRulesRemove.TabIndex = 3
        Me.btnRulesRemove.Text = "Remove"
        Me.btnRulesRemove.UseVisualStyleBackColor = True
        '
        'btnRulesEdit
        '
        Me.btnRulesEdit.Enabled = False
        Me.btnRulesEdit.Location = New System.Drawing.Point(370, 164)
        Me.btnRulesEdit.Name = "btnRulesEdit"
        Me.btnRulesEdit.Size = New System.Drawing.Size(75, 23)
        Me.btnRulesEdit.TabIndex = 2
        Me.btnRulesEdit.Text = "Edit"
        Me.btnRulesEdit.UseVisualStyleBackColor = True
        '
        'btnRulesRemoveAll
        '
        Me.btnRulesRemoveAll.Enabled = False
        Me.btnRulesRemoveAll.Location = New System.Drawing.Point(642, 164)
        Me.btnRulesRemoveAll.Name = "btnRulesRemoveAll"
        Me.btnRulesRemoveAll.Size = New System.Drawing.Size(96, 23)
        Me.btnRulesRemoveAll.TabIndex = 4
        Me.btnRulesRemoveAll.Text = "Remove All"
        Me.btnRulesRemoveAll.UseVisualStyleBackColor = True
        '
        'btnRulesAdd
        '
        Me.btnRulesAdd.Location = New System.Drawing.Point(278, 164)
        Me.btnRulesAdd.Name = "btnRulesAdd"
        Me.btnRulesAdd.Size = New System.Drawing.Size(75, 23)
        Me.btnRulesAdd.TabIndex = 1
        Me.btnRulesAdd.Text = "Add"
        Me.btnRulesAdd.UseVisualStyleBackColor = True
        '
        'dgvRules
        '
        Me.dgvRules.AllowUserToAddRows = False
        Me.dgvRules.AllowUserToOrderColumns = True
        Me.dgvRules.AllowUserToResizeRows = False
        Me.dgvRules.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvRules.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.OLFolder, Me.Subfolders, Me.RuleDocFolder, Me.RuleDocName, Me.Schedule})
        Me.dgvRules.Location = New System.Drawing.Point(15, 19)
        Me.dgvRules.MultiSelect = False
        Me.dgvRules.Name = "dgvRules"
        Me.dgvRules.ReadOnly = True
        Me.dgvRules.RowHeadersWidth = 31
        Me.dgvRules.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvRules.Size = New System.Drawing.Size(723, 130)
        Me.dgvRules.TabIndex = 0
        '
        'OLFolder
        '
        Me.OLFolder.HeaderText = "Outlook Folder"
        Me.OLFolder.Name = "OLFolder"
        Me.OLFolder.ReadOnly = True
        Me.OLFolder.Width = 272
        '
        'Subfolders
        '
        Me.Subfolders.HeaderText = "Incl. Subfolders"
        Me.Subfolders.Name = "Subfolders"
        Me.Subfolders.ReadOnly = True
        Me.Subfolders.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Subfolders.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.Subfolders.Width = 90
        '
        'RuleDocFolder
        '
        Me.RuleDocFolder.HeaderText = "Rule Document Folder"
        Me.RuleDocFolder.Name = "RuleDocFolder"
        Me.RuleDocFolder.ReadOnly = True
        Me.RuleDocFolder.Visible = False
        Me.RuleDocFolder.Width = 205
        '
        'RuleDocName
        '
        Me.RuleDocName.HeaderText = "Rule Document"
        Me.RuleDocName.Name = "RuleDocName"
        Me.RuleDocName.ReadOnly = True
        Me.RuleDocName.Width = 205
        '
        'Schedule
        '
        Me.Schedule.HeaderText = "Schedule"
        Me.Schedule.Name = "Schedule"
        Me.Schedule.ReadOnly = True
        Me.Schedule.Width = 92
        '
        'btnSaveClose
        '
        Me.btnSaveClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSaveClose.Location = New System.Drawing.Point(688, 339)
        Me.btnSaveClose.Name = "btnSaveClose"
        Me.btnSaveClose.Size = New System.Drawing.Size(84, 31)
        Me.btnSaveClose.TabIndex = 4
        Me.btnSaveClose.Text = "Close"
        Me.btnSaveClose.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.chkRunAgain)
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.Label1)
        Me.GroupBox4.Controls.Add(Me.NumericUpDown)
        Me.GroupBox4.Controls.Add(Me.chkExecAtStartup)
        Me.GroupBox4.Controls.Add(Me.btnArchiveStop)
        Me.GroupBox4.Controls.Add(Me.btnArchiveStart)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 217)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(402, 153)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Rule Execution Automatically"
        '
        'chkRunAgain
        '
        Me.chkRunAgain.AutoSize = True
        Me.chkRunAgain.Location = New System.Drawing.Point(15, 75)
        Me.chkRunAgain.Name = "chkRunAgain"
        Me.chkRunAgain.Size = New System.Drawing.Size(224, 17)
        Me.chkRunAgain.TabIndex = 7
        Me.chkRunAgain.Text = "Execute all rules again if already run today"
        Me.chkRunAgain.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(221, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "minutes"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(141, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Check Rule execution every"
        '
        'NumericUpDown
        '
        Me.NumericUpDown.Location = New System.Drawing.Point(159, 46)
        Me.NumericUpDown.Maximum = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.NumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown.Name = "NumericUpDown"
        Me.NumericUpDown.Size = New System.Drawing.Size(56, 20)
        Me.NumericUpDown.TabIndex = 1
        Me.NumericUpDown.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'chkExecAtStartup
        '
        Me.chkExecAtStartup.AutoSize = True
        Me.chkExecAtStartup.Location = New System.Drawing.Point(15, 23)
        Me.chkExecAtStartup.Name = "chkExecAtStartup"
        Me.chkExecAtStartup.Size = New System.Drawing.Size(274, 17)
        Me.chkExecAtStartup.TabIndex = 0
        Me.chkExecAtStartup.Text = "Switch on execution of all Rules when Outlook starts"
        Me.chkExecAtStartup.UseVisualStyleBackColor = True
        '
        'btnArchiveStop
        '
        Me.btnArchiveStop.Location = New System.Drawing.Point(152, 107)
        Me.btnArchiveStop.Name = "btnArchiveStop"
        Me.btnArchiveStop.Size = New System.Drawing.Size(121, 31)
        Me.btnArchiveStop.TabIndex = 3
        Me.btnArchiveStop.Text = "Switch off execution"
        Me.btnArchiveStop.UseVisualStyleBackColor = True
        '
        'btnArchiveStart
        '
        Me.btnArchiveStart.Location = New System.Drawing.Point(15, 107)
        Me.btnArchiveStart.Name = "btnArchiveStart"
        Me.btnArchiveStart.Size = New System.Drawing.Size(121, 31)
        Me.btnArchiveStart.TabIndex = 2
        Me.btnArchiveStart.Text = "Switch on execution"
        Me.btnArchiveStart.UseVisualStyleBackColor = True
        '
        'btnArchiveSelected
        '
        Me.btnArchiveSelected.Location = New System.Drawing.Point(20, 107)
        Me.btnArchiveSelected.Name = "btnArchiveSelected"
        Me.btnArchiveSelected.Size = New System.Drawing.Size(162, 31)
        Me.btnArchiveSelected.TabIndex = 4
        Me.btnArchiveSelected.Text = "Execute selected rule now"
        Me.btnArchiveSelected.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnArchiveSelected)
        Me.GroupBox1.Location = New System.Drawing.Point(420, 217)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(253, 153)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Rule Execution Manually"
        '
        'clsAutoArchive
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(784, 381)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnSaveClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "clsAutoArchive"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Auto Archive"
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.dgvRules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents AutoArchiveToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnRulesRemoveAll As System.Windows.Forms.Button
    Friend WithEvents btnRulesAdd As System.Windows.Forms.Button
    Friend WithEvents dgvRules As System.Windows.Forms.DataGridView
    Friend WithEvents btnSaveClose As System.Windows.Forms.Button
    Friend WithEvents btnRulesEdit As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnRulesRemove As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents chkExecAtStartup As System.Windows.Forms.CheckBox
    Friend WithEvents btnArchiveStop As System.Windows.Forms.Button
    Friend WithEvents btnArchiveStart As System.Windows.Forms.Button
    Friend WithEvents btnArchiveSelected As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents OLFolder As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Subfolders As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents RuleDocFolder As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RuleDocName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Schedule As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkRunAgain As System.Windows.Forms.CheckBox
End Class
