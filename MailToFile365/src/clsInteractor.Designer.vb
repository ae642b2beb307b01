<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class clsInteractor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(clsInteractor))
        Me.grpFolders = New System.Windows.Forms.GroupBox()
        Me.grpLine = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.cboFavsSub2 = New System.Windows.Forms.ComboBox()
        Me.cboFavsSub1 = New System.Windows.Forms.ComboBox()
        Me.cboFavsFolder = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cboDir2Sub2 = New System.Windows.Forms.ComboBox()
        Me.cboDir2Sub1 = New System.Windows.Forms.ComboBox()
        Me.cboDir2Folder = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cboDir1Sub2 = New System.Windows.Forms.ComboBox()
        Me.cboDir1Sub1 = New System.Windows.Forms.ComboBox()
        Me.cboDir1Folder = New System.Windows.Forms.ComboBox()
        Me.rdbPrevious = New System.Windows.Forms.RadioButton()
        Me.rdbDirectory3 = New System.Windows.Forms.RadioButton()
        Me.rdbFavorites = New System.Windows.Forms.RadioButton()
        Me.rdbDirectory2 = New System.Windows.Forms.RadioButton()
        Me.rdbDirectory1 = New System.Windows.Forms.RadioButton()
        Me.grpSave = New System.Windows.Forms.GroupBox()
        Me.btnShortcut = New System.Windows.Forms.Button()
        Me.pbxLine = New System.Windows.Forms.PictureBox()
        Me.txtNameParent = New System.Windows.Forms.TextBox()
        Me.chkNameParent = New System.Windows.Forms.CheckBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.chkName = New System.Windows.Forms.CheckBox()
        Me.btnSaveAttDirParent = New System.Windows.Forms.Button()
        Me.btnSaveAttDir = New System.Windows.Forms.Button()
        Me.chkSubjectParent = New System.Windows.Forms.CheckBox()
        Me.chkPrintMailParent = New System.Windows.Forms.CheckBox()
        Me.chkSaveAttParent = New System.Windows.Forms.CheckBox()
        Me.chkSaveInOLParent = New System.Windows.Forms.CheckBox()
        Me.txtSubjectParent = New System.Windows.Forms.TextBox()
        Me.chkSubject = New System.Windows.Forms.CheckBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnDontSave = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.chkPrintMail = New System.Windows.Forms.CheckBox()
        Me.chkSaveAtt = New System.Windows.Forms.CheckBox()
        Me.chkSaveInOL = New System.Windows.Forms.CheckBox()
        Me.cboSaveIn = New System.Windows.Forms.ComboBox()
        Me.lblSubject = New System.Windows.Forms.Label()
        Me.btnSaveInBrowse = New System.Windows.Forms.Button()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.lblSaveIn = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.InteractorTooltips = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpFolders.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.grpSave.SuspendLayout()
        CType(Me.pbxLine, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpFolders
        '
        Me.grpFolders.Controls.Add(Me.grpLine)
        Me.grpFolders.Controls.Add(Me.GroupBox4)
        Me.grpFolders.Controls.Add(Me.GroupBox3)
        Me.grpFolders.Controls.Add(Me.GroupBox2)
        Me.grpFolders.Controls.Add(Me.rdbPrevious)
        Me.grpFolders.Controls.Add(Me.rdbDirectory3)
        Me.grpFolders.Controls.Add(Me.rdbFavorites)
        Me.grpFolders.Controls.Add(Me.rdbDirectory2)
        Me.grpFolders.Controls.Add(Me.rdbDirectory1)
        Me.grpFolders.Location = New System.Drawing.Point(5, 2)
        Me.grpFolders.Name = "grpFolders"
        Me.grpFolders.Size = New System.Drawing.Size(648, 311)
        Me.grpFolders.TabIndex = 0
        Me.grpFolders.TabStop = False
        '
        'grpLine
        '
        Me.grpLine.Location = New System.Drawing.Point(0, 143)
        Me.grpLine.Name = "grpLine"
        Me.grpLine.Size = New System.Drawing.Size(648, 21)
        Me.grpLine.TabIndex = 8
        Me.grpLine.TabStop = False
        Me.grpLine.Visible = False
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.cboFavsSub2)
        Me.GroupBox4.Controls.Add(Me.cboFavsSub1)
        Me.GroupBox4.Controls.Add(Me.cboFavsFolder)
        Me.GroupBox4.Location = New System.Drawing.Point(10, 189)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(627, 45)
        Me.GroupBox4.TabIndex = 5
        Me.GroupBox4.TabStop = False
        '
        'cboFavsSub2
        '
        Me.cboFavsSub2.Enabled = False
        Me.cboFavsSub2.FormattingEnabled = True
        Me.cboFavsSub2.Location = New System.Drawing.Point(418, 15)
        Me.cboFavsSub2.Name = "cboFavsSub2"
        Me.cboFavsSub2.Size = New System.Drawing.Size(200, 21)
        Me.cboFavsSub2.TabIndex = 2
        '
        'cboFavsSub1
        '
        Me.cboFavsSub1.Enabled = False
        Me.cboFavsSub1.FormattingEnabled = True
        Me.cboFavsSub1.Location = New System.Drawing.Point(212, 15)
        Me.cboFavsSub1.Name = "cboFavsSub1"
        Me.cboFavsSub1.Size = New System.Drawing.Size(200, 21)
        Me.cboFavsSub1.TabIndex = 1
        '
        'cboFavsFolder
        '
        Me.cboFavsFolder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFavsFolder.Enabled = False
        Me.cboFavsFolder.FormattingEnabled = True
        Me.cboFavsFolder.Location = New System.Drawing.Point(6, 15)
        Me.cboFavsFolder.Name = "cboFavsFolder"
        Me.cboFavsFolder.Size = New System.Drawing.Size(200, 21)
        Me.cboFavsFolder.Sorted = True
        Me.cboFavsFolder.TabIndex = 0
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cboDir2Sub2)
        Me.GroupBox3.Controls.Add(Me.cboDir2Sub1)
        Me.GroupBox3.Controls.Add(Me.cboDir2Folder)
        Me.GroupBox3.Location = New System.Drawing.Point(10, 111)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(627, 45)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        '
        'cboDir2Sub2
        '
        Me.cboDir2Sub2.Enabled = False
        Me.cboDir2Sub2.FormattingEnabled = True
        Me.cboDir2Sub2.Location = New System.Drawing.Point(418, 15)
        Me.cboDir2Sub2.Name = "cboDir2Sub2"
        Me.cboDir2Sub2.Size = New System.Drawing.Size(200, 21)
        Me.cboDir2Sub2.TabIndex = 2
        '
        'cboDir2Sub1
        '
        Me.cboDir2Sub1.Enabled = False
        Me.cboDir2Sub1.FormattingEnabled = True
        Me.cboDir2Sub1.Location = New System.Drawing.Point(212, 15)
        Me.cboDir2Sub1.Name = "cboDir2Sub1"
        Me.cboDir2Sub1.Size = New System.Drawing.Size(200, 21)
        Me.cboDir2Sub1.TabIndex = 1
        '
        'cboDir2Folder
        '
        Me.cboDir2Folder.Enabled = False
        Me.cboDir2Folder.FormattingEnabled = True
        Me.cboDir2Folder.Location = New System.Drawing.Point(6, 15)
        Me.cboDir2Folder.Name = "cboDir2Folder"
        Me.cboDir2Folder.Size = New System.Drawing.Size(200, 21)
        Me.cboDir2Folder.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cboDir1Sub2)
        Me.GroupBox2.Controls.Add(Me.cboDir1Sub1)
        Me.GroupBox2.Controls.Add(Me.cboDir1Folder)
        Me.GroupBox2.Location = New System.Drawing.Point(10, 33)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(627, 45)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        '
        'cboDir1Sub2
        '
        Me.cboDir1Sub2.Enabled = False
        Me.cboDir1Sub2.FormattingEnabled = True
        Me.cboDir1Sub2.Location = New System.Drawing.Point(418, 15)
        Me.cboDir1Sub2.Name = "cboDir1Sub2"
        Me.cboDir1Sub2.Size = New System.Drawing.Size(200, 21)
        Me.cboDir1Sub2.TabIndex = 2
        '
        'cboDir1Sub1
        '
        Me.cboDir1Sub1.Enabled = False
        Me.cboDir1Sub1.FormattingEnabled = True
        Me.cboDir1Sub1.Location = New System.Drawing.Point(212, 15)
        Me.cboDir1Sub1.Name = "cboDir1Sub1"
        Me.cboDir1Sub1.Size = New System.Drawing.Size(200, 21)
        Me.cboDir1Sub1.TabIndex = 1
        '
        'cboDir1Folder
        '
        Me.cboDir1Folder.Enabled = False
        Me.cboDir1Folder.FormattingEnabled = True
        Me.cboDir1Folder.Location = New System.Drawing.Point(6, 15)
        Me.cboDir1Folder.Name = "cboDir1Folder"
        Me.cboDir1Folder.Size = New System.Drawing.Size(200, 21)
        Me.cboDir1Folder.TabIndex = 0
        '
        'rdbPrevious
        '
        Me.rdbPrevious.AutoSize = True
        Me.rdbPrevious.Location = New System.Drawing.Point(10, 283)
        Me.rdbPrevious.Name = "rdbPrevious"
        Me.rdbPrevious.Size = New System.Drawing.Size(90, 17)
        Me.rdbPrevious.TabIndex = 7
        Me.rdbPrevious.Text = "RadioButton5"
        Me.rdbPrevious.UseVisualStyleBackColor = True
        '
        'rdbDirectory3
        '
        Me.rdbDirectory3.AutoSize = True
        Me.rdbDirectory3.Location = New System.Drawing.Point(10, 249)
        Me.rdbDirectory3.Name = "rdbDirectory3"
        Me.rdbDirectory3.Size = New System.Drawing.Size(90, 17)
        Me.rdbDirectory3.TabIndex = 6
        Me.rdbDirectory3.Text = "RadioButton4"
        Me.rdbDirectory3.UseVisualStyleBackColor = True
        '
        'rdbFavorites
        '
        Me.rdbFavorites.AutoSize = True
        Me.rdbFavorites.Location = New System.Drawing.Point(10, 171)
        Me.rdbFavorites.Name = "rdbFavorites"
        Me.rdbFavorites.Size = New System.Drawing.Size(90, 17)
        Me.rdbFavorites.TabIndex = 4
        Me.rdbFavorites.Text = "RadioButton3"
        Me.rdbFavorites.UseVisualStyleBackColor = True
        '
        'rdbDirectory2
        '
        Me.rdbDirectory2.AutoSize = True
        Me.rdbDirectory2.Location = New System.Drawing.Point(10, 93)
        Me.rdbDirectory2.Name = "rdbDirectory2"
        Me.rdbDirectory2.Size = New System.Drawing.Size(90, 17)
        Me.rdbDirectory2.TabIndex = 2
        Me.rdbDirectory2.Text = "RadioButton2"
        Me.rdbDirectory2.UseVisualStyleBackColor = True
        '
        'rdbDirectory1
        '
        Me.rdbDirectory1.AutoSize = True
        Me.rdbDirectory1.Location = New System.Drawing.Point(10, 15)
        Me.rdbDirectory1.Name = "rdbDirectory1"
        Me.rdbDirectory1.Size = New System.Drawing.Size(90, 17)
        Me.rdbDirectory1.TabIndex = 0
        Me.rdbDirectory1.Text = "RadioButton1"
        Me.rdbDirectory1.UseVisualStyleBackColor = True
        '
        'grpSave
        '
        Me.grpSave.Controls.Add(Me.btnShortcut)
        Me.grpSave.Controls.Add(Me.pbxLine)
        Me.grpSave.Controls.Add(Me.txtNameParent)
        Me.grpSave.Controls.Add(Me.chkNameParent)
        Me.grpSave.Controls.Add(Me.txtName)
        Me.grpSave.Controls.Add(Me.chkName)
        Me.grpSave.Controls.Add(Me.btnSaveAttDirParent)
        Me.grpSave.Controls.Add(Me.btnSaveAttDir)
        Me.grpSave.Controls.Add(Me.chkSubjectParent)
        Me.grpSave.Controls.Add(Me.chkPrintMailParent)
        Me.grpSave.Controls.Add(Me.chkSaveAttParent)
        Me.grpSave.Controls.Add(Me.chkSaveInOLParent)
        Me.grpSave.Controls.Add(Me.txtSubjectParent)
        Me.grpSave.Controls.Add(Me.chkSubject)
        Me.grpSave.Controls.Add(Me.btnCancel)
        Me.grpSave.Controls.Add(Me.btnDontSave)
        Me.grpSave.Controls.Add(Me.btnSave)
        Me.grpSave.Controls.Add(Me.chkPrintMail)
        Me.grpSave.Controls.Add(Me.chkSaveAtt)
        Me.grpSave.Controls.Add(Me.chkSaveInOL)
        Me.grpSave.Controls.Add(Me.cboSaveIn)
        Me.grpSave.Controls.Add(Me.lblSubject)
        Me.grpSave.Controls.Add(Me.btnSaveInBrowse)
        Me.grpSave.Controls.Add(Me.txtSubject)
        Me.grpSave.Controls.Add(Me.lblSaveIn)
        Me.grpSave.Location = New System.Drawing.Point(5, 321)
        Me.grpSave.Name = "grpSave"
        Me.grpSave.Size = New System.Drawing.Size(648, 242)
        Me.grpSave.TabIndex = 1
        Me.grpSave.TabStop = False
        '
        'btnShortcut
        '
        Me.btnShortcut.BackgroundImage = My.Resources.ShortcutsFolder
        Me.btnShortcut.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnShortcut.Location = New System.Drawing.Point(605, 27)
        Me.btnShortcut.Name = "btnShortcut"
        Me.btnShortcut.Size = New System.Drawing.Size(32, 32)
        Me.btnShortcut.TabIndex = 3
        Me.btnShortcut.UseVisualStyleBackColor = True
        '
        'pbxLine
        '
        Me.pbxLine.Location = New System.Drawing.Point(328, 62)
        Me.pbxLine.Name = "pbxLine"
        Me.pbxLine.Size = New System.Drawing.Size(1, 130)
        Me.pbxLine.TabIndex = 29
        Me.pbxLine.TabStop = False
        Me.pbxLine.Visible = False
        '
        'txtNameParent
        '
        Me.txtNameParent.Enabled = False
        Me.txtNameParent.Location = New System.Drawing.Point(451, 152)
        Me.txtNameParent.Name = "txtNameParent"
        Me.txtNameParent.Size = New System.Drawing.Size(186, 20)
        Me.txtNameParent.TabIndex = 18
        '
        'chkNameParent
        '
        Me.chkNameParent.AutoSize = True
        Me.chkNameParent.Location = New System.Drawing.Point(332, 154)
        Me.chkNameParent.Name = "chkNameParent"
        Me.chkNameParent.Size = New System.Drawing.Size(87, 17)
        Me.chkNameParent.TabIndex = 17
        Me.chkNameParent.Text = "CheckBox10"
        Me.chkNameParent.UseVisualStyleBackColor = True
        '
        'txtName
        '
        Me.txtName.Enabled = False
        Me.txtName.Location = New System.Drawing.Point(138, 152)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(186, 20)
        Me.txtName.TabIndex = 10
        '
        'chkName
        '
        Me.chkName.AutoSize = True
        Me.chkName.Location = New System.Drawing.Point(10, 154)
        Me.chkName.Name = "chkName"
        Me.chkName.Size = New System.Drawing.Size(92, 17)
        Me.chkName.TabIndex = 9
        Me.chkName.Text = "Change name"
        Me.chkName.UseVisualStyleBackColor = True
        '
        'btnSaveAttDirParent
        '
        Me.btnSaveAttDirParent.Location = New System.Drawing.Point(609, 126)
        Me.btnSaveAttDirParent.Name = "btnSaveAttDirParent"
        Me.btnSaveAttDirParent.Size = New System.Drawing.Size(28, 23)
        Me.btnSaveAttDirParent.TabIndex = 16
        Me.btnSaveAttDirParent.Text = "..."
        Me.btnSaveAttDirParent.UseVisualStyleBackColor = True
        '
        'btnSaveAttDir
        '
        Me.btnSaveAttDir.Location = New System.Drawing.Point(296, 126)
        Me.btnSaveAttDir.Name = "btnSaveAttDir"
        Me.btnSaveAttDir.Size = New System.Drawing.Size(28, 23)
        Me.btnSaveAttDir.TabIndex = 8
        Me.btnSaveAttDir.Text = "..."
        Me.btnSaveAttDir.UseVisualStyleBackColor = True
        '
        'chkSubjectParent
        '
        Me.chkSubjectParent.AutoSize = True
        Me.chkSubjectParent.Checked = True
        Me.chkSubjectParent.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSubjectParent.Location = New System.Drawing.Point(332, 61)
        Me.chkSubjectParent.Name = "chkSubjectParent"
        Me.chkSubjectParent.Size = New System.Drawing.Size(111, 17)
        Me.chkSubjectParent.TabIndex = 12
        Me.chkSubjectParent.Text = "Save parent email"
        Me.chkSubjectParent.UseVisualStyleBackColor = True
        '
        'chkPrintMailParent
        '
        Me.chkPrintMailParent.AutoSize = True
        Me.chkPrintMailParent.Location = New System.Drawing.Point(332, 177)
        Me.chkPrintMailParent.Name = "chkPrintMailParent"
        Me.chkPrintMailParent.Size = New System.Drawing.Size(81, 17)
        Me.chkPrintMailParent.TabIndex = 19
        Me.chkPrintMailParent.Text = "CheckBox5"
        Me.chkPrintMailParent.UseVisualStyleBackColor = True
        '
        'chkSaveAttParent
        '
        Me.chkSaveAttParent.AutoSize = True
        Me.chkSaveAttParent.Location = New System.Drawing.Point(332, 132)
        Me.chkSaveAttParent.Name = "chkSaveAttParent"
        Me.chkSaveAttParent.Size = New System.Drawing.Size(162, 17)
        Me.chkSaveAttParent.TabIndex = 15
        Me.chkSaveAttParent.Text = "Save attachments from email"
        Me.chkSaveAttParent.UseVisualStyleBackColor = True
        '
        'chkSaveInOLParent
        '
        Me.chkSaveInOLParent.AutoSize = True
        Me.chkSaveInOLParent.Location = New System.Drawing.Point(332, 109)
        Me.chkSaveInOLParent.Name = "chkSaveInOLParent"
        Me.chkSaveInOLParent.Size = New System.Drawing.Size(81, 17)
        Me.chkSaveInOLParent.TabIndex = 14
        Me.chkSaveInOLParent.Text = "CheckBox7"
        Me.chkSaveInOLParent.UseVisualStyleBackColor = True
        '
        'txtSubjectParent
        '
        Me.txtSubjectParent.Location = New System.Drawing.Point(332, 82)
        Me.txtSubjectParent.Name = "txtSubjectParent"
        Me.txtSubjectParent.Size = New System.Drawing.Size(305, 20)
        Me.txtSubjectParent.TabIndex = 13
        '
        'chkSubject
        '
        Me.chkSubject.AutoSize = True
        Me.chkSubject.Checked = True
        Me.chkSubject.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSubject.Location = New System.Drawing.Point(10, 61)
        Me.chkSubject.Name = "chkSubject"
        Me.chkSubject.Size = New System.Drawing.Size(128, 17)
        Me.chkSubject.TabIndex = 4
        Me.chkSubject.Text = "Save email to be sent"
        Me.chkSubject.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(241, 201)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(106, 28)
        Me.btnCancel.TabIndex = 22
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnDontSave
        '
        Me.btnDontSave.Location = New System.Drawing.Point(126, 201)
        Me.btnDontSave.Name = "btnDontSave"
        Me.btnDontSave.Size = New System.Drawing.Size(106, 28)
        Me.btnDontSave.TabIndex = 21
        Me.btnDontSave.Text = "Don't save"
        Me.btnDontSave.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(9, 201)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(106, 28)
        Me.btnSave.TabIndex = 20
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'chkPrintMail
        '
        Me.chkPrintMail.AutoSize = True
        Me.chkPrintMail.Location = New System.Drawing.Point(10, 177)
        Me.chkPrintMail.Name = "chkPrintMail"
        Me.chkPrintMail.Size = New System.Drawing.Size(105, 17)
        Me.chkPrintMail.TabIndex = 11
        Me.chkPrintMail.Text = "Print after saving"
        Me.chkPrintMail.UseVisualStyleBackColor = True
        '
        'chkSaveAtt
        '
        Me.chkSaveAtt.AutoSize = True
        Me.chkSaveAtt.Location = New System.Drawing.Point(10, 132)
        Me.chkSaveAtt.Name = "chkSaveAtt"
        Me.chkSaveAtt.Size = New System.Drawing.Size(163, 17)
        Me.chkSaveAtt.TabIndex = 7
        Me.chkSaveAtt.Text = "Save attachments separately"
        Me.chkSaveAtt.UseVisualStyleBackColor = True
        '
        'chkSaveInOL
        '
        Me.chkSaveInOL.AutoSize = True
        Me.chkSaveInOL.Location = New System.Drawing.Point(10, 109)
        Me.chkSaveInOL.Name = "chkSaveInOL"
        Me.chkSaveInOL.Size = New System.Drawing.Size(113, 17)
        Me.chkSaveInOL.TabIndex = 6
        Me.chkSaveInOL.Text = "Bewaar in Outlook"
        Me.chkSaveInOL.UseVisualStyleBackColor = True
        '
        'cboSaveIn
        '
        Me.cboSaveIn.FormattingEnabled = True
        Me.cboSaveIn.Location = New System.Drawing.Point(10, 33)
        Me.cboSaveIn.Name = "cboSaveIn"
        Me.cboSaveIn.Size = New System.Drawing.Size(562, 21)
        Me.cboSaveIn.TabIndex = 1
        '
        'lblSubject
        '
        Me.lblSubject.AutoSize = True
        Me.lblSubject.Location = New System.Drawing.Point(6, 62)
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Size = New System.Drawing.Size(43, 13)
        Me.lblSubject.TabIndex = 3
        Me.lblSubject.Text = "Subject"
        '
        'btnSaveInBrowse
        '
        Me.btnSaveInBrowse.Location = New System.Drawing.Point(571, 31)
        Me.btnSaveInBrowse.Name = "btnSaveInBrowse"
        Me.btnSaveInBrowse.Size = New System.Drawing.Size(28, 23)
        Me.btnSaveInBrowse.TabIndex = 2
        Me.btnSaveInBrowse.Text = "..."
        Me.btnSaveInBrowse.UseVisualStyleBackColor = True
        '
        'txtSubject
        '
        Me.txtSubject.Location = New System.Drawing.Point(10, 82)
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(314, 20)
        Me.txtSubject.TabIndex = 5
        '
        'lblSaveIn
        '
        Me.lblSaveIn.AutoSize = True
        Me.lblSaveIn.Location = New System.Drawing.Point(7, 13)
        Me.lblSaveIn.Name = "lblSaveIn"
        Me.lblSaveIn.Size = New System.Drawing.Size(49, 13)
        Me.lblSaveIn.TabIndex = 0
        Me.lblSaveIn.Text = "Directory"
        '
        'clsInteractor
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(660, 564)
        Me.ControlBox = False
        Me.Controls.Add(Me.grpSave)
        Me.Controls.Add(Me.grpFolders)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "clsInteractor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MailToFile"
        Me.grpFolders.ResumeLayout(False)
        Me.grpFolders.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.grpSave.ResumeLayout(False)
        Me.grpSave.PerformLayout()
        CType(Me.pbxLine, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grpFolders As System.Windows.Forms.GroupBox
    Friend WithEvents rdbPrevious As System.Windows.Forms.RadioButton
    Friend WithEvents rdbDirectory3 As System.Windows.Forms.RadioButton
    Friend WithEvents rdbFavorites As System.Windows.Forms.RadioButton
    Friend WithEvents rdbDirectory2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdbDirectory1 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cboDir1Sub2 As System.Windows.Forms.ComboBox
    Friend WithEvents cboDir1Sub1 As System.Windows.Forms.ComboBox
    Friend WithEvents cboDir1Folder As System.Windows.Forms.ComboBox
    Friend WithEvents grpSave As System.Windows.Forms.GroupBox
    Friend WithEvents cboSaveIn As System.Windows.Forms.ComboBox
    Friend WithEvents lblSubject As System.Windows.Forms.Label
    Friend WithEvents btnSaveInBrowse As System.Windows.Forms.Button
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents lblSaveIn As System.Windows.Forms.Label
    Friend WithEvents btnDontSave As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents chkPrintMail As System.Windows.Forms.CheckBox
    Friend WithEvents chkSaveAtt As System.Windows.Forms.CheckBox
    Friend WithEvents chkSaveInOL As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkSubjectParent As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintMailParent As System.Windows.Forms.CheckBox
    Friend WithEvents chkSaveAttParent As System.Windows.Forms.CheckBox
    Friend WithEvents chkSaveInOLParent As System.Windows.Forms.CheckBox
    Friend WithEvents txtSubjectParent As System.Windows.Forms.TextBox
    Friend WithEvents chkSubject As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents cboFavsSub2 As System.Windows.Forms.ComboBox
    Friend WithEvents cboFavsSub1 As System.Windows.Forms.ComboBox
    Friend WithEvents cboFavsFolder As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cboDir2Sub2 As System.Windows.Forms.ComboBox
    Friend WithEvents cboDir2Sub1 As System.Windows.Forms.ComboBox
    Friend WithEvents cboDir2Folder As System.Windows.Forms.ComboBox
    Friend WithEvents btnSaveAttDirParent As System.Windows.Forms.Button
    Friend WithEvents btnSaveAttDir As System.Windows.Forms.Button
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents chkName As System.Windows.Forms.CheckBox
    Friend WithEvents txtNameParent As System.Windows.Forms.TextBox
    Friend WithEvents chkNameParent As System.Windows.Forms.CheckBox
    Friend WithEvents pbxLine As System.Windows.Forms.PictureBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents InteractorTooltips As System.Windows.Forms.ToolTip
    Friend WithEvents btnShortcut As System.Windows.Forms.Button
    Friend WithEvents grpLine As System.Windows.Forms.GroupBox
End Class
