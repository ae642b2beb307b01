<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Find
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Find))
        Me.gbxWhat = New System.Windows.Forms.GroupBox()
        Me.cboCondition = New System.Windows.Forms.ComboBox()
        Me.lblCondition = New System.Windows.Forms.Label()
        Me.lblAttachmenNames = New System.Windows.Forms.Label()
        Me.txtAttachmentNames = New System.Windows.Forms.TextBox()
        Me.cboLocation = New System.Windows.Forms.ComboBox()
        Me.lblIn = New System.Windows.Forms.Label()
        Me.txtFind = New System.Windows.Forms.TextBox()
        Me.cboAttachments = New System.Windows.Forms.ComboBox()
        Me.lblAttachments = New System.Windows.Forms.Label()
        Me.gbxWhere = New System.Windows.Forms.GroupBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.txtDirectory = New System.Windows.Forms.TextBox()
        Me.chkSubdirs = New System.Windows.Forms.CheckBox()
        Me.lblDirectory = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnFind = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.chkReread = New System.Windows.Forms.CheckBox()
        Me.gbxHow = New System.Windows.Forms.GroupBox()
        Me.chkExcel = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkAnyAddress = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtBCC = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtCC = New System.Windows.Forms.TextBox()
        Me.lblBy = New System.Windows.Forms.Label()
        Me.txtTo = New System.Windows.Forms.TextBox()
        Me.cboSentRcvd = New System.Windows.Forms.ComboBox()
        Me.txtFrom = New System.Windows.Forms.TextBox()
        Me.lblFromTo = New System.Windows.Forms.Label()
        Me.lblSentRcvd = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkBetween = New System.Windows.Forms.CheckBox()
        Me.dtpTill = New System.Windows.Forms.DateTimePicker()
        Me.lblAnd = New System.Windows.Forms.Label()
        Me.dtpFrom = New System.Windows.Forms.DateTimePicker()
        Me.gbxWhat.SuspendLayout()
        Me.gbxWhere.SuspendLayout()
        Me.gbxHow.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbxWhat
        '
        resources.ApplyResources(Me.gbxWhat, "gbxWhat")
        Me.gbxWhat.Controls.Add(Me.cboCondition)
        Me.gbxWhat.Controls.Add(Me.lblCondition)
        Me.gbxWhat.Controls.Add(Me.lblAttachmenNames)
        Me.gbxWhat.Controls.Add(Me.txtAttachmentNames)
        Me.gbxWhat.Controls.Add(Me.cboLocation)
        Me.gbxWhat.Controls.Add(Me.lblIn)
        Me.gbxWhat.Controls.Add(Me.txtFind)
        Me.gbxWhat.Controls.Add(Me.cboAttachments)
        Me.gbxWhat.Controls.Add(Me.lblAttachments)
        Me.gbxWhat.Name = "gbxWhat"
        Me.gbxWhat.TabStop = False
        '
        'cboCondition
        '
        resources.ApplyResources(Me.cboCondition, "cboCondition")
        Me.cboCondition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCondition.FormattingEnabled = True
        Me.cboCondition.Name = "cboCondition"
        '
        'lblCondition
        '
        resources.ApplyResources(Me.lblCondition, "lblCondition")
        Me.lblCondition.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblCondition.Name = "lblCondition"
        '
        'lblAttachmenNames
        '
        resources.ApplyResources(Me.lblAttachmenNames, "lblAttachmenNames")
        Me.lblAttachmenNames.Name = "lblAttachmenNames"
        '
        'txtAttachmentNames
        '
        resources.ApplyResources(Me.txtAttachmentNames, "txtAttachmentNames")
        Me.txtAttachmentNames.Name = "txtAttachmentNames"
        '
        'cboLocation
        '
        resources.ApplyResources(Me.cboLocation, "cboLocation")
        Me.cboLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLocation.FormattingEnabled = True
        Me.cboLocation.Name = "cboLocation"
        '
        'lblIn
        '
        resources.ApplyResources(Me.lblIn, "lblIn")
        Me.lblIn.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblIn.Name = "lblIn"
        '
        'txtFind
        '
        resources.ApplyResources(Me.txtFind, "txtFind")
        Me.txtFind.Name = "txtFind"
        '
        'cboAttachments
        '
        resources.ApplyResources(Me.cboAttachments, "cboAttachments")
        Me.cboAttachments.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAttachments.FormattingEnabled = True
        Me.cboAttachments.Name = "cboAttachments"
        '
        'lblAttachments
        '
        resources.ApplyResources(Me.lblAttachments, "lblAttachments")
        Me.lblAttachments.Name = "lblAttachments"
        '
        'gbxWhere
        '
        resources.ApplyResources(Me.gbxWhere, "gbxWhere")
        Me.gbxWhere.Controls.Add(Me.btnBrowse)
        Me.gbxWhere.Controls.Add(Me.txtDirectory)
        Me.gbxWhere.Controls.Add(Me.chkSubdirs)
        Me.gbxWhere.Controls.Add(Me.lblDirectory)
        Me.gbxWhere.Name = "gbxWhere"
        Me.gbxWhere.TabStop = False
        '
        'btnBrowse
        '
        resources.ApplyResources(Me.btnBrowse, "btnBrowse")
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'txtDirectory
        '
        resources.ApplyResources(Me.txtDirectory, "txtDirectory")
        Me.txtDirectory.Name = "txtDirectory"
        '
        'chkSubdirs
        '
        resources.ApplyResources(Me.chkSubdirs, "chkSubdirs")
        Me.chkSubdirs.Checked = True
        Me.chkSubdirs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSubdirs.Name = "chkSubdirs"
        Me.chkSubdirs.UseVisualStyleBackColor = True
        '
        'lblDirectory
        '
        resources.ApplyResources(Me.lblDirectory, "lblDirectory")
        Me.lblDirectory.Name = "lblDirectory"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnFind
        '
        resources.ApplyResources(Me.btnFind, "btnFind")
        Me.btnFind.Name = "btnFind"
        Me.btnFind.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        resources.ApplyResources(Me.btnReset, "btnReset")
        Me.btnReset.Name = "btnReset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'chkReread
        '
        resources.ApplyResources(Me.chkReread, "chkReread")
        Me.chkReread.Name = "chkReread"
        Me.chkReread.UseVisualStyleBackColor = True
        '
        'gbxHow
        '
        resources.ApplyResources(Me.gbxHow, "gbxHow")
        Me.gbxHow.Controls.Add(Me.chkExcel)
        Me.gbxHow.Controls.Add(Me.chkReread)
        Me.gbxHow.Name = "gbxHow"
        Me.gbxHow.TabStop = False
        '
        'chkExcel
        '
        resources.ApplyResources(Me.chkExcel, "chkExcel")
        Me.chkExcel.Name = "chkExcel"
        Me.chkExcel.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.chkAnyAddress)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtBCC)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtCC)
        Me.GroupBox1.Controls.Add(Me.lblBy)
        Me.GroupBox1.Controls.Add(Me.txtTo)
        Me.GroupBox1.Controls.Add(Me.cboSentRcvd)
        Me.GroupBox1.Controls.Add(Me.txtFrom)
        Me.GroupBox1.Controls.Add(Me.lblFromTo)
        Me.GroupBox1.Controls.Add(Me.lblSentRcvd)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'chkAnyAddress
        '
        resources.ApplyResources(Me.chkAnyAddress, "chkAnyAddress")
        Me.chkAnyAddress.Name = "chkAnyAddress"
        Me.chkAnyAddress.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'txtBCC
        '
        resources.ApplyResources(Me.txtBCC, "txtBCC")
        Me.txtBCC.Name = "txtBCC"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'txtCC
        '
        resources.ApplyResources(Me.txtCC, "txtCC")
        Me.txtCC.Name = "txtCC"
        '
        'lblBy
        '
        resources.ApplyResources(Me.lblBy, "lblBy")
        Me.lblBy.Name = "lblBy"
        '
        'txtTo
        '
        resources.ApplyResources(Me.txtTo, "txtTo")
        Me.txtTo.Name = "txtTo"
        '
        'cboSentRcvd
        '
        resources.ApplyResources(Me.cboSentRcvd, "cboSentRcvd")
        Me.cboSentRcvd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSentRcvd.FormattingEnabled = True
        Me.cboSentRcvd.Name = "cboSentRcvd"
        '
        'txtFrom
        '
        resources.ApplyResources(Me.txtFrom, "txtFrom")
        Me.txtFrom.Name = "txtFrom"
        '
        'lblFromTo
        '
        resources.ApplyResources(Me.lblFromTo, "lblFromTo")
        Me.lblFromTo.Name = "lblFromTo"
        '
        'lblSentRcvd
        '
        resources.ApplyResources(Me.lblSentRcvd, "lblSentRcvd")
        Me.lblSentRcvd.Name = "lblSentRcvd"
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.chkBetween)
        Me.GroupBox2.Controls.Add(Me.dtpTill)
        Me.GroupBox2.Controls.Add(Me.lblAnd)
        Me.GroupBox2.Controls.Add(Me.dtpFrom)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'chkBetween
        '
        resources.ApplyResources(Me.chkBetween, "chkBetween")
        Me.chkBetween.Name = "chkBetween"
        Me.chkBetween.UseVisualStyleBackColor = True
        '
        'dtpTill
        '
        resources.ApplyResources(Me.dtpTill, "dtpTill")
        Me.dtpTill.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpTill.Name = "dtpTill"
        '
        'lblAnd
        '
        resources.ApplyResources(Me.lblAnd, "lblAnd")
        Me.lblAnd.Name = "lblAnd"
        '
        'dtpFrom
        '
        resources.ApplyResources(Me.dtpFrom, "dtpFrom")
        Me.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFrom.Name = "dtpFrom"
        '
        'Find
        '
        Me.AcceptButton = Me.btnFind
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbxHow)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.gbxWhere)
        Me.Controls.Add(Me.gbxWhat)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Find"
        Me.ShowInTaskbar = False
        Me.gbxWhat.ResumeLayout(False)
        Me.gbxWhat.PerformLayout()
        Me.gbxWhere.ResumeLayout(False)
        Me.gbxWhere.PerformLayout()
        Me.gbxHow.ResumeLayout(False)
        Me.gbxHow.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbxWhat As System.Windows.Forms.GroupBox
    Friend WithEvents cboLocation As System.Windows.Forms.ComboBox
    Friend WithEvents lblIn As System.Windows.Forms.Label
    Friend WithEvents txtFind As System.Windows.Forms.TextBox
    Friend WithEvents cboAttachments As System.Windows.Forms.ComboBox
    Friend WithEvents lblAttachments As System.Windows.Forms.Label
    Friend WithEvents gbxWhere As System.Windows.Forms.GroupBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents txtDirectory As System.Windows.Forms.TextBox
    Friend WithEvents chkSubdirs As System.Windows.Forms.CheckBox
    Friend WithEvents lblDirectory As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents lblAttachmenNames As System.Windows.Forms.Label
    Friend WithEvents txtAttachmentNames As System.Windows.Forms.TextBox
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents cboCondition As System.Windows.Forms.ComboBox
    Friend WithEvents lblCondition As System.Windows.Forms.Label
    Friend WithEvents chkReread As System.Windows.Forms.CheckBox
    Friend WithEvents gbxHow As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblBy As System.Windows.Forms.Label
    Friend WithEvents txtTo As System.Windows.Forms.TextBox
    Friend WithEvents cboSentRcvd As System.Windows.Forms.ComboBox
    Friend WithEvents txtFrom As System.Windows.Forms.TextBox
    Friend WithEvents lblFromTo As System.Windows.Forms.Label
    Friend WithEvents lblSentRcvd As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkBetween As System.Windows.Forms.CheckBox
    Friend WithEvents dtpTill As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblAnd As System.Windows.Forms.Label
    Friend WithEvents dtpFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkExcel As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtBCC As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtCC As System.Windows.Forms.TextBox
    Friend WithEvents chkAnyAddress As System.Windows.Forms.CheckBox
End Class
