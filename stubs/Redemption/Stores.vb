' Stand-in for Redemption's stores, folders and accounts (Redemption namespace): views of the
' Outlook stand-in's stores and folders. Each store has one POP3 mail account.
Imports System.Runtime.InteropServices
Imports OL = Microsoft.Office.Interop.Outlook

Public Class RDOStores
    Implements IEnumerable

    Private ReadOnly Owner As RDOSessionClass

    Friend Sub New(Owner As RDOSessionClass)
        Me.Owner = Owner
    End Sub

    Private ReadOnly Property List As List(Of RDOStore)
        Get
            Return Owner.Session.AllStores.Select(Function(S) New RDOStore(Owner, S)).ToList()
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Owner.Session.AllStores.Count
        End Get
    End Property

    ' By 1-based number or by name.
    Default Public ReadOnly Property Item(Index As Object) As RDOStore
        Get
            If TypeOf Index Is String Then
                Dim Found = List.FirstOrDefault(Function(S) String.Equals(S.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If Found Is Nothing Then Throw New COMException("No store named " & CStr(Index), &H8004010F)
                Return Found
            End If
            Return List(CInt(Index) - 1)
        End Get
    End Property

    Public ReadOnly Property DefaultStore As RDOStore
        Get
            ' The first store counts as the default, as RDOStore.Default also assumes; Redemption
            ' returns the store that the profile marks as default.
            Return List.First()
        End Get
    End Property

    ' Opens another store; stores here are folders, so the store lives in the folder named like
    ' the .pst file without its extension.
    Public Function AddPSTStore(Path As String, Optional Format As Object = Nothing, Optional DisplayName As Object = Nothing) As RDOStore
        ' Format and DisplayName are ignored and no .pst file is made, where Redemption creates or
        ' opens the file itself; for C:\Mail\Old.pst the store is the folder C:\Mail\Old.
        Dim Folder = IO.Path.Combine(IO.Path.GetDirectoryName(IO.Path.GetFullPath(Path)), IO.Path.GetFileNameWithoutExtension(Path))
        Owner.Session.AddStore(Folder)
        Return List.Last()
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class

Public Class RDOStore
    Friend ReadOnly Session As RDOSessionClass
    Friend ReadOnly Store As OL.StoreClass

    Friend Sub New(Session As RDOSessionClass, Store As OL.StoreClass)
        Me.Session = Session
        Me.Store = Store
    End Sub

    Public ReadOnly Property [Default] As Boolean
        Get
            Return Session.Session.AllStores.IndexOf(Store) = 0
        End Get
    End Property

    Public ReadOnly Property EntryID As String
        Get
            Return Store.StoreID
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Store.DisplayName
        End Get
    End Property

    Public Function GetDefaultFolder(FolderType As rdoDefaultFolders) As RDOFolder
        Return Session.Wrap(Store.GetDefaultFolder(CType(FolderType, OL.OlDefaultFolders)))
    End Function

    Public ReadOnly Property IPMRootFolder As RDOFolder
        Get
            Return Session.Wrap(Store.GetRootFolder())
        End Get
    End Property

    Public ReadOnly Property RootFolder As RDOFolder
        Get
            ' This is the same folder as IPMRootFolder here; in Redemption, RootFolder is the
            ' store's top folder, above the IPM root.
            Return IPMRootFolder
        End Get
    End Property

    Public ReadOnly Property IsArchive As Boolean
        Get
            Return False
        End Get
    End Property

    ' A local store, not an Exchange cache.
    Public ReadOnly Property IsCached As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property StoreAccount As RDOAccount
        Get
            ' This is always a POP3 account numbered by the store's position, so the second store
            ' gives ID 2; Redemption returns the account that delivers to the store, of whatever
            ' type it is.
            Return New RDOPOP3Account(Session, Store, Session.Session.AllStores.IndexOf(Store) + 1)
        End Get
    End Property

    Public ReadOnly Property StoreKind As TxStoreKind
        Get
            ' This is fixed for every store, as are IsArchive, IsCached and ostpath; Redemption
            ' reads these values from the store.
            Return TxStoreKind.skPstUnicode
        End Get
    End Property

    Public ReadOnly Property ostpath As String
        Get
            Return ""
        End Get
    End Property

    ' The store's folder on disk.
    Public ReadOnly Property pstpath As String
        Get
            Return If(Store.FilePath, "")
        End Get
    End Property

    ' Closes the store (its files stay on disk).
    Public Sub Remove()
        Session.Session.RemoveStore(Store.GetRootFolder())
    End Sub
End Class

Public Class RDOExchangeStore
    Inherits RDOStore

    Friend Sub New(Session As RDOSessionClass, Store As OL.StoreClass)
        MyBase.New(Session, Store)
    End Sub
End Class

Public Class RDOExchangeMailboxStore
    Inherits RDOExchangeStore

    Friend Sub New(Session As RDOSessionClass, Store As OL.StoreClass)
        MyBase.New(Session, Store)
    End Sub
End Class

Public Class RDOExchangePublicFoldersStore
    Inherits RDOExchangeStore

    Friend Sub New(Session As RDOSessionClass, Store As OL.StoreClass)
        MyBase.New(Session, Store)
    End Sub
End Class

Public Class RDOFolder
    Friend ReadOnly Session As RDOSessionClass
    Friend ReadOnly Folder As OL.FolderClass

    Friend Sub New(Session As RDOSessionClass, Folder As OL.FolderClass)
        Me.Session = Session
        Me.Folder = Folder
    End Sub

    Public ReadOnly Property EntryID As String
        Get
            Return Folder.EntryID
        End Get
    End Property

    Public ReadOnly Property StoreID As String
        Get
            Return Folder.StoreID
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Folder.Name
        End Get
    End Property

    Public ReadOnly Property FolderPath As String
        Get
            Return Folder.FolderPath
        End Get
    End Property

    ' The parent folder; Nothing for a store's root.
    Public ReadOnly Property Parent As RDOFolder
        Get
            Return Session.Wrap(TryCast(Folder.Parent, OL.FolderClass))
        End Get
    End Property

    Public ReadOnly Property Store As RDOStore
        Get
            Return New RDOStore(Session, CType(Folder.Store, OL.StoreClass))
        End Get
    End Property

    Public ReadOnly Property Folders As RDOFolders
        Get
            Return New RDOFolders(Session, Folder)
        End Get
    End Property

    Public ReadOnly Property Items As RDOItems
        Get
            Return New RDOItems(Session, Folder)
        End Get
    End Property
End Class

Public Class RDOFolders
    Implements IEnumerable

    Private ReadOnly Session As RDOSessionClass
    Private ReadOnly Folder As OL.FolderClass

    Friend Sub New(Session As RDOSessionClass, Folder As OL.FolderClass)
        Me.Session = Session
        Me.Folder = Folder
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Folder.Folders.Count
        End Get
    End Property

    ' By 1-based number or by name.
    Default Public ReadOnly Property Item(Index As Object) As RDOFolder
        Get
            Return Session.Wrap(Folder.Folders.Item(Index))
        End Get
    End Property

    Public Function Add(Name As String, Optional FolderType As Object = Nothing) As RDOFolder
        ' FolderType is ignored, whereas Redemption uses it to set the new folder's type.
        Return Session.Wrap(Folder.Folders.Add(Name))
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Folder.Folders.Cast(Of OL.MAPIFolder)().Select(Function(F) Session.Wrap(F)).ToList().GetEnumerator()
    End Function
End Class

Public Class RDOItems
    Implements IEnumerable

    Private ReadOnly Session As RDOSessionClass
    Private ReadOnly Folder As OL.FolderClass

    Friend Sub New(Session As RDOSessionClass, Folder As OL.FolderClass)
        Me.Session = Session
        Me.Folder = Folder
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Folder.ItemList.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As RDOMail
        Get
            Return New RDOMail(Session, Folder.ItemList(Index - 1))
        End Get
    End Property

    ' The folder's contents table.
    Public ReadOnly Property MAPITable As MAPITable
        Get
            Return New MAPITable(Session, Folder)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Folder.ItemList.Select(Function(I) New RDOMail(Session, I)).ToList().GetEnumerator()
    End Function
End Class

Public Class RDOAccounts
    Implements IEnumerable

    Private ReadOnly Session As RDOSessionClass
    Private ReadOnly List As List(Of RDOAccount)

    Friend Sub New(Session As RDOSessionClass, List As List(Of RDOAccount))
        Me.Session = Session
        Me.List = List
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As RDOAccount
        Get
            If TypeOf Index Is String Then Return List.First(Function(A) String.Equals(A.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
            Return List(CInt(Index) - 1)
        End Get
    End Property

    ' The accounts of a category in their order (all accounts here are mail accounts).
    Public Function GetOrder(Category As rdoAccountCategory) As RDOAccounts
        ' Any other category gives back this whole list; Redemption gives only the accounts of
        ' that category.
        If Category = rdoAccountCategory.acAddressBook Then Return New RDOAccounts(Session, New List(Of RDOAccount))
        Return Me
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class

' A store's mail account.
Public Class RDOAccount
    Friend ReadOnly Session As RDOSessionClass
    Friend ReadOnly OLStore As OL.StoreClass

    Friend Sub New(Session As RDOSessionClass, Store As OL.StoreClass, ID As Integer)
        Me.Session = Session
        Me.OLStore = Store
        Me.ID = ID
    End Sub

    Public ReadOnly Property ID As Integer

    Public Overridable ReadOnly Property AccountType As rdoAccountType
        Get
            Return rdoAccountType.atOther
        End Get
    End Property

    Public ReadOnly Property AccountTypeStr As String
        Get
            Return AccountType.ToString().Substring(2)
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            ' This is the SMTP address, where Redemption gives the account's display name.
            Return OLStore.SmtpAddress
        End Get
    End Property

    Public ReadOnly Property UserName As String
        Get
            ' This is the Windows logon name, not the user name set in the account as in
            ' Redemption.
            Return Environment.UserName
        End Get
    End Property

    ' The account's user.
    Public ReadOnly Property CurrentUser As AddressEntry
        Get
            Return New AddressEntry(Environment.UserName, OLStore.SmtpAddress)
        End Get
    End Property

    Public ReadOnly Property User As AddressEntry
        Get
            Return CurrentUser
        End Get
    End Property

    Public ReadOnly Property DeliverToStore As RDOStore
        Get
            Return New RDOStore(Session, OLStore)
        End Get
    End Property

    Public ReadOnly Property DeliverToFolder As RDOFolder
        Get
            Return DeliverToStore.GetDefaultFolder(rdoDefaultFolders.olFolderInbox)
        End Get
    End Property

    Public ReadOnly Property PrimaryStore As RDOStore
        Get
            Return DeliverToStore
        End Get
    End Property

    Public ReadOnly Property IsExchange As Boolean
        Get
            Return AccountType = rdoAccountType.atExchange
        End Get
    End Property

    Public ReadOnly Property SMTPAddress As String
        Get
            Return OLStore.SmtpAddress
        End Get
    End Property

    Public ReadOnly Property Email As String
        Get
            Return OLStore.SmtpAddress
        End Get
    End Property

End Class

Public Class RDOPOP3Account
    Inherits RDOAccount

    Friend Sub New(Session As RDOSessionClass, Store As OL.StoreClass, ID As Integer)
        MyBase.New(Session, Store, ID)
    End Sub

    Public Overrides ReadOnly Property AccountType As rdoAccountType
        Get
            Return rdoAccountType.atPOP3
        End Get
    End Property
End Class

Public Class RDOIMAPAccount
    Inherits RDOAccount

    Friend Sub New(Session As RDOSessionClass, Store As OL.StoreClass, ID As Integer)
        MyBase.New(Session, Store, ID)
    End Sub

    Public Overrides ReadOnly Property AccountType As rdoAccountType
        Get
            Return rdoAccountType.atIMAP
        End Get
    End Property

    Public ReadOnly Property Store As RDOStore
        Get
            Return DeliverToStore
        End Get
    End Property
End Class

Public Class RDOHTTPAccount
    Inherits RDOAccount

    Friend Sub New(Session As RDOSessionClass, Store As OL.StoreClass, ID As Integer)
        MyBase.New(Session, Store, ID)
    End Sub

    Public Overrides ReadOnly Property AccountType As rdoAccountType
        Get
            Return rdoAccountType.atHTTP
        End Get
    End Property

    Public ReadOnly Property Store As RDOStore
        Get
            Return DeliverToStore
        End Get
    End Property
End Class

Public Class RDOPSTAccount
    Inherits RDOAccount

    Friend Sub New(Session As RDOSessionClass, Store As OL.StoreClass, ID As Integer)
        MyBase.New(Session, Store, ID)
    End Sub

    Public Overrides ReadOnly Property AccountType As rdoAccountType
        Get
            Return rdoAccountType.atPST
        End Get
    End Property

    Public ReadOnly Property Store As RDOStore
        Get
            Return DeliverToStore
        End Get
    End Property
End Class

Public Class RDOEASAccount
    Inherits RDOAccount

    Friend Sub New(Session As RDOSessionClass, Store As OL.StoreClass, ID As Integer)
        MyBase.New(Session, Store, ID)
    End Sub

    Public Overrides ReadOnly Property AccountType As rdoAccountType
        Get
            Return rdoAccountType.atEAS
        End Get
    End Property

    Public ReadOnly Property OstPath As String
        Get
            Return ""
        End Get
    End Property
End Class

Public Class RDOExchangeAccount
    Inherits RDOAccount

    Friend Sub New(Session As RDOSessionClass, Store As OL.StoreClass, ID As Integer)
        MyBase.New(Session, Store, ID)
    End Sub

    Public Overrides ReadOnly Property AccountType As rdoAccountType
        Get
            Return rdoAccountType.atExchange
        End Get
    End Property

End Class

' An address book entry: a name and an SMTP address (no distribution list members).
Public Class AddressEntry
    Friend Sub New(Name As String, Address As String)
        Me.Name = If(Name, "")
        Me.Address = If(Address, "")
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property Address As String

    Public ReadOnly Property SMTPAddress As String
        Get
            Return Address
        End Get
    End Property

    Public ReadOnly Property Type As String
        Get
            ' This is fixed, where Redemption gives the entry's real address type, such as EX for
            ' Exchange users.
            Return "SMTP"
        End Get
    End Property

    ' The Windows account of an Exchange user; none for an SMTP entry.
    Public ReadOnly Property NTAccountName As String
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Members As Object
        Get
            Return Nothing
        End Get
    End Property

    ' MAPI properties by tag: display name, address type, address, SMTP address.
    Default Public ReadOnly Property Fields(PropTag As Object) As Object
        Get
            Select Case (CInt(PropTag) >> 16) And &HFFFF
                Case &H3001 : Return Name
                Case &H3002 : Return Type
                Case &H3003, &H39FE : Return Address
            End Select
            ' Any other tag gives Nothing here, where Redemption reads the property from MAPI.
            Return Nothing
        End Get
    End Property
End Class
