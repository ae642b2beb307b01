' Stand-in for Outlook's session, stores, accounts, folders and item collections
' (Microsoft.Office.Interop.Outlook). A store is a folder on disk (or memory only): each subfolder
' an Outlook folder, each .msg/.eml file in it an item. Entry ids are drawn from the paths inside
' the store, so they stay the same from one start to the next.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public Enum OlDefaultFolders
    olFolderDeletedItems = 3
    olFolderOutbox = 4
    olFolderSentMail = 5
    olFolderInbox = 6
    olFolderDrafts = 16
End Enum

Public Interface _NameSpace
    ReadOnly Property Application As Application
    ReadOnly Property [Class] As OlObjectClass
    ReadOnly Property Accounts As Accounts
    ReadOnly Property CurrentUser As Recipient
    ReadOnly Property Folders As Folders
    ReadOnly Property Stores As Stores
    ReadOnly Property DefaultStore As Store
    ReadOnly Property MAPIOBJECT As Object
    Sub Logon(Optional Profile As Object = Nothing, Optional Password As Object = Nothing, Optional ShowDialog As Object = Nothing, Optional NewSession As Object = Nothing)
    Sub Logoff()
    Sub AddStore(Store As Object)
    Sub RemoveStore(Folder As MAPIFolder)
    Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
    Function GetFolderFromID(EntryIDFolder As String, Optional EntryIDStore As Object = Nothing) As MAPIFolder
    Function GetItemFromID(EntryIDItem As String, Optional EntryIDStore As Object = Nothing) As Object
    Function GetStoreFromID(ID As String) As Store
    Function CompareEntryIDs(FirstEntryID As String, SecondEntryID As String) As Boolean
    Function PickFolder() As MAPIFolder
End Interface

Public Interface [NameSpace]
    Inherits _NameSpace
End Interface

