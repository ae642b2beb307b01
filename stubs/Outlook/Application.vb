' Stand-in for Outlook's Application object (Microsoft.Office.Interop.Outlook), the host program,
' which can't be had here. As in the real interop assembly, the types are interfaces and New
' reaches them through their CoClass; CreateObject("Outlook.Application") finds the ProgId.
' A host program creates the Application over a store folder with New ApplicationClass(Folder)
' (each subfolder an Outlook folder, each .msg/.eml file an item) and drives it through Outlook's
' own members: Session.Logon raises MAPILogonComplete, Explorers.Add raises NewExplorer,
' Inspectors.Add (or MailItem.Display) raises NewInspector, MailItem.Send raises ItemSend, and
' DeliverMail brings a new mail into the Inbox (ItemAdd).
Imports System.Runtime.InteropServices

Public Enum OlItemType
    olMailItem = 0
End Enum

Public Enum OlObjectClass
    olApplication = 0
    olNamespace = 1
    olFolder = 2
    olExplorer = 34
    olInspector = 35
    olContact = 40
    olMail = 43
    olReport = 46
    olMeetingRequest = 53
End Enum

Public Interface _Application
    ReadOnly Property Application As Application
    ReadOnly Property [Class] As OlObjectClass
    ReadOnly Property Session As [NameSpace]
    ReadOnly Property Explorers As Explorers
    ReadOnly Property Inspectors As Inspectors
    ReadOnly Property COMAddIns As Core.COMAddIns
    ReadOnly Property LanguageSettings As Core.LanguageSettings
    ReadOnly Property ProductCode As String
    ReadOnly Property Version As String
    Function ActiveExplorer() As Explorer
    Function ActiveInspector() As Inspector
    Function CreateItem(ItemType As OlItemType) As Object
    Function GetNamespace(Type As String) As [NameSpace]
    Sub Quit()
End Interface

Public Interface ApplicationEvents_11_Event
    Event ItemSend(Item As Object, ByRef Cancel As Boolean)
    Event MAPILogonComplete()
    Event Quit()
End Interface

<ComImport, Guid("00063001-0000-0000-C000-000000000046"), CoClass(GetType(ApplicationClass))>
Public Interface Application
    Inherits _Application, ApplicationEvents_11_Event
End Interface

<ProgId("Outlook.Application")>
Public Class ApplicationClass
    Implements Application

    Private ReadOnly MySession As NameSpaceClass
    Private ReadOnly MyExplorers As ExplorersClass
    Private ReadOnly MyInspectors As InspectorsClass
    Private ReadOnly MyCOMAddIns As New Core.COMAddInsClass()

    ' An Outlook with one store held in memory only (no folder on disk).
    Public Sub New()
        Me.New(Nothing)
    End Sub

    ' An Outlook whose store is the folder StoreFolder: each subfolder an Outlook folder (Inbox,
    ' Sent Items, Deleted Items, Drafts and Outbox are made when missing), each .msg/.eml file in
    ' it an item. Nothing keeps the store in memory.
    Public Sub New(StoreFolder As String)
        Running = Me
        MySession = New NameSpaceClass(Me)
        MyExplorers = New ExplorersClass(Me)
        MyInspectors = New InspectorsClass(Me)
        MySession.AddStore(New StoreClass(Me, StoreFolder))
    End Sub

    ' The Outlook running last (what a MAPI logon without Outlook's session reaches).
    Public Shared Property Running As ApplicationClass

    Public Event ItemSend(Item As Object, ByRef Cancel As Boolean) Implements ApplicationEvents_11_Event.ItemSend
    Public Event MAPILogonComplete() Implements ApplicationEvents_11_Event.MAPILogonComplete
    Public Event ApplicationQuit() Implements ApplicationEvents_11_Event.Quit

    Public ReadOnly Property Application As Application Implements _Application.Application
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property [Class] As OlObjectClass Implements _Application.Class
        Get
            Return OlObjectClass.olApplication
        End Get
    End Property

    Public ReadOnly Property Session As [NameSpace] Implements _Application.Session
        Get
            Return MySession
        End Get
    End Property

    Public ReadOnly Property Explorers As Explorers Implements _Application.Explorers
        Get
            Return MyExplorers
        End Get
    End Property

    Public ReadOnly Property Inspectors As Inspectors Implements _Application.Inspectors
        Get
            Return MyInspectors
        End Get
    End Property

    ' The add-ins the host has loaded (the host adds each one through COMAddInsClass.Add).
    Public ReadOnly Property COMAddIns As Core.COMAddIns Implements _Application.COMAddIns
        Get
            Return MyCOMAddIns
        End Get
    End Property

    Public ReadOnly Property LanguageSettings As Core.LanguageSettings Implements _Application.LanguageSettings
        Get
            Return New Core.LanguageSettingsClass()
        End Get
    End Property

    ' This stand-in's own id and version (the Outlook version it answers for).
    Public ReadOnly Property ProductCode As String Implements _Application.ProductCode
        Get
            Return "{" & GetType(ApplicationClass).GUID.ToString().ToUpperInvariant() & "}"
        End Get
    End Property

    Public ReadOnly Property Version As String Implements _Application.Version
        Get
            Return GetType(ApplicationClass).Assembly.GetName().Version.ToString()
        End Get
    End Property

    Public Function ActiveExplorer() As Explorer Implements _Application.ActiveExplorer
        Return MyExplorers.Active
    End Function

    Public Function ActiveInspector() As Inspector Implements _Application.ActiveInspector
        Return MyInspectors.Active
    End Function

    ' A new, unsent item of the given type.
    Public Function CreateItem(ItemType As OlItemType) As Object Implements _Application.CreateItem
        Return New MailItemClass(Me)
    End Function

    Public Function GetNamespace(Type As String) As [NameSpace] Implements _Application.GetNamespace
        If Not String.Equals(Type, "MAPI", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Unknown namespace: " & Type)
        Return MySession
    End Function

    ' Closes every inspector and explorer, then raises Quit.
    Public Sub Quit() Implements _Application.Quit
        For Each Insp As Inspector In MyInspectors.ToList()
            CType(Insp, _Inspector).Close(OlInspectorClose.olDiscard)
        Next
        For Each Expl As Explorer In MyExplorers.ToList()
            CType(Expl, _Explorer).Close()
        Next
        RaiseEvent ApplicationQuit()
    End Sub

    ' Host side: a new mail arrives. The file is copied into the Inbox of the first store, which
    ' raises ItemAdd there.
    Public Function DeliverMail(MailFile As String) As Object
        Dim Inbox = CType(MySession.GetDefaultFolder(OlDefaultFolders.olFolderInbox), FolderClass)
        Return Inbox.AddFile(MailFile)
    End Function

    Friend Sub OnLogonComplete()
        RaiseEvent MAPILogonComplete()
    End Sub

    ' Raises ItemSend; True when a handler cancelled the send.
    Friend Function OnItemSend(Item As Object) As Boolean
        Dim Cancel As Boolean = False
        RaiseEvent ItemSend(Item, Cancel)
        Return Cancel
    End Function
End Class
