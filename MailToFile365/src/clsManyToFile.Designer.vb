<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsManyToFile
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
        Me.lblOutlookFolder = New System.Windows.Forms.Label()
        Me.txtOutlookFolder = New System.Windows.Forms.TextBox()
        Me.btnOutlookFolder = New System.Windows.Forms.Button()
        Me.chkSubfolders = New System.Windows.Forms.CheckBox()
        Me.lblWindowsFolder = New System.Windows.Forms.Label()
        Me.txtWindowsFolder = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.chkAttachments = New System.Windows.Forms.CheckBox()
        Me.chkPeriod = New System.Windows.Forms.CheckBox()
        Me.lblPeriodFrom = New System.Windows.Forms.Label()
        Me.dtpPeriodFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblPeriodTill = New System.Windows.Forms.Label()
        Me.dtpPeriodTill = New System.Windows.Forms.DateTimePicker()
        Me.chkRange = New System.Windows.Forms.CheckBox()
        Me.lblRangeFrom = New System.Windows.Forms.Label()
        Me.txtRangeFrom = New System.Windows.Forms.TextBox()
        Me.lblRangeTill = New System.Windows.Forms.Label()
        Me.txtRangeTill = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ManyToFileToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.SuspendLayout()
        '
        'lblOutlookFolder
        '
        Me.lblOutlookFolder.AutoSize = True
        Me.lblOutlookFolder.Location = New System.Drawing.Point(12, 12)
        Me.lblOutlookFolder.Name = "lblOutlookFolder"
        Me.lblOutlookFolder.TabIndex = 0
        Me.lblOutlookFolder.Text = "Outlook folder:"
        '
        'txtOutlookFolder
        '
        Me.txtOutlookFolder.Location = New System.Drawing.Point(12, 31)
        Me.txtOutlookFolder.Name = "txtOutlookFolder"
        Me.txtOutlookFolder.ReadOnly = True
        Me.txtOutlookFolder.Size = New System.Drawing.Size(340, 20)
        Me.txtOutlookFolder.TabIndex = 1
        Me.txtOutlookFolder.TabStop = False
        '
        'btnOutlookFolder
        '
        Me.btnOutlookFolder.Location = New System.Drawing.Point(358, 29)
        Me.btnOutlookFolder.Name = "btnOutlookFolder"
        Me.btnOutlookFolder.Size = New System.Drawing.Size(110, 23)
        Me.btnOutlookFolder.TabIndex = 2
        Me.btnOutlookFolder.Text = "Choose..."
        Me.btnOutlookFolder.UseVisualStyleBackColor = True
        '
        'chkSubfolders
        '
        Me.chkSubfolders.AutoSize = True
        Me.chkSubfolders.Location = New System.Drawing.Point(12, 58)
        Me.chkSubfolders.Name = "chkSubfolders"
        Me.chkSubfolders.TabIndex = 3
        Me.chkSubfolders.Text = "Include subfolders"
        Me.chkSubfolders.UseVisualStyleBackColor = True
        '
        'lblWindowsFolder
        '
        Me.lblWindowsFolder.AutoSize = True
        Me.lblWindowsFolder.Location = New System.Drawing.Point(12, 92)
        Me.lblWindowsFolder.Name = "lblWindowsFolder"
        Me.lblWindowsFolder.TabIndex = 4
        Me.lblWindowsFolder.Text = "Windows folder:"
        '
        'txtWindowsFolder
        '
        Me.txtWindowsFolder.Location = New System.Drawing.Point(12, 111)
        Me.txtWindowsFolder.Name = "txtWindowsFolder"
        Me.txtWindowsFolder.Size = New System.Drawing.Size(340, 20)
        Me.txtWindowsFolder.TabIndex = 5
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(358, 109)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(110, 23)
        Me.btnBrowse.TabIndex = 6
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'chkAttachments
        '
        Me.chkAttachments.AutoSize = True
        Me.chkAttachments.Location = New System.Drawing.Point(12, 138)
        Me.chkAttachments.Name = "chkAttachments"
        Me.chkAttachments.TabIndex = 7
        Me.chkAttachments.Text = "Save attachments"
        Me.chkAttachments.UseVisualStyleBackColor = True
        '
        'chkPeriod
        '
        Me.chkPeriod.AutoSize = True
        Me.chkPeriod.Location = New System.Drawing.Point(12, 172)
        Me.chkPeriod.Name = "chkPeriod"
        Me.chkPeriod.TabIndex = 8
        Me.chkPeriod.Text = "Period"
        Me.chkPeriod.UseVisualStyleBackColor = True
        '
        'lblPeriodFrom
        '
        Me.lblPeriodFrom.AutoSize = True
        Me.lblPeriodFrom.Location = New System.Drawing.Point(30, 200)
        Me.lblPeriodFrom.Name = "lblPeriodFrom"
        Me.lblPeriodFrom.TabIndex = 9
        Me.lblPeriodFrom.Text = "From"
        '
        'dtpPeriodFrom
        '
        Me.dtpPeriodFrom.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpPeriodFrom.Location = New System.Drawing.Point(80, 196)
        Me.dtpPeriodFrom.Name = "dtpPeriodFrom"
        Me.dtpPeriodFrom.Size = New System.Drawing.Size(110, 20)
        Me.dtpPeriodFrom.TabIndex = 10
        '
        'lblPeriodTill
        '
        Me.lblPeriodTill.AutoSize = True
        Me.lblPeriodTill.Location = New System.Drawing.Point(210, 200)
        Me.lblPeriodTill.Name = "lblPeriodTill"
        Me.lblPeriodTill.TabIndex = 11
        Me.lblPeriodTill.Text = "Till"
        '
        'dtpPeriodTill
        '
        Me.dtpPeriodTill.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpPeriodTill.Location = New System.Drawing.Point(250, 196)
        Me.dtpPeriodTill.Name = "dtpPeriodTill"
        Me.dtpPeriodTill.Size = New System.Drawing.Size(110, 20)
        Me.dtpPeriodTill.TabIndex = 12
        '
        'chkRange
        '
        Me.chkRange.AutoSize = True
        Me.chkRange.Location = New System.Drawing.Point(12, 228)
        Me.chkRange.Name = "chkRange"
        Me.chkRange.TabIndex = 13
        Me.chkRange.Text = "Range"
        Me.chkRange.UseVisualStyleBackColor = True
        '
        'lblRangeFrom
        '
        Me.lblRangeFrom.AutoSize = True
        Me.lblRangeFrom.Location = New System.Drawing.Point(30, 256)
        Me.lblRangeFrom.Name = "lblRangeFrom"
        Me.lblRangeFrom.TabIndex = 14
        Me.lblRangeFrom.Text = "From"
        '
        'txtRangeFrom
        '
        Me.txtRangeFrom.Location = New System.Drawing.Point(80, 252)
        Me.txtRangeFrom.Name = "txtRangeFrom"
        Me.txtRangeFrom.Size = New System.Drawing.Size(110, 20)
        Me.txtRangeFrom.TabIndex = 15
        '
        'lblRangeTill
        '
        Me.lblRangeTill.AutoSize = True
        Me.lblRangeTill.Location = New System.Drawing.Point(210, 256)
        Me.lblRangeTill.Name = "lblRangeTill"
        Me.lblRangeTill.TabIndex = 16
        Me.lblRangeTill.Text = "Till"
        '
        'txtRangeTill
        '
        Me.txtRangeTill.Location = New System.Drawing.Point(250, 252)
        Me.txtRangeTill.Name = "txtRangeTill"
        Me.txtRangeTill.Size = New System.Drawing.Size(110, 20)
        Me.txtRangeTill.TabIndex = 17
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(312, 292)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 18
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(393, 292)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 19
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'clsManyToFile
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(480, 327)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtRangeTill)
        Me.Controls.Add(Me.lblRangeTill)
        Me.Controls.Add(Me.txtRangeFrom)
        Me.Controls.Add(Me.lblRangeFrom)
        Me.Controls.Add(Me.chkRange)
        Me.Controls.Add(Me.dtpPeriodTill)
        Me.Controls.Add(Me.lblPeriodTill)
        Me.Controls.Add(Me.dtpPeriodFrom)
        Me.Controls.Add(Me.lblPeriodFrom)
        Me.Controls.Add(Me.chkPeriod)
        Me.Controls.Add(Me.chkAttachments)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtWindowsFolder)
        Me.Controls.Add(Me.lblWindowsFolder)
        Me.Controls.Add(Me.chkSubfolders)
        Me.Controls.Add(Me.btnOutlookFolder)
        Me.Controls.Add(Me.txtOutlookFolder)
        Me.Controls.Add(Me.lblOutlookFolder)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "clsManyToFile"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Many to File"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblOutlookFolder As System.Windows.Forms.Label
    Friend WithEvents txtOutlookFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnOutlookFolder As System.Windows.Forms.Button
    Friend WithEvents chkSubfolders As System.Windows.Forms.CheckBox
    Friend WithEvents lblWindowsFolder As System.Windows.Forms.Label
    Friend WithEvents txtWindowsFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents chkAttachments As System.Windows.Forms.CheckBox
    Friend WithEvents chkPeriod As System.Windows.Forms.CheckBox
    Friend WithEvents lblPeriodFrom As System.Windows.Forms.Label
    Friend WithEvents dtpPeriodFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblPeriodTill As System.Windows.Forms.Label
    Friend WithEvents dtpPeriodTill As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkRange As System.Windows.Forms.CheckBox
    Friend WithEvents lblRangeFrom As System.Windows.Forms.Label
    Friend WithEvents txtRangeFrom As System.Windows.Forms.TextBox
    Friend WithEvents lblRangeTill As System.Windows.Forms.Label
    Friend WithEvents txtRangeTill As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ManyToFileToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
End Class
