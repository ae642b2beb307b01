Imports System.IO
Imports System.Data
Imports System.Xml
Imports System.IO.Compression
Imports M2FRoutines.FileSystemManipulation
Imports M2FRoutines.M2FLib
Imports M2FRoutines.PublicValues


#Region "History"
'12 juli 2009
'        Add possibility to save previous path
'4 Nov 2009
'       Add an easy interactor form (only the save path)
'25 Jan 2010 - New Design
'30 Apr 2010 - Change properties for ReplyForward
'14 Jun 2010 - Add lblSaveIn property
'03 Sep 2010 - Add possibility to save attachments in separate outlook folder
'06 Oct 2010 - Set message boxes caption to 'mail2dir'
'27 Apr 2011 - Add possibility to print mail after saving
'01 Jul 2011 - Add possibility to choose a subdir if another subdir is already selected
'12 Mar 2014 - Change size of form in case of rename
'01 Apr 2014 - Change SimpleFolderBrowser to use to shell32 folderbrowser
'12 Oct 2014 - Add an option to show the LogFile
'09 Dec 2014 - Add a 'save as PDF' option
'20 May 2015 - Check if drives exist when selecting 'save in'
'03 Aug 2015 - Add new radiobutton for selecting data from shortcuts, for demo version
'22 Jan 2016 - Extra folder for email confirmations
#End Region

