<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InfoForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InfoForm))
        Me.txtFormattedDateTime = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtDBRef = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtVersion = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtInOut = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtAttachments = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtBCC = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtCC = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtTo = New System.Windows.Forms.TextBox()
        Me.txtFrom = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txtFormattedDateTime
        '
        Me.txtFormattedDateTime.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtFormattedDateTime, "txtFormattedDateTime")
        Me.txtFormattedDateTime.Name = "txtFormattedDateTime"
        Me.txtFormattedDateTime.ReadOnly = True
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'txtFile
        '
        Me.txtFile.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtFile, "txtFile")
        Me.txtFile.Name = "txtFile"
        Me.txtFile.ReadOnly = True
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'txtDBRef
        '
        Me.txtDBRef.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtDBRef, "txtDBRef")
        Me.txtDBRef.Name = "txtDBRef"
        Me.txtDBRef.ReadOnly = True
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'txtVersion
        '
        Me.txtVersion.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtVersion, "txtVersion")
        Me.txtVersion.Name = "txtVersion"
        Me.txtVersion.ReadOnly = True
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'txtInOut
        '
        Me.txtInOut.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtInOut, "txtInOut")
        Me.txtInOut.Name = "txtInOut"
        Me.txtInOut.ReadOnly = True
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'txtAttachments
        '
        Me.txtAttachments.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtAttachments, "txtAttachments")
        Me.txtAttachments.Name = "txtAttachments"
        Me.txtAttachments.ReadOnly = True
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'txtBCC
        '
        Me.txtBCC.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtBCC, "txtBCC")
        Me.txtBCC.Name = "txtBCC"
        Me.txtBCC.ReadOnly = True
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'txtCC
        '
        Me.txtCC.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtCC, "txtCC")
        Me.txtCC.Name = "txtCC"
        Me.txtCC.ReadOnly = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'txtTo
        '
        Me.txtTo.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtTo, "txtTo")
        Me.txtTo.Name = "txtTo"
        Me.txtTo.ReadOnly = True
        '
        'txtFrom
        '
        Me.txtFrom.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtFrom, "txtFrom")
        Me.txtFrom.Name = "txtFrom"
        Me.txtFrom.ReadOnly = True
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'txtSubject
        '
        Me.txtSubject.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtSubject, "txtSubject")
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.ReadOnly = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'txtTitle
        '
        Me.txtTitle.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtTitle, "txtTitle")
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.ReadOnly = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'InfoForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtFormattedDateTime)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.txtDBRef)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txtVersion)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtInOut)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtAttachments)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtBCC)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtCC)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtTo)
        Me.Controls.Add(Me.txtFrom)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtSubject)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "InfoForm"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtFormattedDateTime As TextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents txtFile As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents txtDBRef As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents txtVersion As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents txtInOut As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents txtAttachments As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents txtBCC As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents txtCC As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtTo As TextBox
    Friend WithEvents txtFrom As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtSubject As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtTitle As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents btnClose As Button
    Friend WithEvents Label1 As Label
End Class
