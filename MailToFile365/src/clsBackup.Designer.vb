<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsBackup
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
        Me.gbxBackup = New System.Windows.Forms.GroupBox()
        Me.btnMake = New System.Windows.Forms.Button()
        Me.btnRestore = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.gbxBackup.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbxBackup
        '
        Me.gbxBackup.Controls.Add(Me.btnMake)
        Me.gbxBackup.Controls.Add(Me.btnRestore)
        Me.gbxBackup.Location = New System.Drawing.Point(12, 12)
        Me.gbxBackup.Name = "gbxBackup"
        Me.gbxBackup.Size = New System.Drawing.Size(300, 62)
        Me.gbxBackup.TabIndex = 0
        Me.gbxBackup.TabStop = False
        Me.gbxBackup.Text = "Settings"
        '
        'btnMake
        '
        Me.btnMake.Location = New System.Drawing.Point(15, 22)
        Me.btnMake.Name = "btnMake"
        Me.btnMake.Size = New System.Drawing.Size(130, 25)
        Me.btnMake.TabIndex = 0
        Me.btnMake.Text = "Make backup..."
        Me.btnMake.UseVisualStyleBackColor = True
        '
        'btnRestore
        '
        Me.btnRestore.Location = New System.Drawing.Point(155, 22)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(130, 25)
        Me.btnRestore.TabIndex = 1
        Me.btnRestore.Text = "Restore backup..."
        Me.btnRestore.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(237, 84)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 23)
        Me.btnExit.TabIndex = 1
        Me.btnExit.Text = "Close"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "reg"
        Me.SaveFileDialog1.Filter = "Registration files (*.reg)|*.reg|All files (*.*)|*.*"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Registration files (*.reg)|*.reg|All files (*.*)|*.*"
        '
        'clsBackup
        '
        Me.CancelButton = Me.btnExit
        Me.ClientSize = New System.Drawing.Size(324, 119)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.gbxBackup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "clsBackup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Backup"
        Me.gbxBackup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbxBackup As System.Windows.Forms.GroupBox
    Friend WithEvents btnMake As System.Windows.Forms.Button
    Friend WithEvents btnRestore As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
