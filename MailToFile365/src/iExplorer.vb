' Links one Outlook explorer window to the add-in's commands: menu buttons and the Start methods
' run the add-in's screens, and a timer runs the auto-archive rules. Each button handler passes
' through shared guards first: license checks, busy flags, the offline test and the auto-archive
' check. The timer interval is read in the constructor, but the timer itself is only created when
' TimerStarted is first set. Each tick, or a call to StartExecutionNow, goes through ProcessTick.
' On Close the instance sets RemoveThis so its owner can drop it, and the last open explorer also
' shuts down Outlook handling and the logger.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Friend Class IExplorer


#Region "Fixed Code"

    ''' <summary>
    ''' Its Activate event captures the window handle and retries enabling the ribbon controls; its
    ''' Close event tears this instance down.
    ''' </summary>
    Friend WithEvents ThisExplorer As Outlook.Explorer

    ''' <summary>
    ''' Setting any of these buttons wires its Click to the handler named after it below. Both info
    ''' buttons share InfoClick, and OLMenuFileOpen reuses the main-screen file-open handler.
    ''' </summary>
    Friend WithEvents OLMainScreenSaveAsFile As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLMenuSaveAsFile As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLMenuFileOpen As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLFileMenuInfoMailToFile As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLInfoMenuInfoMailToFile As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLOptionsMenuInfoMailToFile As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLMaintenanceMenuInfoM2F As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLBackupMenuInfoM2F As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLMenuLegacy As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLMenuVeelToFile As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLMainScreenFileOpen As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLMenuViewColumn As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLOptionsMenuDragDrop As Microsoft.Office.Core.CommandBarButton
    Friend WithEvents OLMenuAutoArchive As Microsoft.Office.Core.CommandBarButton

    ''' <summary>
    ''' Created on first file-open click and holds at most one IFileOpen, because the handler only
    ''' ever adds or uses index 0.
    ''' </summary>
    Friend FOInstances As List(Of IFileOpen)
    ''' <summary>
    ''' Null until TimerStarted is set, which creates it with the m_Timer interval; each Tick runs
    ''' ProcessTick.
    ''' </summary>
    Friend WithEvents ArchiveTimer As Timer

#End Region 'Fixed Code

    Private m_ExplorerID As Integer
    Private m_RemoveThis As Boolean
    Private m_Closing As Boolean
    Private m_EntryID As String
    Private BusyPropertyChange As Boolean
    Private m_PropertyChangeError As Boolean
    Private m_TimeInMs As Integer
    Private m_Hwnd As Integer
    Private m_ExecSingleRule As String = ""
    Private m_ExecRuleNr As Integer = -1    'dit betekent: alle rules in script uitvoeren
    ''' <summary>
    ''' Timer interval in milliseconds: the default is one minute, and the constructor replaces it
    ''' with AA_Interval minutes converted to milliseconds.
    ''' </summary>
    Private m_Timer As Integer = 60000
    ''' <summary>
    ''' Stays True until a positive window handle has been obtained, so the handle lookup in
    ''' Activate runs only until it succeeds.
    ''' </summary>
    Private m_GetHandle As Boolean = True

#Region "MT"

    Friend Property Hwnd() As Integer
        Get
            Return m_Hwnd
        End Get
        Set(ByVal value As Integer)
            m_Hwnd = value
        End Set
    End Property
    Friend Property ExplorerID() As Integer
        Get
            ExplorerID = m_ExplorerID
        End Get
        Set(ByVal value As Integer)
            m_ExplorerID = value
        End Set
    End Property
    Friend ReadOnly Property RemoveThis() As Boolean
        Get
            RemoveThis = m_RemoveThis
        End Get
    End Property
    Friend Property ExecSingleRule() As String
        Get
            ExecSingleRule = m_ExecSingleRule
        End Get
        Set(ByVal Value As String)
            m_ExecSingleRule = Value
        End Set

    End Property
    Friend Property ExecRuleNr() As Integer
        Get
            ExecRuleNr = m_ExecRuleNr
        End Get
        Set(ByVal Value As Integer)
            m_ExecRuleNr = Value
        End Set
    End Property
    ''' <summary>
    ''' Runs the auto-archive pass at once instead of waiting for a tick. It returns True only in
    ''' single-rule mode when that rule's execution reports success.
    ''' </summary>
    Friend Function StartExecutionNow() As Boolean
        Return ProcessTick()
    End Function

