' The host's part in loading an add-in, in the order Outlook's VSTO loader follows: the add-in's
' entry class (marked StartupObject) is made with a Factory and the host's services, then
' Initialize, InitializeDataBindings, the ribbon (RequestService, GetCustomUI per ribbon id),
' FinishInitialization (Startup). Outlook's first explorer opens on the Inbox, the profile logs on
' (MAPILogonComplete) and the window shows. Closing it raises the explorer's Close, then OnShutdown
' (Shutdown).
Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Tools
Imports Microsoft.VisualStudio.Tools.Applications.Runtime

Public Class AddInHost
    ' The add-in as its manifest names it: its assembly (beside the host) and ProgId.
    Public Const AddInName As String = "MailToFile365"
    Public Const ExplorerRibbonID As String = "Microsoft.Outlook.Explorer"
    Public Const ReadRibbonID As String = "Microsoft.Outlook.Mail.Read"

    Public ReadOnly Outlook As ApplicationClass
    Public AddIn As AddInBase
    Public ExplorerRibbon As HostRibbon
    Public ReadRibbon As HostRibbon
    Public Window As ExplorerWindow
    Private Ended As Boolean

    ' What the add-in's GetHostItem asks for: Outlook's Application.
    Public Class HostServices
        Implements IServiceProvider

        Private ReadOnly Outlook As ApplicationClass

        Public Sub New(Outlook As ApplicationClass)
            Me.Outlook = Outlook
        End Sub

        Public Function GetService(ServiceType As Type) As Object Implements IServiceProvider.GetService
            Return If(ServiceType Is GetType(Application), Outlook, Nothing)
        End Function
    End Class

    ' Outlook over the store folder (each subfolder an Outlook folder, each .msg/.eml an item).
    ' Outlook runs with the TEMP variable Windows gives every program, whose names are the same in
    ' any case: the add-in's %temp% expands to the temp folder.
    Public Sub New(StoreFolder As String)
        If Environment.ExpandEnvironmentVariables("%temp%") = "%temp%" Then Environment.SetEnvironmentVariable("temp", IO.Path.GetTempPath().TrimEnd(IO.Path.DirectorySeparatorChar))
        Outlook = New ApplicationClass(StoreFolder)
    End Sub

    ' Loads the add-in and opens Outlook's explorer; returns its window (not shown yet).
    Public Function Start() As ExplorerWindow
        Dim EntryClass = Assembly.Load(AddInName).GetTypes().First(Function(T) T.IsDefined(GetType(StartupObjectAttribute), False))
        AddIn = CType(Activator.CreateInstance(EntryClass, New Microsoft.Office.Tools.Outlook.Factory(), New HostServices(Outlook)), AddInBase)
        CType(Outlook.COMAddIns, COMAddInsClass).Add(AddInName, AddInName).Object = AddIn
        Dim Entry = CType(AddIn, IEntryPoint)
        Entry.Initialize()
        Entry.InitializeDataBindings()
        Dim Ribbon = CType(AddIn.RequestService(AddInBase.RibbonExtensibilityGuid), IRibbonExtensibility)
        ExplorerRibbon = New HostRibbon(Ribbon, ExplorerRibbonID)
        ReadRibbon = New HostRibbon(Ribbon, ReadRibbonID)
        Entry.FinishInitialization()

        AddHandler Outlook.Inspectors.NewInspector, AddressOf InspectorOpened
        Dim Explorer = CType(Outlook.Explorers.Add(Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox)), ExplorerClass)
        Window = New ExplorerWindow(Me, Explorer)
        Outlook.Session.Logon()
        Return Window
    End Function

    ' Outlook ends: the add-in's Shutdown (once).
    Public Sub Shutdown()
        If Ended Then Return
        Ended = True
        CType(AddIn, IEntryPoint).OnShutdown()
    End Sub

    ' A read mail's window gets the add-in's "Microsoft.Outlook.Mail.Read" controls when it shows
    ' (the inspector is activated as its window opens).
    Private Sub InspectorOpened(Inspector As Inspector)
        Dim Insp = CType(Inspector, InspectorClass)
        Dim Mail = TryCast(Insp.CurrentItem, MailItem)
        If Mail Is Nothing OrElse Not Mail.Sent Then Return
        Dim Shown As Boolean = False
        AddHandler Insp.InspectorActivate,
            Sub()
                If Shown OrElse Insp.Form Is Nothing Then Return
                Shown = True
                Dim Bar As New ToolStrip With {.Dock = DockStyle.Top}
                ReadRibbon.AddTo(Bar, Insp)
                If Bar.Items.Count > 0 Then Insp.Form.Controls.Add(Bar)
            End Sub
    End Sub
End Class
