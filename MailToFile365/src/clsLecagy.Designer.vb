<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsLecagy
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
        Me.lblWindowsFolder = New System.Windows.Forms.Label()
        Me.txtWindowsFolder = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.chkSubdirs = New System.Windows.Forms.CheckBox()
        Me.chkFast = New System.Windows.Forms.CheckBox()
        Me.chkFiles = New System.Windows.Forms.CheckBox()
        Me.chkAttachments = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.LegacyToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.SuspendLayout()
        '
        'lblWindowsFolder
        '
        Me.lblWindowsFolder.AutoSize = True
        Me.lblWindowsFolder.Location = New System.Drawing.Point(12, 12)
        Me.lblWindowsFolder.Name = "lblWindowsFolder"
        Me.lblWindowsFolder.TabIndex = 0
        Me.lblWindowsFolder.Text = "Windows folder:"
        '
        'txtWindowsFolder
        '
        Me.txtWindowsFolder.Location = New System.Drawing.Point(12, 31)
        Me.txtWindowsFolder.Name = "txtWindowsFolder"
        Me.txtWindowsFolder.Size = New System.Drawing.Size(340, 20)
        Me.txtWindowsFolder.TabIndex = 1
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(358, 29)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(110, 23)
        Me.btnBrowse.TabIndex = 2
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'chkSubdirs
        '
        Me.chkSubdirs.AutoSize = True
        Me.chkSubdirs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSubdirs.Checked = True
        Me.chkSubdirs.Location = New System.Drawing.Point(12, 64)
        Me.chkSubdirs.Name = "chkSubdirs"
        Me.chkSubdirs.TabIndex = 3
        Me.chkSubdirs.Text = "Include subfolders"
        Me.chkSubdirs.UseVisualStyleBackColor = True
        '
        'chkFast
        '
        Me.chkFast.AutoSize = True
        Me.chkFast.Location = New System.Drawing.Point(12, 88)
        Me.chkFast.Name = "chkFast"
        Me.chkFast.TabIndex = 4
        Me.chkFast.Text = "Fast"
        Me.chkFast.UseVisualStyleBackColor = True
        '
        'chkFiles
        '
        Me.chkFiles.AutoSize = True
        Me.chkFiles.Location = New System.Drawing.Point(12, 112)
        Me.chkFiles.Name = "chkFiles"
        Me.chkFiles.TabIndex = 5
        Me.chkFiles.Text = "Files"
        Me.chkFiles.UseVisualStyleBackColor = True
        '
        'chkAttachments
        '
        Me.chkAttachments.AutoSize = True
        Me.chkAttachments.Location = New System.Drawing.Point(12, 136)
        Me.chkAttachments.Name = "chkAttachments"
        Me.chkAttachments.TabIndex = 6
        Me.chkAttachments.Text = "Save attachments"
        Me.chkAttachments.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(312, 172)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 7
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(393, 172)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'clsLecagy
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(480, 207)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.chkAttachments)
        Me.Controls.Add(Me.chkFiles)
        Me.Controls.Add(Me.chkFast)
        Me.Controls.Add(Me.chkSubdirs)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtWindowsFolder)
        Me.Controls.Add(Me.lblWindowsFolder)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "clsLecagy"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Legacy"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblWindowsFolder As System.Windows.Forms.Label
    Friend WithEvents txtWindowsFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents chkSubdirs As System.Windows.Forms.CheckBox
    Friend WithEvents chkFast As System.Windows.Forms.CheckBox
    Friend WithEvents chkFiles As System.Windows.Forms.CheckBox
    Friend WithEvents chkAttachments As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents LegacyToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
End Class