#End Region

#Region "Class"

    Sub New()

        ' Only reads the interval when AutoArchive is "true" and pTimerSet is still False.
        ' pTimerSet is not a member of this class, so once one instance sets it, instances created
        ' later keep the 60000 ms default.
        If GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "AutoArchive").ToLower = "true" Then
            'vervangen door eigen timer van M2F, in plaats van Outlook. 
            If pTimerSet = False Then
                Try
                    Dim AA_Interval As String = GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "AA_Interval", "-1")
                    ' A missing key is read as "-1" and is then written back as "1", so the
                    ' default becomes one minute and is persisted.
                    If AA_Interval = "-1" Then  'niet bestaande key of bestaand met waarde -1
                        AA_Interval = "1"
                        SetM2FRegValue(M2FRegType.MailToFile_SETTINGS, "AA_Interval", "1")
                    End If
                    ' The interval is in minutes and may be fractional: "0.5" gives 30000 ms and
                    ' "2" gives 120000. Text that is not a number makes CSng throw; the error is
                    ' caught and logged, and pTimerSet stays False.
                    m_Timer = 60000 * CSng(AA_Interval)
                    ' A value that converts to 0 is logged and the sub exits before pTimerSet is
                    ' set. In that case the TimerStarted setter later falls back to 1000 ms.
                    If m_Timer = 0 Then
                        LogError("Invalid value for AutoArchive timer ('AA_Interval'): " & AA_Interval, -5229)
                        Exit Sub
                    End If
                    pTimerSet = True
                Catch ex As Exception
                    LogError(ex, "Set Timer in IExplorer.New")
                End Try
            End If
        End If
    End Sub
    Private Sub Class_Terminate_Renamed()  'wordt uitgevoerd als laatste hebben we geconstateerd 8-12-'16 
        Try
            If Not FOInstances Is Nothing Then
                ' Goes backwards so that RemoveAt does not shift the entries that have not yet
                ' been visited.
                For i = FOInstances.Count - 1 To 0 Step -1
                    FOInstances(i) = Nothing
                    FOInstances.RemoveAt(i)
                Next i
                FOInstances = Nothing
            End If
            If Not ArchiveTimer Is Nothing Then
                ' Also clears pTimerSet so that a later IExplorer constructor reads AA_Interval
                ' again.
                If pTimerSet = True OrElse ArchiveTimer.Enabled = True Then
                    ArchiveTimer.Enabled = False
                    pTimerSet = False
                End If
                ArchiveTimer = Nothing
            End If
        Catch ex As Exception
            LogError(ex, "IExplorer.Class.Terminate")
        End Try
    End Sub
    Friend Property TimerStarted() As Boolean
        Get
            If ArchiveTimer Is Nothing Then
                Return False
            Else
                Return ArchiveTimer.Enabled
            End If
        End Get
        Set(ByVal value As Boolean)
            ' The interval is applied only when the timer is created, so later changes to m_Timer
            ' do not affect an existing timer.
            If ArchiveTimer Is Nothing Then
                ArchiveTimer = New Timer
                If m_Timer = 0 Then m_Timer = 1000
                ArchiveTimer.Interval = m_Timer
            End If
            ArchiveTimer.Enabled = value
        End Set
    End Property

#End Region