Public Class clsInteractor
    ''' <summary>
    ''' Name of the compressed folder-list cache that LoadCombo looks for directly under a root
    ''' folder when m_SaveAsXml is True; the first column of its first table supplies the top-level
    ''' folder names.
    ''' </summary>
    Private Const XmlDir_Filename As String = "mailtofiledir.xml.gz"
    Private Const mc_Margin As Integer = 40     'Margin between grpFolders and buttons
    Private m_Margin As Integer = mc_Margin     'Margin between grpFolders and buttons
    ''' <summary>
    ''' These layout values are design-time defaults; the constructor overwrites each of them except
    ''' m_InitialSmartScreenHeight with values measured from the actual designer layout, so editing
    ''' them here has no lasting effect on those fields.
    ''' </summary>
    Private m_InitialFullScreenHeight As Integer = 600
    Private m_InitialEasyScreenHeight As Integer = 282
    ''' <summary>
    ''' Not recomputed in the constructor, so the Smart-mode form height returned by GetScreenHeight
    ''' stays at this fixed value whatever the designer layout is.
    ''' </summary>
    Private m_InitialSmartScreenHeight As Integer = 442
    Private m_InitialCancelBtnX As Integer = 241
    Private m_InitialCancelBtnY As Integer = 201
    Private m_InitialPrintMailChkY As Integer = 177
    Private m_ChangeNamesDiff As Integer = 24
    Private m_InitialGrpFoldersY As Integer = 2
    Private m_InitialGrpSaveY As Integer = 321
    Private m_ReplyFwdSubjectWidth As Integer = 314

    ''' <summary>
    ''' Error text collected across calls instead of throwing; many methods append a ";"-prefixed
    ''' entry, while ResetTheScreen, LoadMRUList and the Cancel button clear it first. Callers read
    ''' it through LastError.
    ''' </summary>
    Private m_LastError As String
    Private m_ExternalErrorMsg As String
    Private m_UseEasy As Boolean
    Private m_UseSmart As Boolean = False   'Determines if a second direcory is maintained
    Private m_IsEasy As Boolean
    Private m_IsDemo As Boolean
    Private m_MRUList As List(Of String)  'Most Recently Used, for SaveDir
    Private m_MRUListSeparator As String = "|"
    Private m_UseKlPr As Boolean
    Private m_UseCorr As Boolean
    Private m_UseFldr As Boolean
    Private m_PathSave As String
    Private m_SaveMail As Boolean
    Private m_SaveParent As Boolean
    Private m_DontSave As Boolean
    Private m_Cancel As Boolean
    Private m_ReplyForward As Boolean
    Private m_rdbDirectory1Text As String
    Private m_rdbDirectory2Text As String
    Private m_rdbDirectory3Text As String
    Private m_rdbFavoritesText As String
    Private m_rdbPrevious1Text As String
    Private m_rdbPrevious2Text As String
    Private m_ShortenFactor As Integer = 4
    ''' <summary>
    ''' Option checked by ResetTheScreen: 1 and 2 pick the two folder trees, 3 the favorites, 4 the
    ''' fixed folder and 5 the previous folder. Other values, including 0, leave the options as
    ''' ClearScreen left them, unchecked; in Smart mode 1 and 2 are turned into 0 because those
    ''' trees are not loaded there.
    ''' </summary>
    Private m_InitialSelection As Integer
    Private m_AttachmentFolders As Boolean = False
    ''' <summary>
    ''' Caption prefix for the attachment-folder tooltips; the AttachmentsWillBeSavedInCaption
    ''' setter stores it with a trailing space so a path can be appended directly.
    ''' </summary>
    Private m_AttachmentsWillBeSavedIn As String = ""
    ''' <summary>
    ''' When True the rename checkboxes and text boxes are shown and the form keeps the extra
    ''' m_ChangeNamesDiff pixels; see NamesChange and GetScreenHeight.
    ''' </summary>
    Private m_NamesChange As Boolean = False
    Private m_Sending As Boolean = True
    Private m_OneMail As Boolean = True
    Private m_SaveAsXml As Boolean = True
    'Input folders
    Private m_FolderCorrRoot As String = ""
    Private m_FolderCorrSub As String = ""  'Corr sub
    Private m_FolderCorrSub2 As String = ""  'Corr sub2
    Private m_FolderCorr As String = ""  'Corr
    Private m_FolderKlPrRoot As String = ""
    Private m_FolderKlPrSub As String = ""
    Private m_FolderKlPrSub2 As String = ""
    Private m_FolderKlPr As String = ""
    Private m_FolderFldrRoot As String = ""
    Private m_FolderFavs As String = ""
    Private m_CacheFavs As String = ""    'Cached favorites
    'Current path
    Private m_FolderPrevious As String = ""
    'Save path
    Private m_SavePath As String = ""
    ''' <summary>
    ''' Set by ResetTheScreen and cleared by clsInteractor_Activated, so the path computed during a
    ''' reset is written into cboSaveIn once more on the first activation after that reset.
    ''' </summary>
    Private m_SetInitialPath As Boolean = True
    Private m_SaveAttPath As String = ""
    Private m_SaveAttPathParent As String = ""
    ''' <summary>
    ''' The Def fields hold an attachment folder the user picked explicitly with the attachment
    ''' buttons; while non-empty they win over m_SaveAttPath and m_SaveAttPathParent, which
    ''' otherwise follow the text of cboSaveIn.
    ''' </summary>
    Private m_SaveAttPathDef As String = ""
    Private m_SaveAttPathParentDef As String = ""
    Private m_TitleDeleteText As String
    Private m_TitleDeleteSubdir As Boolean
    Private m_TitleDeleteMinLen As Integer
    Private m_TitleDeleteInitState As Boolean
    Private m_RadioButtonMaxLen As Integer

    'Default texts for Labels and buttons
    Private m_BrowseFolderCaption As String = "Select a directory..."
    Private m_ErrorMsgTypePath As String
    Private m_ErrorMsgPathTooLong As String
    Private m_ErrorDirIsFile As String
    Private m_CannotProcess As String
    Private m_ErrorMsgSaveParent As String
    Private m_WillBePathMsg As String = InteropForms.m_WillBePathMsgDefault
    Private m_NoPermissionText As String

    'Flows
    Private f As String = ""
    Private m_MultiSelect As Boolean
    ''' <summary>
    ''' Trace of combo activity exposed through Flow; cboDir1Folder_TextChanged restarts it and the
    ''' first tree's sublevel handlers append markers, including the last seven characters of each
    ''' folder they load.
    ''' </summary>
    Private m_Flow As String = ""

    Private Const m_Exclude As String = "/:*?""<>|"
    Private m_DriveNotFound As String
    Private m_ServerDirNotFound As String
    Private m_NameNotEmpty As String = "Name cannot be empty"

    ''' <summary>
    ''' Lists of the top-level folder names loaded into the two tree combos by ResetTheScreen;
    ''' LoadCombo returns an empty list when the root is empty or no list could be read.
    ''' </summary>
    Private m_Combo1 As New List(Of String)
    Private m_Combo2 As New List(Of String)
    Private m_IsFullLic As Boolean
    Private m_ShortCutButton As Boolean = False
    Private m_ShortcutPrompt As String = "Enter shortcut name:"
    Private m_ShortcutDelete As String = "Delete shortcut"
    Private m_ShortcutCaption As String = "Create shortcut"
    ''' <summary>
    ''' One shortcut-management dialog, created on the first click of btnShortcut, reused for later
    ''' clicks and closed together with this form in the FormClosing handler.
    ''' </summary>
    Private m_fsc As frmShortcuts = Nothing

    ''' <summary>
    ''' The value is stored in shared M2FLib state rather than in a field of this form.
    ''' </summary>
    Public WriteOnly Property SimpleFolderBrowser() As Boolean
        Set(ByVal value As Boolean)
            M2FLib.SimpleFldBrowser = value
        End Set
    End Property

    Public ReadOnly Property LastError() As String
        Get
            Return m_LastError
        End Get
    End Property

    Public WriteOnly Property ExternalErrorMsg() As String
        Set(ByVal value As String)
            m_ExternalErrorMsg = value
        End Set
    End Property

    Public ReadOnly Property Flow() As String
        Get
            Return m_Flow
        End Get
    End Property
    Public WriteOnly Property DriveNotFound() As String
        Set(ByVal value As String)
            m_DriveNotFound = value
        End Set
    End Property
    Public WriteOnly Property ServerDirNotFound() As String
        Set(ByVal value As String)
            m_ServerDirNotFound = value
        End Set
    End Property
    Public WriteOnly Property NameNotEmpty As String
        Set(ByVal value As String)
            m_NameNotEmpty = value
        End Set
    End Property

    ''' <summary>
    ''' Clears the subject, name and save-in texts, empties the nine tree and favorite combos and
    ''' drops both the default and the explicitly chosen attachment folders. With On Error Resume
    ''' Next a failing line is skipped and Err keeps only the most recent error, which is appended
    ''' to m_LastError at the end.
    ''' </summary>
    Public Sub ResetValues()
        'Reset all screen values
        On Error Resume Next
        cboSaveIn.Text = ""
        txtSubject.Text = ""
        txtSubjectParent.Text = ""
        txtName.Text = ""
        txtNameParent.Text = ""
        cboDir1Sub2.Items.Clear()
        cboDir1Sub1.Items.Clear()
        cboDir1Folder.Items.Clear()
        cboDir2Sub2.Items.Clear()
        cboDir2Sub1.Items.Clear()
        cboDir2Folder.Items.Clear()
        cboFavsSub2.Items.Clear()
        cboFavsSub1.Items.Clear()
        cboFavsFolder.Items.Clear()

        cboDir1Sub2.Text = ""
        cboDir1Sub1.Text = ""
        cboDir1Folder.Text = ""
        cboDir2Sub2.Text = ""
        cboDir2Sub1.Text = ""
        cboDir2Folder.Text = ""
        cboFavsSub2.Text = ""
        cboFavsSub1.Text = ""
        cboFavsFolder.Text = ""

        chkName.Checked = False
        chkNameParent.Checked = False
        m_SaveAttPath = ""
        m_SaveAttPathParent = ""
        m_SaveAttPathDef = ""
        m_SaveAttPathParentDef = ""
        If Err.Number Then m_LastError &= ";ResetValues: " & Err.Description
    End Sub

    ''' <summary>
    ''' Prepares the dialog for a new mail: clears the selection, fills the tree combos outside
    ''' Smart mode, the favorites and the previous-folder label, checks the initial option, sets the
    ''' subject controls for one or several mails and for reply/forward, and computes the initial
    ''' save path with FillPath. Returns False and appends to m_LastError when a step throws; the
    ''' letters collected in f show how far it got, e.g. a trace ending in "e" means the failure
    ''' came after the first tree combo was loaded and before the favorites.
    ''' </summary>
    Public Function ResetTheScreen() As Boolean
        m_LastError = ""
        ' The field f is restarted so its trace covers only this reset; the Finally block logs it
        ' with the method exit, and SetPreviousAndFldr and btnSave_Click also read or extend it.
        f = "a"
        Try
            LogMethodTrace("ResetTheScreen", True)
            ClearScreen()
            f &= "b"
            ' Label of the fixed-folder option, built from its caption and the shortened
            ' m_FolderFldrRoot; FillPath rebuilds the other option labels but leaves this one
            ' alone.
            Me.rdbDirectory3.Text = GetDir(Me.m_rdbDirectory3Text & " " & GetShortenedPath(GetDir(m_FolderFldrRoot, True), m_ShortenFactor), True)

            f &= "c"
            ' Easy mode shows no folder groups, so the fixed folder goes straight into cboSaveIn
            ' and its option is checked; the trees, favorites and previous label are not loaded in
            ' this branch.
            If m_UseEasy Then
                cboSaveIn.Text = m_FolderFldrRoot
                Me.rdbDirectory3.Checked = True
            Else

                f &= "d1"
                ' Outside Smart mode the three directory options get a maximum width so long path
                ' labels stay inside grpFolders; m_RadioButtonMaxLen comes from the constructor.
                If Not m_UseSmart Then
                    Me.rdbDirectory1.MaximumSize = New Size(m_RadioButtonMaxLen, Me.rdbDirectory1.Size.Height)
                    Me.rdbDirectory2.MaximumSize = New Size(m_RadioButtonMaxLen, Me.rdbDirectory2.Size.Height)
                    Me.rdbDirectory3.MaximumSize = New Size(m_RadioButtonMaxLen, Me.rdbDirectory3.Size.Height)
                End If
                Me.rdbFavorites.MaximumSize = New Size(m_RadioButtonMaxLen, Me.rdbFavorites.Size.Height)
                Me.rdbPrevious.MaximumSize = New Size(m_RadioButtonMaxLen, Me.rdbPrevious.Size.Height)
                f &= "d2"
                ' The trees are loaded only outside Smart mode. LoadCombo sets m_FolderKlPr or
                ' m_FolderCorr as the combo text, and when folders are scanned rather than read
                ' from the cache with title adjustment on, a folder found in the subject may
                ' replace it.
                If Not m_UseSmart Then
                    m_Combo1 = LoadCombo(cboDir1Folder, m_FolderKlPrRoot, False, m_FolderKlPr)
                    f &= "e"
                    m_Combo2 = LoadCombo(cboDir2Folder, m_FolderCorrRoot, False, m_FolderCorr)
                End If
                f &= "f"
                ' Favorites are listed with a leading blank item, which cboFavsSub1_Enter relies
                ' on when it treats a single item as an empty list.
                LoadFavorites(cboFavsFolder, m_FolderFavs, True)
                f &= "g"
                LoadPrevious()
                f &= "h"
                'Select initial folder
                If m_UseSmart And (m_InitialSelection = 1 Or m_InitialSelection = 2) Then m_InitialSelection = 0
                LogValue("InitialSelection", m_InitialSelection.ToString)
                ' Setting Checked raises rdbRadioButtons_CheckedChanged, which enables the
                ' matching combos and calls FillPath; a value outside 1 to 5, including the 0
                ' forced in Smart mode for 1 and 2, checks nothing.
                Select Case m_InitialSelection
                    Case 1
                        Me.rdbDirectory1.Checked = True
                    Case 2
                        Me.rdbDirectory2.Checked = True
                    Case 3
                        Me.rdbFavorites.Checked = True
                    Case 4
                        Me.rdbDirectory3.Checked = True
                    Case 5
                        Me.rdbPrevious.Checked = True
                End Select
            End If
            f &= "i"
            'Select the subject (so it will be easy to change)
            If m_OneMail Then
                ' With one mail the caret goes to the start of the subject without selecting text
                ' and the subject checkbox mirrors m_SaveMail; with several mails the subject box
                ' is disabled and the caret is placed in cboSaveIn instead.
                txtSubject.SelectionStart = 0
                txtSubject.SelectionLength = 0
                chkSubject.Checked = m_SaveMail
            Else
                cboSaveIn.SelectionStart = 0
                cboSaveIn.SelectionLength = 0
                txtSubject.Enabled = False
            End If
            'Handle reply/forward
            If m_ReplyForward Then
                ' In a demo running in Easy mode the mail's own save checkbox starts unchecked for
                ' a reply or forward; otherwise it follows m_SaveMail.
                If m_IsDemo And m_UseEasy Then
                    chkSubject.Checked = False
                Else
                    chkSubject.Checked = m_SaveMail
                End If
            End If
            f &= "j"
            ' FillPath also writes the result into cboSaveIn; keeping it in m_SavePath lets it be
            ' written back at the end of this method and again on activation.
            m_SavePath = FillPath()

            f &= "k"
            ' A fully licensed Easy screen prefers the previous folder over the fixed folder when
            ' one is known, so the last location used is offered again.
            If m_UseEasy And m_IsFullLic Then
                cboSaveIn.Text = GetDir(m_FolderPrevious, True)
                If cboSaveIn.Text <> "" Then m_SavePath = cboSaveIn.Text
            End If

            'Set initial savepath for attachments
            m_SaveAttPath = cboSaveIn.Text
            m_SaveAttPathParent = cboSaveIn.Text
            ' Attachments start out following the save-in text, and the explicitly chosen folders
            ' are cleared so SaveAttPath and SaveAttPathParent return that text until the user
            ' picks another folder.
            m_SaveAttPathDef = ""
            m_SaveAttPathParentDef = ""

            Logger.Value("m_OneMail", m_OneMail.ToString)
            Logger.Value("Me.chkSubject.Checked", Me.chkSubject.Checked.ToString)
            Logger.Value("m_SaveMail", m_SaveMail.ToString)

            ' Each tooltip shows the caption prefix followed by the folder attachments would go
            ' to, e.g. prefix "Saved in " and path "C:\Mail" give "Saved in C:\Mail".
            InteractorTooltips.SetToolTip(Me.btnSaveAttDir, m_AttachmentsWillBeSavedIn & m_SaveAttPath)
            InteractorTooltips.SetToolTip(Me.btnSaveAttDirParent, m_AttachmentsWillBeSavedIn & m_SaveAttPathParent)

            LogValue("Initial SavePath", m_SavePath)
            LogValue("Me.cboSaveIn.Text [A]", cboSaveIn.Text)
            ' The computed path is written back last so it overrides the texts set earlier in the
            ' Easy and several-mails branches; m_SetInitialPath then lets clsInteractor_Activated
            ' write it once more when the form is activated.
            cboSaveIn.Text = m_SavePath
            m_SetInitialPath = True
            LogValue("Me.cboSaveIn.Text [B]", cboSaveIn.Text)
            Return True

        Catch Exp As Exception
            m_LastError &= ";ResetTheScreen (" & f & "): " & Exp.Message
            Return False
        Finally
            LogMethodTrace("ResetTheScreen (" & f & ")", False)
        End Try

    End Function

    ''' <summary>
    ''' Only the checkboxes are changed here; chkSubject_CheckedChanged and
    ''' chkSubjectParent_CheckedChanged also take m_MultiSelect into account when they enable the
    ''' rename controls, so the setting holds after later checkbox changes.
    ''' </summary>
    Public WriteOnly Property MultiSelect() As Boolean
        Set(ByVal value As Boolean)
            m_MultiSelect = value
            'Renaming is not possible when multiselect is set
            If m_NamesChange Then chkName.Enabled = Not m_MultiSelect
            If m_NamesChange And m_ReplyForward Then
                chkNameParent.Enabled = Not m_MultiSelect
            End If
        End Set
    End Property

    Public WriteOnly Property InitialSelection() As Integer
        Set(ByVal value As Integer)
            m_InitialSelection = value
        End Set
    End Property

    Public WriteOnly Property ErrorMsgTypePath() As String
        Set(ByVal value As String)
            m_ErrorMsgTypePath = value
        End Set
    End Property

    Public WriteOnly Property ErrorMsgPathTooLong() As String
        Set(ByVal value As String)
            m_ErrorMsgPathTooLong = value
        End Set
    End Property

    Public WriteOnly Property ErrorDirIsFile() As String
        Set(ByVal value As String)
            m_ErrorDirIsFile = value
        End Set
    End Property


    Public WriteOnly Property CannotProcess() As String
        Set(ByVal value As String)
            m_CannotProcess = value
        End Set
    End Property

    Public WriteOnly Property ErrorMsgSaveParent() As String
        Set(ByVal value As String)
            m_ErrorMsgSaveParent = value
        End Set
    End Property

    Public WriteOnly Property WillBePathMsg() As String
        Set(ByVal value As String)
            m_WillBePathMsg = value
        End Set
    End Property
    Public WriteOnly Property NoPermissionText() As String
        Set(ByVal value As String)
            m_NoPermissionText = value
        End Set
    End Property

    ''' <summary>
    ''' The stored caption gets a trailing space so tooltips can append a path directly, e.g. "Saved
    ''' in" becomes "Saved in " and then "Saved in C:\Mail".
    ''' </summary>
    Public WriteOnly Property AttachmentsWillBeSavedInCaption() As String
        Set(ByVal value As String)
            m_AttachmentsWillBeSavedIn = value & " "
        End Set
    End Property

    ''' <summary>
    ''' Easy mode hides grpFolders, moves grpSave up to where grpFolders starts and recomputes the
    ''' form height. Setting UseSmart to True afterwards shows grpFolders again and moves both
    ''' groups, so the two setters depend on their order.
    ''' </summary>
    Public Property UseEasy() As Boolean
        Get
            Return m_UseEasy
        End Get
        Set(ByVal value As Boolean)
            m_UseEasy = value
            If m_UseEasy Then
                grpSave.Location = New Point(grpSave.Location.X, m_InitialGrpFoldersY)
            Else
                grpSave.Location = New Point(grpSave.Location.X, m_InitialGrpSaveY)
            End If
            grpFolders.Visible = Not m_UseEasy
            Me.Height = GetScreenHeight()
        End Set
    End Property

    ''' <summary>
    ''' Smart mode moves both groups up by DirSpacing and shows grpLine. Setting False restores the
    ''' designer positions, except in Easy mode, where the property exits early and the Easy layout
    ''' is kept untouched.
    ''' </summary>
    Public Property UseSmart() As Boolean
        Get
            Return m_UseSmart
        End Get
        Set(ByVal value As Boolean)
            m_UseSmart = value
            If m_UseSmart Then
                ' Distance from the first directory option to the favorites option plus 5 pixels,
                ' e.g. options at Y 20 and Y 68 give 53, so both groups move up by 53 pixels.
                Dim DirSpacing As Integer = Me.rdbFavorites.Location.Y - Me.rdbDirectory1.Location.Y + 5
                grpFolders.Location = New Point(grpFolders.Location.X, m_InitialGrpFoldersY - DirSpacing)
                grpSave.Location = New Point(grpSave.Location.X, m_InitialGrpSaveY - DirSpacing)
                grpLine.Visible = True
                Me.Height = m_InitialFullScreenHeight - DirSpacing
            Else
                If m_UseEasy Then Exit Property
                grpFolders.Location = New Point(grpFolders.Location.X, m_InitialGrpFoldersY)
                grpSave.Location = New Point(grpSave.Location.X, m_InitialGrpSaveY)
                grpLine.Visible = False
            End If

            ' Reached by both branches except the Easy early exit; the height set in the Smart
            ' branch is replaced here by the value from GetScreenHeight.
            grpFolders.Visible = True
            Me.Height = GetScreenHeight()
        End Set
    End Property


    Public Property IsEasy() As Boolean
        Get
            Return m_IsEasy
        End Get
        Set(ByVal value As Boolean)
            m_IsEasy = value
        End Set
    End Property

    Public Property IsDemo() As Boolean
        Get
            Return m_IsDemo
        End Get
        Set(ByVal value As Boolean)
            m_IsDemo = value
        End Set
    End Property

    Public WriteOnly Property UseKlPr() As Boolean
        Set(ByVal value As Boolean)
            m_UseKlPr = value
        End Set
    End Property

    Public WriteOnly Property UseCorr() As Boolean
        Set(ByVal value As Boolean)
            m_UseCorr = value
        End Set
    End Property

    Public WriteOnly Property UseFldr() As Boolean
        Set(ByVal value As Boolean)
            m_UseFldr = value
        End Set
    End Property

    Public ReadOnly Property PathSave() As String
        Get
            Return m_PathSave
        End Get
    End Property

    Public ReadOnly Property DontSave() As Boolean
        Get
            Return m_DontSave
        End Get
    End Property

    Public ReadOnly Property Cancel() As Boolean
        Get
            Return m_Cancel
        End Get
    End Property

    ''' <summary>
    ''' In reply/forward mode the parent mail's controls are shown beside the mail's own; turning
    ''' the mode off forces the mail to be saved and the parent not, before the controls are hidden.
    ''' </summary>
    Public Property ReplyForward() As Boolean
        Get
            Return m_ReplyForward
        End Get
        Set(ByVal value As Boolean)
            m_ReplyForward = value
            If Not m_ReplyForward Then
                chkSubject.Checked = True
                chkSubjectParent.Checked = False
            End If

            chkSubject.Visible = m_ReplyForward
            chkSubjectParent.Visible = m_ReplyForward
            txtSubjectParent.Visible = m_ReplyForward
            chkSaveInOLParent.Visible = m_ReplyForward
            chkSaveAttParent.Visible = m_ReplyForward
            btnSaveAttDirParent.Visible = m_ReplyForward And m_AttachmentFolders
            chkNameParent.Visible = m_ReplyForward And m_NamesChange
            txtNameParent.Visible = m_ReplyForward And m_NamesChange
            chkPrintMailParent.Visible = m_ReplyForward
            lblSubject.Visible = Not m_ReplyForward
            pbxLine.Visible = m_ReplyForward
            ' The narrower designer width leaves room for the parent controls. The handler is
            ' called directly because changing Visible raises no CheckedChanged, yet the parent
            ' controls must match their checkbox.
            If m_ReplyForward Then
                Me.txtSubject.Width = m_ReplyFwdSubjectWidth
                chkSubjectParent_CheckedChanged(Nothing, Nothing)
            Else
                ' Without reply/forward the subject box stretches to the right edge of
                ' btnShortcut, e.g. box at X 90 and a button ending at X 460 give a width of 370.
                Me.txtSubject.Width = btnShortcut.Location.X + btnShortcut.Width - txtSubject.Location.X
            End If

        End Set
    End Property

    ''' <summary>
    ''' With the shortcut button shown, the browse button sits 8 pixels to its left; without it, the
    ''' browse button's right edge takes the shortcut button's right edge. cboSaveIn then fills the
    ''' space up to the browse button, e.g. combo at X 90 and browse button at X 400 give width 310.
    ''' </summary>
    Public Property ShortCutButton() As Boolean
        Get
            Return m_ShortCutButton
        End Get
        Set(ByVal value As Boolean)
            m_ShortCutButton = value
            btnShortcut.Visible = m_ShortCutButton
            If m_ShortCutButton Then
                btnSaveInBrowse.Location = New Point(btnShortcut.Location.X - btnSaveInBrowse.Width - 8, btnSaveInBrowse.Location.Y)
            Else
                btnSaveInBrowse.Location = New Point(btnShortcut.Location.X + btnShortcut.Width - btnSaveInBrowse.Width, btnSaveInBrowse.Location.Y)
            End If
            Me.cboSaveIn.Width = btnSaveInBrowse.Location.X - cboSaveIn.Location.X
        End Set
    End Property

    Public WriteOnly Property ShortcutToolTip As String
        Set(value As String)
            InteractorTooltips.SetToolTip(btnShortcut, value)
        End Set
    End Property

    Public WriteOnly Property ShortcutPrompt() As String
        Set(ByVal value As String)
            m_ShortcutPrompt = value
        End Set
    End Property

    Public WriteOnly Property ShortcutDelete() As String
        Set(ByVal value As String)
            m_ShortcutDelete = value
        End Set
    End Property

    Public WriteOnly Property ShortcutCaption() As String
        Set(ByVal value As String)
            m_ShortcutCaption = value
        End Set
    End Property

    ''' <summary>
    ''' The parent attachment-folder button needs both this flag and reply/forward mode, and
    ''' ReplyForward sets it from the same two flags, so the final visibility does not depend on
    ''' which property is set first.
    ''' </summary>
    Public WriteOnly Property AttachmentFolders() As Boolean
        Set(ByVal value As Boolean)
            m_AttachmentFolders = value
            btnSaveAttDir.Visible = m_AttachmentFolders
            btnSaveAttDirParent.Visible = m_AttachmentFolders And m_ReplyForward
        End Set
    End Property

    ''' <summary>
    ''' Turning renaming off moves the three buttons up to the print-checkbox row and the print
    ''' checkboxes up to the rename row, and GetScreenHeight shrinks the form by m_ChangeNamesDiff;
    ''' turning it on puts them back at the positions captured in the constructor. pbxLine is
    ''' resized to end at the bottom of chkPrintMailParent.
    ''' </summary>
    Public WriteOnly Property NamesChange() As Boolean
        Set(ByVal value As Boolean)
            m_NamesChange = value
            chkName.Visible = m_NamesChange
            chkNameParent.Visible = m_NamesChange And m_ReplyForward
            txtName.Visible = m_NamesChange
            txtNameParent.Visible = m_NamesChange And m_ReplyForward
            If m_NamesChange Then
                btnSave.Location = New Point(btnSave.Location.X, m_InitialCancelBtnY)
                btnDontSave.Location = New Point(btnDontSave.Location.X, m_InitialCancelBtnY)
                btnCancel.Location = New Point(btnCancel.Location.X, m_InitialCancelBtnY)
                Me.chkPrintMail.Location = New Point(Me.chkPrintMail.Location.X, m_InitialPrintMailChkY)
                Me.chkPrintMailParent.Location = New Point(Me.chkPrintMailParent.Location.X, m_InitialPrintMailChkY)
            Else
                btnSave.Location = New Point(btnSave.Location.X, m_InitialPrintMailChkY)
                btnDontSave.Location = New Point(btnDontSave.Location.X, m_InitialPrintMailChkY)
                btnCancel.Location = New Point(btnCancel.Location.X, m_InitialPrintMailChkY)
                Me.chkPrintMail.Location = New Point(Me.chkPrintMail.Location.X, Me.chkName.Location.Y)
                Me.chkPrintMailParent.Location = New Point(Me.chkPrintMailParent.Location.X, Me.chkNameParent.Location.Y)
            End If
            Me.pbxLine.Height = Me.chkPrintMailParent.Location.Y + Me.chkPrintMailParent.Height - Me.pbxLine.Location.Y
            Me.pbxLine.Visible = m_ReplyForward
            Me.Height = GetScreenHeight()

        End Set
    End Property

    Public Property NameMailNew() As String
        Get
            Return txtName.Text
        End Get
        Set(ByVal value As String)
            txtName.Text = value
        End Set
    End Property

    Public Property NameParentNew() As String
        Get
            Return txtNameParent.Text
        End Get
        Set(ByVal value As String)
            txtNameParent.Text = value
        End Set
    End Property

    Public Property Sending() As Boolean
        Get
            Return m_Sending
        End Get
        Set(ByVal value As Boolean)
            m_Sending = value
            'When in receiving mode (value=false), de Don't save button should be disabled and the Cancel button moved to that position.
            If m_Sending Then
                Me.btnCancel.Location = New Point(m_InitialCancelBtnX, btnCancel.Location.Y)
                ' CancelButton decides which button the Escape key presses: btnDontSave while
                ' sending, btnCancel when receiving, which is the one that stays visible in that
                ' mode.
                Me.CancelButton = btnDontSave
            Else
                Me.btnCancel.Location = btnDontSave.Location
                Me.CancelButton = btnCancel
            End If
            Me.btnDontSave.Visible = m_Sending
        End Set
    End Property

    Public Property OneMail() As Boolean
        Get
            Return m_OneMail
        End Get
        Set(ByVal value As Boolean)
            m_OneMail = value
            ' Calling the handler directly resyncs the mail's controls with the current checkbox
            ' state, including the disabled subject box when several mails are processed.
            chkSubject_CheckedChanged(Nothing, Nothing)
            If m_OneMail Then
                txtSubject.Select()
            Else
                cboSaveIn.Select()
            End If
        End Set
    End Property
    Public WriteOnly Property SaveAsXml() As Boolean
        Set(ByVal value As Boolean)
            m_SaveAsXml = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the drop-down of cboSaveIn with the recent folders read through RegToList, split on
    ''' MRUListSeparator and sorted when the "MRUSort" setting equals "true" in any letter case. The
    ''' drop-down is widened to the widest entry plus a scrollbar width, e.g. a 200-pixel drop-down,
    ''' a 17-pixel scrollbar and a 250-pixel entry give 267.
    ''' </summary>
    Public Sub LoadMRUList(ByVal MRUListSeparator As String)
        m_LastError = ""
        m_MRUListSeparator = MRUListSeparator
        Try
            With cboSaveIn
                'Store MRU List for Save Path
                m_MRUList = RegToList(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "MRUFolderList", m_MRUListSeparator, "")
                'Sort Save Items
                If INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "MRUSort", "").ToLower = "true" Then
                    m_MRUList.Sort()
                End If
                'For flagging and DropDownWidth
                Dim dropWidth As Integer = .DropDownWidth + SystemInformation.VerticalScrollBarWidth
                Dim currWidth As Integer = 0
                .Items.Clear()
                For i As Integer = 0 To m_MRUList.Count - 1
                    .Items.Add(m_MRUList.Item(i))
                    currWidth = TextRenderer.MeasureText(m_MRUList.Item(i), .Font).Width + SystemInformation.VerticalScrollBarWidth
                    If currWidth > dropWidth Then
                        dropWidth = currWidth
                    End If
                Next
                ' The width assignment has its own Try so a failure there is only logged and the
                ' items already added stay in the list.
                Try
                    .DropDownWidth = dropWidth
                Catch ex As Exception
                    LogError("Error assigning FolderChooser Combo.DropDownWidth: " & ex.Message, "MRUFolderList")
                End Try
            End With
        Catch ex As Exception
            m_LastError = "Set MRUList: " & ex.Message
        End Try
    End Sub

    Public WriteOnly Property MRUListSeparator() As String
        Set(ByVal value As String)
            m_MRUListSeparator = value
        End Set
    End Property

    Public Property CacheFavs() As String
        Get
            Return m_CacheFavs
        End Get
        Set(ByVal value As String)
            m_CacheFavs = value
        End Set
    End Property


    Public WriteOnly Property FolderCorr() As String
        Set(ByVal value As String)
            m_FolderCorr = value
        End Set
    End Property

    Public WriteOnly Property FolderCorrRoot() As String
        Set(ByVal value As String)
            m_FolderCorrRoot = value
        End Set
    End Property

    Public WriteOnly Property FolderCorrSub() As String
        Set(ByVal value As String)
            m_FolderCorrSub = value
        End Set
    End Property

    Public WriteOnly Property FolderCorrSub2() As String
        Set(ByVal value As String)
            m_FolderCorrSub2 = value
        End Set
    End Property


    Public WriteOnly Property FolderKlPr() As String
        Set(ByVal value As String)
            m_FolderKlPr = value

        End Set
    End Property

    Public WriteOnly Property FolderKlPrRoot() As String
        Set(ByVal value As String)
            m_FolderKlPrRoot = value
        End Set
    End Property

    Public WriteOnly Property FolderKlPrSub() As String
        Set(ByVal value As String)
            m_FolderKlPrSub = value
        End Set
    End Property

    Public WriteOnly Property FolderKlPrSub2() As String
        Set(ByVal value As String)
            m_FolderKlPrSub2 = value
        End Set
    End Property

    Public WriteOnly Property FolderFldrRoot() As String
        Set(ByVal value As String)
            m_FolderFldrRoot = value
        End Set
    End Property


    Public WriteOnly Property FolderFavs() As String
        Set(ByVal value As String)
            m_FolderFavs = value
        End Set
    End Property


    ''' <summary>
    ''' m_FolderPrevious feeds the previous-folder option in FillPath, LoadPrevious and
    ''' SetPreviousAndFldr, and is the starting path of a fully licensed Easy screen.
    ''' </summary>
    Public WriteOnly Property FolderPrevRoot() As String
        Set(ByVal value As String)
            Try
                m_FolderPrevious = value
            Catch Exp As Exception
                m_LastError &= "; Set previous: " & Exp.Message
            End Try
        End Set
    End Property

    Public WriteOnly Property IsFullLicense() As Boolean
        Set(ByVal value As Boolean)
            m_IsFullLic = value
        End Set
    End Property

    Public WriteOnly Property TitleDeleteText() As String
        Set(ByVal value As String)
            m_TitleDeleteText = value
        End Set
    End Property

    Public WriteOnly Property TitleDeleteSubdir() As Boolean
        Set(ByVal value As Boolean)
            m_TitleDeleteSubdir = value
        End Set

    End Property

    Public WriteOnly Property TitleDeleteMinLen() As Integer
        Set(ByVal value As Integer)
            m_TitleDeleteMinLen = value
        End Set
    End Property

    Public WriteOnly Property FormTitle() As String
        Set(ByVal value As String)
            Me.Text = " " & value
        End Set
    End Property
    Public ReadOnly Property valRadioButtonDir1() As Boolean
        Get
            Return rdbDirectory1.Checked
        End Get
    End Property
    Public ReadOnly Property valRadioButtonDir2() As Boolean
        Get
            Return rdbDirectory2.Checked
        End Get
    End Property
    Public ReadOnly Property valRadioButtonDir3() As Boolean
        Get
            Return rdbDirectory3.Checked
        End Get
    End Property
    Public ReadOnly Property valRadioButtonFavs() As Boolean
        Get
            Return rdbFavorites.Checked
        End Get
    End Property
    Public ReadOnly Property valRadioButtonPrev() As Boolean
        Get
            Return rdbPrevious.Checked
        End Get
    End Property
    Public WriteOnly Property lblDir1RadioButton() As String
        Set(ByVal value As String)
            m_rdbDirectory1Text = value
            Me.rdbDirectory1.Text = Me.m_rdbDirectory1Text
        End Set
    End Property
    Public WriteOnly Property lblDir2RadioButton() As String
        Set(ByVal value As String)
            m_rdbDirectory2Text = value
            Me.rdbDirectory2.Text = Me.m_rdbDirectory2Text
        End Set
    End Property
    Public WriteOnly Property lblDir3RadioButton() As String
        Set(ByVal value As String)
            m_rdbDirectory3Text = value
            Me.rdbDirectory3.Text = Me.m_rdbDirectory3Text
        End Set
    End Property
    Public WriteOnly Property lblFavsRadioButton() As String
        Set(ByVal value As String)
            m_rdbFavoritesText = value
            Me.rdbFavorites.Text = Me.m_rdbFavoritesText
        End Set
    End Property

    ''' <summary>
    ''' Both parts form the previous-folder label when no previous folder is known; Trim drops the
    ''' joining space when one part is empty, e.g. "Previous" and "" give "Previous".
    ''' </summary>
    Public WriteOnly Property lblPrev1RadioButton() As String
        Set(ByVal value As String)
            m_rdbPrevious1Text = value
            Me.rdbPrevious.Text = (Me.m_rdbPrevious1Text & " " & m_rdbPrevious2Text).Trim
        End Set
    End Property
    Public WriteOnly Property lblPrev2RadioButton() As String
        Set(ByVal value As String)
            m_rdbPrevious2Text = value
            Me.rdbPrevious.Text = (Me.m_rdbPrevious1Text & " " & m_rdbPrevious2Text).Trim
        End Set
    End Property
    Public WriteOnly Property ShortenFactor() As Integer
        Set(ByVal value As Integer)
            m_ShortenFactor = value
        End Set
    End Property


    Public WriteOnly Property BrowseFolderCaption() As String
        Set(ByVal value As String)
            m_BrowseFolderCaption = value
        End Set
    End Property

    Public WriteOnly Property lblDirSaveIn() As String
        Set(ByVal value As String)
            lblSaveIn.Text = value
        End Set
    End Property

    Public WriteOnly Property lblSubjectText() As String
        Set(ByVal value As String)
            lblSubject.Text = value
        End Set
    End Property

    Public WriteOnly Property lblChkSubjectMail() As String
        Set(ByVal value As String)
            chkSubject.Text = value
        End Set
    End Property

    Public WriteOnly Property lblChkSubjectParent() As String
        Set(ByVal value As String)
            chkSubjectParent.Text = value
        End Set
    End Property

    Public WriteOnly Property lblSaveInOl() As String
        Set(ByVal value As String)
            chkSaveInOL.Text = value
        End Set
    End Property
    Public WriteOnly Property lblSaveInOlTooltip() As String
        Set(ByVal value As String)
            InteractorTooltips.SetToolTip(chkSaveInOL, value)
        End Set
    End Property


    Public WriteOnly Property lblSaveInOlParent() As String
        Set(ByVal value As String)
            chkSaveInOLParent.Text = value
        End Set
    End Property
    Public WriteOnly Property lblSaveInOlParentTooltip() As String
        Set(ByVal value As String)
            InteractorTooltips.SetToolTip(chkSaveInOLParent, value)
        End Set
    End Property

    Public WriteOnly Property lblSaveAtt() As String
        Set(ByVal value As String)
            chkSaveAtt.Text = value
        End Set
    End Property
    Public WriteOnly Property lblSaveAttTooltip() As String
        Set(ByVal value As String)
            InteractorTooltips.SetToolTip(chkSaveAtt, value)
        End Set
    End Property

    Public WriteOnly Property lblSaveAttParent() As String
        Set(ByVal value As String)
            chkSaveAttParent.Text = value
        End Set
    End Property
    Public WriteOnly Property lblSaveAttParentTooltip() As String
        Set(ByVal value As String)
            InteractorTooltips.SetToolTip(chkSaveAttParent, value)
        End Set
    End Property

    Public WriteOnly Property lblName() As String
        Set(ByVal value As String)
            chkName.Text = value
        End Set
    End Property


    Public WriteOnly Property lblNameParent() As String
        Set(ByVal value As String)
            chkNameParent.Text = value
        End Set
    End Property


    Public WriteOnly Property lblPrintMail() As String
        Set(ByVal value As String)
            chkPrintMail.Text = value
        End Set
    End Property
    Public WriteOnly Property lblPrintMailTooltip() As String
        Set(ByVal value As String)
            InteractorTooltips.SetToolTip(chkPrintMail, value)
        End Set
    End Property

    Public WriteOnly Property lblPrintMailParent() As String
        Set(ByVal value As String)
            chkPrintMailParent.Text = value
        End Set
    End Property
    Public WriteOnly Property lblPrintMailParentTooltip() As String
        Set(ByVal value As String)
            InteractorTooltips.SetToolTip(chkPrintMailParent, value)
        End Set
    End Property
    Public WriteOnly Property lblBtnSave() As String
        Set(ByVal value As String)
            Me.btnSave.Text = value
        End Set
    End Property

    Public WriteOnly Property lblBtnDontSave() As String
        Set(ByVal value As String)
            Me.btnDontSave.Text = value
        End Set
    End Property

    Public WriteOnly Property lblBtnCancel() As String
        Set(ByVal value As String)
            Me.btnCancel.Text = value
        End Set
    End Property


    ''' <summary>
    ''' Setting chkSubject raises chkSubject_CheckedChanged only when the value changes, so
    ''' m_SaveMail is also assigned directly to keep the two in step when it does not.
    ''' </summary>
    Public Property valSaveMail() As Boolean
        Get
            Return m_SaveMail
        End Get
        Set(ByVal value As Boolean)
            chkSubject.Checked = value

            m_SaveMail = value
            If value Then chkSubject.Checked = True

        End Set
    End Property

    ''' <summary>
    ''' The handler is called directly because assigning an unchanged Checked value raises no
    ''' CheckedChanged, yet m_SaveParent and the parent controls must follow the value.
    ''' </summary>
    Public Property valSaveParent() As Boolean
        Get
            Return m_SaveParent
        End Get
        Set(ByVal value As Boolean)
            chkSubjectParent.Checked = value
            chkSubjectParent_CheckedChanged(Nothing, Nothing)
        End Set
    End Property


    Public Property valSubjectText() As String
        Get
            Return txtSubject.Text
        End Get
        Set(ByVal value As String)
            txtSubject.Text = value
        End Set
    End Property

    Public Property valSubjectParentText() As String
        Get
            Return txtSubjectParent.Text
        End Get
        Set(ByVal value As String)
            txtSubjectParent.Text = value
        End Set
    End Property


    Public Property valSaveInOL() As Boolean
        Get
            Return Me.chkSaveInOL.Checked
        End Get
        Set(ByVal value As Boolean)
            Me.chkSaveInOL.Checked = value
        End Set
    End Property

    Public Property valSaveInOLParent() As Boolean
        Get
            Return Me.chkSaveInOLParent.Checked
        End Get
        Set(ByVal value As Boolean)
            Me.chkSaveInOLParent.Checked = value
        End Set
    End Property


    Public Property valSaveAtt() As Boolean
        Get
            Return Me.chkSaveAtt.Checked
        End Get
        Set(ByVal value As Boolean)
            Me.chkSaveAtt.Checked = value
        End Set
    End Property

    Public Property valSaveAttParent() As Boolean
        Get
            Return Me.chkSaveAttParent.Checked
        End Get
        Set(ByVal value As Boolean)
            Me.chkSaveAttParent.Checked = value
        End Set
    End Property

    Public Property valSaveAttPathVisible() As Boolean
        Get
            Return Me.btnSaveAttDir.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.btnSaveAttDir.Visible = value
        End Set
    End Property

    Public Property valSaveAttPathParentVisible() As Boolean
        Get
            Return Me.btnSaveAttDirParent.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.btnSaveAttDirParent.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' An attachment folder picked with btnSaveAttDir takes precedence; otherwise the value follows
    ''' cboSaveIn. After picking D:\Att the property returns D:\Att even when the save path changes
    ''' later, until ResetValues or ResetTheScreen clears the choice.
    ''' </summary>
    Public ReadOnly Property SaveAttPath() As String
        Get
            If m_SaveAttPathDef = "" Then
                Return m_SaveAttPath
            Else
                Return m_SaveAttPathDef
            End If
        End Get
    End Property

    Public ReadOnly Property SaveAttPathParent() As String
        Get
            'Just get the actual path
            If m_SaveAttPathParentDef = "" Then
                Return m_SaveAttPathParent
            Else
                Return m_SaveAttPathParentDef
            End If
        End Get
    End Property

    ''' <summary>
    ''' Lets the caller resync the attachment-folder buttons with their checkboxes, doing the same
    ''' as chkSaveAtt_CheckedChanged and chkSaveAttParent_CheckedChanged without waiting for a
    ''' change event.
    ''' </summary>
    Public Sub SetAttButtons()
        Try
            If m_AttachmentFolders Then
                btnSaveAttDir.Enabled = chkSaveAtt.Checked
            End If
            If m_AttachmentFolders And m_ReplyForward Then
                btnSaveAttDirParent.Enabled = chkSaveAttParent.Checked
            End If

        Catch exp As Exception
            LogError(exp, "SetAttButtons")
        End Try
    End Sub

    Public ReadOnly Property valNameChange() As Boolean

        Get
            Return Me.chkName.Checked
        End Get
    End Property


    Public ReadOnly Property valNameChangeParent() As Boolean

        Get
            Return Me.chkNameParent.Checked
        End Get
    End Property


    Public Property valPrintMail() As Boolean
        Get
            Return chkPrintMail.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPrintMail.Checked = value
        End Set
    End Property

    Public Property valPrintMailParent() As Boolean
        Get
            Return chkPrintMailParent.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPrintMailParent.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' After the designer controls exist, the constructor draws pbxLine as a one-pixel-wide
    ''' vertical line in the system text colour and records the designer positions and sizes that
    ''' the layout setters restore later.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        '----------------------------------------------
        ' Create line
        Dim bm As New Bitmap(1, pbxLine.Height)
        For i As Integer = 0 To bm.Height - 1
            bm.SetPixel(0, i, SystemColors.ControlText)
        Next
        pbxLine.Image = bm
        '----------------------------------------------

        m_Margin = mc_Margin
        ' Full height is the bottom of grpSave plus the 40-pixel margin, and Easy height is
        ' grpSave alone plus the margin because Easy mode moves grpSave to the top; e.g. grpSave
        ' at Y 321 with height 242 gives 603 and 282.
        m_InitialFullScreenHeight = grpSave.Location.Y + grpSave.Height + m_Margin
        m_InitialEasyScreenHeight = grpSave.Height + m_Margin
        m_InitialCancelBtnX = btnCancel.Location.X
        m_InitialCancelBtnY = btnCancel.Location.Y
        m_InitialPrintMailChkY = chkPrintMail.Location.Y
        ' Vertical distance between the rename row and the print row; leaving renaming off
        ' shortens the form and grpSave by this amount.
        m_ChangeNamesDiff = chkPrintMail.Location.Y - chkName.Location.Y
        m_InitialGrpFoldersY = grpFolders.Location.Y
        m_InitialGrpSaveY = grpSave.Location.Y
        m_ReplyFwdSubjectWidth = txtSubject.Width
        ' Option labels may be as wide as grpFolders minus the first option's offset taken on both
        ' sides, e.g. a width of 420 and an offset of 10 give 400.
        m_RadioButtonMaxLen = grpFolders.Width - 2 * (rdbDirectory1.Location.X - grpFolders.Location.X)
    End Sub

    ''' <summary>
    ''' Handles both CheckedChanged and Click of the five options. A switch raises CheckedChanged on
    ''' the button losing and the one gaining the check; each call recomputes from the current
    ''' state, so repeated calls give the same path. The combos of a tree or the favorites are
    ''' enabled only while their own option is checked.
    ''' </summary>
    Private Sub rdbRadioButtons_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    rdbPrevious.CheckedChanged, _
    rdbDirectory3.CheckedChanged, _
    rdbFavorites.CheckedChanged, _
    rdbDirectory2.CheckedChanged, _
    rdbDirectory1.CheckedChanged, _
    rdbDirectory1.Click, _
    rdbDirectory2.Click, _
    rdbFavorites.Click, _
    rdbDirectory3.Click, _
    rdbPrevious.Click

        Dim f As String = "a"
        Try
            LogMethodTrace("rdbRadioButtons_CheckedChanged", True)
            Me.cboDir1Folder.Enabled = Me.rdbDirectory1.Checked
            Me.cboDir1Sub1.Enabled = Me.rdbDirectory1.Checked
            Me.cboDir1Sub2.Enabled = Me.rdbDirectory1.Checked

            Me.cboDir2Folder.Enabled = Me.rdbDirectory2.Checked
            Me.cboDir2Sub1.Enabled = Me.rdbDirectory2.Checked
            Me.cboDir2Sub2.Enabled = Me.rdbDirectory2.Checked

            Me.cboFavsFolder.Enabled = Me.rdbFavorites.Checked
            Me.cboFavsSub1.Enabled = Me.rdbFavorites.Checked
            Me.cboFavsSub2.Enabled = Me.rdbFavorites.Checked
            f &= "b"

            ' Focus moves to the top-level combo of the newly selected tree or the favorites so
            ' the user can type there at once; the fixed and previous options have no combo.
            If Me.rdbDirectory1.Checked = True Then
                Me.cboDir1Folder.Focus()
            ElseIf Me.rdbDirectory2.Checked = True Then
                Me.cboDir2Folder.Focus()
            ElseIf Me.rdbFavorites.Checked = True Then
                Me.cboFavsFolder.Focus()
            End If
            f &= "c"

            ' The returned path is not needed here because FillPath also writes it into cboSaveIn.
            FillPath()

        Catch Exp As Exception
            LogError(Exp, "")
        Finally
            LogMethodTrace("rdbRadioButtons_CheckedChanged (" & f & ")", False)
        End Try

    End Sub


    ''' <summary>
    ''' The three buttons leave distinguishable results: Cancel sets m_Cancel, Don't save sets
    ''' m_DontSave, and a successful Save clears both and fills PathSave.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        m_SaveMail = False
        m_SaveParent = False
        m_DontSave = False
        m_Cancel = True
        m_LastError = ""
        Me.Close()
    End Sub

    ''' <summary>
    ''' Validates the typed path before closing with a save result, in this order: invalid
    ''' characters are stripped, then the path must be non-empty, at most 195 characters in its
    ''' GetDir form, on drives that CheckDrives accepts, with non-empty new names where renaming is
    ''' checked, not an existing file, and accepted by WillBePathNET. A failed check shows a message
    ''' or records the error, focuses the offending control and keeps the dialog open.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            LogMethodTrace("btnSave_Click", True)
            ' The cleaned text is written back so the user sees the exact path that is validated
            ' and later returned through PathSave.
            cboSaveIn.Text = FixPathname(cboSaveIn.Text)
            'Check presence of cboSaveIn.Text
            If cboSaveIn.Text = "" Then
                MsgBox(m_ErrorMsgTypePath, MsgBoxStyle.Exclamation, "MailToFileXL")
                cboSaveIn.Focus()
                Exit Sub
            End If
            'Check on length of Path
            If GetDir(cboSaveIn.Text, True).Length > 195 Then
                MsgBox(m_ErrorMsgPathTooLong, MsgBoxStyle.Critical, "MailToFileXL")
                cboSaveIn.Focus()
                Exit Sub
            End If
            'Check drives
            Dim arrDrives As List(Of String) = LocalNetwork.DriveList(cboSaveIn.Text, "", "", "", "")
            If LocalNetwork.CheckDrives(arrDrives) = False Then
                MsgBox(LanReg.LAN.ResString(101, ILang.ResStringType.RSMsgBoxes, Nothing), MsgBoxStyle.Exclamation, "MailToFileXL")
                cboSaveIn.Focus()
                Exit Sub
            End If
            'Check on presence of names
            If m_NamesChange Then
                If chkName.Checked = True And txtName.Text = "" Then
                    MsgBox(m_NameNotEmpty, MsgBoxStyle.Exclamation, "MailToFileXL")
                    txtName.Focus()
                    Exit Sub
                End If
                If m_ReplyForward Then
                    If chkNameParent.Checked = True And txtNameParent.Text = "" Then
                        MsgBox(m_NameNotEmpty, MsgBoxStyle.Exclamation, "MailToFileXL")
                        txtNameParent.Focus()
                        Exit Sub
                    End If
                End If
            End If
            'Check on wel of niet aanwezig zijn van een file (g=geen)
            If System.IO.File.Exists(cboSaveIn.Text) Then
                MsgBox(cboSaveIn.Text & vbCrLf & m_ErrorDirIsFile, MsgBoxStyle.Exclamation, "MailToFileXL")
                cboSaveIn.Focus()
                Exit Sub
            End If

            'Als Reply of Forward is gekozen, wordt de keuze overgezet uit de Subject checkbox widget
            If m_ReplyForward Then
                ' SaveButtonEnableDisable keeps Save disabled unless at least one of these two
                ' checkboxes is checked, so one of the two flags is True here.
                m_SaveMail = chkSubject.Checked
                m_SaveParent = chkSubjectParent.Checked
            Else
                m_SaveMail = True
                m_SaveParent = False
            End If

            Dim tmp As String = ""
            'Check if the path is 'legal'
            If InteropForms.WillBePathNET(cboSaveIn.Text, , tmp) Then
                ' PathSave is assigned only on this branch, so after Cancel or Don't save it keeps
                ' whatever value it had before.
                m_PathSave = cboSaveIn.Text
                m_DontSave = False
                m_Cancel = False
                Me.Close()
            Else
                ' WillBePathNET can reject a path without an error text; then only the focus moves
                ' back and m_LastError is left as it was.
                If tmp <> "" Then
                    m_LastError &= "; WillBePathNET: " & tmp & "(f=" & f & ")"
                End If
                cboSaveIn.Focus()
            End If

        Catch exp As Exception
            LogError(exp, "")
        Finally
            LogMethodTrace("btnSave_Click", False)
        End Try
    End Sub

    ''' <summary>
    ''' Don't save closes without a path: both save flags are cleared and DontSave becomes True
    ''' while Cancel stays False.
    ''' </summary>
    Private Sub btnDontSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDontSave.Click
        m_SaveMail = False
        m_SaveParent = False
        m_DontSave = True
        m_Cancel = False
        Me.Close()
    End Sub


    ''' <summary>
    ''' Enables the mail's own subject, mail-folder, attachment and print controls while the mail is
    ''' to be saved. The attachment-folder button and the rename controls are touched only when
    ''' visible, and the rename controls also stay disabled while several mails are selected.
    ''' </summary>
    Private Sub chkSubject_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSubject.CheckedChanged
        Dim IsChecked As Boolean = chkSubject.Checked
        m_SaveMail = IsChecked
        txtSubject.Enabled = IsChecked
        chkSaveInOL.Enabled = IsChecked
        chkSaveAtt.Enabled = IsChecked
        If btnSaveAttDir.Visible Then
            btnSaveAttDir.Enabled = IsChecked And chkSaveAtt.Checked
        End If
        If chkName.Visible Then
            chkName.Enabled = IsChecked And Not m_MultiSelect
        End If
        If txtName.Visible Then
            txtName.Enabled = IsChecked And chkName.Checked And Not m_MultiSelect
        End If
        chkPrintMail.Enabled = IsChecked
        SaveButtonEnableDisable()
    End Sub

    ''' <summary>
    ''' Counterpart of chkSubject_CheckedChanged for the parent mail. In a demo running in Easy
    ''' mode, checking the box shows a message and unchecks it; that assignment raises this handler
    ''' again with False, which resets m_SaveParent and disables the parent controls before the
    ''' outer call exits.
    ''' </summary>
    Private Sub chkSubjectParent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSubjectParent.CheckedChanged
        Dim IsChecked As Boolean = chkSubjectParent.Checked
        m_SaveParent = IsChecked
        If IsChecked And m_IsDemo And m_UseEasy Then
            MsgBox(m_ErrorMsgSaveParent, MsgBoxStyle.Exclamation, "MailToFileXL")
            chkSubjectParent.Checked = False
            Exit Sub
        End If
        txtSubjectParent.Enabled = IsChecked
        chkSaveInOLParent.Enabled = IsChecked
        chkSaveAttParent.Enabled = IsChecked
        btnSaveAttDirParent.Enabled = IsChecked And chkSaveAttParent.Checked
        chkNameParent.Enabled = IsChecked And Not m_MultiSelect
        txtNameParent.Enabled = IsChecked And chkNameParent.Checked And Not m_MultiSelect
        chkPrintMailParent.Enabled = IsChecked
        SaveButtonEnableDisable()
    End Sub

    ''' <summary>
    ''' With reply/forward at least one of the two mails must be selected for saving; without it the
    ''' single mail is saved, so Save stays enabled.
    ''' </summary>
    Private Sub SaveButtonEnableDisable()
        If m_ReplyForward Then
            Me.btnSave.Enabled = (Me.chkSubject.Checked = True Or Me.chkSubjectParent.Checked = True)
        Else
            Me.btnSave.Enabled = True
        End If
    End Sub

    Private Sub chkName_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkName.CheckedChanged
        txtName.Enabled = chkName.Checked
    End Sub
    Private Sub chkNameParent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNameParent.CheckedChanged
        txtNameParent.Enabled = chkNameParent.Checked
    End Sub

    ''' <summary>
    ''' Picks the base height with Easy checked before Smart, then removes the rename row when
    ''' renaming is off and sizes grpSave to match. E.g. full height 603, m_ChangeNamesDiff 24 and
    ''' renaming off give 579, with grpSave 282 - 40 - 24 = 218 high; grpSave follows the Easy
    ''' height because in Easy mode the form holds grpSave alone.
    ''' </summary>
    Private Function GetScreenHeight() As Integer
        'Screen height depends on Easy/Smart/Full screen and on m_NamesChange (change name part of screen)
        Dim height As Integer
        If m_UseEasy Then
            height = m_InitialEasyScreenHeight
        ElseIf m_UseSmart Then
            height = m_InitialSmartScreenHeight
        Else
            height = m_InitialFullScreenHeight
        End If

        If Not m_NamesChange Then
            height = height - m_ChangeNamesDiff
            grpSave.Height = m_InitialEasyScreenHeight - m_Margin - m_ChangeNamesDiff
        Else
            grpSave.Height = m_InitialEasyScreenHeight - m_Margin
        End If

        Return height
    End Function

    ''' <summary>
    ''' Loads the top-level folder names of RootFolder into cbo and returns them as a list. With
    ''' m_SaveAsXml the names come from the compressed cache in the root, falling back to a plain
    ''' scan when the file is missing, unreadable or has no tables; without it ReadDirectories scans
    ''' the root and may pick a folder from the subject. The result is empty when the root is empty,
    ''' its drive is missing in cache mode, or no list could be read.
    ''' </summary>
    Private Function LoadCombo(ByVal cbo As ComboBox, ByVal RootFolder As String, _
    Optional ByVal AddEmptyItem As Boolean = False, Optional ByVal SelectedFolder As String = "") As List(Of String)
        'Both the list and the combobox get loaded form either:
        '1. XML File and if that fails
        '2. Normal Directory scan

        Dim arr As New List(Of String)
        Try
            cbo.Items.Clear()
            If RootFolder = "" Then Return arr
            Dim tmpArr As List(Of String)

            ' Title adjustment is wanted when a matched folder should be removed from the subject
            ' or a fixed text should be deleted; it is passed on only in the scanning branch
            ' below.
            Dim AdjustTitle As Boolean = m_TitleDeleteSubdir Or m_TitleDeleteText <> ""
            If m_SaveAsXml Then
                Dim XmlDir As String = GetDir(RootFolder, True)
                ' Checked only in cache mode; in the scanning branch ReadDirectories catches a
                ' missing root itself and returns Nothing.
                If Not DriveExists(RootFolder) Then
                    LogError("Root folder does not exist: " & RootFolder, -726)
                    Return arr
                End If

                'Read the xml file (ignore SelectedFolder)
                Dim tmpDs As DataSet = LoadCompressedXml(XmlDir & XmlDir_Filename)
                If tmpDs Is Nothing Then
                    'Existing directory
                    tmpArr = ReadDirectories(RootFolder)
                Else
                    tmpArr = ReadDataset(tmpDs)
                    ' A cache without tables or with an unreadable row gives Nothing from
                    ' ReadDataset, so the list falls back to a scan, which here runs without title
                    ' adjustment.
                    If tmpArr Is Nothing Then tmpArr = ReadDirectories(RootFolder)
                End If
            Else
                'Existing directory
                tmpArr = ReadDirectories(RootFolder, AdjustTitle, SelectedFolder)
            End If

            ' The optional blank entry is added before the folder names so it stays first; the
            ' sort below orders tmpArr only.
            If AddEmptyItem Then cbo.Items.Add("")
            If tmpArr Is Nothing Then
                m_LastError &= ";LoadCombo FileList Is empty!"
                If RootFolder <> "" Then m_LastError &= " (rootfld=" & RootFolder & ")"
                Return arr
            End If

            If tmpArr.Count > 1 Then tmpArr.Sort()
            With cbo
                For i As Integer = 0 To tmpArr.Count - 1
                    .Items.Add(tmpArr(i))
                    arr.Add(tmpArr(i))
                Next
            End With
            ' The preselected folder becomes the combo text; in scan mode with title adjustment it
            ' may already have been replaced by a folder matched in the subject.
            If SelectedFolder Is Nothing Then
                cbo.Text = ""
            Else
                cbo.Text = SelectedFolder.ToString
                'Note: If this line of code fails, be sure there is
                'an item in the combo.
            End If
            Return arr
        Catch Exp As Exception
            m_LastError &= ";LoadCombo (" & RootFolder & "): " & Exp.Message
            Return arr
        End Try

    End Function

    ''' <summary>
    ''' Returns the names of the direct subfolders of SubdirName relative to it and, with
    ''' TitleAdjust, edits the subject texts. The first folder whose name occurs in the subject,
    ''' ignoring case, with both at least m_TitleDeleteMinLen long, becomes SelectedFolder and, with
    ''' m_TitleDeleteSubdir, is removed from the lower-cased subject and parent subject. E.g.
    ''' subject "Notes Delta Plan", minimum 3 and folder "Delta" give SelectedFolder "Delta" and
    ''' subject "notes plan". Returns Nothing on error.
    ''' </summary>
    Private Function ReadDirectories(ByVal SubdirName As String, Optional TitleAdjust As Boolean = False, Optional ByRef SelectedFolder As String = "") As List(Of String)

        Try
            Dim arr As New List(Of String)
            'Handle alle subdirs
            Dim PfLen As Integer = GetDir(SubdirName, True).Length
            ' Once a folder matched, or the subject is shorter than the minimum, FirstFolder stops
            ' further matching, so only the first match in the order GetDirectories returns
            ' counts.
            Dim FirstFolder As Boolean = False
            Dim DirName As String
            Dim subject As String = txtSubject.Text
            Dim subjectparent As String = ""
            If m_ReplyForward Then subjectparent = txtSubjectParent.Text
            'Read and handle all Directories 
            For Each DirName In System.IO.Directory.GetDirectories(SubdirName, "*.*", IO.SearchOption.TopDirectoryOnly)
                ' GetDirectories returns full paths; cutting off the length of the root's GetDir
                ' form leaves the relative name, e.g. an 8-character prefix such as "C:\Data\"
                ' turns "C:\Data\Proj" into "Proj".
                DirName = DirName.Substring(PfLen)
                If TitleAdjust And Not FirstFolder Then
                    'If subject found, remove subject text
                    If subject.Length >= m_TitleDeleteMinLen Then
                        If subject.ToLower.Contains(DirName.ToLower) And DirName.Length >= m_TitleDeleteMinLen Then
                            SelectedFolder = DirName
                            If m_TitleDeleteSubdir Then
                                subject = subject.ToLower.Replace(DirName.ToLower, "").Replace("  ", " ")
                            End If
                            FirstFolder = True
                            If subjectparent <> "" Then
                                If m_TitleDeleteSubdir Then
                                    subjectparent = subjectparent.ToLower.Replace(DirName.ToLower, "").Replace("  ", " ")
                                End If
                            End If
                        End If
                    Else
                        FirstFolder = True
                    End If
                End If
                arr.Add(DirName)
            Next


            ' Applied whether or not TitleAdjust is set, and case-sensitively, unlike the
            ' folder-name removal above.
            If m_TitleDeleteText <> "" Then
                subject = subject.Replace(m_TitleDeleteText, "").Replace("  ", " ")
            End If

            ' The text boxes are written only when the subject actually changed, so an unmatched
            ' subject keeps its original case.
            If subject <> txtSubject.Text Then
                txtSubject.Text = subject
            End If

            If m_ReplyForward Then
                If subjectparent <> txtSubjectParent.Text Then txtSubjectParent.Text = subjectparent
            End If

            Return arr
        Catch Exp As Exception
            m_LastError &= "; ReadDirectories: " & Exp.Message
            Return Nothing
        End Try

    End Function
    
    ''' <summary>
    ''' Reads the folder names from the first column of each row in the first table; a dataset
    ''' without tables, or an exception while reading, gives Nothing so LoadCombo scans the folders
    ''' instead.
    ''' </summary>
    Private Function ReadDataset(ByVal dsIn As Data.DataSet) As List(Of String)
        Try
            Dim arr As New List(Of String)
            'Handle alle dataset tables (should be only one)
            If dsIn.Tables.Count = 0 Then Return Nothing

            For Each row As DataRow In dsIn.Tables(0).Rows
                arr.Add(row(0))
            Next
            Return arr


        Catch Exp As Exception
            m_LastError &= "; ReadDataset: " & Exp.Message
            Return Nothing
        End Try

    End Function



    ''' <summary>
    ''' Lists the favorites as the names of the .lnk files in FavsFolder whose shortcut resolves to
    ''' a non-empty target, sorted, without repeats and without the 4-character extension, so
    ''' "Projects.lnk" appears as "Projects". The combo is cleared and the optional blank added
    ''' before the folder checks, so a missing folder leaves just that blank entry.
    ''' </summary>
    Friend Sub LoadFavorites(ByVal cbo As ComboBox, ByVal FavsFolder As String, _
      Optional ByVal AddEmptyItem As Boolean = False)
        Dim Flow As String = "a"
        Dim DirInfo As System.IO.DirectoryInfo = Nothing
        Try
            With cbo
                .Items.Clear()
                If AddEmptyItem Then .Items.Add("")
            End With

            If FavsFolder = "" Then Exit Sub
            DirInfo = New System.IO.DirectoryInfo(FavsFolder)
            If Not DirInfo.Exists Then Exit Sub

            If Not My.Computer.FileSystem.DirectoryExists(FavsFolder) Then Exit Sub

            Dim fileList As New List(Of String)

            For Each fi As System.IO.FileInfo In DirInfo.GetFiles("*.lnk", IO.SearchOption.TopDirectoryOnly)
                Flow &= "e"
                ' Shortcuts whose target cannot be resolved are skipped, so they are not offered
                ' as favorites.
                If M2FLib.ResolveShortcut(fi.FullName) = "" Then Continue For
                If fileList.Contains(fi.Name) Then Continue For
                fileList.Add(fi.Name)
            Next
            fileList.Sort()

            With cbo
                For Each fn As String In fileList
                    Flow &= "f"
                    .Items.Add(fn.Substring(0, fn.Length - 4))
                Next
            End With

        Catch Exp As Exception
            m_LastError &= "; LoadFavorites: (Flow=" & Flow & ") " & Exp.Message & " (Folder=" & FavsFolder & ")"
        Finally
            DirInfo = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Unchecks the previous-folder option and labels it with the first caption plus either the
    ''' second caption, when no previous folder is known, or the previous folder in its GetDir form;
    ''' FillPath later replaces this label with a shortened path.
    ''' </summary>
    Private Sub LoadPrevious()
        Dim overalFlow As String = "a"
        Try
            Me.rdbPrevious.Checked = False
            overalFlow &= "b"
            If m_FolderPrevious Is Nothing OrElse m_FolderPrevious = "" Then
                overalFlow &= "c"
                Me.rdbPrevious.Text = Me.m_rdbPrevious1Text & " " & Me.m_rdbPrevious2Text
            Else
                overalFlow &= "d"
                Me.rdbPrevious.Text = Me.m_rdbPrevious1Text & " " & GetDir(m_FolderPrevious, True)
            End If
            overalFlow &= "e"
        Catch Exp As Exception
            m_LastError &= "; LoadPrevious: (" & overalFlow & ") " & Exp.Message
            m_LastError &= "; The value of 'Me.rdbPrevious Is Nothing' is: " & (Me.rdbPrevious Is Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the gzip file, decompresses it while reading and loads the XML into a new DataSet,
    ''' inferring tables and columns from the content; DTD processing is prohibited and no XML
    ''' resolver is set. A missing file returns Nothing silently, while a read error returns Nothing
    ''' and appends the message to m_LastError.
    ''' </summary>
    Private Function LoadCompressedXml(ByVal XmlFile As String) As DataSet
        '************************************************
        ' Function returns a dataset from a ziped Xml file
        ' Returns Nothing if something went wrong
        '************************************************
        Dim fi As System.IO.FileInfo = Nothing
        Dim ds As System.Data.DataSet = Nothing
        Try
            fi = New System.IO.FileInfo(XmlFile)
            If Not fi.Exists Then Return Nothing
            ds = New System.Data.DataSet()
            Using dataStream As System.IO.FileStream = fi.OpenRead()
                Using gzip As New System.IO.Compression.GZipStream _
                (dataStream, System.IO.Compression.CompressionMode.Decompress)
                    'Load the dataset
                    Dim settings As New XmlReaderSettings()
                    settings.DtdProcessing = DtdProcessing.Prohibit
                    settings.XmlResolver = Nothing
                    Using reader As XmlReader = XmlReader.Create(gzip, settings)
                        ' The Using blocks dispose the reader, the gzip stream and the file stream
                        ' in reverse order of opening, whether ReadXml finishes or throws.
                        ds.ReadXml(reader, XmlReadMode.InferSchema)
                    End Using
                End Using
            End Using

            Return ds

        Catch Exp As Exception
            m_LastError &= ";LoadCompressedXml: " & Exp.Message
            Return Nothing
        Finally
            fi = Nothing
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Empties cboSaveIn and unchecks the five options so ResetTheScreen starts from no selection;
    ''' unchecking raises rdbRadioButtons_CheckedChanged for a button that was checked.
    ''' </summary>
    Private Sub ClearScreen()
        Try
            cboSaveIn.Text = ""
            rdbDirectory1.Checked = False
            rdbDirectory2.Checked = False
            rdbDirectory3.Checked = False
            rdbFavorites.Checked = False
            rdbPrevious.Checked = False
        Catch Exp As Exception
            m_LastError &= "; ClearScreen: " & Exp.Message
        End Try
    End Sub

    ''' <summary>
    ''' Labels and enables the previous-folder option and refreshes the fixed-folder label,
    ''' returning True when the previous folder equals the fixed folder, ignoring case, and the
    ''' initial selection is 5; SetInitialSelection checks the fixed option when given True. The
    ''' previous option is disabled when it is empty or equal to the fixed folder, and the digits
    ''' appended to f trace the steps.
    ''' </summary>
    Private Function SetPreviousAndFldr() As Boolean
        Try
            Dim IsChecked As Boolean = False    'When Folder equals Previous folder, then Previous is checked
            f &= "1"
            With rdbPrevious
                f &= "2"
                .Checked = False
                If m_FolderPrevious.Trim = "" Then
                    f &= "3"
                    .Text = Me.m_rdbPrevious1Text & " " & Me.m_rdbPrevious2Text
                    f &= "4"
                    .Enabled = False
                ElseIf GetDir(m_FolderPrevious, True).ToLower = GetDir(m_FolderFldrRoot.ToLower, True) Then
                    f &= "5"
                    .Text = m_rdbPrevious1Text & " " & m_FolderPrevious
                    f &= "6"
                    .Enabled = False
                    f &= "7"
                    If m_InitialSelection = 5 Then IsChecked = True
                Else
                    .Enabled = True
                    f &= "8"
                    .Text = m_rdbPrevious1Text & " " & m_FolderPrevious
                End If
            End With
            f &= "9"

            rdbDirectory3.Text = GetDir(Me.m_rdbDirectory3Text & " " & GetShortenedPath(GetDir(m_FolderFldrRoot, True), m_ShortenFactor), True)

            f &= "0"
            Return IsChecked
        Catch Exp As Exception
            m_LastError &= ";SetPreviousAndFldr: " & Exp.Message & "//" & If(Exp.InnerException Is Nothing, "", Exp.InnerException.ToString)

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Checks the starting option: Easy mode or a True CheckFldr selects the fixed folder;
    ''' otherwise m_InitialSelection is applied, and 5 is honoured only while the previous option is
    ''' enabled, so an empty or duplicate previous folder leaves nothing checked.
    ''' </summary>
    Private Sub SetInitialSelection(ByVal CheckFldr As Boolean)
        If m_UseEasy Then
            rdbDirectory3.Checked = True
            Exit Sub
        End If
        If CheckFldr Then
            rdbDirectory3.Checked = True
            Exit Sub
        End If

        Select Case m_InitialSelection
            Case 1
                rdbDirectory1.Checked = True
            Case 2
                rdbDirectory2.Checked = True
            Case 3
                rdbFavorites.Checked = True
            Case 4
                rdbDirectory3.Checked = True
            Case 5
                ' rdbPrevious is disabled by SetPreviousAndFldr for an empty or duplicate previous
                ' folder, and checking it then is skipped.
                If rdbPrevious.Enabled Then rdbPrevious.Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the labels of the tree, favorites and previous options from the current combo texts
    ''' and returns the path of the checked option, also writing it into cboSaveIn. The options are
    ''' evaluated in the order tree 1, tree 2, favorites, fixed folder, previous, and a later
    ''' checked one overwrites an earlier result; with none checked the result is empty. Errors are
    ''' logged and give an empty string.
    ''' </summary>
    Private Function FillPath() As String
        Dim f As String = "a"
        Try
            Dim DisplayPath As String = ""
            Dim tmpStr As String = ""

            ' A Static local in an instance method is kept per form instance, so the default
            ' external error text is filled in on the first call only and a value set later is
            ' left alone.
            Static messageDisplayed As Boolean = False

            LogMethodTrace("FillPath", True)

            If Not messageDisplayed Then
                f &= "b"
                messageDisplayed = True
                If m_ExternalErrorMsg = "" Then m_ExternalErrorMsg = "Error has occurred. Please contact Helpdesk."
            End If
            f &= "c"
            'Take directory 1
            tmpStr = GetPath(m_FolderKlPrRoot, Me.cboDir1Folder.Text, Me.cboDir1Sub1.Text, Me.cboDir1Sub2.Text)
            ' The label is refreshed even when this option is not checked, so it previews the path
            ' the tree would give before the user selects it.
            Me.rdbDirectory1.Text = GetDir(Me.m_rdbDirectory1Text & " " & GetShortenedPath(tmpStr, m_ShortenFactor), True)
            If Me.rdbDirectory1.Checked Then
                DisplayPath = tmpStr
            End If
            f &= "d"

            'Take directory 2
            tmpStr = GetPath(m_FolderCorrRoot, Me.cboDir2Folder.Text, Me.cboDir2Sub1.Text, Me.cboDir2Sub2.Text)
            Me.rdbDirectory2.Text = GetDir(Me.m_rdbDirectory2Text & " " & GetShortenedPath(tmpStr, m_ShortenFactor), True)
            If Me.rdbDirectory2.Checked Then DisplayPath = tmpStr

            f &= "e"
            'Take favorites
            tmpStr = GetFavoritePath(m_FolderFavs, Me.cboFavsFolder.Text, Me.cboFavsSub1.Text, Me.cboFavsSub2.Text)
            ' With no favorite chosen GetFavoritePath returns an empty string and the label shows
            ' the caption alone.
            If tmpStr <> "" Then
                Me.rdbFavorites.Text = Me.m_rdbFavoritesText & " " & GetShortenedPath(tmpStr, m_ShortenFactor)
            Else
                Me.rdbFavorites.Text = Me.m_rdbFavoritesText
            End If
            If Me.rdbFavorites.Checked Then DisplayPath = tmpStr

            f &= "f"
            ' The fixed folder has no combos; its path is m_FolderFldrRoot in GetDir form, and its
            ' label is maintained by ResetTheScreen and SetPreviousAndFldr rather than here.
            tmpStr = GetDir(m_FolderFldrRoot, True)
            'Take folder
            If Me.rdbDirectory3.Checked Then DisplayPath = tmpStr
            'Take previous path1
            LogValue("rdbPrevious.Checked", rdbPrevious.Checked.ToString)
            f &= "g"
            ' An empty previous folder shows both captions; otherwise the label shows the first
            ' caption and the shortened folder, and the option contributes the full folder only
            ' when checked.
            tmpStr = GetDir(m_FolderPrevious, True)
            If tmpStr = "" Then
                Me.rdbPrevious.Text = Me.m_rdbPrevious1Text & " " & m_rdbPrevious2Text
            Else
                f &= "h"
                Me.rdbPrevious.Text = Me.m_rdbPrevious1Text & " " _
                & GetDir(GetShortenedPath(m_FolderPrevious, m_ShortenFactor), True)
                If Me.rdbPrevious.Checked Then
                    DisplayPath = tmpStr
                End If
            End If
            f &= "i"
            LogValue("DisplayPath", DisplayPath)
            ' Writing cboSaveIn raises cboSaveIn_TextChanged, which resets m_SaveAttPath and
            ' m_SaveAttPathParent to this path; an attachment folder chosen explicitly still wins
            ' through the Def fields.
            Me.cboSaveIn.Text = DisplayPath
            Return DisplayPath
        Catch Exp As Exception
            LogError(Exp, "")
            m_LastError &= ";FillPath: " & Exp.Message & "//" & If(Exp.InnerException Is Nothing, "", Exp.InnerException.ToString)
            Return ""
        Finally
            LogMethodTrace("FillPath (" & f & ")", False)
        End Try
    End Function

    ''' <summary>
    ''' Joins the root and up to three levels, trimming each and passing it through GetDir, and
    ''' skips empty levels one by one; a non-empty Sub2Dir is still appended after an empty SubDir.
    ''' An error is recorded and gives an empty string.
    ''' </summary>
    Private Function GetPath(ByVal RootDir As String, _
    Optional ByVal MainDir As String = "", Optional ByVal SubDir As String = "", Optional ByVal Sub2Dir As String = "") As String
        '22 Jun 2009 - Changed to insert a backslash
        Try
            Dim tmpStr As String = GetDir(RootDir.Trim, True)
            If MainDir <> "" Then tmpStr = tmpStr & GetDir(MainDir.Trim, True)
            If SubDir <> "" Then tmpStr = tmpStr & GetDir(SubDir.Trim, True)
            If Sub2Dir <> "" Then tmpStr = tmpStr & GetDir(Sub2Dir.Trim, True)

            Return tmpStr
        Catch Exp As Exception
            m_LastError &= "; GetPath(" & RootDir.ToString & "): " & Exp.Message
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Resolves FavoriteName.lnk in the favorites folder to its target and appends the sublevels;
    ''' Sub2Path is used only together with Sub1Path, and nothing is appended when the shortcut does
    ''' not resolve. An empty favorite name gives an empty string.
    ''' </summary>
    Private Function GetFavoritePath(ByVal RootDir As String, ByVal FavoriteName As String, ByVal Sub1Path As String, ByVal Sub2Path As String) As String
        Try
            If FavoriteName = "" Then Return ""
            Static bSpecialFavs As Boolean = False
            If bSpecialFavs Then Return ""
            Dim RightPath As String
            RightPath = GetDir(RootDir, True) & FavoriteName & ".lnk"
            RightPath = GetDir(ResolveShortcut(RightPath), True)
            If RightPath <> "" AndAlso Sub1Path <> "" Then
                RightPath = RightPath & GetDir(Sub1Path, True)
                If Sub2Path <> "" Then RightPath = RightPath & GetDir(Sub2Path, True)
            End If

            Return RightPath
        Catch Exp As Exception
            m_LastError &= "; GetFavoritePath: " & Exp.Message
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Opens the folder browser at the typed path when it passes the drive check and WillBePathNET,
    ''' at the path WillBePathNET suggests when it does not, and at the desktop when nothing is
    ''' typed. A failed drive check shows a message and skips the browser, and an empty browser
    ''' result leaves cboSaveIn unchanged.
    ''' </summary>
    Private Sub btnSaveInBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveInBrowse.Click
        Try
            Dim DefaultPath As String = ""
            Dim SuggestedPath As String = ""
            Dim tmpPath As String = Me.cboSaveIn.Text.Trim
            LogValue("btnSaveInBrowse_Click", True)
            
            If tmpPath = "" Then
                DefaultPath = My.Computer.FileSystem.SpecialDirectories.Desktop
            Else
                'Check drives
                Dim arrDrives As List(Of String) = LocalNetwork.DriveList(tmpPath, "", "", "", "")
                If LocalNetwork.CheckDrives(arrDrives) = False Then
                    MsgBox(LanReg.LAN.ResString(101, ILang.ResStringType.RSMsgBoxes, Nothing), MsgBoxStyle.Exclamation, "MailToFileXL")
                    cboSaveIn.Focus()
                    Exit Sub
                End If
                Dim errmsg As String = ""
                If InteropForms.WillBePathNET(tmpPath, SuggestedPath, errmsg) Then
                    DefaultPath = tmpPath
                Else
                    If errmsg <> "" Then m_LastError &= "; WillBePathNET: " & errmsg & "(f=" & f & ")"
                    DefaultPath = SuggestedPath
                End If
            End If

            Dim newpath As String = M2FLib.BrowseFolder(Me, Me.FolderBrowserDialog1, DefaultPath, m_BrowseFolderCaption)
            If newpath <> "" Then
                Me.cboSaveIn.Text = newpath
            End If
        Catch Exp As Exception
            LogError(Exp, "")
        Finally
            LogValue("btnSaveInBrowse_Click", False)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the browser at the explicitly chosen attachment folder, else at the current save
    ''' path; a path rejected by WillBePathNET ends the click without a dialog. A chosen folder is
    ''' stored in m_SaveAttPathDef, so it survives later edits of cboSaveIn, and is shown in the
    ''' tooltip.
    ''' </summary>
    Private Sub btnSaveAttDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAttDir.Click
        If m_SaveAttPathDef <> "" Then
            m_SaveAttPath = m_SaveAttPathDef
        End If
        If m_SaveAttPath = "" Then m_SaveAttPath = cboSaveIn.Text
        If m_SaveAttPath <> "" Then
            If Not InteropForms.WillBePathNET(m_SaveAttPath, , ) Then
                Exit Sub
            End If
        End If
        Dim newpath As String = M2FLib.BrowseFolder(Me, Me.FolderBrowserDialog1, M2FLib.GetDir(m_SaveAttPath, True), m_BrowseFolderCaption)
        If newpath <> "" Then
            m_SaveAttPath = newpath
            m_SaveAttPathDef = m_SaveAttPath
            InteractorTooltips.SetToolTip(Me.btnSaveAttDir, m_AttachmentsWillBeSavedIn & m_SaveAttPath)
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of btnSaveAttDir_Click for the parent mail's attachments, using the Parent
    ''' fields and button.
    ''' </summary>
    Private Sub btnSaveAttDirParent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAttDirParent.Click
        If m_SaveAttPathParentDef <> "" Then
            m_SaveAttPathParent = m_SaveAttPathParentDef
        End If

        If m_SaveAttPathParent = "" Then m_SaveAttPathParent = cboSaveIn.Text
        If m_SaveAttPathParent <> "" Then
            If Not InteropForms.WillBePathNET(m_SaveAttPathParent, , ) Then
                Exit Sub
            End If
        End If
        Dim newpath As String = M2FLib.BrowseFolder(Me, Me.FolderBrowserDialog1, M2FLib.GetDir(m_SaveAttPathParent, True), m_BrowseFolderCaption)
        If newpath <> "" Then
            m_SaveAttPathParent = newpath
            m_SaveAttPathParentDef = m_SaveAttPathParent
            InteractorTooltips.SetToolTip(Me.btnSaveAttDirParent, m_AttachmentsWillBeSavedIn & m_SaveAttPathParent)
        End If
    End Sub


    ' Me.cboDir1Folder.Text: Root1 + folder1
    Private Sub cboDir1Folder_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDir1Folder.SelectedIndexChanged
        ' Choosing another top-level folder empties the first sublevel so its old subfolders are
        ' not offered; cboDir1Sub1_Enter reloads it because it fills the list only while it is
        ' empty. The next handler does the same one level down.
        Me.cboDir1Sub1.Items.Clear()
        Me.cboDir1Sub1.Text = ""
    End Sub
    Private Sub cboDir1Sub1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDir1Sub1.SelectedIndexChanged
        Me.cboDir1Sub2.Items.Clear()
        Me.cboDir1Sub2.Text = ""
    End Sub

    Private Sub cboDir2Folder_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDir2Folder.SelectedIndexChanged
        Me.cboDir2Sub1.Items.Clear()
        Me.cboDir2Sub1.Text = ""
    End Sub
    Private Sub cboDir2Sub1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDir2Sub1.SelectedIndexChanged
        Me.cboDir2Sub2.Items.Clear()
        Me.cboDir2Sub2.Text = ""
    End Sub

    Private Sub cboFavsSub1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFavsSub1.SelectedIndexChanged
        Me.cboFavsSub2.Items.Clear()
        Me.cboFavsSub2.Text = ""
    End Sub


    ''' <summary>
    ''' Assigns rather than appends, so m_Flow starts over each time the first tree's top-level
    ''' folder text changes and begins with the rebuilt save path.
    ''' </summary>
    Private Sub cboDir1Folder_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDir1Folder.TextChanged
        Try
            FillPath()
            m_Flow = "<Dir1Folder>(" & cboSaveIn.Text & ")"

        Catch Exp As Exception
            m_LastError &= "; cboDir1Folder:" & Exp.Message
        End Try
    End Sub

    ''' <summary>
    ''' Fills the first sublevel lazily with the subfolder names of the chosen top-level folder,
    ''' only while its list is empty and a folder is chosen; a missing folder leaves the list empty
    ''' and adds "5" to the trace.
    ''' </summary>
    Private Sub cboDir1Sub1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDir1Sub1.Enter
        Try
            m_Flow &= ";<cboDir1Sub1>"
            If cboDir1Sub1.Items.Count = 0 AndAlso cboDir1Folder.Text <> "" Then
                Dim xdir As String
                m_Flow &= "1"
                xdir = GetDir(m_FolderKlPrRoot, True) & cboDir1Folder.Text
                m_Flow &= "2"
                If System.IO.Directory.Exists(xdir) Then
                    m_Flow &= "3"
                    With cboDir1Sub1
                        Dim tmpStr As String
                        For Each dirName As String In IO.Directory.GetDirectories(xdir)
                            dirName = GetDir(dirName, False)
                            ' Longer names go into the trace as their last seven characters, e.g.
                            ' "Customers2" is logged as "tomers2".
                            If dirName.Length > 7 Then
                                m_Flow &= "4[" & dirName.Substring(dirName.Length - 7) & "]"
                            Else
                                m_Flow &= "4[" & dirName & "]"
                            End If
                            ' The text after the last backslash is the folder's own name, e.g.
                            ' "C:\Data\Clients\North" gives "North".
                            tmpStr = dirName.Substring(dirName.LastIndexOf("\") + 1)
                            .Items.Add(tmpStr)
                        Next
                    End With
                Else
                    m_Flow &= "5"
                End If
            End If

        Catch Exp As Exception
            m_LastError &= "; Dir1Sub1:" & Exp.Message
        End Try

    End Sub

    Private Sub cboDir1Sub1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDir1Sub1.TextChanged
        Try
            FillPath()
            m_Flow &= ";1"
        Catch Exp As Exception
            m_LastError &= "; Dir1Sub1:" & Exp.Message
        End Try
    End Sub

    ''' <summary>
    ''' Like cboDir1Sub1_Enter one level deeper: the folder path is built from the root, the
    ''' top-level folder and the first sublevel text, and the trace uses the letters a to e.
    ''' </summary>
    Private Sub cboDir1Sub2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDir1Sub2.Enter
        Try
            Dim es As String = GetDir(GetDir(m_FolderKlPrRoot, True) & cboDir1Folder.Text, True) & cboDir1Sub1.Text
            m_Flow &= ";<Dir1sub2>"
            If cboDir1Sub2.Items.Count = 0 AndAlso cboDir1Sub1.Text <> "" Then
                m_Flow &= "a"
                If System.IO.Directory.Exists(es) Then
                    m_Flow &= "b"
                    With cboDir1Sub2
                        Dim tmpStr As String
                        For Each dirName As String In IO.Directory.GetDirectories(es)
                            dirName = GetDir(dirName, False)
                            tmpStr = dirName.Substring(dirName.LastIndexOf("\") + 1)
                            .Items.Add(tmpStr)
                            If dirName.Length > 7 Then
                                m_Flow &= "c[" & dirName.Substring(dirName.Length - 7) & "]"
                            Else
                                m_Flow &= "c[" & dirName & "]"
                            End If
                        Next
                    End With
                    Console.WriteLine(Me.cboDir1Sub2.Items.Count & " items added to Me.cboDir1Sub2")
                Else
                    m_Flow &= "d"
                End If
            Else
                m_Flow &= "e"
            End If

        Catch Exp As Exception
            m_LastError &= "; Dir1Sub2:" & Exp.Message
        End Try
    End Sub

    ''' <summary>
    ''' Appends the three texts of the first tree when its second sublevel loses focus, e.g.
    ''' "[Clients|North|Invoices]".
    ''' </summary>
    Private Sub cboDir1Sub2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDir1Sub2.Leave
        m_Flow &= ";[" & cboDir1Folder.Text & "|" & cboDir1Sub1.Text & "|" & cboDir1Sub2.Text & "]"

    End Sub
    Private Sub cboDir1Sub2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDir1Sub2.TextChanged
        Try
            FillPath()
            m_Flow &= ";2"
        Catch Exp As Exception
            m_LastError &= "; Dir1Sub2:" & Exp.Message
        End Try
    End Sub

    Private Sub cboDir2Folder_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDir2Folder.TextChanged
        Try
            FillPath()
        Catch Exp As Exception
            m_LastError &= "; cboDir2Folder:" & Exp.Message
        End Try
    End Sub

    ''' <summary>
    ''' Same lazy loading for the second tree, without tracing and without passing the names through
    ''' GetDir first.
    ''' </summary>
    Private Sub cboDir2Sub1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDir2Sub1.Enter
        Try
            If cboDir2Sub1.Items.Count = 0 AndAlso cboDir2Folder.Text <> "" Then
                Dim xdir As String = GetDir(m_FolderCorrRoot, True) & cboDir2Folder.Text
                If System.IO.Directory.Exists(xdir) Then
                    With cboDir2Sub1
                        For Each dirName As String In IO.Directory.GetDirectories(xdir)
                            Dim tmpStr As String
                            tmpStr = dirName.Substring(dirName.LastIndexOf("\") + 1)
                            .Items.Add(tmpStr)
                        Next
                    End With
                End If
            End If

        Catch Exp As Exception
            m_LastError &= "; Dir2Sub1:" & Exp.Message
        End Try

    End Sub
    Private Sub cboDir2Sub1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDir2Sub1.TextChanged
        Try
            FillPath()
        Catch Exp As Exception
            m_LastError &= "; Dir2Sub1:" & Exp.Message
        End Try
    End Sub

    Private Sub cboDir2Sub2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDir2Sub2.Enter
        Try
            If cboDir2Sub2.Items.Count = 0 AndAlso cboDir2Sub1.Text <> "" Then
                Dim xdir As String = GetDir(GetDir(m_FolderCorrRoot, True) & cboDir2Folder.Text, True) & cboDir2Sub1.Text
                If System.IO.Directory.Exists(xdir) Then
                    With cboDir2Sub2
                        Dim tmpStr As String
                        For Each dirName As String In IO.Directory.GetDirectories(xdir)
                            tmpStr = dirName.Substring(dirName.LastIndexOf("\") + 1)
                            .Items.Add(tmpStr)
                        Next
                    End With
                End If
            End If

        Catch Exp As Exception
            m_LastError &= "; Dir1Sub2:" & Exp.Message
        End Try
    End Sub
    Private Sub cboDir2Sub2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDir2Sub2.TextChanged
        Try
            FillPath()
        Catch Exp As Exception
            m_LastError &= "; Dir2Sub2:" & Exp.Message
        End Try
    End Sub

    ''' <summary>
    ''' Choosing another favorite invalidates both sublevels: their lists are cleared, texts emptied
    ''' and the path rebuilt so cboSaveIn shows the new favorite's target at once. Errors while
    ''' clearing are ignored.
    ''' </summary>
    Private Sub cboFavsFolder_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFavsFolder.SelectedIndexChanged
        Try
            Me.cboFavsSub1.Items.Clear()

        Catch Exp As Exception
        End Try
        Try
            Me.cboFavsSub2.Items.Clear()

        Catch Exp As Exception
        End Try
        Me.cboFavsSub1.Text = ""
        Me.cboFavsSub2.Text = ""
        FillPath()

    End Sub

    Private Sub cboFavsSub1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFavsSub1.Enter
        Try
            ' LoadFavorites adds one blank entry, so a count of one or less means no favorite is
            ' listed and there is nothing to load.
            If Me.cboFavsFolder.Items.Count <= 1 Then
                Me.cboFavsSub1.Text = ""
                Exit Sub
            End If
            If cboFavsSub1.Items.Count = 0 AndAlso Me.cboFavsFolder.Text <> "" Then
                ' Subfolders are read from the target of the favorite's shortcut file, not from
                ' the favorites folder itself.
                Dim xdir As String = ResolveShortcut(GetDir(m_FolderFavs, True) & Me.cboFavsFolder.Text & ".lnk")
                If System.IO.Directory.Exists(xdir) Then
                    With Me.cboFavsSub1
                        Dim tmpStr As String

                        For Each dirName As String In IO.Directory.GetDirectories(xdir)
                            tmpStr = dirName.Substring(dirName.LastIndexOf("\") + 1)
                            .Items.Add(tmpStr)
                        Next
                    End With

                End If
            End If

        Catch Exp As Exception
            m_LastError &= "; FavsSub1:" & Exp.Message
        End Try
    End Sub


    Private Sub cbofavsSub1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFavsSub1.TextChanged
        Try
            FillPath()
        Catch Exp As Exception
            m_LastError &= "; favsSub1:" & Exp.Message
        End Try
    End Sub

    Private Sub cbofavsSub2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFavsSub2.Enter
        Try
            ' Without a first-sublevel list there is nothing to descend into, so the second
            ' sublevel text is cleared and its list stays empty.
            If cboFavsSub1.Items.Count = 0 Then
                Me.cboFavsSub2.Text = ""
                Exit Sub
            End If
            If cboFavsSub2.Items.Count = 0 AndAlso cboFavsSub1.Text <> "" Then
                ' The folder to list is the resolved favorite target followed by the first
                ' sublevel text.
                Dim xdir As String = GetDir(ResolveShortcut(GetDir(m_FolderFavs, True) & cboFavsFolder.Text & ".lnk"), True) & cboFavsSub1.Text
                If System.IO.Directory.Exists(xdir) Then
                    With Me.cboFavsSub2
                        Dim tmpStr As String

                        For Each dirName As String In IO.Directory.GetDirectories(xdir)
                            tmpStr = dirName.Substring(dirName.LastIndexOf("\") + 1)
                            .Items.Add(tmpStr)
                        Next
                    End With
                End If
            End If

        Catch Exp As Exception
            m_LastError &= "; FavsSub2:" & Exp.Message
        End Try
    End Sub

    Private Sub cbofavsSub2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFavsSub2.TextChanged
        Try
            FillPath()
        Catch Exp As Exception
            m_LastError &= "; favsSub2:" & Exp.Message
        End Try
    End Sub

    Private Sub chkSaveAtt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSaveAtt.CheckedChanged
        If m_AttachmentFolders Then
            btnSaveAttDir.Enabled = chkSaveAtt.Checked
        End If
    End Sub
    Private Sub chkSaveAttParent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSaveAttParent.CheckedChanged
        If m_AttachmentFolders Then
            btnSaveAttDirParent.Enabled = chkSaveAttParent.Checked
        End If
    End Sub


    ''' <summary>
    ''' Each change of the save path, typed or set by FillPath, becomes the default attachment
    ''' folder for both mails; the tooltips follow it only while no attachment folder was picked
    ''' explicitly, because SaveAttPath then returns the picked one.
    ''' </summary>
    Private Sub cboSaveIn_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSaveIn.TextChanged
        Try
            m_SaveAttPath = cboSaveIn.Text
            m_SaveAttPathParent = cboSaveIn.Text
            If m_SaveAttPathDef = "" Then
                InteractorTooltips.SetToolTip(Me.btnSaveAttDir, m_AttachmentsWillBeSavedIn & m_SaveAttPath)
            End If
            If m_SaveAttPathParentDef = "" Then
                InteractorTooltips.SetToolTip(Me.btnSaveAttDirParent, m_AttachmentsWillBeSavedIn & m_SaveAttPathParent)
            End If
        Catch exp As Exception
            LogError(exp, "cboSaveIn_TextChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Closes the reused shortcut dialog and calls M2FLib.Dispose_oShell; both are wrapped in Try
    ''' blocks with empty handlers so their errors do not escape from the closing event.
    ''' </summary>
    Private Sub Interactor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            Try
                If m_fsc IsNot Nothing Then
                    m_fsc.Close()
                    m_fsc = Nothing
                End If
            Catch ex As Exception
            End Try
            M2FLib.Dispose_oShell()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text after the last backslash, or DirName unchanged when it has none;
    ''' "C:\Data\Clients" gives "Clients", and "C:\Data\" gives an empty string.
    ''' </summary>
    Private Function GetSubdir(ByVal DirName As String) As String
        Try
            Dim strDir As String = DirName
            Dim Parentpart As String = ""
            If strDir.Contains("\") Then
                Parentpart = DirName.Substring(0, DirName.LastIndexOf("\"))
                If Parentpart.Length < DirName.Length Then
                    strDir = DirName.Substring(Parentpart.Length + 1)
                Else
                    strDir = ""
                End If
            Else
                strDir = DirName
            End If
            Return strDir
        Catch Exp As Exception
            m_LastError &= "; GetSubdir: " & Exp.Message
            Return DirName
        End Try

    End Function

    ''' <summary>
    ''' Removes invalid path and file-name characters from the part after the drive while keeping
    ''' the separators, then drops a space before a backslash. E.g. "C:\Data\Q?A \Notes" keeps "C:"
    ''' and becomes "C:\Data\QA\Notes". A path starting with two separators is cleaned as a whole,
    ''' and a text without a separator is returned as typed.
    ''' </summary>
    Private Function FixPathname(ByVal FullPathname As String) As String
        Dim strPath As String = FullPathname
        Dim sep As Char = System.IO.Path.DirectorySeparatorChar
        Dim rootPortion As String = ""
        If Not FullPathname.Contains(sep) Then Return FullPathname

        'In case of network folder, save begin    
        If Not FullPathname.StartsWith(sep & sep) Then
            ' The part before the first separator, such as "C:", is set aside so its colon, which
            ' GetInvalidFileNameChars contains, survives the cleaning.
            rootPortion = FullPathname.Substring(0, FullPathname.IndexOf(sep))
            strPath = FullPathname.Substring(FullPathname.IndexOf(sep))
        End If
        Dim invalidChars As String = New String(System.IO.Path.GetInvalidPathChars()) &
                                     New String(System.IO.Path.GetInvalidFileNameChars())

        For Each c As Char In invalidChars
            If c <> sep AndAlso strPath.Contains(c) Then
                strPath = strPath.Replace(c, "")
            End If
        Next

        ' One space per separator is removed, e.g. "Data  \" becomes "Data \".
        strPath = strPath.Replace(" \", "\")

        Return rootPortion & strPath
    End Function

    ''' <summary>
    ''' Runs on every activation, but the flag limits the write to the first activation after
    ''' ResetTheScreen, so later activations do not overwrite the user's edits.
    ''' </summary>
    Private Sub clsInteractor_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        'Moved from cboSaveIn_Textchanged, where it started in error (2 DoEvents after activation)
        If m_SetInitialPath Then
            LogLog("clsInteractor_Activated (setting initial path)", CLogger.LogCommandType.StandardLog_Command)
            cboSaveIn.Text = m_SavePath
            m_SetInitialPath = False
            LogValue(" Me.cboSaveIn.Text", cboSaveIn.Text)
        End If
    End Sub

    Private Sub clsInteractor_Load(sender As Object, e As EventArgs) Handles Me.Load
        LogLog("clsInteractor_Load", CLogger.LogCommandType.StandardLog_Command)
        LogValue(" Me.cboSaveIn.Text", cboSaveIn.Text)
    End Sub

    ''' <summary>
    ''' Opens the shortcut dialog for the cleaned save path, with the path's last folder name as the
    ''' suggested shortcut name, e.g. "C:\Data\Clients" suggests "Clients"; the favorites are
    ''' reloaded afterwards if the dialog reports a change. The 195-character check matches
    ''' btnSave_Click.
    ''' </summary>
    Private Sub btnShortcut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShortcut.Click
        Try
            'Set the initial ShortcutName
            cboSaveIn.Text = FixPathname(cboSaveIn.Text)
            'Check on length of Path
            If GetDir(cboSaveIn.Text, True).Length > 195 Then
                MsgBox(m_ErrorMsgPathTooLong, MsgBoxStyle.Critical, "MailToFileXL")
                cboSaveIn.Focus()
                Exit Sub
            End If
            'We are going to save this mail to the save dir, but also want to create a shortcut
            'First find the current save dir
            Dim CurrentSaveDir As String = GetDir(cboSaveIn.Text, False)
            Dim lastBackslash As Integer = CurrentSaveDir.LastIndexOf("\")
            'Next the initial text for the name of the shortcut
            Dim initialText As String = IIf(lastBackslash = 0, CurrentSaveDir, CurrentSaveDir.Substring(lastBackslash + 1))

            ' The dialog is created once and kept in m_fsc, so its Changed flag is reset before
            ' each showing.
            If m_fsc Is Nothing Then m_fsc = New frmShortcuts
            With m_fsc
                .Changed = False   'Reset the checks
                .scCaption = m_ShortcutCaption
                .scAddCaption = LanReg.LAN.ResString(54, ILang.ResStringType.RSMsgBoxes, Nothing)
                .scDeleteCaption = LanReg.LAN.ResString(52, ILang.ResStringType.RSMsgBoxes, Nothing)
                ' The close caption keeps the resource text's first letter and lowercases the
                ' rest, e.g. "CLOSE" becomes "Close".
                .scCloseCaption = LanReg.LAN.ResString(69, ILang.ResStringType.RSCaptions, Nothing).Substring(0, 1) & LanReg.LAN.ResString(69, ILang.ResStringType.RSCaptions, Nothing).Substring(1).ToLower
                .scPrompt = m_ShortcutPrompt
                .scDeleteQuestion = m_ShortcutDelete
                .scInitialText = initialText
                .scFolderFavs = m_FolderFavs
                .scFullPath = CurrentSaveDir
                .ShowDialog(Me)
                ' Reloading with a leading blank keeps the favorites combo in the shape
                ' ResetTheScreen builds, which cboFavsSub1_Enter relies on.
                If .Changed Then LoadFavorites(cboFavsFolder, m_FolderFavs, True)
            End With
        Catch ex As Exception
            LogError(ex, "btnShortcut_Click")
        End Try

    End Sub

End Class