Public Class NameSpaceClass
    Implements [NameSpace]

    Private ReadOnly App As ApplicationClass
    Private ReadOnly StoreList As New List(Of StoreClass)

    Friend Sub New(App As ApplicationClass)
        Me.App = App
    End Sub

    Friend Overloads Sub AddStore(Store As StoreClass)
        StoreList.Add(Store)
    End Sub

    Public ReadOnly Property Application As Application Implements _NameSpace.Application
        Get
            Return App
        End Get
    End Property

    Public ReadOnly Property [Class] As OlObjectClass Implements _NameSpace.Class
        Get
            Return OlObjectClass.olNamespace
        End Get
    End Property

    ' One mail account for each store.
    Public ReadOnly Property Accounts As Accounts Implements _NameSpace.Accounts
        Get
            Return New AccountsClass(StoreList.Select(Function(S) CType(New AccountClass(S), Account)).ToList())
        End Get
    End Property

    ' The user of the default store's account.
    Public ReadOnly Property CurrentUser As Recipient Implements _NameSpace.CurrentUser
        Get
            Return New RecipientClass(Environment.UserName, StoreList(0).SmtpAddress, OlMailRecipientType.olOriginator)
        End Get
    End Property

    ' The root folders of all stores.
    Public ReadOnly Property Folders As Folders Implements _NameSpace.Folders
        Get
            Return New FoldersClass(Nothing, StoreList.Select(Function(S) S.Root).ToList())
        End Get
    End Property

    Public ReadOnly Property Stores As Stores Implements _NameSpace.Stores
        Get
            Return New StoresClass(StoreList)
        End Get
    End Property

    Public ReadOnly Property DefaultStore As Store Implements _NameSpace.DefaultStore
        Get
            Return StoreList(0)
        End Get
    End Property

    ' What Redemption's RDOSession.MAPIOBJECT takes to share this session.
    Public ReadOnly Property MAPIOBJECT As Object Implements _NameSpace.MAPIOBJECT
        Get
            Return Me
        End Get
    End Property

    ' Logging on to the profile raises MAPILogonComplete.
    Public Sub Logon(Optional Profile As Object = Nothing, Optional Password As Object = Nothing, Optional ShowDialog As Object = Nothing, Optional NewSession As Object = Nothing) Implements _NameSpace.Logon
        ' Profile, password, dialog and new-session arguments are ignored here, unlike Outlook,
        ' which opens the named profile.
        App.OnLogonComplete()
    End Sub

    ''' <summary>
    ''' An empty body in this stub: the stores stay open and usable, whereas Outlook ends the MAPI
    ''' session.
    ''' </summary>
    Public Sub Logoff() Implements _NameSpace.Logoff
    End Sub

    ' Opens another store: here a folder on disk (made when missing).
    Public Overloads Sub AddStore(Store As Object) Implements _NameSpace.AddStore
        Dim Folder = Path.GetFullPath(CStr(Store))
        If StoreList.Any(Function(S) String.Equals(S.FilePath, Folder.TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase)) Then Return
        AddStore(New StoreClass(App, Folder))
    End Sub

    ' Closes the store whose root folder is Folder (its files stay on disk).
    Public Sub RemoveStore(Folder As MAPIFolder) Implements _NameSpace.RemoveStore
        StoreList.RemoveAll(Function(S) S.Root Is Folder)
    End Sub

    Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder Implements _NameSpace.GetDefaultFolder
        Return StoreList(0).GetDefaultFolder(FolderType)
    End Function

    Public Function GetFolderFromID(EntryIDFolder As String, Optional EntryIDStore As Object = Nothing) As MAPIFolder Implements _NameSpace.GetFolderFromID
        ' The store id argument is ignored, and every open store is searched in list order.
        ' Outlook uses the store id to open the given store.
        For Each Store In StoreList
            Dim Found = Store.Root.FindFolder(EntryIDFolder)
            If Found IsNot Nothing Then Return Found
        Next
        Throw NotFound("The folder was not found: " & EntryIDFolder)
    End Function

    Public Function GetItemFromID(EntryIDItem As String, Optional EntryIDStore As Object = Nothing) As Object Implements _NameSpace.GetItemFromID
        ' As with folders, the store id argument is ignored here, and each open store is searched
        ' in turn.
        For Each Store In StoreList
            Dim Found = Store.Root.FindItem(EntryIDItem)
            If Found IsNot Nothing Then Return Found
        Next
        Throw NotFound("The item was not found: " & EntryIDItem)
    End Function

    Public Function GetStoreFromID(ID As String) As Store Implements _NameSpace.GetStoreFromID
        Dim Found = StoreList.FirstOrDefault(Function(S) CompareEntryIDs(S.StoreID, ID))
        If Found Is Nothing Then Throw NotFound("The store was not found: " & ID)
        Return Found
    End Function

    Public Function CompareEntryIDs(FirstEntryID As String, SecondEntryID As String) As Boolean Implements _NameSpace.CompareEntryIDs
        ' This stub does a plain case-insensitive text comparison. Outlook compares the ids as the
        ' store's provider does, so two differently written ids for one object can match in
        ' Outlook but not here.
        Return String.Equals(FirstEntryID, SecondEntryID, StringComparison.OrdinalIgnoreCase)
    End Function

    ' Outlook's own folder dialog, plain: the stores' folders as a tree; the folder chosen, or
    ' Nothing when cancelled.
    Public Function PickFolder() As MAPIFolder Implements _NameSpace.PickFolder
        Using Dialog As New Form With {.Text = "Select Folder", .ClientSize = New Drawing.Size(344, 400), .MinimizeBox = False, .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterParent},
              Tree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False},
              OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom},
              Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}
            Dialog.Controls.AddRange({Tree, OK, Cancel})
            Dialog.AcceptButton = OK
            Dialog.CancelButton = Cancel
            Dim AddNodes As Action(Of TreeNodeCollection, IEnumerable(Of FolderClass)) = Nothing
            AddNodes = Sub(Nodes, Folders)
                           For Each Folder In Folders
                               Dim Node = Nodes.Add(Folder.Name)
                               Node.Tag = Folder
                               AddNodes(Node.Nodes, Folder.SubFolders)
                           Next
                       End Sub
            AddNodes(Tree.Nodes, StoreList.Select(Function(S) S.Root))
            ' The folder is kept at each selection, as the tree may drop its selection on closing.
            Dim Picked As MAPIFolder = Nothing
            AddHandler Tree.AfterSelect, Sub(s, e) Picked = CType(e.Node.Tag, MAPIFolder)
            AddHandler Tree.NodeMouseDoubleClick, Sub() Dialog.DialogResult = DialogResult.OK
            If Dialog.ShowDialog() = DialogResult.OK Then Return Picked
        End Using
        Return Nothing
    End Function

    Friend ReadOnly Property AllStores As List(Of StoreClass)
        Get
            Return StoreList
        End Get
    End Property
End Class

Friend Module Errors
    ' The error Outlook gives for an object that is not there (MAPI_E_NOT_FOUND).
    Friend Function NotFound(Message As String) As Exception
        Return New System.Runtime.InteropServices.COMException(Message, &H8004010F)
    End Function
End Module

Public Interface Store
    ReadOnly Property DisplayName As String
    ReadOnly Property StoreID As String
    ReadOnly Property FilePath As String
    Function GetRootFolder() As MAPIFolder
    Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
End Interface