#Region "Menuselecties"

    Private Sub OLFileMenuInfoMailToFile_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLFileMenuInfoMailToFile.Click
        InfoClick()
    End Sub
    Private Sub OLInfoMenuInfoMailToFile_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLInfoMenuInfoMailToFile.Click
        InfoClick()
    End Sub
    Private Sub OLMaintenanceMenuInfoM2F_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLMaintenanceMenuInfoM2F.Click
        ' Static locals keep their values for the life of this instance. Once debug mode has been
        ' toggled, pError blocks every later use of this menu in this explorer, and sTimesPw keeps
        ' counting attempts across clicks.
        Static pError As Boolean
        Static sTimesPw As Short

        If pError = True Then
            MsgBox(LAN().ResString(20), MsgBoxStyle.Exclamation, My.Application.Info.Title) 'Bij de laatste actie is er een fout opgetreden zoals deze is gemeld.
            Exit Sub
        End If

        ' The stored password prefills the input box.
        Dim Pw As String = REG().RegINIValue(IReg.RegKey.User_Settings, "LogPw") 'Default ter vergemakkelijking resp Bd
        Do
            sTimesPw += CType(1, Int16)
            Pw = InputBox(LAN().ResString(2, ILang.ResStringType.RSInputBoxes), LAN().ResString(3, ILang.ResStringType.RSInputBoxes), Pw)
            ' Cancelling the input box or entering nothing returns an empty string, which leaves
            ' the menu without any change.
            If Pw Like "" Then Exit Sub
            ' After more than three attempts, every further entry is rejected without being
            ' checked, and only an empty entry leaves the loop.
            If sTimesPw > 3 Then
                MsgBox(LAN().ResString(21), MsgBoxStyle.Critical, My.Application.Info.Title)
                gWW = ">3 TimesPw: " & Pw
            ElseIf CorrectPw(Pw) = True Then

                ' A correct password resets the attempt counter, stores the password as the new
                ' prefill and leaves the loop.
                sTimesPw = 0
                SetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "LogPw", Pw)
                gWW = "CorrectPw: " & Pw
                GetUpdateInfo(CurrentAppVersion(), DefaultAccountInfo)
                Exit Do
            Else
                gWW = "FalsePw: " & Pw
                MsgBox(LAN().ResString(21), MsgBoxStyle.Critical, My.Application.Info.Title)
            End If
            GetUpdateInfo(CurrentAppVersion(), DefaultAccountInfo)
        Loop

        ' Offers the opposite of the current debug state. Either choice writes the new state to
        ' FileOpen_USER_SETTINGS and records it together with the password in pLogInfo.
        If REG().DebugMode = True Then
            If MsgBox(LAN().ResString(23), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Application.Info.Title) = MsgBoxResult.Yes Then
                REG().DebugMode = False
                SetM2FRegValue(M2FRegType.FileOpen_USER_SETTINGS, "DebugMode", "False")
                MsgBox(LAN().ResString(25), MsgBoxStyle.Information, My.Application.Info.Title)
                pLogInfo = "Uit;" & Pw
                pError = True
            End If
        Else
            If MsgBox(LAN().ResString(22), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Application.Info.Title) = MsgBoxResult.Yes Then
                REG().DebugMode = True
                ' Turning debug mode on also sets LogReader to "31".
                SetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "LogReader", "31", Microsoft.Win32.RegistryValueKind.String)
                SetM2FRegValue(M2FRegType.FileOpen_USER_SETTINGS, "DebugMode", "True")
                MsgBox(LAN().ResString(24), MsgBoxStyle.Information, My.Application.Info.Title)
                pLogInfo = "Aan;" & Pw
                pError = True
            End If
        End If
    End Sub
    Private Sub OLBackupMenuInfoM2F_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLBackupMenuInfoM2F.Click
        If RunBackupNET() = False Then
            MsgBox(LAN().ResString(52, ILang.ResStringType.RSErrors), MsgBoxStyle.Critical, My.Application.Info.Title) 'Het Backup scherm kan niet worden geopend.")
        End If
    End Sub
    Private Sub OLMainScreenFileOpen_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLMainScreenFileOpen.Click
        Try
            ' Creates the list and its single IFileOpen on first use; later clicks reuse that same
            ' instance.
            If FOInstances Is Nothing Then FOInstances = New List(Of IFileOpen)
            If FOInstances.Count = 0 Then FOInstances.Add(New IFileOpen)
            FOInstances.Item(0).RunFileOpen()
        Catch ex As System.Exception
            ' Errors here are logged.
            LogError(ex, "FileOpen")
            Exit Sub
        End Try
    End Sub
    Private Sub OLMainScreenSaveAsFile_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLMainScreenSaveAsFile.Click
        Try
            LogMethodTrace("OLMainScreenSaveAsFile_Click", True)
            LogLog("OLMainScreenSaveAsFile_Click vanuit Explorer " & GetExplorerInfo(m_ExplorerID))
            LogValue("MainAddIn.GetActiveExplorer", MainAddIn.GetActiveExplorer.ToString)
            ' M2FClick runs only when EindDatumBereikt returns False. The Finally block still
            ' writes the exit trace on every path.
            If EindDatumBereikt() = False Then M2FClick()
            LogLog("Foregroundwindow na M2FClick = " & APIs.GetForegroundWindow.ToString)
            Exit Sub
        Catch ex As System.Exception
            LogError(ex)
            Exit Sub
        Finally
            LogMethodTrace("OLMainScreenSaveAsFile_Click", False)
        End Try
    End Sub
    Private Sub OLMenuFileOpen_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLMenuFileOpen.Click
        OLMainScreenFileOpen_Click(Ctrl, CancelDefault)
    End Sub
    Private Sub OLMenuLegacy_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLMenuLegacy.Click
        Try
            LogMethodTrace("Outlook_Legacy", True)
            ' Stops silently when CheckAutoArchive returns False.
            If CheckAutoArchive() = False Then Exit Sub
            Logger.TimerReset()
            ' For these four license types, Reclame is called and the legacy run does not start.
            If REG().MailToFileLicense = CgLicType.Corporate Or REG().MailToFileLicense = CgLicType.Advanced _
                Or REG().MailToFileLicense = CgLicType.SingleUser Or REG().MailToFileLicense = CgLicType.Developer Then
                Reclame(False, False, True, 0, False)
            Else
                ' This only warns the user: RunLegacyNET still runs after the message.
                If IsOffline() = False Then
                    LogLog("Not offline - aborting")
                    MsgBox(LAN().ResString(94, ILang.ResStringType.RSMsgBoxes, "Legacy"), MsgBoxStyle.Exclamation, My.Application.Info.Title & " - Legacy") 'Dit is alleen mogelijk als Telephone Verbinding nog actief is.
                End If
                RunLegacyNET()
            End If
            Exit Sub
        Catch ex As System.Exception
            LogError(ex)
            Exit Sub
        Finally
            LogMethodTrace("Outlook_Legacy", False)
        End Try
    End Sub
    Private Sub OLMenuVeelToFile_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLMenuVeelToFile.Click
        Try
            LogMethodTrace("Outlook_ManyToFile", True)
            If CheckAutoArchive() = False Then Exit Sub
            Logger.TimerReset()
            If REG().MailToFileLicense = CgLicType.Corporate Or REG().MailToFileLicense = CgLicType.Advanced _
                Or REG().MailToFileLicense = CgLicType.SingleUser Or REG().MailToFileLicense = CgLicType.Developer Then
                Reclame(False, False, True, 0, False)
            Else
                ' Refuses to start while the temp mail folder still holds items, because these
                ' would otherwise be mixed into the new run.
                If MainAddIn.OLMailTempFolder Is Nothing = False Then
                    With MainAddIn.OLMailTempFolder 'zit eigenlijk in GetOLFolders
                        If .Items.Count > 0 Then
                            MsgBox(LAN().ResString(59, ILang.ResStringType.RSMsgBoxes, .Name), MsgBoxStyle.Exclamation, My.Application.Info.Title)
                            LogLog("VeelToFile wordt niet gestart want er zitten nog mails in M2F Temp!")
                            Exit Sub
                        End If
                    End With
                End If
                ' As in the legacy handler, this only warns and the run continues.
                If IsOffline() = False Then
                    LogLog("Not offline - aborting")
                    MsgBox(LAN().ResString(94, ILang.ResStringType.RSMsgBoxes, "ManyToFile"), MsgBoxStyle.Exclamation, My.Application.Info.Title & " - ManyToFile") 'Dit is alleen mogelijk als Telephone Verbinding nog actief is.
                End If

                RunManyToFileNET()
            End If

            Exit Sub

        Catch ex As System.Exception
            LogError(ex)
            Exit Sub
        Finally
            LogMethodTrace("Outlook_ManyToFile", False)
        End Try
    End Sub
    Private Sub OLMenuViewColumn_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLMenuViewColumn.Click
        Try
            LogMethodTrace("OLMenuViewColumn_Click", True)
            Logger.TimerReset()
            ' Works as a toggle: if the column is visible, it offers to remove it, and otherwise
            ' it offers to add it. Answering No leaves the view unchanged.
            If ColumnVisible(ThisExplorer) = True Then
                If MsgBox(LAN().ResString(170, ILang.ResStringType.RSCaptions), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Application.Info.Title) = MsgBoxResult.No Then Exit Sub
                ' A failed removal shows the latest error message.
                If RemoveColumn(ThisExplorer) = False Then
                    MsgBox(LAN().ResString(171, ILang.ResStringType.RSCaptions) & vbNewLine & vbNewLine & LatestErrorMsg(), MsgBoxStyle.Exclamation, My.Application.Info.Title)
                End If
            Else
                If MsgBox(LAN().ResString(207, ILang.ResStringType.RSCaptions), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Application.Info.Title) = MsgBoxResult.No Then Exit Sub
                AddColumn(ThisExplorer)
            End If
            Exit Sub

        Catch ex As System.Exception
            LogError(ex)
            Exit Sub
        Finally
            LogMethodTrace("OLMenuViewColumn_Click", False)
        End Try
    End Sub
    Private Sub OLOptionsMenuInfoMailToFile_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLOptionsMenuInfoMailToFile.Click
        Try
            LogMethodTrace("Outlook_Options", True)
            ' Registry values are fixed before the options screen opens. Errors go to
            ' Logger.ErrorR with the exception's HResult rather than through LogError.
            FixSpecificRegValues()
            RunOptionsScreenNET()
        Catch ex As System.Exception
            Logger.ErrorR(ex.Message, ex.HResult)
            Exit Sub
        Finally
            LogMethodTrace("Outlook_Options", False)
        End Try
    End Sub
    Private Sub OLOptionsMenuDragDrop_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLOptionsMenuDragDrop.Click
        Try
            RunDragDropNET()
        Catch ex As System.Exception
            LogError(ex, "DragDrop")
            Exit Sub
        End Try
    End Sub

