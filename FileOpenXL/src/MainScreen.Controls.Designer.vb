Partial Class MainScreen
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
Friend WithEvents AboutFileOpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
Friend WithEvents WebsiteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
Friend WithEvents tscbDirectories As System.Windows.Forms.ToolStripComboBox
Friend WithEvents tsBtnOpenMsgs As System.Windows.Forms.ToolStripButton
Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
Friend WithEvents lblAttachments As System.Windows.Forms.Label
Friend WithEvents tsmiFind As System.Windows.Forms.ToolStripMenuItem
Friend WithEvents tsbtnRefresh As System.Windows.Forms.ToolStripButton
Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
Friend WithEvents FindContextMenuItem As System.Windows.Forms.ToolStripMenuItem
Friend WithEvents RefreshContextMenuItem As System.Windows.Forms.ToolStripMenuItem
Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
Friend WithEvents context2OpenMsgfile As System.Windows.Forms.ToolStripMenuItem
Friend WithEvents context2Info As System.Windows.Forms.ToolStripMenuItem
Friend WithEvents context2OpenFolder As System.Windows.Forms.ToolStripMenuItem
Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
Friend WithEvents OpenFolderContextMenuItem As System.Windows.Forms.ToolStripMenuItem
Friend WithEvents tsmiFindText As System.Windows.Forms.ToolStripMenuItem
Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
Friend WithEvents tscbShortcuts As System.Windows.Forms.ToolStripComboBox
Friend WithEvents tsBtnRefreshShortcuts As System.Windows.Forms.ToolStripButton

    Friend WithEvents tv As System.Windows.Forms.TreeView
    Friend WithEvents tsmiRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsmiEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiMove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents context2EditMove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents context2EditCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents context2EditDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents context2EditRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tscbDir1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tscbDir2 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tscbDir3 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tscbDir4 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents SortColumnDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SubjectDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RcvdSentDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FromToDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ByDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AttDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DateDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DBRefDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MailIDDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents tsStatusLabel As System.Windows.Forms.ToolStripStatusLabel
End Class
