<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDragDrop
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDragDrop))
        Me.cboSaveIn = New System.Windows.Forms.ComboBox()
        Me.btnSaveInBrowse = New System.Windows.Forms.Button()
        Me.lblSaveIn = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.chkSaveAtts = New System.Windows.Forms.CheckBox()
        Me.chkKeepInOL = New System.Windows.Forms.CheckBox()
        Me.gbxDrop = New System.Windows.Forms.GroupBox()
        Me.lblDrop = New System.Windows.Forms.Label()
        Me.DragDropToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblProgress = New System.Windows.Forms.ToolStripStatusLabel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.gbxDrop.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboSaveIn
        '
        Me.cboSaveIn.DropDownWidth = 400
        Me.cboSaveIn.FormattingEnabled = True
        Me.cboSaveIn.Location = New System.Drawing.Point(11, 31)
        Me.cboSaveIn.Name = "cboSaveIn"
        Me.cboSaveIn.Size = New System.Drawing.Size(227, 21)
        Me.cboSaveIn.TabIndex = 1
        '
        'btnSaveInBrowse
        '
        Me.btnSaveInBrowse.Location = New System.Drawing.Point(240, 29)
        Me.btnSaveInBrowse.Name = "btnSaveInBrowse"
        Me.btnSaveInBrowse.Size = New System.Drawing.Size(28, 23)
        Me.btnSaveInBrowse.TabIndex = 2
        Me.btnSaveInBrowse.Text = "..."
        Me.btnSaveInBrowse.UseVisualStyleBackColor = True
        '
        'lblSaveIn
        '
        Me.lblSaveIn.AutoSize = True
        Me.lblSaveIn.Location = New System.Drawing.Point(8, 11)
        Me.lblSaveIn.Name = "lblSaveIn"
        Me.lblSaveIn.Size = New System.Drawing.Size(49, 13)
        Me.lblSaveIn.TabIndex = 0
        Me.lblSaveIn.Text = "Directory"
        '
        'FolderBrowserDialog1
        '
        '
        'chkSaveAtts
        '
        Me.chkSaveAtts.AutoSize = True
        Me.chkSaveAtts.Location = New System.Drawing.Point(12, 81)
        Me.chkSaveAtts.Name = "chkSaveAtts"
        Me.chkSaveAtts.Size = New System.Drawing.Size(198, 17)
        Me.chkSaveAtts.TabIndex = 1
        Me.chkSaveAtts.Text = "Save attachments separately as well"
        Me.chkSaveAtts.UseVisualStyleBackColor = True
        '
        'chkKeepInOL
        '
        Me.chkKeepInOL.AutoSize = True
        Me.chkKeepInOL.Location = New System.Drawing.Point(12, 58)
        Me.chkKeepInOL.Name = "chkKeepInOL"
        Me.chkKeepInOL.Size = New System.Drawing.Size(166, 17)
        Me.chkKeepInOL.TabIndex = 0
        Me.chkKeepInOL.Text = "Keep saved emails in Outlook"
        Me.chkKeepInOL.UseVisualStyleBackColor = True
        '
        'gbxDrop
        '
        Me.gbxDrop.Controls.Add(Me.lblDrop)
        Me.gbxDrop.Location = New System.Drawing.Point(12, 104)
        Me.gbxDrop.Name = "gbxDrop"
        Me.gbxDrop.Size = New System.Drawing.Size(166, 67)
        Me.gbxDrop.TabIndex = 4
        Me.gbxDrop.TabStop = False
        Me.gbxDrop.Text = "Drop here"
        '
        'lblDrop
        '
        Me.lblDrop.AllowDrop = True
        Me.lblDrop.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.lblDrop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDrop.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDrop.Location = New System.Drawing.Point(15, 16)
        Me.lblDrop.Name = "lblDrop"
        Me.lblDrop.Size = New System.Drawing.Size(134, 37)
        Me.lblDrop.TabIndex = 7
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblProgress})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 187)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(280, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 7
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblProgress
        '
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(0, 17)
        '
        'btnCancel
        '
        Me.btnCancel.Enabled = False
        Me.btnCancel.Location = New System.Drawing.Point(193, 120)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 37)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmDragDrop
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(280, 209)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.chkSaveAtts)
        Me.Controls.Add(Me.chkKeepInOL)
        Me.Controls.Add(Me.gbxDrop)
        Me.Controls.Add(Me.cboSaveIn)
        Me.Controls.Add(Me.btnSaveInBrowse)
        Me.Controls.Add(Me.lblSaveIn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(157, 143)
        Me.Name = "frmDragDrop"
        Me.Text = "MailToFile - Drag & Drop"
        Me.TopMost = True
        Me.gbxDrop.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboSaveIn As System.Windows.Forms.ComboBox
    Friend WithEvents btnSaveInBrowse As System.Windows.Forms.Button
    Friend WithEvents lblSaveIn As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents chkSaveAtts As System.Windows.Forms.CheckBox
    Friend WithEvents chkKeepInOL As System.Windows.Forms.CheckBox
    Friend WithEvents gbxDrop As System.Windows.Forms.GroupBox
    Friend WithEvents DragDropToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents lblDrop As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblProgress As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
