' Builds and finds the add-in's buttons on Outlook's classic CommandBar menus and toolbars, for
' both explorer and inspector windows. Each spec function returns an M2F_Button that gives
' caption, tooltip, face, group break, target bar and position. GetButton takes one spec and
' resolves the target bar through GetMailToFileMenu or GetInspectorBar. It then refreshes the
' tooltips of buttons already on that bar, and returns the control that matches the caption or
' builds a new one with MakeButton. Bar lookup runs through GetOutlookBar or GetInspectorBar and
' then GetBar, falling back to Dutch bar names and fixed indexes. Every lookup matches on caption,
' so the registry caption from M2FMenCaption decides whether an existing popup or button is found
' again.
Imports Office = Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

Module MenuBarMgr
	''' <summary>
	''' Picks the bar a button lands on. GetMailToFileMenu turns FileMenubar into the add-in's popup
	''' under the File menu, InfoMenubar into the Help menu's dropdown, and StandardBar into the
	''' Standard toolbar itself.
	''' </summary>
	Public Enum OutlookBars
        FileMenubar = 1
        InfoMenubar = 2
        StandardBar = 3
    End Enum
    ''' <summary>
    ''' Specification for one button. Ranking is the 1-based target position on its bar. A nonzero
    ''' PictureIndex gives the button a face in MakeButton: 101 the FileOpen image, any other the
    ''' MailToFile image, as on the ribbon.
    ''' </summary>
    Public Structure M2F_Button
        Public Caption As String
        Public Style As Office.MsoButtonStyle
        Public Tooltip As String
        Public PictureIndex As Int32
        Public BeginGroup As Boolean
        Public Ranking As Int32
        Public Location As OutlookBars
    End Structure
    ''' <summary>
    ''' The ampersand marks the access key. M2FMenCaption also falls back to this text when the
    ''' registry value is empty or reading it fails.
    ''' </summary>
    Private Const M2FMenDefaultCaption As String = "&MailToFile" ' Caption indien nog niet bewaard
    ''' <summary>
    ''' A fixed text that is neither localised nor read from the registry. It is used only by
    ''' MailToStyleInspectorButtonSpecs.
    ''' </summary>
    Private Const ESCaption As String = "&MailToStyle"
    ''' <summary>
    ''' Each spec function fills a fresh structure on every call, so captions and tooltips are read
    ''' again through LAN() each time and follow the current language. Ranking 4 places this entry
    ''' fourth in the add-in's File popup.
    ''' </summary>
    Public Function LegacyButtonSpecs() As M2F_Button
        With LegacyButtonSpecs
            .BeginGroup = False
            .Caption = LAN().ResString(RSCaptions.RC_LegacyButtonCap)
            .Location = OutlookBars.FileMenubar
            .PictureIndex = 0
            .Ranking = 4
            .Style = Office.MsoButtonStyle.msoButtonIconAndCaption
            .Tooltip = LAN().ResString(RSCaptions.RC_LegacyButtonTT)
        End With
    End Function
    ''' <summary>
    ''' BeginGroup starts a separator here. Ranking 3 places the entry between the file-open entry
    ''' at 2 and the legacy entry at 4 in the same popup.
    ''' </summary>
    Public Function VeelToFileButtonSpecs() As M2F_Button
        With VeelToFileButtonSpecs
            .BeginGroup = True
            .Caption = LAN().ResString(RSCaptions.RC_ManyMoreCap)
            .Location = OutlookBars.FileMenubar
            .PictureIndex = 0
            .Ranking = 3
            .Style = Office.MsoButtonStyle.msoButtonIconAndCaption
            .Tooltip = LAN().ResString(RSCaptions.RC_ManyMoreTT)
        End With
    End Function
    ''' <summary>
    ''' The caption is the same registry text that names the popup itself. PictureIndex 100 gives
    ''' the MailToFile face. The tooltip depends on the licence, so a StyleToolsOnly licence shows
    ''' the MailToStyle text instead.
    ''' </summary>
    Public Function MailToFileMenuButtonSpecs() As M2F_Button
        With MailToFileMenuButtonSpecs
            .BeginGroup = False
            .Caption = M2FMenCaption()
            .Location = OutlookBars.FileMenubar
            .PictureIndex = 100
            .Ranking = 1
            .Style = Office.MsoButtonStyle.msoButtonIconAndCaption
            If REG().MailToFileLicense = ulLicType.StyleToolsOnly Then
                .Tooltip = LAN().ResString(RSCaptions.RC_MailToStyleTT)
            Else
                .Tooltip = LAN().ResString(RSCaptions.RC_M2FTT01)
            End If
        End With
    End Function
    ''' <summary>
    ''' Uses the same caption, face and licence-dependent tooltip as the menu variant, but sits
    ''' third on the Standard toolbar. The inspector variant below differs from this one only in
    ''' Ranking.
    ''' </summary>
    Public Function MailToFileMainButtonSpecs() As M2F_Button
        With MailToFileMainButtonSpecs
            .BeginGroup = False
            .Caption = M2FMenCaption()
            .Location = OutlookBars.StandardBar
            .PictureIndex = 100
            .Ranking = 3
            .Style = Office.MsoButtonStyle.msoButtonIconAndCaption
            If REG().MailToFileLicense = ulLicType.StyleToolsOnly Then
                .Tooltip = LAN().ResString(RSCaptions.RC_MailToStyleTT)
            Else
                .Tooltip = LAN().ResString(RSCaptions.RC_M2FTT01)
            End If
        End With
    End Function
    ''' <summary>
    ''' When GetButton is called with an Inspector and no application, this spec points at that
    ''' inspector's own Standard toolbar, fourth position.
    ''' </summary>
    Public Function MailToFileInspectorButtonSpecs() As M2F_Button
        With MailToFileInspectorButtonSpecs
            .BeginGroup = False
            .Caption = M2FMenCaption()
            .Location = OutlookBars.StandardBar
            .PictureIndex = 100
            .Ranking = 4
            .Style = Office.MsoButtonStyle.msoButtonIconAndCaption
            If REG().MailToFileLicense = ulLicType.StyleToolsOnly Then
                .Tooltip = LAN().ResString(RSCaptions.RC_MailToStyleTT)
            Else
                .Tooltip = LAN().ResString(RSCaptions.RC_M2FTT01)
            End If
        End With
    End Function
    ''' <summary>
    ''' PictureIndex 101 makes MakeButton paste the FileOpen image. GetButton also looks up this
    ''' caption on every target bar to refresh its tooltip.
    ''' </summary>
    Public Function FileOpenMenuButtonSpecs() As M2F_Button
        With FileOpenMenuButtonSpecs
            .BeginGroup = False
            .Caption = LAN().ResString(RSCaptions.RC_OpenBestandCap)
            .Location = OutlookBars.FileMenubar
            .PictureIndex = 101
            .Ranking = 2
            .Style = Office.MsoButtonStyle.msoButtonIconAndCaption
            .Tooltip = LAN().ResString(RSCaptions.RC_OpenBestandTT)
        End With
    End Function
    ''' <summary>
    ''' Takes a separate main-bar caption. Because FindButton matches on caption, this control is
    ''' treated as distinct from the file-open entry in the File popup.
    ''' </summary>
    Public Function FileOpenMainButtonSpecs() As M2F_Button
        With FileOpenMainButtonSpecs
            .BeginGroup = False
            .Caption = LAN().ResString(RSCaptions.RC_OpenBestandMainbarCap)
            .Location = OutlookBars.StandardBar
            .PictureIndex = 101
            .Ranking = 2
            .Style = Office.MsoButtonStyle.msoButtonIconAndCaption
            .Tooltip = LAN().ResString(RSCaptions.RC_OpenBestandTT)
        End With
    End Function
    ''' <summary>
    ''' The caption-only style with PictureIndex 0 means no face is pasted. GetButton re-applies the
    ''' tooltip for this caption on every call.
    ''' </summary>
    Public Function HelpFileMenuButtonSpecs() As M2F_Button
        With HelpFileMenuButtonSpecs
            .BeginGroup = True
            .Caption = LAN().ResString(RSCaptions.RC_HandleidingCap)
            .Location = OutlookBars.FileMenubar
            .PictureIndex = 0
            .Ranking = 5
            .Style = Office.MsoButtonStyle.msoButtonCaption
            .Tooltip = LAN().ResString(RSCaptions.RC_HandleidingTT)
        End With
    End Function
    ''' <summary>
    ''' Targets the Help dropdown at position 7. If that dropdown holds fewer controls, MakeButton
    ''' places the button at the current count instead.
    ''' </summary>
    Public Function HelpInfoMenuButtonSpecs() As M2F_Button
        With HelpInfoMenuButtonSpecs
            .BeginGroup = True
            .Caption = LAN().ResString(RSCaptions.RC_HandleidingCap)
            .Location = OutlookBars.InfoMenubar
            .PictureIndex = 0
            .Ranking = 7
            .Style = Office.MsoButtonStyle.msoButtonCaption
            .Tooltip = LAN().ResString(RSCaptions.RC_HandleidingTT)
        End With
    End Function
    ''' <summary>
    ''' Sixth entry in the File popup and text only. It has no group break, so it stays in the group
    ''' opened by the help entry at 5.
    ''' </summary>
    Public Function OptionsMenuButtonSpecs() As M2F_Button
        With OptionsMenuButtonSpecs
            .BeginGroup = False
            .Caption = LAN().ResString(RSCaptions.RC_OptiemenuCap)
            .Location = OutlookBars.FileMenubar
            .PictureIndex = 0
            .Ranking = 6
            .Style = Office.MsoButtonStyle.msoButtonCaption
            .Tooltip = LAN().ResString(RSCaptions.RC_OptiemenuTT)
        End With
    End Function
    ''' <summary>
    ''' Uses the fixed ESCaption, so it is found and created regardless of the registry caption. It
    ''' shares position 4 and the MailToFile face with MailToFileInspectorButtonSpecs.
    ''' </summary>
    Public Function MailToStyleInspectorButtonSpecs() As M2F_Button
        With MailToStyleInspectorButtonSpecs
            .BeginGroup = False
            .Caption = ESCaption
            .Location = OutlookBars.StandardBar
            .PictureIndex = 100
            .Ranking = 4
            .Style = Office.MsoButtonStyle.msoButtonIconAndCaption
            .Tooltip = LAN().ResString(RSCaptions.RC_EBTT01)
        End With
    End Function

    ''' <summary>
    ''' Position 8 with a group break. When the popup holds fewer controls, MakeButton moves the
    ''' button to the last place instead.
    ''' </summary>
    Public Function TableViewMenuButtonSpecs() As M2F_Button
        With TableViewMenuButtonSpecs
            .BeginGroup = True
            .Caption = LAN().ResString(RSCaptions.RC_Tableviews)
            .Location = OutlookBars.FileMenubar
            .PictureIndex = 0
            .Ranking = 8
            .Style = Office.MsoButtonStyle.msoButtonCaption
            .Tooltip = LAN().ResString(RSCaptions.RC_Maintable)
        End With
    End Function
    ''' <summary>
    ''' Opens its own group at position 9. The backup entry at 10 follows directly in the same
    ''' group.
    ''' </summary>
    Public Function MaintenanceMenuButtonSpecs() As M2F_Button
        With MaintenanceMenuButtonSpecs
            .BeginGroup = True
            .Caption = LAN().ResString(RSCaptions.RC_M2FMaintenance)
            .Location = OutlookBars.FileMenubar
            .PictureIndex = 0
            .Ranking = 9
            .Style = Office.MsoButtonStyle.msoButtonCaption
            .Tooltip = LAN().ResString(RSCaptions.RC_M2FMaintenance)
        End With
    End Function
    ''' <summary>
    ''' Last entry of the maintenance group. On a popup with fewer than 10 controls, MakeButton
    ''' places it at the end.
    ''' </summary>
    Public Function BackupMenuButtonSpecs() As M2F_Button
        With BackupMenuButtonSpecs
            .BeginGroup = False
            .Caption = LAN().ResString(RSCaptions.RC_MDTBackupCap)
            .Location = OutlookBars.FileMenubar
            .PictureIndex = 0
            .Ranking = 10
            .Style = Office.MsoButtonStyle.msoButtonCaption
            .Tooltip = LAN().ResString(RSCaptions.RC_MDTBackupTT)
        End With
    End Function

    ''' <summary>
    ''' OLApplication takes precedence: when it is given, the bar is looked up in Expl or the active
    ''' explorer, and Inspector is used only when OLApplication is Nothing. With AutoArchiveBtn set,
    ''' the Start/Stop toggle's tooltip is refreshed in place of the main button's, and the returned
    ''' caption is given a leading ampersand.
    ''' </summary>
    Public Function GetButton(ByVal OLApplication As Outlook.Application, ByVal Inspector As Outlook.Inspector, ByRef Button_Specs As M2F_Button, Optional ByRef OnActionProc As String = "", Optional ByRef Expl As Outlook.Explorer = Nothing, Optional ByRef AutoArchiveBtn As Boolean = False) As Office.CommandBarButton
        'Assume Outlook Bar object is available
        On Error GoTo L0
        LogMethodTrace("GetButton", True)
        Dim Cmd As Office.CommandBar = Nothing
        If OLApplication IsNot Nothing Then
            Cmd = GetMailToFileMenu(OLApplication, Button_Specs.Location, Expl)
        ElseIf Inspector IsNot Nothing Then
            Cmd = GetInspectorBar(Inspector, Button_Specs.Location)
        End If
        ' Refreshing tooltips on a bar that already exists picks up the current language and
        ' licence for buttons made earlier. Each HasButton guard keeps Controls(caption) from
        ' raising when that caption is not on the bar.
        If Cmd IsNot Nothing Then
            If AutoArchiveBtn Then ' Change the caption in case of AutoArchive
                ' SetCommandBarButtonCaption turns AutoArchiveItems into &Stop or &Start, so the
                ' lookup finds the toggle under the caption it has now.
                If HasButton(Cmd, SetCommandBarButtonCaption(AutoArchiveItems)) Then
                    Cmd.Controls(SetCommandBarButtonCaption(AutoArchiveItems)).TooltipText = LAN().ResString(RSCaptions.RC_AASTT01)
                End If
            Else ' Willekeurige modules
                If HasButton(Cmd, M2FMenCaption()) Then
                    If REG().MailToFileLicense = ulLicType.StyleToolsOnly Then
                        Cmd.Controls(M2FMenCaption()).TooltipText = LAN().ResString(RSCaptions.RC_MailToStyleTT)
                    Else
                        Cmd.Controls(M2FMenCaption()).TooltipText = LAN().ResString(RSCaptions.RC_M2FTT01)
                    End If
                End If
            End If
            If HasButton(Cmd, LAN().ResString(RSCaptions.RC_HandleidingCap)) Then 'Pas de Button-naam aan
                Cmd.Controls(LAN().ResString(RSCaptions.RC_HandleidingCap)).TooltipText = LAN().ResString(RSCaptions.RC_HandleidingTT)
            End If
            If HasButton(Cmd, LAN().ResString(RSCaptions.RC_OpenBestandCap)) Then 'Pas de Button-naam aan
                Cmd.Controls(LAN().ResString(RSCaptions.RC_OpenBestandCap)).TooltipText = LAN().ResString(RSCaptions.RC_OpenBestandTT)
            End If
            ' Inspector bars are forced visible here. Explorer bars were already made visible in
            ' GetMailToFileMenu.
            If Inspector IsNot Nothing Then Cmd.Visible = True
        Else
            Call LogLog("Cmd Is Nothing (GetButton)", CLogger.LogCommandType.StandardLog_Command)
        End If
        ' FindButton matches only on caption, so any control with Button_Specs.Caption is reused
        ' whatever its other properties. When Cmd is Nothing, FindButton yields Nothing and
        ' MakeButton logs and returns Nothing, so GetButton returns Nothing.
        GetButton = FindButton(Cmd, Button_Specs)
        If GetButton Is Nothing Then GetButton = MakeButton(Cmd, Button_Specs)
        If GetButton IsNot Nothing Then
            If AutoArchiveBtn Then
                ' Adds the access-key marker when it is missing. For example, a caption of Start
                ' becomes &Start, the same form SetCommandBarButtonCaption produces.
                If Left(GetButton.Caption, 1) <> "&" Then GetButton.Caption = "&" & GetButton.Caption
            End If

            GetButton.Visible = True
            ' Office drops controls with a higher Priority first when a toolbar is too narrow.
            ' Priority 1 keeps this button from being dropped.
            GetButton.Priority = 1
        End If
        Cmd = Nothing
        LogMethodTrace("GetButton", False)
        Exit Function
L0:
        ' Resume Next continues with the statement after the one that failed. A COM error in one
        ' step is therefore logged and the later steps still run.
        Call Logger.ErrorR(Err.Description & " (GetButton)", Err.Number)
        Resume Next
        LogMethodTrace("GetButton (with serious error)", False)
        Return GetButton
    End Function
    ''' <summary>
    ''' Probes the bar by indexing Controls with the caption. A missing caption raises, and the
    ''' handler turns that into False.
    ''' </summary>
    Private Function HasButton(ByVal Cmb As Office.CommandBar, ByRef ButtonName As String) As Boolean
        On Error GoTo L0
        Dim Btn As Office.CommandBarButton = Cmb.Controls(ButtonName)
        Return True
L0:
        Return False
    End Function
    ''' <summary>
    ''' Returns Nothing both when no control has that caption and when Cmb itself is Nothing,
    ''' because both cases raise into the handler.
    ''' </summary>
    Private Function FindButton(ByVal Cmb As Office.CommandBar, ByRef Button_Specs As M2F_Button) As Office.CommandBarButton
        On Error GoTo L0
        FindButton = Cmb.Controls(Button_Specs.Caption)
        Exit Function
L0:
        Return Nothing
    End Function
    Private Function MakeButton(ByVal Cmb As Office.CommandBar, ByRef Button_Specs As M2F_Button) As Office.CommandBarButton
        If Cmb Is Nothing Then
            Call LogLog("Cmb Is Nothing in Function MakeButton!!", CLogger.LogCommandType.StandardLog_Command)
            Return Nothing
        End If
        On Error GoTo L0
        LogMethodTrace("MakeButton", True)
        ' The plain button is added at the end of the bar and the spec is applied afterwards. The
        ' final position is set later with Move.
        Dim CmdButton As Office.CommandBarButton = Cmb.Controls.Add(Office.MsoControlType.msoControlButton)
        With CmdButton
            .Style = Button_Specs.Style
            .Caption = Button_Specs.Caption
            .TooltipText = Button_Specs.Tooltip
            ' PasteFace reads its image from the clipboard, so the user's current clipboard image
            ' and text are saved first and put back once the face is set.
            If Button_Specs.PictureIndex <> 0 Then
                Dim CurrentClip As System.Drawing.Image = My.Computer.Clipboard.GetImage
                Dim CurrentClipText As String = My.Computer.Clipboard.GetText
                My.Computer.Clipboard.SetImage(If(Button_Specs.PictureIndex = 101, My.Resources.FileOpen, My.Resources.MailToFile))
                LogValue(".PictureIndex", CStr(Button_Specs.PictureIndex))
                .PasteFace()
                ' After clearing, the saved image and text are combined into one DataObject so
                ' they come back together.
                My.Computer.Clipboard.Clear()
                Dim RestoreClip As New System.Windows.Forms.DataObject
                If CurrentClip IsNot Nothing Then RestoreClip.SetImage(CurrentClip)
                If Not CurrentClipText Like "" Then RestoreClip.SetText(CurrentClipText)
                ' The clipboard is restored only when something was saved. The True argument keeps
                ' the data available after the add-in ends.
                If CurrentClip IsNot Nothing OrElse Not CurrentClipText Like "" Then System.Windows.Forms.Clipboard.SetDataObject(RestoreClip, True)
            End If
			.BeginGroup = Button_Specs.BeginGroup
			' Ranking is held within the bar, whose count already includes the new button. On a
			' bar that now holds 5 controls, Ranking 3 moves the button to position 3, while
			' Ranking 8 moves it to 5, the last place.
			If Button_Specs.Ranking <= Cmb.Controls.Count Then
                Call CmdButton.Move(, Button_Specs.Ranking)
            Else
                Call CmdButton.Move(, Cmb.Controls.Count)
            End If
            .Priority = 1
            .Visible = True
        End With

		LogMethodTrace("MakeButton", False)
		Return CmdButton
' A failure in any step is logged and execution resumes, so the button can come back with only
' part of its spec applied.
L0:
        Call Logger.ErrorR("MakeButton -> " & Err.Description, Err.Number)
        Resume Next
    End Function

#Region "Main Module Created Commandbutton"


#Region "Popup objects "


    ''' <summary>
    ''' Resolves the CommandBar that a spec's Location points to. For FileMenubar this is the
    ''' add-in's popup inside the File menu, found by registry caption and added if missing. For
    ''' InfoMenubar it is the Help dropdown, and for StandardBar the toolbar itself. A failing step
    ''' is resumed past, so a bar that cannot be reached leaves Cmb as Nothing.
    ''' </summary>
    Public Function GetMailToFileMenu(ByRef OLApplication As Outlook.Application, ByVal Bar As OutlookBars, Optional ByRef Expl As Outlook.Explorer = Nothing) As Office.CommandBar
        On Error Resume Next
        On Error GoTo L0
        Dim Cmb As Office.CommandBar = Nothing
        Dim mnuItem As Office.CommandBarPopup
        Select Case Bar
            Case OutlookBars.FileMenubar
                Dim FileMenu As Office.CommandBar = GetOutlookBar(OLApplication, Bar, Expl) 'First get a handle to the Outlook Bar object
                FileMenu = GetFileMenu(FileMenu)
                mnuItem = GetCommandBarControl(FileMenu, M2FMenCaption())
                If mnuItem Is Nothing Then
                    ' The Before value of 1 puts the popup first in the File menu. Temporary True
                    ' lets Office discard the control when Outlook closes, so it is added again in
                    ' each session.
                    mnuItem = FileMenu.Controls.Add(Office.MsoControlType.msoControlPopup, , , 1, True)
                    mnuItem.Caption = M2FMenCaption()
                End If
                Cmb = mnuItem.CommandBar
            Case OutlookBars.InfoMenubar
                Dim Infobar As Office.CommandBar = GetOutlookBar(OLApplication, Bar, Expl) 'First get a handle to the Outlook Bar object
                Cmb = GetInfoMenu(Infobar)
            Case OutlookBars.StandardBar
                Cmb = GetOutlookBar(OLApplication, Bar, Expl) 'First get a handle to the Outlook Bar object
        End Select
        If Cmb IsNot Nothing Then
            Cmb.Enabled = True
            Cmb.Visible = True
        End If
        Return Cmb
L0:
        Resume Next
    End Function
    ''' <summary>
    ''' Returns the add-in's popup control itself rather than its dropdown bar. Unlike
    ''' GetMailToFileMenu, it adds the popup as a non-temporary control, and it has no error
    ''' handler, so failures reach the caller.
    ''' </summary>
    Public Function GetFileMenuBarPopUp(ByRef OLApplication As Outlook.Application, ByVal Bar As OutlookBars) As Office.CommandBarPopup
        Dim FileMenu As Office.CommandBar = GetOutlookBar(OLApplication, Bar) 'First get a handle to the Outlook Bar object
        FileMenu = GetFileMenu(FileMenu)
        GetFileMenuBarPopUp = GetCommandBarControl(FileMenu, M2FMenCaption())
        If GetFileMenuBarPopUp Is Nothing Then
            GetFileMenuBarPopUp = FileMenu.Controls.Add(Office.MsoControlType.msoControlPopup, , , 1, False)
            GetFileMenuBarPopUp.Caption = M2FMenCaption()
            GetFileMenuBarPopUp.Visible = True
        End If
    End Function
    ''' <summary>
    ''' Finds the File popup by its exact English or Dutch caption, ampersand included, and
    ''' otherwise takes the bar's first control. It returns that popup's dropdown bar. Resume Next
    ''' keeps errors inside this function, and Nothing comes back when no popup is reached.
    ''' </summary>
    Public Function GetFileMenu(ByRef OutlookBar As Office.CommandBar) As Office.CommandBar
        On Error Resume Next
        Dim iCtr As Int16
        Dim cbrPopup As Office.CommandBarPopup = Nothing
        For iCtr = 1 To OutlookBar.Controls.Count 'Loop thru the Controls looking for the File Menu
            If OutlookBar.Controls(iCtr).Text = "&File" Or OutlookBar.Controls(iCtr).Text = "&Bestand" Then
                cbrPopup = OutlookBar.Controls(iCtr)
                Exit For
            End If
        Next
        If cbrPopup Is Nothing Then cbrPopup = OutlookBar.Controls(1)
        If cbrPopup IsNot Nothing Then
            GetFileMenu = cbrPopup.CommandBar
        Else
            GetFileMenu = Nothing
        End If
    End Function
    ''' <summary>
    ''' Looks for the control whose dropdown bar has the NameLocal Help. Failing that, it takes the
    ''' control at index 7. If that raises, L0 falls back to the last control on the bar. The result
    ''' is that control's dropdown bar, or Nothing.
    ''' </summary>
    Public Function GetInfoMenu(ByRef OutlookBar As Office.CommandBar) As Office.CommandBar
        On Error Resume Next
        Dim iCtr As Int16
        Dim cbrPopup As Office.CommandBarPopup = Nothing
        For iCtr = 1 To OutlookBar.Controls.Count 'Loop thru the Controls looking for the Help Menu
            If (OutlookBar.Controls(iCtr).CommandBar.NameLocal = "Help") Then
                cbrPopup = OutlookBar.Controls(iCtr)
                Exit For
            End If
        Next
        ' From here on, an error jumps to L0 rather than resuming, which lets the last-control
        ' fallback run.
        On Error GoTo L0
        If cbrPopup Is Nothing Then cbrPopup = OutlookBar.Controls(7) 'Normally in the MenuBar
        If cbrPopup IsNot Nothing Then
            GetInfoMenu = cbrPopup.CommandBar
            Exit Function
        Else
            GetInfoMenu = Nothing
            Exit Function
        End If
