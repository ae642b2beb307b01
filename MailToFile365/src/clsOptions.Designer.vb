<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(clsOptions))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.gbxOLSettings = New System.Windows.Forms.GroupBox()
        Me.cboLanguage = New System.Windows.Forms.ComboBox()
        Me.cboInitialSelection = New System.Windows.Forms.ComboBox()
        Me.cboSaveInOL = New System.Windows.Forms.ComboBox()
        Me.cboActionOnSend = New System.Windows.Forms.ComboBox()
        Me.cboSaveScreen = New System.Windows.Forms.ComboBox()
        Me.lblInitialSelection = New System.Windows.Forms.Label()
        Me.lblSaveInOL = New System.Windows.Forms.Label()
        Me.lblActionOnSend = New System.Windows.Forms.Label()
        Me.lblSaveScreen = New System.Windows.Forms.Label()
        Me.gbxSaveSettings = New System.Windows.Forms.GroupBox()
        Me.txtDatePrefix = New System.Windows.Forms.TextBox()
        Me.cboRenameAttachments = New System.Windows.Forms.ComboBox()
        Me.lblRenameAttachments = New System.Windows.Forms.Label()
        Me.cboAttachSeparate = New System.Windows.Forms.ComboBox()
        Me.cboJolietStorage = New System.Windows.Forms.ComboBox()
        Me.cboDateFirst = New System.Windows.Forms.ComboBox()
        Me.lblAttachSeparate = New System.Windows.Forms.Label()
        Me.lblJolietStorage = New System.Windows.Forms.Label()
        Me.lblDatePrefix = New System.Windows.Forms.Label()
        Me.lblDateFirst = New System.Windows.Forms.Label()
        Me.gbxSaveLocations = New System.Windows.Forms.GroupBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.cboDirs = New System.Windows.Forms.ComboBox()
        Me.lblSaveLocation = New System.Windows.Forms.Label()
        Me.OptionsToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.gbxOLSettings.SuspendLayout()
        Me.gbxSaveSettings.SuspendLayout()
        Me.gbxSaveLocations.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'gbxOLSettings
        '
        Me.gbxOLSettings.Controls.Add(Me.cboLanguage)
        Me.gbxOLSettings.Controls.Add(Me.cboInitialSelection)
        Me.gbxOLSettings.Controls.Add(Me.cboSaveInOL)
        Me.gbxOLSettings.Controls.Add(Me.cboActionOnSend)
        Me.gbxOLSettings.Controls.Add(Me.cboSaveScreen)
        Me.gbxOLSettings.Controls.Add(Me.lblInitialSelection)
        Me.gbxOLSettings.Controls.Add(Me.lblSaveInOL)
        Me.gbxOLSettings.Controls.Add(Me.lblActionOnSend)
        Me.gbxOLSettings.Controls.Add(Me.lblSaveScreen)
        resources.ApplyResources(Me.gbxOLSettings, "gbxOLSettings")
        Me.gbxOLSettings.Name = "gbxOLSettings"
        Me.gbxOLSettings.TabStop = False
        '
        'cboLanguage
        '
        Me.cboLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLanguage.FormattingEnabled = True
        resources.ApplyResources(Me.cboLanguage, "cboLanguage")
        Me.cboLanguage.Name = "cboLanguage"
        '
        'cboInitialSelection
        '
        Me.cboInitialSelection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInitialSelection.FormattingEnabled = True
        resources.ApplyResources(Me.cboInitialSelection, "cboInitialSelection")
        Me.cboInitialSelection.Name = "cboInitialSelection"
        '
        'cboSaveInOL
        '
        Me.cboSaveInOL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSaveInOL.FormattingEnabled = True
        resources.ApplyResources(Me.cboSaveInOL, "cboSaveInOL")
        Me.cboSaveInOL.Name = "cboSaveInOL"
        '
        'cboActionOnSend
        '
        Me.cboActionOnSend.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboActionOnSend.FormattingEnabled = True
        resources.ApplyResources(Me.cboActionOnSend, "cboActionOnSend")
        Me.cboActionOnSend.Name = "cboActionOnSend"
        '
        'cboSaveScreen
        '
        Me.cboSaveScreen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSaveScreen.FormattingEnabled = True
        resources.ApplyResources(Me.cboSaveScreen, "cboSaveScreen")
        Me.cboSaveScreen.Name = "cboSaveScreen"
        '
        'lblInitialSelection
        '
        resources.ApplyResources(Me.lblInitialSelection, "lblInitialSelection")
        Me.lblInitialSelection.Name = "lblInitialSelection"
        '
        'lblSaveInOL
        '
        resources.ApplyResources(Me.lblSaveInOL, "lblSaveInOL")
        Me.lblSaveInOL.Name = "lblSaveInOL"
        '
        'lblActionOnSend
        '
        resources.ApplyResources(Me.lblActionOnSend, "lblActionOnSend")
        Me.lblActionOnSend.Name = "lblActionOnSend"
        '
        'lblSaveScreen
        '
        resources.ApplyResources(Me.lblSaveScreen, "lblSaveScreen")
        Me.lblSaveScreen.Name = "lblSaveScreen"
        '
        'gbxSaveSettings
        '
        Me.gbxSaveSettings.Controls.Add(Me.txtDatePrefix)
        Me.gbxSaveSettings.Controls.Add(Me.cboRenameAttachments)
        Me.gbxSaveSettings.Controls.Add(Me.lblRenameAttachments)
        Me.gbxSaveSettings.Controls.Add(Me.cboAttachSeparate)
        Me.gbxSaveSettings.Controls.Add(Me.cboJolietStorage)
        Me.gbxSaveSettings.Controls.Add(Me.cboDateFirst)
        Me.gbxSaveSettings.Controls.Add(Me.lblAttachSeparate)
        Me.gbxSaveSettings.Controls.Add(Me.lblJolietStorage)
        Me.gbxSaveSettings.Controls.Add(Me.lblDatePrefix)
        Me.gbxSaveSettings.Controls.Add(Me.lblDateFirst)
        resources.ApplyResources(Me.gbxSaveSettings, "gbxSaveSettings")
        Me.gbxSaveSettings.Name = "gbxSaveSettings"
        Me.gbxSaveSettings.TabStop = False
        '
        'txtDatePrefix
        '
        resources.ApplyResources(Me.txtDatePrefix, "txtDatePrefix")
        Me.txtDatePrefix.Name = "txtDatePrefix"
        '
        'cboRenameAttachments
        '
        Me.cboRenameAttachments.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRenameAttachments.FormattingEnabled = True
        resources.ApplyResources(Me.cboRenameAttachments, "cboRenameAttachments")
        Me.cboRenameAttachments.Name = "cboRenameAttachments"
        '
        'lblRenameAttachments
        '
        resources.ApplyResources(Me.lblRenameAttachments, "lblRenameAttachments")
        Me.lblRenameAttachments.Name = "lblRenameAttachments"
        '
        'cboAttachSeparate
        '
        Me.cboAttachSeparate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAttachSeparate.FormattingEnabled = True
        resources.ApplyResources(Me.cboAttachSeparate, "cboAttachSeparate")
        Me.cboAttachSeparate.Name = "cboAttachSeparate"
        '
        'cboJolietStorage
        '
        Me.cboJolietStorage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboJolietStorage.FormattingEnabled = True
        resources.ApplyResources(Me.cboJolietStorage, "cboJolietStorage")
        Me.cboJolietStorage.Name = "cboJolietStorage"
        '
        'cboDateFirst
        '
        Me.cboDateFirst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDateFirst.FormattingEnabled = True
        resources.ApplyResources(Me.cboDateFirst, "cboDateFirst")
        Me.cboDateFirst.Name = "cboDateFirst"
        '
        'lblAttachSeparate
        '
        resources.ApplyResources(Me.lblAttachSeparate, "lblAttachSeparate")
        Me.lblAttachSeparate.Name = "lblAttachSeparate"
        '
        'lblJolietStorage
        '
        resources.ApplyResources(Me.lblJolietStorage, "lblJolietStorage")
        Me.lblJolietStorage.Name = "lblJolietStorage"
        '
        'lblDatePrefix
        '
        resources.ApplyResources(Me.lblDatePrefix, "lblDatePrefix")
        Me.lblDatePrefix.Name = "lblDatePrefix"
        Me.lblDatePrefix.Tag = ""
        '
        'lblDateFirst
        '
        resources.ApplyResources(Me.lblDateFirst, "lblDateFirst")
        Me.lblDateFirst.Name = "lblDateFirst"
        '
        'gbxSaveLocations
        '
        Me.gbxSaveLocations.Controls.Add(Me.btnBrowse)
        Me.gbxSaveLocations.Controls.Add(Me.txtPath)
        Me.gbxSaveLocations.Controls.Add(Me.cboDirs)
        Me.gbxSaveLocations.Controls.Add(Me.lblSaveLocation)
        resources.ApplyResources(Me.gbxSaveLocations, "gbxSaveLocations")
        Me.gbxSaveLocations.Name = "gbxSaveLocations"
        Me.gbxSaveLocations.TabStop = False
        '
        'btnBrowse
        '
        resources.ApplyResources(Me.btnBrowse, "btnBrowse")
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'txtPath
        '
        resources.ApplyResources(Me.txtPath, "txtPath")
        Me.txtPath.Name = "txtPath"
        '
        'cboDirs
        '
        Me.cboDirs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDirs.FormattingEnabled = True
        resources.ApplyResources(Me.cboDirs, "cboDirs")
        Me.cboDirs.Name = "cboDirs"
        '
        'lblSaveLocation
        '
        resources.ApplyResources(Me.lblSaveLocation, "lblSaveLocation")
        Me.lblSaveLocation.Name = "lblSaveLocation"
        '
        'clsOptions
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.gbxSaveLocations)
        Me.Controls.Add(Me.gbxSaveSettings)
        Me.Controls.Add(Me.gbxOLSettings)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "clsOptions"
        Me.ShowInTaskbar = False
        Me.gbxOLSettings.ResumeLayout(False)
        Me.gbxOLSettings.PerformLayout()
        Me.gbxSaveSettings.ResumeLayout(False)
        Me.gbxSaveSettings.PerformLayout()
        Me.gbxSaveLocations.ResumeLayout(False)
        Me.gbxSaveLocations.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents gbxOLSettings As System.Windows.Forms.GroupBox
    Friend WithEvents gbxSaveSettings As System.Windows.Forms.GroupBox
    Friend WithEvents gbxSaveLocations As System.Windows.Forms.GroupBox
    Friend WithEvents lblInitialSelection As System.Windows.Forms.Label
    Friend WithEvents lblSaveInOL As System.Windows.Forms.Label
    Friend WithEvents lblActionOnSend As System.Windows.Forms.Label
    Friend WithEvents lblSaveScreen As System.Windows.Forms.Label
    Friend WithEvents cboLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents cboInitialSelection As System.Windows.Forms.ComboBox
    Friend WithEvents cboSaveInOL As System.Windows.Forms.ComboBox
    Friend WithEvents cboActionOnSend As System.Windows.Forms.ComboBox
    Friend WithEvents cboSaveScreen As System.Windows.Forms.ComboBox
    Friend WithEvents txtDatePrefix As System.Windows.Forms.TextBox
    Friend WithEvents cboRenameAttachments As System.Windows.Forms.ComboBox
    Friend WithEvents lblRenameAttachments As System.Windows.Forms.Label
    Friend WithEvents cboAttachSeparate As System.Windows.Forms.ComboBox
    Friend WithEvents cboJolietStorage As System.Windows.Forms.ComboBox
    Friend WithEvents cboDateFirst As System.Windows.Forms.ComboBox
    Friend WithEvents lblAttachSeparate As System.Windows.Forms.Label
    Friend WithEvents lblJolietStorage As System.Windows.Forms.Label
    Friend WithEvents lblDatePrefix As System.Windows.Forms.Label
    Friend WithEvents lblDateFirst As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents cboDirs As System.Windows.Forms.ComboBox
    Friend WithEvents lblSaveLocation As System.Windows.Forms.Label
    Friend WithEvents OptionsToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
End Class
