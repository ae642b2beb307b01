Partial Class MainScreen
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainScreen))
		Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
		Me.tv = New System.Windows.Forms.TreeView()
		Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
		Me.dgvMsgData = New System.Windows.Forms.DataGridView()
		Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
		Me.lblAttachments = New System.Windows.Forms.Label()
		Me.rtbBody = New System.Windows.Forms.RichTextBox()
		Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
		Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiExit = New System.Windows.Forms.ToolStripMenuItem()
		Me.ActionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiOpen = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiEdit = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiMove = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiCopy = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiDelete = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiRename = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiCopyMails = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiPrint = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiExport = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiFindText = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiRefresh = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmiFind = New System.Windows.Forms.ToolStripMenuItem()
		Me.FindEmailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.FilterDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.WebsiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
		Me.AboutFileOpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.AboutFileOpenXmlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
		Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
		Me.tscbDirectories = New System.Windows.Forms.ToolStripComboBox()
		Me.tsbtnRefresh = New System.Windows.Forms.ToolStripButton()
		Me.tsBtnOpenMsgs = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
		Me.tscbShortcuts = New System.Windows.Forms.ToolStripComboBox()
		Me.tsBtnRefreshShortcuts = New System.Windows.Forms.ToolStripButton()
		Me.tsBtnPrint = New System.Windows.Forms.ToolStripButton()
		Me.tsBtnCopy = New System.Windows.Forms.ToolStripButton()
		Me.tsBtnExcel = New System.Windows.Forms.ToolStripButton()
		Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.context2OpenMsgfile = New System.Windows.Forms.ToolStripMenuItem()
		Me.context2CopyMsgfile = New System.Windows.Forms.ToolStripMenuItem()
		Me.context2OpenFolder = New System.Windows.Forms.ToolStripMenuItem()
		Me.context2CopyPath = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
		Me.context2EditMove = New System.Windows.Forms.ToolStripMenuItem()
		Me.context2EditCopy = New System.Windows.Forms.ToolStripMenuItem()
		Me.context2EditDelete = New System.Windows.Forms.ToolStripMenuItem()
		Me.context2EditRename = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
		Me.context2Info = New System.Windows.Forms.ToolStripMenuItem()
		Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.RefreshContextMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.FindContextMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.OpenFolderContextMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.CopyPathToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.tscbDir1 = New System.Windows.Forms.ToolStripComboBox()
		Me.tscbDir2 = New System.Windows.Forms.ToolStripComboBox()
		Me.tscbDir3 = New System.Windows.Forms.ToolStripComboBox()
		Me.tscbDir4 = New System.Windows.Forms.ToolStripComboBox()
		Me.StatusStrip = New System.Windows.Forms.StatusStrip()
		Me.tsStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
		Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
		CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SplitContainer1.Panel1.SuspendLayout()
		Me.SplitContainer1.Panel2.SuspendLayout()
		Me.SplitContainer1.SuspendLayout()
		CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SplitContainer2.Panel1.SuspendLayout()
		Me.SplitContainer2.Panel2.SuspendLayout()
		Me.SplitContainer2.SuspendLayout()
		CType(Me.dgvMsgData, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SplitContainer3.Panel1.SuspendLayout()
		Me.SplitContainer3.Panel2.SuspendLayout()
		Me.SplitContainer3.SuspendLayout()
		Me.MenuStrip1.SuspendLayout()
		Me.ToolStrip1.SuspendLayout()
		Me.ContextMenuStrip2.SuspendLayout()
		Me.ContextMenuStrip1.SuspendLayout()
		Me.StatusStrip.SuspendLayout()
		Me.SuspendLayout()
		'
		'SplitContainer1
		'
		resources.ApplyResources(Me.SplitContainer1, "SplitContainer1")
		Me.SplitContainer1.Name = "SplitContainer1"
		'
		'SplitContainer1.Panel1
		'
		Me.SplitContainer1.Panel1.Controls.Add(Me.tv)
		'
		'SplitContainer1.Panel2
		'
		Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
		Me.SplitContainer1.TabStop = False
		'
		'tv
		'
		resources.ApplyResources(Me.tv, "tv")
		Me.tv.FullRowSelect = True
		Me.tv.HideSelection = False
		Me.tv.Name = "tv"
		Me.tv.ShowNodeToolTips = True
		'
		'SplitContainer2
		'
		resources.ApplyResources(Me.SplitContainer2, "SplitContainer2")
		Me.SplitContainer2.Name = "SplitContainer2"
		'
		'SplitContainer2.Panel1
		'
		Me.SplitContainer2.Panel1.Controls.Add(Me.dgvMsgData)
		'
		'SplitContainer2.Panel2
		'
		Me.SplitContainer2.Panel2.Controls.Add(Me.SplitContainer3)
		Me.SplitContainer2.TabStop = False
		'
		'dgvMsgData
		'
		Me.dgvMsgData.AllowUserToAddRows = False
		Me.dgvMsgData.AllowUserToDeleteRows = False
		Me.dgvMsgData.AllowUserToOrderColumns = True
		Me.dgvMsgData.AllowUserToResizeRows = False
		resources.ApplyResources(Me.dgvMsgData, "dgvMsgData")
		Me.dgvMsgData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
		Me.dgvMsgData.Name = "dgvMsgData"
		Me.dgvMsgData.ReadOnly = True
		Me.dgvMsgData.RowHeadersVisible = False
		Me.dgvMsgData.RowTemplate.Height = 20
		Me.dgvMsgData.RowTemplate.ReadOnly = True
		Me.dgvMsgData.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
		Me.dgvMsgData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.dgvMsgData.StandardTab = True
		'
		'SplitContainer3
		'
		resources.ApplyResources(Me.SplitContainer3, "SplitContainer3")
		Me.SplitContainer3.Name = "SplitContainer3"
		'
		'SplitContainer3.Panel1
		'
		Me.SplitContainer3.Panel1.Controls.Add(Me.lblAttachments)
		'
		'SplitContainer3.Panel2
		'
		Me.SplitContainer3.Panel2.Controls.Add(Me.rtbBody)
		Me.SplitContainer3.TabStop = False
		'
		'lblAttachments
		'
		resources.ApplyResources(Me.lblAttachments, "lblAttachments")
		Me.lblAttachments.Name = "lblAttachments"
		'
		'rtbBody
		'
		resources.ApplyResources(Me.rtbBody, "rtbBody")
		Me.rtbBody.Name = "rtbBody"
		Me.rtbBody.ReadOnly = True
		'
		'MenuStrip1
		'
		Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ActionsToolStripMenuItem, Me.ToolsToolStripMenuItem})
		resources.ApplyResources(Me.MenuStrip1, "MenuStrip1")
		Me.MenuStrip1.Name = "MenuStrip1"
		'
		'FileToolStripMenuItem
		'
		Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiExit})
		Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
		resources.ApplyResources(Me.FileToolStripMenuItem, "FileToolStripMenuItem")
		'
		'tsmiExit
		'
		Me.tsmiExit.Name = "tsmiExit"
		resources.ApplyResources(Me.tsmiExit, "tsmiExit")
		'
		'ActionsToolStripMenuItem
		'
		Me.ActionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiOpen, Me.tsmiEdit, Me.tsmiCopyMails, Me.tsmiPrint, Me.tsmiExport, Me.tsmiFindText, Me.tsmiRefresh, Me.tsmiFind, Me.FindEmailsToolStripMenuItem, Me.FilterDataToolStripMenuItem})
		Me.ActionsToolStripMenuItem.Name = "ActionsToolStripMenuItem"
		resources.ApplyResources(Me.ActionsToolStripMenuItem, "ActionsToolStripMenuItem")
		'
		'tsmiOpen
		'
		resources.ApplyResources(Me.tsmiOpen, "tsmiOpen")
		Me.tsmiOpen.Name = "tsmiOpen"
		'
		'tsmiEdit
		'
		Me.tsmiEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiMove, Me.tsmiCopy, Me.tsmiDelete, Me.tsmiRename})
		Me.tsmiEdit.Name = "tsmiEdit"
		resources.ApplyResources(Me.tsmiEdit, "tsmiEdit")
		'
		'tsmiMove
		'
		Me.tsmiMove.Name = "tsmiMove"
		resources.ApplyResources(Me.tsmiMove, "tsmiMove")
		'
		'tsmiCopy
		'
		Me.tsmiCopy.Name = "tsmiCopy"
		resources.ApplyResources(Me.tsmiCopy, "tsmiCopy")
		'
		'tsmiDelete
		'
		Me.tsmiDelete.Name = "tsmiDelete"
		resources.ApplyResources(Me.tsmiDelete, "tsmiDelete")
		'
		'tsmiRename
		'
		Me.tsmiRename.Name = "tsmiRename"
		resources.ApplyResources(Me.tsmiRename, "tsmiRename")
		'
		'tsmiCopyMails
		'
		resources.ApplyResources(Me.tsmiCopyMails, "tsmiCopyMails")
		Me.tsmiCopyMails.Name = "tsmiCopyMails"
		'
		'tsmiPrint
		'
		resources.ApplyResources(Me.tsmiPrint, "tsmiPrint")
		Me.tsmiPrint.Name = "tsmiPrint"
		'
		'tsmiExport
		'
		resources.ApplyResources(Me.tsmiExport, "tsmiExport")
		Me.tsmiExport.Name = "tsmiExport"
		'
		'tsmiFindText
		'
		resources.ApplyResources(Me.tsmiFindText, "tsmiFindText")
		Me.tsmiFindText.Name = "tsmiFindText"
		'
		'tsmiRefresh
		'
		Me.tsmiRefresh.Name = "tsmiRefresh"
		resources.ApplyResources(Me.tsmiRefresh, "tsmiRefresh")
		'
		'tsmiFind
		'
		Me.tsmiFind.Name = "tsmiFind"
		resources.ApplyResources(Me.tsmiFind, "tsmiFind")
		'
		'FindEmailsToolStripMenuItem
		'
		Me.FindEmailsToolStripMenuItem.Name = "FindEmailsToolStripMenuItem"
		resources.ApplyResources(Me.FindEmailsToolStripMenuItem, "FindEmailsToolStripMenuItem")
		'
		'FilterDataToolStripMenuItem
		'
		Me.FilterDataToolStripMenuItem.Name = "FilterDataToolStripMenuItem"
		resources.ApplyResources(Me.FilterDataToolStripMenuItem, "FilterDataToolStripMenuItem")
		'
		'ToolsToolStripMenuItem
		'
		Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WebsiteToolStripMenuItem, Me.ToolStripMenuItem1, Me.AboutFileOpenToolStripMenuItem})
		Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
		resources.ApplyResources(Me.ToolsToolStripMenuItem, "ToolsToolStripMenuItem")
		'
		'WebsiteToolStripMenuItem
		'
		Me.WebsiteToolStripMenuItem.Name = "WebsiteToolStripMenuItem"
		resources.ApplyResources(Me.WebsiteToolStripMenuItem, "WebsiteToolStripMenuItem")
		'
		'ToolStripMenuItem1
		'
		Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
		resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
		'
		'AboutFileOpenToolStripMenuItem
		'
		Me.AboutFileOpenToolStripMenuItem.Name = "AboutFileOpenToolStripMenuItem"
		resources.ApplyResources(Me.AboutFileOpenToolStripMenuItem, "AboutFileOpenToolStripMenuItem")
		'
		'ExitToolStripMenuItem
		'
		Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
		resources.ApplyResources(Me.ExitToolStripMenuItem, "ExitToolStripMenuItem")
		'
		'HelpToolStripMenuItem
		'
		Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutFileOpenXmlToolStripMenuItem})
		Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
		resources.ApplyResources(Me.HelpToolStripMenuItem, "HelpToolStripMenuItem")
		'
		'AboutFileOpenXmlToolStripMenuItem
		'
		Me.AboutFileOpenXmlToolStripMenuItem.Name = "AboutFileOpenXmlToolStripMenuItem"
		resources.ApplyResources(Me.AboutFileOpenXmlToolStripMenuItem, "AboutFileOpenXmlToolStripMenuItem")
		'
		'ToolStrip1
		'
		Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.tscbDirectories, Me.tsbtnRefresh, Me.tsBtnOpenMsgs, Me.ToolStripLabel2, Me.tscbShortcuts, Me.tsBtnRefreshShortcuts, Me.tsBtnPrint, Me.tsBtnCopy, Me.tsBtnExcel})
		resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
		Me.ToolStrip1.Name = "ToolStrip1"
		'
		'ToolStripLabel1
		'
		Me.ToolStripLabel1.Name = "ToolStripLabel1"
		resources.ApplyResources(Me.ToolStripLabel1, "ToolStripLabel1")
		'
		'tscbDirectories
		'
		Me.tscbDirectories.DropDownWidth = 400
		Me.tscbDirectories.Name = "tscbDirectories"
		resources.ApplyResources(Me.tscbDirectories, "tscbDirectories")
		'
		'tsbtnRefresh
		'
		Me.tsbtnRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsbtnRefresh.Image = My.Resources.Resources.refresh_icon
		resources.ApplyResources(Me.tsbtnRefresh, "tsbtnRefresh")
		Me.tsbtnRefresh.Name = "tsbtnRefresh"
		'
		'tsBtnOpenMsgs
		'
		Me.tsBtnOpenMsgs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		resources.ApplyResources(Me.tsBtnOpenMsgs, "tsBtnOpenMsgs")
		Me.tsBtnOpenMsgs.Image = My.Resources.Resources.Email_icon
		Me.tsBtnOpenMsgs.Name = "tsBtnOpenMsgs"
		'
		'ToolStripLabel2
		'
		Me.ToolStripLabel2.Name = "ToolStripLabel2"
		resources.ApplyResources(Me.ToolStripLabel2, "ToolStripLabel2")
		'
		'tscbShortcuts
		'
		Me.tscbShortcuts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.tscbShortcuts.Name = "tscbShortcuts"
		resources.ApplyResources(Me.tscbShortcuts, "tscbShortcuts")
		'
		'tsBtnRefreshShortcuts
		'
		Me.tsBtnRefreshShortcuts.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsBtnRefreshShortcuts.Image = My.Resources.Resources.refresh_icon
		resources.ApplyResources(Me.tsBtnRefreshShortcuts, "tsBtnRefreshShortcuts")
		Me.tsBtnRefreshShortcuts.Name = "tsBtnRefreshShortcuts"
		'
		'tsBtnPrint
		'
		Me.tsBtnPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		resources.ApplyResources(Me.tsBtnPrint, "tsBtnPrint")
		Me.tsBtnPrint.Image = My.Resources.Resources.printer
		Me.tsBtnPrint.Name = "tsBtnPrint"
		'
		'tsBtnCopy
		'
		Me.tsBtnCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		resources.ApplyResources(Me.tsBtnCopy, "tsBtnCopy")
		Me.tsBtnCopy.Image = My.Resources.Resources.copy_to_clipboard_icon_8
		Me.tsBtnCopy.Name = "tsBtnCopy"
		'
		'tsBtnExcel
		'
		Me.tsBtnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsBtnExcel.Image = My.Resources.Resources.Excel_2013
		resources.ApplyResources(Me.tsBtnExcel, "tsBtnExcel")
		Me.tsBtnExcel.Name = "tsBtnExcel"
		'
		'ContextMenuStrip2
		'
		Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.context2OpenMsgfile, Me.context2CopyMsgfile, Me.context2OpenFolder, Me.context2CopyPath, Me.ToolStripSeparator1, Me.context2EditMove, Me.context2EditCopy, Me.context2EditDelete, Me.context2EditRename, Me.ToolStripMenuItem2, Me.context2Info})
		Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
		resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
		'
		'context2OpenMsgfile
		'
		Me.context2OpenMsgfile.Name = "context2OpenMsgfile"
		resources.ApplyResources(Me.context2OpenMsgfile, "context2OpenMsgfile")
		'
		'context2CopyMsgfile
		'
		Me.context2CopyMsgfile.Name = "context2CopyMsgfile"
		resources.ApplyResources(Me.context2CopyMsgfile, "context2CopyMsgfile")
		'
		'context2OpenFolder
		'
		Me.context2OpenFolder.Name = "context2OpenFolder"
		resources.ApplyResources(Me.context2OpenFolder, "context2OpenFolder")
		'
		'context2CopyPath
		'
		Me.context2CopyPath.Name = "context2CopyPath"
		resources.ApplyResources(Me.context2CopyPath, "context2CopyPath")
		'
		'ToolStripSeparator1
		'
		Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
		resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
		'
		'context2EditMove
		'
		resources.ApplyResources(Me.context2EditMove, "context2EditMove")
		Me.context2EditMove.Name = "context2EditMove"
		'
		'context2EditCopy
		'
		resources.ApplyResources(Me.context2EditCopy, "context2EditCopy")
		Me.context2EditCopy.Name = "context2EditCopy"
		'
		'context2EditDelete
		'
		resources.ApplyResources(Me.context2EditDelete, "context2EditDelete")
		Me.context2EditDelete.Name = "context2EditDelete"
		'
		'context2EditRename
		'
		resources.ApplyResources(Me.context2EditRename, "context2EditRename")
		Me.context2EditRename.Name = "context2EditRename"
		'
		'ToolStripMenuItem2
		'
		Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
		resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
		'
		'context2Info
		'
		Me.context2Info.Name = "context2Info"
		resources.ApplyResources(Me.context2Info, "context2Info")
		'
		'ContextMenuStrip1
		'
		Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshContextMenuItem, Me.FindContextMenuItem, Me.OpenFolderContextMenuItem, Me.CopyPathToolStripMenuItem})
		Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
		resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
		'
		'RefreshContextMenuItem
		'
		resources.ApplyResources(Me.RefreshContextMenuItem, "RefreshContextMenuItem")
		Me.RefreshContextMenuItem.Name = "RefreshContextMenuItem"
		'
		'FindContextMenuItem
		'
		Me.FindContextMenuItem.Name = "FindContextMenuItem"
		resources.ApplyResources(Me.FindContextMenuItem, "FindContextMenuItem")
		'
		'OpenFolderContextMenuItem
		'
		Me.OpenFolderContextMenuItem.Name = "OpenFolderContextMenuItem"
		resources.ApplyResources(Me.OpenFolderContextMenuItem, "OpenFolderContextMenuItem")
		'
		'CopyPathToolStripMenuItem
		'
		Me.CopyPathToolStripMenuItem.Name = "CopyPathToolStripMenuItem"
		resources.ApplyResources(Me.CopyPathToolStripMenuItem, "CopyPathToolStripMenuItem")
		'
		'tscbDir1
		'
		Me.tscbDir1.Name = "tscbDir1"
		resources.ApplyResources(Me.tscbDir1, "tscbDir1")
		'
		'tscbDir2
		'
		Me.tscbDir2.Name = "tscbDir2"
		resources.ApplyResources(Me.tscbDir2, "tscbDir2")
		'
		'tscbDir3
		'
		Me.tscbDir3.Name = "tscbDir3"
		resources.ApplyResources(Me.tscbDir3, "tscbDir3")
		'
		'tscbDir4
		'
		Me.tscbDir4.Name = "tscbDir4"
		resources.ApplyResources(Me.tscbDir4, "tscbDir4")
		'
		'StatusStrip
		'
		Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsStatusLabel})
		Me.StatusStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
		resources.ApplyResources(Me.StatusStrip, "StatusStrip")
		Me.StatusStrip.Name = "StatusStrip"
		'
		'tsStatusLabel
		'
		Me.tsStatusLabel.Name = "tsStatusLabel"
		resources.ApplyResources(Me.tsStatusLabel, "tsStatusLabel")
		'
		'OpenFileDialog1
		'
		Me.OpenFileDialog1.FileName = "OpenFileDialog1"
		'
		'MainScreen
		'
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.SplitContainer1)
		Me.Controls.Add(Me.StatusStrip)
		Me.Controls.Add(Me.ToolStrip1)
		Me.Controls.Add(Me.MenuStrip1)
		Me.MainMenuStrip = Me.MenuStrip1
		Me.Name = "MainScreen"
		Me.SplitContainer1.Panel1.ResumeLayout(False)
		Me.SplitContainer1.Panel2.ResumeLayout(False)
		CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.SplitContainer1.ResumeLayout(False)
		Me.SplitContainer2.Panel1.ResumeLayout(False)
		Me.SplitContainer2.Panel2.ResumeLayout(False)
		CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
		Me.SplitContainer2.ResumeLayout(False)
		CType(Me.dgvMsgData, System.ComponentModel.ISupportInitialize).EndInit()
		Me.SplitContainer3.Panel1.ResumeLayout(False)
		Me.SplitContainer3.Panel1.PerformLayout()
		Me.SplitContainer3.Panel2.ResumeLayout(False)
		CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
		Me.SplitContainer3.ResumeLayout(False)
		Me.MenuStrip1.ResumeLayout(False)
		Me.MenuStrip1.PerformLayout()
		Me.ToolStrip1.ResumeLayout(False)
		Me.ToolStrip1.PerformLayout()
		Me.ContextMenuStrip2.ResumeLayout(False)
		Me.ContextMenuStrip1.ResumeLayout(False)
		Me.StatusStrip.ResumeLayout(False)
		Me.StatusStrip.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents dgvMsgData As DataGridView
    Friend WithEvents FileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents tsmiExit As ToolStripMenuItem
    Friend WithEvents ActionsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents tsmiOpen As ToolStripMenuItem
End Class