L0:
        If cbrPopup Is Nothing Then cbrPopup = OutlookBar.Controls(OutlookBar.Controls.Count) 'Normally in the MenuBar
        If cbrPopup IsNot Nothing Then
            GetInfoMenu = cbrPopup.CommandBar
        Else
            GetInfoMenu = Nothing
        End If
    End Function
    ''' <summary>
    ''' Both menu locations resolve to the same menu bar; GetFileMenu or GetInfoMenu picks the
    ''' dropdown later. Lookup tries GetBar, then the English name, the Dutch name and a fixed
    ''' index. Each fallback runs only while Cmb is still Nothing. A lookup that raises is resumed
    ''' past, so the next fallback still runs.
    ''' </summary>
    Public Function GetOutlookBar(ByRef OLApplication As Outlook.Application, ByVal Bar As OutlookBars, Optional ByRef Expl As Outlook.Explorer = Nothing) As Office.CommandBar
        ' Return a Handle to the Outlook Bar Object which may be present in acity of MenuBar, Standard toolbar and, Info Menu
        On Error GoTo L0
        Dim Cmb As Office.CommandBar = Nothing
        Select Case Bar
            Case OutlookBars.FileMenubar, OutlookBars.InfoMenubar
                If Expl Is Nothing Then
                    Cmb = GetBar("Menu Bar", OLApplication.ActiveExplorer)
                Else
                    Cmb = GetBar("Menu Bar", Expl)
                End If
                If Expl Is Nothing Then
                    If Cmb Is Nothing Then Cmb = OLApplication.ActiveExplorer.CommandBars("Menu Bar")
                    If Cmb Is Nothing Then Cmb = OLApplication.ActiveExplorer.CommandBars("Menubalk")
                    If Cmb Is Nothing Then Cmb = OLApplication.ActiveExplorer.CommandBars(2)             'MenuBar
                Else
                    If Cmb Is Nothing Then Cmb = Expl.CommandBars("Menu Bar")
                    If Cmb Is Nothing Then Cmb = Expl.CommandBars("Menubalk")
                    If Cmb Is Nothing Then Cmb = Expl.CommandBars(2)             'MenuBar
                End If
            Case OutlookBars.StandardBar
                If Expl Is Nothing Then
                    Cmb = GetBar("Standard", OLApplication.ActiveExplorer)
                Else
                    Cmb = GetBar("Standard", Expl)
                End If
                If Expl Is Nothing Then
                    If Cmb Is Nothing Then Cmb = OLApplication.ActiveExplorer.CommandBars("Standard")
                    If Cmb Is Nothing Then Cmb = OLApplication.ActiveExplorer.CommandBars("Standaard")
                    If Cmb Is Nothing Then Cmb = OLApplication.ActiveExplorer.CommandBars(3)
                Else
                    If Cmb Is Nothing Then Cmb = Expl.CommandBars("Standard")
                    If Cmb Is Nothing Then Cmb = Expl.CommandBars("Standaard")
                    If Cmb Is Nothing Then Cmb = Expl.CommandBars(3)
                End If
        End Select
        GetOutlookBar = Cmb
        Exit Function
