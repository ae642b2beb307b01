' Stand-in for Redemption's RDOSession (Redemption namespace, created through the ProgId
' M2f_Rdm.RDOSession): Extended MAPI access to the same stores, folders, items and accounts as
' the Outlook stand-in. MAPIOBJECT takes Outlook's Session.MAPIOBJECT; Logon without it reaches
' the Outlook that runs.
Imports System.IO
Imports System.Runtime.InteropServices
Imports OL = Microsoft.Office.Interop.Outlook

<ComImport, Guid("29AB7A12-B531-450E-8F7A-EA94C2F3C05F"), CoClass(GetType(RDOSessionClass))>
Public Interface RDOSession
    ReadOnly Property Accounts As RDOAccounts
    ReadOnly Property ExchangeConnectionMode As Integer
    ReadOnly Property CurrentUser As AddressEntry
    Function GetDefaultFolder(FolderType As rdoDefaultFolders) As RDOFolder
    Function GetMessageFromID(EntryIDMessage As String, Optional EntryIDStore As Object = Nothing, Optional Flags As Object = Nothing) As RDOMail
    Function GetMessageFromMsgFile(FileName As String, Optional CreateNew As Boolean = False) As RDOMail
    Function GetRDOObjectFromOutlookObject(OutlookObject As Object, Optional ForceMAPISession As Object = Nothing) As Object
    Property MAPIOBJECT As Object
    ReadOnly Property Offline As Boolean
    ReadOnly Property OutlookVersion As String
    ReadOnly Property ProfileName As String
    ReadOnly Property Profiles As RDOProfiles
    ReadOnly Property Stores As RDOStores
    Sub Logon(Optional ProfileName As Object = Nothing, Optional Password As Object = Nothing, Optional ShowDialog As Object = Nothing, Optional NewSession As Object = Nothing, Optional ParentWindowHandle As Object = Nothing, Optional NoMail As Object = Nothing)
    Sub Logoff()
End Interface

<ProgId("M2f_Rdm.RDOSession")>
Public Class RDOSessionClass
    Implements RDOSession

    Friend Session As OL.NameSpaceClass

    ' Outlook's session; Nothing before Logon or MAPIOBJECT.
    Private ReadOnly Property OLSession As OL.NameSpaceClass
        Get
            If Session Is Nothing Then Throw New COMException("The session is not logged on.", &H80040111)
            Return Session
        End Get
    End Property

    Public ReadOnly Property Accounts As RDOAccounts Implements RDOSession.Accounts
        Get
            Return New RDOAccounts(Me, OLSession.AllStores.Select(Function(S, I) CType(New RDOPOP3Account(Me, S, I + 1), RDOAccount)).ToList())
        End Get
    End Property

    ' 0: no Exchange connection (the stores are local).
    Public ReadOnly Property ExchangeConnectionMode As Integer Implements RDOSession.ExchangeConnectionMode
        Get
            Return 0
        End Get
    End Property

    ' The user of the session (of its default store's account).
    Public ReadOnly Property CurrentUser As AddressEntry Implements RDOSession.CurrentUser
        Get
            Dim User = OLSession.CurrentUser
            Return New AddressEntry(User.Name, User.Address)
        End Get
    End Property

    Public Function GetDefaultFolder(FolderType As rdoDefaultFolders) As RDOFolder Implements RDOSession.GetDefaultFolder
        Return Wrap(OLSession.GetDefaultFolder(CType(FolderType, OL.OlDefaultFolders)))
    End Function

    Public Function GetMessageFromID(EntryIDMessage As String, Optional EntryIDStore As Object = Nothing, Optional Flags As Object = Nothing) As RDOMail Implements RDOSession.GetMessageFromID
        ' EntryIDStore and Flags are ignored here; Redemption uses EntryIDStore to choose the
        ' store that the message is opened in.
        Return New RDOMail(Me, CType(OLSession.GetItemFromID(EntryIDMessage), OL.ItemBase))
    End Function

    ' The message in a .msg file; changes are saved back to the file. CreateNew makes a new,
    ' empty message that Save writes there.
    Public Function GetMessageFromMsgFile(FileName As String, Optional CreateNew As Boolean = False) As RDOMail Implements RDOSession.GetMessageFromMsgFile
        Dim Item As OL.ItemBase
        If CreateNew Then
            Item = New OL.MailItemClass(OLSession.Application)
        Else
            If Not File.Exists(FileName) Then Throw New FileNotFoundException("File not found", FileName)
            Item = OL.ItemBase.Load(CType(OLSession.Application, OL.ApplicationClass), Nothing, FileName)
        End If
        Return New RDOMail(Me, Item) With {.MsgFile = FileName}
    End Function

    ' The RDO view of an Outlook item, folder or store.
    Public Function GetRDOObjectFromOutlookObject(OutlookObject As Object, Optional ForceMAPISession As Object = Nothing) As Object Implements RDOSession.GetRDOObjectFromOutlookObject
        If TypeOf OutlookObject Is OL.ItemBase Then Return New RDOMail(Me, CType(OutlookObject, OL.ItemBase))
        If TypeOf OutlookObject Is OL.FolderClass Then Return Wrap(CType(OutlookObject, OL.FolderClass))
        If TypeOf OutlookObject Is OL.StoreClass Then Return New RDOStore(Me, CType(OutlookObject, OL.StoreClass))
        Throw New ArgumentException("Not an Outlook item, folder or store.")
    End Function

    ' Outlook's NameSpace.MAPIOBJECT: the session shares Outlook's stores.
    Public Property MAPIOBJECT As Object Implements RDOSession.MAPIOBJECT
        Get
            Return Session
        End Get
        Set(value As Object)
            Session = CType(value, OL.NameSpaceClass)
        End Set
    End Property

    Public ReadOnly Property Offline As Boolean Implements RDOSession.Offline
        Get
            ' This is fixed in this stub, where Redemption reports whether the session is working
            ' offline.
            Return False
        End Get
    End Property

    Public ReadOnly Property OutlookVersion As String Implements RDOSession.OutlookVersion
        Get
            Return OLSession.Application.Version
        End Get
    End Property

    ' The one profile: Outlook's default profile name.
    Public ReadOnly Property ProfileName As String Implements RDOSession.ProfileName
        Get
            If Session Is Nothing Then Throw New COMException("The session is not logged on.", &H80040111)
            ' This is a fixed name, not the name of the logged-on profile that Redemption gives.
            Return "Outlook"
        End Get
    End Property

    Public ReadOnly Property Profiles As RDOProfiles Implements RDOSession.Profiles
        Get
            ' There is only one profile here; Redemption lists every MAPI profile on the machine.
            Return New RDOProfiles(New List(Of String) From {ProfileName})
        End Get
    End Property

    Public ReadOnly Property Stores As RDOStores Implements RDOSession.Stores
        Get
            Return New RDOStores(Me)
        End Get
    End Property

    ' Logs on to the running Outlook's session (a new Outlook in memory when none runs).
    Public Sub Logon(Optional ProfileName As Object = Nothing, Optional Password As Object = Nothing, Optional ShowDialog As Object = Nothing, Optional NewSession As Object = Nothing, Optional ParentWindowHandle As Object = Nothing, Optional NoMail As Object = Nothing) Implements RDOSession.Logon
        ' All arguments are ignored, unlike Redemption, which logs on to the named profile; a
        ' second call while logged on keeps the current session.
        If Session IsNot Nothing Then Return
        Dim App = If(OL.ApplicationClass.Running, New OL.ApplicationClass())
        Session = CType(App.Session, OL.NameSpaceClass)
    End Sub

    Public Sub Logoff() Implements RDOSession.Logoff
        Session = Nothing
    End Sub

    Friend Function Wrap(Folder As OL.MAPIFolder) As RDOFolder
        If Folder Is Nothing Then Return Nothing
        Return New RDOFolder(Me, CType(Folder, OL.FolderClass))
    End Function
End Class

' The MAPI profiles' names.
Public Class RDOProfiles
    Implements IEnumerable

    Private ReadOnly Names As List(Of String)

    Friend Sub New(Names As List(Of String))
        Me.Names = Names
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Names.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As String
        Get
            Return Names(Index - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Names.GetEnumerator()
    End Function
End Class
