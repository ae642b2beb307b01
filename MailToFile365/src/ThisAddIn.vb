' Hosts an Outlook add-in and forwards Outlook's events to filing routines kept elsewhere in the
' program. Startup only stores the Application reference and registers the instance in
' PublicValues. The real start waits for MAPILogonComplete, which turns on logging, hooks the
' Explorers collection and calls RunStartup. The NewExplorer, NewInspector, ItemAdd, ItemRemove
' and ItemSend handlers each pass their work to a module routine. The Get… functions let other
' code read, clear or replace the WithEvents fields. Assigning such a field attaches its handlers,
' and setting it to Nothing detaches them.
Imports System
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports System.ComponentModel

<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObject(0), Global.System.Security.Permissions.PermissionSet(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")>
Public NotInheritable Class ThisAddIn
    Inherits Global.Microsoft.Office.Tools.Outlook.OutlookAddInBase

    Public WithEvents OLInstance As Outlook.Application
    Friend WithEvents Application As Outlook.Application
    ''' <summary>
    ''' These WithEvents fields start as Nothing, so their handlers stay silent until assigned.
    ''' OLExplorers is set at logon. In this class, OLInspectors and OLMailToArchiveItems are set
    ''' only through GetOLInspectors and GetOLMailToArchiveItems.
    ''' </summary>
    Private WithEvents OLExplorers As Outlook.Explorers
    Private WithEvents OLInspectors As Outlook.Inspectors
    Private WithEvents OLMailToArchiveItems As Outlook.Items

    ''' <summary>
    ''' Wrapper lists for open windows. GetActiveExplorer searches the explorer list by reference,
    ''' and the SetNothing accessors can replace either list with Nothing.
    ''' </summary>
    Friend OLActiveIExplorers As New List(Of MailToFile365.IExplorer)
    Friend OLActiveIInspectors As New List(Of MailToFile365.IInsp)
    Friend OLMailTempFolder As Outlook.MAPIFolder

    ''' <summary>
    ''' Runs after Initialize has filled Application, through FinishInitialization and OnStartup. If
    ''' the assignment below fails, the logon handler is never wired and the add-in does nothing
    ''' further.
    ''' </summary>
    Private Sub ThisAddIn_Startup() Handles Me.Startup
        Try
            OLInstance = Application
            PublicValues.MainAddIn = Me
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical)
        End Try
    End Sub

    Private Sub OLInstance_MAPILogonComplete() Handles OLInstance.MAPILogonComplete
        Try
            ' The flag stays True for the whole logon routine and is reset in Finally, even when
            ' RunStartup throws.
            pStartupRunning = True
            InitLogger()
            LogMethodTrace("OLInstance_MAPILogonComplete", True)

            ' Hooked before RunStartup, so NewExplorer is already handled during startup.
            OLExplorers = OLInstance.Explorers
            Call RunStartup()
            If pBitnessCheck = False Then Call M2F_Controller.BitnessWarning()
        Catch ex As Exception
            LogError(ex, "")
        Finally
            LogMethodTrace("OLInstance_MAPILogonComplete", False)
            pStartupRunning = False
        End Try
    End Sub

    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        Try
            LogLog("ThisAddIn_Shutdown...", CLogger.LogCommandType.StandardLog_Command)
            ' The filing logic is disconnected before Outlook, its last window closed, is told to
            ' quit.
            Call AddInDisconnect()
            Try
                ' Clearing the field detaches NewInspector. The inner Try swallows any error so
                ' the Quit check below still runs.
                OLInspectors = Nothing
            Catch ex As Exception

            End Try
            ' Quit is called through the _Application interface because on Outlook.Application the
            ' name Quit is both a method and an event, which makes a direct call ambiguous. An
            ' add-in unloaded while Outlook's windows are open leaves Outlook running.
            If OLInstance.Explorers.Count = 0 Then CType(OLInstance, Outlook._Application).Quit()
            ' Releasing OLInstance also detaches the MAPILogonComplete and ItemSend handlers.
            OLInstance = Nothing
        Catch ex As Exception
            LogError(ex, "ThisAddIn_Shutdown")
        End Try
    End Sub

    ''' <summary>
    ''' Fires for items added to whatever collection was last given to GetOLMailToArchiveItems. The
    ''' item is passed on untyped.
    ''' </summary>
    Private Sub OLMailToArchiveItems_ItemAdd(MyItem As Object) Handles OLMailToArchiveItems.ItemAdd
        Call RunItemAdd(MyItem)
    End Sub

    ''' <summary>
    ''' Outlook's ItemRemove reports no item, so RunItemRemove gets no argument.
    ''' </summary>
    Private Sub OLMailToArchiveItems_ItemRemove() Handles OLMailToArchiveItems.ItemRemove
        Call RunItemRemove()
    End Sub

    Private Sub OLExplorers_NewExplorer(Explorer As Outlook.Explorer) Handles OLExplorers.NewExplorer
        LogValue("Explorers.Count", OLExplorers.Count.ToString)
        LogValue("NewExplorer.Caption", "'" & Explorer.Caption & "'")
        ' The new window is wrapped only after its count and caption are logged.
        Call ExplorerAddToIExpl(Explorer)
    End Sub

    Private Sub OLInspectors_NewInspector(CheckInspector As Outlook.Inspector) Handles OLInspectors.NewInspector
        Try
            ' The previous active window is read before RunNewInspector runs and then passed in,
            ' so it reflects the state from before this inspector opened.
            Dim previousActiveWindow As Integer = InspectorControl.PreviousActiveOLWindow
            LogValue("NewInspector > Previous window", LogHandle(previousActiveWindow))

            RunNewInspector(CheckInspector, 0, previousActiveWindow, Nothing, False, False)
        Catch ex As Exception
            LogError(ex, "deel 2")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the ExplorerID of the wrapper whose ThisExplorer is the same object as Outlook's
    ''' active explorer, or -1 if there is no active explorer, no list, no match or an exception.
    ''' The progress letters appear only in the error log. For example, an exception while comparing
    ''' the second of two wrappers, after the first failed to match, logs "GetActiveExplorer
    ''' (adefhdef)".
    ''' </summary>
    Public Function GetActiveExplorer() As Integer
        Dim progress As String = "a"
        Try
            If OLInstance.ActiveExplorer Is Nothing Then
                progress &= "b"
                LogValue("OLInstance.ActiveExplorer Is Nothing", "True! dus exit")
                GetActiveExplorer = -1
                Exit Function
            End If
            ' The list is Nothing after GetOLActiveIExplorers(True).
            If OLActiveIExplorers Is Nothing Then
                progress &= "c"
                LogValue("OLActiveIExplorers Is Nothing", "True! dus exit")
                GetActiveExplorer = -1
                Exit Function
            End If

            For i As Integer = 0 To OLActiveIExplorers.Count - 1
                progress &= "d"
                If OLActiveIExplorers(i) Is Nothing = False Then
                    progress &= "e"
                    If OLActiveIExplorers(i).ThisExplorer Is Nothing = False Then
                        progress &= "f"
                        ' Is compares references, so a match needs the stored explorer and
                        ' ActiveExplorer to be the very same object.
                        If OLActiveIExplorers(i).ThisExplorer Is OLInstance.ActiveExplorer Then
                            progress &= "g"
                            GetActiveExplorer = OLActiveIExplorers(i).ExplorerID
                            Exit Function
                        Else
                            progress &= "h"
                        End If
                    End If
                End If
            Next i
            progress &= "j"
            GetActiveExplorer = -1
        Catch ex As Exception
            LogError(ex, "GetActiveExplorer (" & progress & ")")
            GetActiveExplorer = -1
        End Try
    End Function

    ''' <summary>
    ''' A True return from RunItemSend cancels the send. If it throws, Cancel keeps the value it
    ''' arrived with. pItemSendBezig is True only while RunItemSend is running.
    ''' </summary>
    Private Sub OLInstance_ItemSend(MyItem As Object, ByRef Cancel As Boolean) Handles OLInstance.ItemSend
        Try
            pItemSendBezig = True
            Cancel = RunItemSend(MyItem)
        Catch ex As Exception
            LogError(ex, "OLInstance_ItemSend")
        Finally
            pItemSendBezig = False
        End Try
    End Sub

    ''' <summary>
    ''' Office asks for this once to obtain the ribbon's callback object.
    ''' </summary>
    Protected Overrides Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
        Return New RibbonM2F()
    End Function

    ''' <summary>
    ''' With SetNothing, each slot is cleared and then the list itself is dropped, so this call and
    ''' later ones return Nothing. GetActiveExplorer handles that case for the explorer list.
    ''' </summary>
    Friend Function GetOLActiveIInspectors(Optional SetNothing As Boolean = False) As List(Of MailToFile365.IInsp)
        If SetNothing = True Then
            ' Walks from the end. With Count 0, the loop body never runs.
            For i As Integer = OLActiveIInspectors.Count - 1 To 0 Step -1
                If OLActiveIInspectors(i) Is Nothing = False Then
                    OLActiveIInspectors(i) = Nothing
                End If
            Next i
            OLActiveIInspectors = Nothing
        End If
        Return OLActiveIInspectors
    End Function

    Friend Function GetOLExplorers(Optional SetNothing As Boolean = False) As Outlook.Explorers
        If SetNothing = True Then
            OLExplorers = Nothing
        End If
        Return OLExplorers
    End Function

    ''' <summary>
    ''' SetNothing is applied before SetValue, so passing both ends with a fresh
    ''' Application.Inspectors. Assigning it attaches the NewInspector handler.
    ''' </summary>
    Friend Function GetOLInspectors(Optional SetNothing As Boolean = False, Optional SetValue As Boolean = False) As Outlook.Inspectors
        If SetNothing = True Then
            OLInspectors = Nothing
        End If
        If SetValue = True Then
            OLInspectors = Application.Inspectors
        End If
        Return OLInspectors
    End Function

    ''' <summary>
    ''' SetValue cannot clear the folder, because Nothing means "no change"; clearing needs
    ''' SetNothing. When both are given, the SetValue folder wins.
    ''' </summary>
    Friend Function GetOLMailTempFolder(Optional SetNothing As Boolean = False, Optional SetValue As Outlook.MAPIFolder = Nothing) As Outlook.MAPIFolder
        If SetNothing = True Then
            OLMailTempFolder = Nothing
        End If
        If SetValue IsNot Nothing Then
            OLMailTempFolder = SetValue
        End If
        Return OLMailTempFolder
    End Function

    ''' <summary>
    ''' Passing an Items collection moves the ItemAdd and ItemRemove handlers onto it. The same
    ''' Nothing and order rules apply as for GetOLMailTempFolder.
    ''' </summary>
    Friend Function GetOLMailToArchiveItems(Optional SetNothing As Boolean = False, Optional SetValue As Outlook.Items = Nothing) As Outlook.Items
        If SetNothing = True Then
            OLMailToArchiveItems = Nothing
        End If
        If SetValue IsNot Nothing Then
            OLMailToArchiveItems = SetValue
        End If
        Return OLMailToArchiveItems
    End Function

    Friend Function GetOLActiveIExplorers(Optional SetNothing As Boolean = False) As List(Of MailToFile365.IExplorer)
        If SetNothing = True Then
            For i As Integer = OLActiveIExplorers.Count - 1 To 0 Step -1
                If OLActiveIExplorers(i) Is Nothing = False Then
                    OLActiveIExplorers(i) = Nothing
                End If
            Next i
            OLActiveIExplorers = Nothing
        End If
        Return OLActiveIExplorers
    End Function

    ''' <summary>
    ''' These four functions return fixed values that mark this build as the 64-bit one, including
    ''' the relative path of the helper executable it uses.
    ''' </summary>
    Friend Function ThisVersion() As String
        ThisVersion = " XL 64-bit"
    End Function

    Friend Function MyBitness() As String
        MyBitness = "/64"
    End Function

    Friend Function MyOutlookBitness() As M2F_Controller.OutlookBitness
        MyOutlookBitness = M2F_Controller.OutlookBitness.OB_64bit
    End Function

    Friend Function FileOpenExe() As String
        FileOpenExe = "FileOpenXL64\FileOpenXL64.exe"
    End Function

    ''' <summary>
    ''' Created in InitializeControls and disposed in OnShutdown.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As CustomTaskPaneCollection

#Region "VSTO generated code"

#Region "Initialize Component, Cached Data"

    <DebuggerNonUserCode()>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As System.IServiceProvider)
        ' The factory is stored in Globals before Initialize, because InitializeControls reads
        ' Globals.Factory to build CustomTaskPanes.
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        Globals.Factory = factory
    End Sub

    <DebuggerNonUserCode()>
    <Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' Application must be set here, before FinishInitialization raises Startup, because
        ' ThisAddIn_Startup copies it into OLInstance.
        Me.Application = Me.GetHostItem(Of Global.Microsoft.Office.Interop.Outlook.Application)(GetType(Global.Microsoft.Office.Interop.Outlook.Application), "Application")
        Globals.ThisAddIn = Me

        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <DebuggerNonUserCode()>
    <Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Protected Overrides Sub FinishInitialization()
        ' Raises Startup, which runs ThisAddIn_Startup.
        Me.OnStartup()
    End Sub
#End Region

#Region "Data Binding, Designer Initialize"

    <DebuggerNonUserCode()>
    <Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Protected Overrides Sub InitializeDataBindings()
        ' Binding runs between BeginInit and EndInit of both the add-in and its task pane
        ' collection. CustomTaskPanes must already exist from InitializeControls.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <DebuggerNonUserCode()>
    <Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub InitializeCachedData()
        ' Cached data is filled only when a data host exists and its cache is ready.
        If DataHost IsNot Nothing AndAlso DataHost.IsCacheInitialized Then
            DataHost.FillCachedData(Me)
        End If
    End Sub

    <DebuggerNonUserCode()>
    <Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub InitializeData()
    End Sub

    <DebuggerNonUserCode()>
    <Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub BindToData()
    End Sub

    <DebuggerNonUserCode()>
    <EditorBrowsable(EditorBrowsableState.Advanced)>
    Private Overloads Sub StartCaching(MemberName As String)
        DataHost.StartCaching(Me, MemberName)
    End Sub

    <DebuggerNonUserCode()>
    <EditorBrowsable(EditorBrowsableState.Advanced)>
    Private Overloads Sub StopCaching(MemberName As String)
        DataHost.StopCaching(Me, MemberName)
    End Sub

    <DebuggerNonUserCode()>
    <EditorBrowsable(EditorBrowsableState.Advanced)>
    Private Overloads Function IsCached(MemberName As String) As Boolean
        Return DataHost.IsCached(Me, MemberName)
    End Function

#End Region

#Region "Starting, Ending, Controls"

    <DebuggerNonUserCode()>
    <Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub BeginInitialization()
        CType(Me, Global.Microsoft.Office.Tools.AddInBase).BeginInit()
        Me.CustomTaskPanes.BeginInit()
    End Sub

    <DebuggerNonUserCode()>
    <Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub EndInitialization()
        Me.CustomTaskPanes.EndInit()
        CType(Me, Global.Microsoft.Office.Tools.AddInBase).EndInit()
    End Sub

    <DebuggerNonUserCode()>
    <Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub InitializeControls()
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
    End Sub

    <DebuggerNonUserCode()>
    <Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub InitializeComponents()
    End Sub

    <DebuggerNonUserCode()>
    <EditorBrowsable(EditorBrowsableState.Advanced)>
    Private Overloads Function NeedsFill(MemberName As String) As Boolean
        Return DataHost.NeedsFill(Me, MemberName)
    End Function

    <DebuggerNonUserCode()>
    <Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Protected Overrides Sub OnShutdown()
        ' Task panes are disposed before the base class finishes its own shutdown.
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub

#End Region

#End Region

End Class