L0:
        Resume Next
    End Function
    ''' <summary>
    ''' The inspector counterpart of GetOutlookBar. For menu locations it returns the inspector's
    ''' menu bar itself, with no File or Help dropdown lookup. For the Standard bar it falls back to
    ''' the Dutch name and then a fixed index.
    ''' </summary>
    Public Function GetInspectorBar(ByRef Inspector As Outlook.Inspector, ByVal Bar As OutlookBars) As Office.CommandBar
        On Error Resume Next
        Select Case Bar
            Case OutlookBars.FileMenubar, OutlookBars.InfoMenubar
                GetInspectorBar = GetBar("Menu Bar", , Inspector)
            Case OutlookBars.StandardBar
                GetInspectorBar = GetBar("Standard", , Inspector)
                If GetInspectorBar Is Nothing Then GetInspectorBar = Inspector.CommandBars("Standaard")
                If GetInspectorBar Is Nothing Then GetInspectorBar = Inspector.CommandBars(3)
        End Select
    End Function
    ''' <summary>
    ''' Searches by the bar's internal Name, which must match exactly. When an explorer is given,
    ''' its Standard and Menu Bar bars are made visible before the search. An explorer with no bars
    ''' ends the search at once with Nothing. With no match, control falls through to L0, which logs
    ''' and returns Nothing, so callers can try their fallbacks.
    ''' </summary>
    Private Function GetBar(ByRef BarName As String, Optional ByVal Expl As Outlook.Explorer = Nothing, Optional ByVal Insp As Outlook.Inspector = Nothing) As Office.CommandBar
        On Error GoTo L0
        Dim Bars As Office.CommandBars
        Dim Ctr As Int32
        If Expl IsNot Nothing Then
            If Expl.CommandBars.Count > 0 Then
                ' Lastig gedoe in de Explorer; MenuBar komt niet altijd beschikbaar!
                If Not Expl.CommandBars("Standard").Visible Then Expl.CommandBars("Standard").Visible = True
                If Not Expl.CommandBars("Menu Bar").Visible Then Expl.CommandBars("Menu Bar").Visible = True
                Bars = Expl.CommandBars
                For Ctr = 1 To Bars.Count
                    If Bars(Ctr).Name = BarName Then
                        GetBar = Bars(Ctr)
                        Bars = Nothing
                        Exit Function
                    End If
                Next
            Else
                Exit Function
            End If
        End If
        If Insp IsNot Nothing Then
            Bars = Insp.CommandBars
            For Ctr = 1 To Bars.Count
                If Bars(Ctr).Name = BarName Then
                    GetBar = Bars(Ctr)
                    Bars = Nothing
                    Exit Function
                End If
            Next
        End If
L0:
        Logger.ErrorR("Function GetBar: " & Err.Description, Err.Number)
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the first control whose Text matches exactly, ampersands included. There is no error
    ''' handler here, so a Nothing bar raises to the caller; in GetMailToFileMenu that caller's
    ''' handler catches it.
    ''' </summary>
    Private Function GetCommandBarControl(ByRef CmdBar As Office.CommandBar, ByRef CtrlCaption As String) As Office.CommandBarPopup

        Dim mnuCtr As Int16
        'Loop thru the Controls looking for the given caption
        For mnuCtr = 1 To CmdBar.Controls.Count
            If (CmdBar.Controls(mnuCtr).Text = CtrlCaption) Then
                GetCommandBarControl = CmdBar.Controls(mnuCtr)
                Exit Function
            End If
        Next
        GetCommandBarControl = Nothing
    End Function
    ''' <summary>
    ''' GetButton uses this to find the AutoArchive toggle under its current caption for the given
    ''' state.
    ''' </summary>
    Public Function SetCommandBarButtonCaption(ByRef Started As Boolean) As String
        If Started Then Return "&Stop" Else Return "&Start"
    End Function
    ''' <summary>
    ''' Reads the user-set caption from the HKCU key Software\MailToFile\SETTINGS, value
    ''' MailToFileButton, with the default passed as the fallback. Every lookup matches by caption,
    ''' so changing this value leaves existing popups and buttons unmatched. GetMailToFileMenu and
    ''' GetButton then create new ones under the new caption.
    ''' </summary>
    Private Function M2FMenCaption() As String
        On Error GoTo L0
        Dim Cap As String = EF().GetHKCURegistryValue("Software\MailToFile\SETTINGS", "MailToFileButton", M2FMenDefaultCaption)
        If Cap Like "" Then Cap = M2FMenDefaultCaption
        Return Cap
L0:
        Return M2FMenDefaultCaption
    End Function
#End Region


#End Region

End Module