Public Class StoreClass
    Implements Store

    Friend ReadOnly App As ApplicationClass
    Friend ReadOnly Root As FolderClass

    Friend Sub New(App As ApplicationClass, Folder As String)
        Me.App = App
        If Folder IsNot Nothing Then
            Directory.CreateDirectory(Folder)
            FilePath = Path.GetFullPath(Folder).TrimEnd(Path.DirectorySeparatorChar)
            DisplayName = Path.GetFileName(FilePath)
        Else
            DisplayName = "Outlook"
        End If
        StoreID = HexId("store:" & If(FilePath, Guid.NewGuid().ToString()))
        Root = New FolderClass(Me, Nothing, DisplayName, FilePath)
        For Each Name In DefaultFolderNames.Values
            If Root.Child(Name) Is Nothing Then Root.AddFolder(Name)
        Next
    End Sub

    Friend Shared ReadOnly DefaultFolderNames As New Dictionary(Of OlDefaultFolders, String) From {
        {OlDefaultFolders.olFolderInbox, "Inbox"}, {OlDefaultFolders.olFolderSentMail, "Sent Items"},
        {OlDefaultFolders.olFolderDeletedItems, "Deleted Items"}, {OlDefaultFolders.olFolderDrafts, "Drafts"},
        {OlDefaultFolders.olFolderOutbox, "Outbox"}}

    Public ReadOnly Property DisplayName As String Implements Store.DisplayName
    Public ReadOnly Property StoreID As String Implements Store.StoreID
    ' The store's folder on disk; Nothing for a store in memory.
    Public ReadOnly Property FilePath As String Implements Store.FilePath

    ' The account address: the store folder's name when it is an address, else user@machine.
    Public ReadOnly Property SmtpAddress As String
        Get
            If DisplayName.Contains("@") Then Return DisplayName
            Return Environment.UserName & "@" & Environment.MachineName.ToLowerInvariant()
        End Get
    End Property

    Public Function GetRootFolder() As MAPIFolder Implements Store.GetRootFolder
        Return Root
    End Function

    Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder Implements Store.GetDefaultFolder
        Dim Name As String = Nothing
        If Not DefaultFolderNames.TryGetValue(FolderType, Name) Then Throw NotFound("No such default folder: " & FolderType.ToString())
        Return If(Root.Child(Name), Root.AddFolder(Name))
    End Function

    ' A stable hex id for a key.
    Friend Shared Function HexId(Key As String) As String
        Using Md5 = System.Security.Cryptography.MD5.Create()
            Return "00000000" & BitConverter.ToString(Md5.ComputeHash(Encoding.UTF8.GetBytes(Key.ToLowerInvariant()))).Replace("-", "")
        End Using
    End Function
End Class

Public Interface Stores
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As Store
End Interface

Public Class StoresClass
    Implements Stores

    Private ReadOnly List As List(Of StoreClass)

    Friend Sub New(List As List(Of StoreClass))
        Me.List = List
    End Sub

    Public ReadOnly Property Count As Integer Implements Stores.Count
        Get
            Return List.Count
        End Get
    End Property

    ' By 1-based number or by display name.
    Default Public ReadOnly Property Item(Index As Object) As Store Implements Stores.Item
        Get
            If TypeOf Index Is String Then
                Dim Found = List.FirstOrDefault(Function(S) String.Equals(S.DisplayName, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If Found Is Nothing Then Throw NotFound("No store named " & CStr(Index))
                Return Found
            End If
            Return List(CInt(Index) - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class

Public Enum OlAccountType
    olExchange = 0
    olImap = 1
    olPop3 = 2
    olHttp = 3
    olEas = 4
    olOtherAccount = 5
End Enum

Public Interface Account
    ReadOnly Property DisplayName As String
    ReadOnly Property SmtpAddress As String
    ReadOnly Property UserName As String
    ReadOnly Property AccountType As OlAccountType
    ReadOnly Property DeliveryStore As Store
End Interface

' The mail account of a store.
Public Class AccountClass
    Implements Account

    Friend ReadOnly Store As StoreClass

    Friend Sub New(Store As StoreClass)
        Me.Store = Store
    End Sub

    Public ReadOnly Property DisplayName As String Implements Account.DisplayName
        Get
            Return SmtpAddress
        End Get
    End Property

    Public ReadOnly Property SmtpAddress As String Implements Account.SmtpAddress
        Get
            Return Store.SmtpAddress
        End Get
    End Property

    Public ReadOnly Property UserName As String Implements Account.UserName
        Get
            Return Environment.UserName
        End Get
    End Property

    Public ReadOnly Property AccountType As OlAccountType Implements Account.AccountType
        Get
            ' A fixed value in this stub, whereas Outlook reports each account's own type, such as
            ' Exchange or IMAP.
            Return OlAccountType.olPop3
        End Get
    End Property

    Public ReadOnly Property DeliveryStore As Store Implements Account.DeliveryStore
        Get
            Return Store
        End Get
    End Property
End Class

Public Interface Accounts
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As Account
End Interface

Public Class AccountsClass
    Implements Accounts

    Private ReadOnly List As List(Of Account)

    Friend Sub New(List As List(Of Account))
        Me.List = List
    End Sub

    Public ReadOnly Property Count As Integer Implements Accounts.Count
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As Account Implements Accounts.Item
        Get
            If TypeOf Index Is String Then Return List.First(Function(A) String.Equals(A.DisplayName, CStr(Index), StringComparison.OrdinalIgnoreCase))
            Return List(CInt(Index) - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class