#End Region 'Menuselecties

#Region "Standaard"

    Private Sub ThisExplorer_Activate() Handles ThisExplorer.Activate
        Try
            ' A handle is looked up only until a positive one is stored; after that, activations
            ' skip the lookup.
            If m_Hwnd > 0 Then m_GetHandle = False
            If m_GetHandle = True Then
                'deze krijg je pas als de ShellExplorer waarin deze explorer is getoond actief wordt. Je moet dan eenmaal op deze activate wachten.
                Dim mHwnd As Integer = GetSafeExplorerHandle(ThisExplorer)
                m_Hwnd = mHwnd
                If m_Hwnd > 0 Then m_GetHandle = False
            End If
            ' Retried on every activation until pControlsEnabled becomes True.
            If pBitnessCheck = True AndAlso pControlsEnabled = False Then
                LogLog("Trying to enable ribbon controls")
                ShowRibbonControls()
            End If
        Catch ex As System.Exception
            LogError(ex, "ThisExplorer_Activate")
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Builds text of the form "number (handle)": explorer 2 with handle 1234 gives "2 (1234)". It
    ''' assumes ExplNr is also the explorer's index in the active-explorer list. If that lookup
    ''' throws, only the number is returned.
    ''' </summary>
    Private Function GetExplorerInfo(ExplNr As Integer) As String
        Dim sExpl As String = ""
        Try
            sExpl = ExplNr.ToString
            sExpl = sExpl & " (" & MainAddIn.GetOLActiveIExplorers(False)(ExplNr).Hwnd.ToString & ")"
            Return sExpl
        Catch ex As System.Exception
            LogError(ex, "GetExplorerInfo")
            Return sExpl
        End Try
    End Function
    ''' <summary>
    ''' These Start methods let other code trigger the same actions as the buttons. They pass
    ''' Nothing for Ctrl and CancelDefault, which none of the handlers read.
    ''' </summary>
    Friend Sub StartMailToFile()
        LogLog("Starting MailToFile...")
        OLMainScreenSaveAsFile_Click(Nothing, Nothing)
    End Sub
    Friend Sub StartFileOpen()
        OLMainScreenFileOpen_Click(Nothing, Nothing)
    End Sub
    Friend Sub StartManyToFile()
        OLMenuVeelToFile_Click(Nothing, Nothing)
    End Sub
    Friend Sub StartLegacy()
        OLMenuLegacy_Click(Nothing, Nothing)
    End Sub
    Friend Sub StartInfoMailToFile()
        OLInfoMenuInfoMailToFile_Click(Nothing, Nothing)
    End Sub
    Friend Sub StartViewColumnAdd()
        OLMenuViewColumn_Click(Nothing, Nothing)
    End Sub
    Friend Sub StartOptions()
        OLOptionsMenuInfoMailToFile_Click(Nothing, Nothing)
    End Sub
    Friend Sub StartAutoArchive()
        OLMenuAutoArchive_Click(Nothing, Nothing)
    End Sub
    Friend Sub StartMaintenance()
        OLMaintenanceMenuInfoM2F_Click(Nothing, Nothing)
    End Sub
    Friend Sub StartBackup()
        OLBackupMenuInfoM2F_Click(Nothing, Nothing)
    End Sub
    Friend Sub StartDragDrop()
        OLOptionsMenuDragDrop_Click(Nothing, Nothing)
    End Sub

    Private Sub ThisExplorer_Close() Handles ThisExplorer.Close
        Try
            ' Errors while releasing the explorer are swallowed so that the shutdown check below
            ' still runs.
            m_Closing = True
            LogLog("ThisExplorer.Close event triggered")
            ThisExplorer = Nothing
        Catch ex As System.Exception
        End Try
        Try
            ' A count of one or less means this is the last open explorer.
            If MainAddIn.OLActiveIExplorers.Count <= 1 Then 'dit wil zeggen laatste explorer
                OutlookAfsluiten()
                DestroyLogger("ThisExplorer_Close")
            End If
        Catch ex As System.Exception
        Finally
            ' Set in Finally so that the owner can remove this instance even if the shutdown steps
            ' throw.
            m_RemoveThis = True
        End Try
    End Sub

    Private Sub InfoClick()
        Try
            LogMethodTrace("Outlook_Info_MailToFile", True)
            Logger.TimerReset()

            SScr.Display(clsInfoScreen.InfoDisplayType.HelpScreen)

            Exit Sub
        Catch ex As System.Exception
            LogError(ex)
            Exit Sub
        Finally
            ' Resets the mouse cursor after the info screen, whether or not it opened.
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            LogMethodTrace("Outlook_Info_MailToFile", False)
        End Try
    End Sub

#End Region 'Standaard

#Region "Autoarchive"

    Private Sub OLMenuAutoArchive_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles OLMenuAutoArchive.Click
        RunAutoArchive()
    End Sub
    Private Sub ArchiveTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ArchiveTimer.Tick
        ProcessTick()
    End Sub
    Private Function ProcessTick() As Boolean
        Try
            LogMethodTrace("AutoArchive", True)
            ' Each of these checks returns False without running anything: a second pass must not
            ' start while an auto-archive, Legacy, ManyToFile or MailToFile run is already active.
            If pAutoArchiveBezig Then
                LogLog("AutoArchive already executing")
                Return False
            End If
            If LegacyBezig Or Veel2FileBezig Or MailToFileBezig Then
                LogLog("Legacy or MailToFile or ManyToFile executing")
                Return False
            End If
            ' Cleared before the rules run so that only an interruption raised during this pass
            ' ends the rule loop.
            pAutoArchiveInterrupted = False

            Dim Rules As List(Of AutoArchive.RuleType) = AutoArchive.GetRules(m_ExecSingleRule)
            If Rules.Count = 0 Then
                LogLog("No rules found in " & m_ExecSingleRule)
                Return False
            End If
            ' Single-rule mode needs both a rule name and a number of 0 or more. It runs the first
            ' returned rule under m_ExecRuleNr and returns that rule's result.
            If m_ExecSingleRule <> "" And m_ExecRuleNr >= 0 Then  'een enkele rule
                LogLog("Running single rule..")
                Return AutoArchive.ExecuteRule(Rules.Item(0), m_ExecRuleNr, True)
            Else
                LogLog("Running " & Rules.Count.ToString & " rules..")
                For i = 0 To Rules.Count - 1
                    Dim r As AutoArchive.RuleType = Rules.Item(i)
                    ' Every rule is offered in turn, but ExecuteNow decides whether it runs on
                    ' this tick. An interruption stops the rules that remain.
                    If AutoArchive.ExecuteNow(r, i) Then
                        AutoArchive.ExecuteRule(r, i, False)
                    End If
                    If pAutoArchiveInterrupted Then Exit For
                Next
            End If
            ' In full-run mode the result is always False.
            Return False
        Catch ex As System.Exception
            LogError(ex)
            Return False
        Finally
            ' The rule name is cleared after every pass so that the next tick runs the full rule
            ' set. m_ExecRuleNr keeps its value.
            m_ExecSingleRule = ""
            LogMethodTrace("AutoArchive", False)
        End Try
    End Function

#End Region 'Autoarchive

End Class
