' Supplies Outlook's ribbon markup for the MailToFile add-in and answers the callbacks for its
' buttons. GetCustomUI hands back embedded XML chosen by ribbon ID, and Ribbon_Load then keeps the
' IRibbonUI in a shared field. The label, tip, image, visibility and enable callbacks map control
' IDs to captions from MenuBarMgr, localized strings, settings and the bitness check. Clicks go
' through R_Action to the wrapper for the active explorer, found by the index from
' GetActiveExplorer. For the inspector button, the click goes to the tracked inspector whose
' caption matches the active one.
Option Strict On
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

<ComVisible(True)>
Public Class RibbonM2F
    Implements IRibbonExtensibility
    ''' <summary>
    ''' Set in Ribbon_Load and also copied to PublicValues.pRibbon, so other code can reach the same
    ''' ribbon instance.
    ''' </summary>
    Private ribbon As IRibbonUI

    ''' <summary>
    ''' Outlook asks once per ribbon type. The explorer window and the mail-read inspector each get
    ''' their own embedded XML. Any other ribbon ID gets an empty string, so that window gets no
    ''' custom UI. A resource that cannot be found gives Nothing instead of markup.
    ''' </summary>
    Public Function GetCustomUI(ribbonID As String) As String Implements IRibbonExtensibility.GetCustomUI
        Dim rx As String = ""
        Select Case ribbonID
            Case "Microsoft.Outlook.Explorer"
                Return GetResourceText("MailToFile365.RibbonM2FExpl.xml")
            Case "Microsoft.Outlook.Mail.Read"
                Return GetResourceText("MailToFile365.RibbonM2FInsp.xml")
            Case Else
        End Select
        Return rx
    End Function

#Region "Ribbon Callbacks"
    ''' <summary>
    ''' Receives the IRibbonUI that Outlook passes once the custom markup has loaded, and shares it
    ''' through PublicValues.
    ''' </summary>
    Public Sub Ribbon_Load(ByVal ribbonUI As IRibbonUI)
        Me.ribbon = ribbonUI
        PublicValues.pRibbon = Me.ribbon
    End Sub

    Public Sub R_Action(control As IRibbonControl)
        Try
            Dim insp As Outlook.Inspector = Nothing
            ' A negative index means no tracked explorer is active. The inspector button is exempt
            ' from this check because it never uses the explorer index.
            Dim lActiveExplorerID = Globals.ThisAddIn.GetActiveExplorer
            If lActiveExplorerID < 0 And control.Id <> "M2F_M2F_Insp" Then
                PublicValues.LogLog("ActiveExplorerID niet gevonden > EXIT", CLogger.LogCommandType.StandardLog_Command) : Exit Sub
            End If
            Select Case control.Id
                Case "M2F_M2F_Exp", "M2F_Context", "M2F_ContextMult"
                    ' If the bitness check fails, a warning is shown and the save does not start.
                    If Not PublicValues.pBitnessCheck Then M2F_Controller.BitnessWarning() : Exit Sub
                    PublicValues.MainAddIn.OLActiveIExplorers.Item(lActiveExplorerID).StartMailToFile()

                Case "M2F_M2F_Insp"
                    If Not PublicValues.pBitnessCheck Then M2F_Controller.BitnessWarning() : Exit Sub
                    ' Inspectors are matched by caption, trying three comparisons in turn. If no
                    ' tracked inspector matches, the click does nothing.
                    insp = PublicValues.MainAddIn.OLInstance.ActiveInspector
                    For l As Integer = 0 To PublicValues.MainAddIn.OLActiveIInspectors.Count - 1
                        If PublicValues.MainAddIn.OLActiveIInspectors.Item(l) IsNot Nothing Then
                            If PublicValues.MainAddIn.OLActiveIInspectors.Item(l).InspectorObject.Caption = insp.Caption Then
                                PublicValues.MainAddIn.OLActiveIInspectors.Item(l).RibbonButton_Click() : Exit Sub
                            ElseIf PublicValues.MainAddIn.OLActiveIInspectors.Item(l).InspectorObject.Caption Like EscapeLike(insp.Caption) Then
                                PublicValues.MainAddIn.OLActiveIInspectors.Item(l).RibbonButton_Click() : Exit Sub
                            ElseIf """" & PublicValues.MainAddIn.OLActiveIInspectors.Item(l).InspectorObject.Caption & """" Like """" & EscapeLike(insp.Caption) & """" Then
                                PublicValues.MainAddIn.OLActiveIInspectors.Item(l).RibbonButton_Click() : Exit Sub
                            End If
                        End If
                    Next l

                Case "M2F_Open", "M2F_Open2"
                    PublicValues.MainAddIn.OLActiveIExplorers.Item(lActiveExplorerID).StartFileOpen()

                ' Separators and the M2F_More entry have empty cases, so a click on them runs
                ' nothing.
                Case "M2F_More"
                Case "M2F_Many"
                    PublicValues.MainAddIn.OLActiveIExplorers.Item(lActiveExplorerID).StartManyToFile()

                Case "M2F_Leg"
                    PublicValues.MainAddIn.OLActiveIExplorers.Item(lActiveExplorerID).StartLegacy()

                Case "M2F_Sep1"
                Case "M2F_Info"
                    PublicValues.MainAddIn.OLActiveIExplorers.Item(lActiveExplorerID).StartInfoMailToFile()

                Case "M2F_Sep2"
                Case "M2F_VCs"
                    PublicValues.MainAddIn.OLActiveIExplorers.Item(lActiveExplorerID).StartViewColumnAdd()

                Case "M2F_Sep3"
                Case "M2F_Options"
                    PublicValues.MainAddIn.OLActiveIExplorers.Item(lActiveExplorerID).StartOptions()

                Case "M2F_Sep4"
                Case "M2F_Maint"
                    PublicValues.MainAddIn.OLActiveIExplorers.Item(lActiveExplorerID).StartMaintenance()

                Case "M2F_BckRst"
                    PublicValues.MainAddIn.OLActiveIExplorers.Item(lActiveExplorerID).StartBackup()

                Case "M2F_Drop"
                    ' Drag and drop needs Outlook version 15 or later. Below that, the click shows
                    ' localized message 49 and stops; R_Visible hides this button under the same
                    ' condition.
                    If PublicValues.GetOLVersion < 15 Then
                        MsgBox(LAN().ResString(49, ILang.ResStringType.RSCommon, Nothing), MsgBoxStyle.Information, "MailToFile")
                        Exit Sub
                    End If
                    PublicValues.MainAddIn.OLActiveIExplorers.Item(lActiveExplorerID).StartDragDrop()

                Case "M2F_AutoArchive"
                    PublicValues.MainAddIn.OLActiveIExplorers.Item(lActiveExplorerID).StartAutoArchive()

            End Select
        Catch ex As Exception
            ' Any failure in a handler is logged under "R_Action" and reported with the generic
            ' localized message 206, so no exception reaches Outlook.
            PublicValues.LogError(ex, "R_Action")
            MsgBox(LAN().ResString(206, ILang.ResStringType.RSCaptions, Nothing), MsgBoxStyle.Exclamation, "MailToFile")
        End Try
    End Sub

    ''' <summary>
    ''' Only the main, drag-drop and file-open buttons get images, converted from resources. Every
    ''' other ID returns Nothing.
    ''' </summary>
    Public Function R_Image(control As IRibbonControl) As stdole.IPictureDisp
        Dim ret As stdole.IPictureDisp = Nothing
        Select Case control.Id
            Case "M2F_M2F_Exp", "M2F_M2F_Insp", "M2F_Context", "M2F_ContextMult" : ret = ImageConverter.Convert(My.Resources.MailToFile)
            Case "M2F_Drop" : ret = ImageConverter.Convert(My.Resources.dragdrop)
            Case "M2F_Open", "M2F_Open2" : ret = ImageConverter.Convert(My.Resources.FileOpen)
        End Select
        Return ret
    End Function

    Public Function R_ScreenTip(control As IRibbonControl) As String
        Dim ret As String = ""
        Select Case control.Id
            ' Screen tips reuse the same captions as the labels. M2F_Drop has a fixed English
            ' text, while M2F_AutoArchive and the separators return an empty string.
            Case "M2F_M2F_Exp", "M2F_M2F_Insp", "M2F_Context", "M2F_ContextMult" : ret = MenuBarMgr.MailToFileMainButtonSpecs.Caption
            Case "M2F_Drop" : ret = "Save emails quickly by using 'drag and drop' functionality"
            Case "M2F_Open", "M2F_Open2" : ret = MenuBarMgr.FileOpenMainButtonSpecs.Caption
            Case "M2F_More" : ret = LAN().ResString(204, ILang.ResStringType.RSCaptions, Nothing)
            Case "M2F_Many" : ret = MenuBarMgr.VeelToFileButtonSpecs.Caption
            Case "M2F_Leg" : ret = MenuBarMgr.LegacyButtonSpecs.Caption
            Case "M2F_Sep1"
            Case "M2F_Info" : ret = MenuBarMgr.HelpInfoMenuButtonSpecs.Caption
            Case "M2F_Sep2"
            Case "M2F_VCs" : ret = MenuBarMgr.TableViewMenuButtonSpecs.Caption
            Case "M2F_Sep3"
            Case "M2F_Options" : ret = MenuBarMgr.OptionsMenuButtonSpecs.Caption
            Case "M2F_Maint" : ret = MenuBarMgr.MaintenanceMenuButtonSpecs.Caption
            Case "M2F_BckRst" : ret = MenuBarMgr.BackupMenuButtonSpecs.Caption
        End Select
        Return ret
    End Function

    Public Function R_SuperTip(control As IRibbonControl) As String
        Dim rs As String = ""
        Select Case control.Id
            ' Super tips come from the Tooltip text of the same MenuBarMgr specs. M2F_Drop and
            ' M2F_AutoArchive fall through to an empty string.
            Case "M2F_M2F_Exp", "M2F_M2F_Insp", "M2F_Context", "M2F_ContextMult" : rs = MenuBarMgr.MailToFileMainButtonSpecs.Tooltip
            Case "M2F_Open", "M2F_Open2" : rs = MenuBarMgr.FileOpenMainButtonSpecs.Tooltip
            Case "M2F_More" : rs = LAN().ResString(205, ILang.ResStringType.RSCaptions, Nothing)
            Case "M2F_Many" : rs = MenuBarMgr.VeelToFileButtonSpecs.Tooltip
            Case "M2F_Leg" : rs = MenuBarMgr.LegacyButtonSpecs.Tooltip
            Case "M2F_Sep1"
            Case "M2F_Info" : rs = MenuBarMgr.HelpInfoMenuButtonSpecs.Tooltip
            Case "M2F_Sep2"
            Case "M2F_VCs" : rs = MenuBarMgr.TableViewMenuButtonSpecs.Tooltip
            Case "M2F_Sep3"
            Case "M2F_Options" : rs = MenuBarMgr.OptionsMenuButtonSpecs.Tooltip
            Case "M2F_Maint" : rs = MenuBarMgr.MaintenanceMenuButtonSpecs.Tooltip
            Case "M2F_BckRst" : rs = MenuBarMgr.BackupMenuButtonSpecs.Tooltip
        End Select
        Return rs
    End Function

    Public Function R_Label(control As IRibbonControl) As String
        Try
            Dim rx As String = ""
            Select Case control.Id
                Case "M2F_M2F_Exp", "M2F_M2F_Insp", "M2F_Context", "M2F_ContextMult" : rx = MenuBarMgr.MailToFileMainButtonSpecs.Caption
                ' Drag-drop and Auto Archive use fixed English labels instead of MenuBarMgr specs.
                Case "M2F_Drop" : rx = "Drag && Drop"
                Case "M2F_Open", "M2F_Open2" : rx = MenuBarMgr.FileOpenMainButtonSpecs.Caption
                Case "M2F_More" : rx = LAN().ResString(204, ILang.ResStringType.RSCaptions, Nothing)
                Case "M2F_Many" : rx = MenuBarMgr.VeelToFileButtonSpecs.Caption
                Case "M2F_Leg" : rx = MenuBarMgr.LegacyButtonSpecs.Caption
                Case "M2F_Sep1"
                Case "M2F_Info" : rx = MenuBarMgr.HelpInfoMenuButtonSpecs.Caption
                Case "M2F_Sep2"
                Case "M2F_VCs" : rx = MenuBarMgr.TableViewMenuButtonSpecs.Caption
                Case "M2F_Sep3"
                Case "M2F_Options" : rx = MenuBarMgr.OptionsMenuButtonSpecs.Caption
                Case "M2F_Maint" : rx = MenuBarMgr.MaintenanceMenuButtonSpecs.Caption
                Case "M2F_BckRst" : rx = MenuBarMgr.BackupMenuButtonSpecs.Caption
                Case "M2F_AutoArchive" : rx = "Auto Archive"
            End Select
            Return rx
        Catch ex As Exception
            PublicValues.LogError(ex, "R_Label")
            ' When label lookup fails, the control shows "<unknown>" instead of raising an error
            ' to Outlook.
            Return "<unknown>"
        End Try
    End Function

    Public Function R_Visible(control As IRibbonControl) As Boolean
        Try
            Select Case control.Id
                Case "M2F_Open", "M2F_Open2"
                    ' A missing setting defaults to "True" and is compared in lower case. So an
                    ' absent value, "TRUE" or "true" all show the button.
                    Return GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "FileOpen", "True").ToLower = "true"

                Case "M2F_Drop"
                    ' Needs both the DragDrop setting and Outlook version 15 or later, the same
                    ' limit R_Action enforces.
                    Return GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "DragDrop", "True").ToLower = "true" And PublicValues.GetOLVersion >= 15

                Case "M2F_AutoArchive"
                    ' Hidden by default: the setting defaults to "false", and the license value
                    ' must also equal exactly 131072.
                    Return GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "AutoArchive", "false").ToLower = "true" And REG().MailToFileLicense = 131072L

                Case Else
                    Return True
            End Select
        Catch ex As Exception
            PublicValues.LogError(ex, "R_Visible")
            ' On error the control stays visible.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Besides returning the state, this writes PublicValues.pControlsEnabled. That shared flag
    ''' therefore holds the result for whichever control was evaluated last: the bitness check for
    ''' open, drop and more, and True for all others.
    ''' </summary>
    Public Function R_Enable(control As IRibbonControl) As Boolean
        Try
            Select Case control.Id
                Case "M2F_Open", "M2F_Drop", "M2F_More"
                    PublicValues.pControlsEnabled = PublicValues.pBitnessCheck
                    Return PublicValues.pBitnessCheck

                Case Else
                    PublicValues.pControlsEnabled = True
                    Return True
            End Select
        Catch ex As Exception
            PublicValues.LogError(ex, "R_Enable")
            PublicValues.pControlsEnabled = True
            Return True
        End Try
    End Function

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Scans the assembly's manifest resource names and matches them ignoring case. The first match
    ''' is read in full; if nothing matches, the result is Nothing.
    ''' </summary>
    Private Shared Function GetResourceText(ByVal resourceName As String) As String
        Dim asmb As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = asmb.GetManifestResourceNames()
        For i As Integer = 0 To resourceNames.Length - 1
            If String.Compare(resourceName, resourceNames(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                ' The Using block disposes the reader and, through it, the resource stream once
                ' the text is read.
                Using resourceReader As IO.StreamReader = New IO.StreamReader(asmb.GetManifestResourceStream(resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If
                End Using
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Brackets each Like wildcard character ("[", "*", "?", "#") so it matches only itself. "]",
    ''' "!" and "-" are literal outside a bracket group and pass through unchanged.
    ''' </summary>
    Private Shared Function EscapeLike(ByVal s As String) As String
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In s
            Select Case c
                Case "["c, "*"c, "?"c, "#"c : sb.Append("["c).Append(c).Append("]"c)
                Case Else : sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function
#End Region


    ''' <summary>
    ''' Subclassing AxHost gives access to its protected shared GetIPictureDispFromPicture, which
    ''' turns a System.Drawing image into the IPictureDisp that ribbon image callbacks return.
    ''' </summary>
    Friend Class ImageConverter
        Inherits System.Windows.Forms.AxHost

        Public Sub New()
            ' The base constructor takes a CLSID string. Nothing is passed because Convert is
            ' shared and needs no instance.
            MyBase.New(Nothing)
        End Sub

        Public Shared Function Convert(ByVal image As System.Drawing.Image) As stdole.IPictureDisp
            Return CType(System.Windows.Forms.AxHost.GetIPictureDispFromPicture(image), stdole.IPictureDisp)
        End Function
    End Class

End Class
