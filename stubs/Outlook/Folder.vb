' Stand-in for Outlook's folders and item collections (Microsoft.Office.Interop.Outlook). A folder
' is a directory of the store folder; its items are the .msg/.eml files in it. Items.Restrict
' understands filters of the form [Property] op value joined by AND/OR; Items.Sort sorts by a
' property. ItemAdd, ItemChange and ItemRemove are raised on every Items of the folder.
Imports System.IO

Public Interface MAPIFolder
    ReadOnly Property Application As Application
    ReadOnly Property [Class] As OlObjectClass
    ReadOnly Property EntryID As String
    ReadOnly Property FolderPath As String
    ReadOnly Property Folders As Folders
    ReadOnly Property Items As Items
    Property Name As String
    ReadOnly Property Parent As Object
    ReadOnly Property Store As Store
    ReadOnly Property StoreID As String
End Interface

Public Interface Folder
    Inherits MAPIFolder
End Interface

Public Class FolderClass
    Implements Folder

    Private ReadOnly MyStore As StoreClass
    Friend ReadOnly ParentFolder As FolderClass
    Friend Dir As String
    Private MyName As String
    Friend ReadOnly SubFolders As New List(Of FolderClass)
    Friend ReadOnly ItemList As New List(Of ItemBase)
    Private ReadOnly Views As New List(Of WeakReference(Of ItemsClass))
    Private MyView As TableViewClass

    ' Loads the folder's subfolders and items from Dir when it exists.
    Friend Sub New(Store As StoreClass, ParentFolder As FolderClass, Name As String, Dir As String)
        MyStore = Store
        Me.ParentFolder = ParentFolder
        MyName = Name
        Me.Dir = Dir
        If Dir Is Nothing OrElse Not Directory.Exists(Dir) Then Return
        For Each SubDir In Directory.GetDirectories(Dir).OrderBy(Function(D) D, StringComparer.OrdinalIgnoreCase)
            SubFolders.Add(New FolderClass(Store, Me, Path.GetFileName(SubDir), SubDir))
        Next
        For Each File In Directory.GetFiles(Dir).Where(Function(F) ItemBase.IsItemFile(F)).OrderBy(Function(F) F, StringComparer.OrdinalIgnoreCase)
            Try
                ItemList.Add(ItemBase.Load(Store.App, Me, File))
            Catch ex As Exception
                Trace.WriteLine("Outlook stand-in: cannot read " & File & ": " & ex.Message)
            End Try
        Next
        LoadUserProperties()
    End Sub

    Public ReadOnly Property Application As Application Implements MAPIFolder.Application
        Get
            Return MyStore.App
        End Get
    End Property

    Public ReadOnly Property [Class] As OlObjectClass Implements MAPIFolder.Class
        Get
            Return OlObjectClass.olFolder
        End Get
    End Property

    ' The path inside the store, e.g. "Inbox\Projects"; "" for the root.
    Friend ReadOnly Property RelativePath As String
        Get
            If ParentFolder Is Nothing Then Return ""
            If ParentFolder.ParentFolder Is Nothing Then Return MyName
            Return ParentFolder.RelativePath & "\" & MyName
        End Get
    End Property

    Public ReadOnly Property EntryID As String Implements MAPIFolder.EntryID
        Get
            ' The EntryID is built from the folder's path, so renaming this folder or any folder
            ' above it gives it a new EntryID here, whereas Outlook keeps a folder's EntryID
            ' across a rename.
            Return StoreClass.HexId(MyStore.StoreID & "|folder|" & RelativePath)
        End Get
    End Property

    Public ReadOnly Property FolderPath As String Implements MAPIFolder.FolderPath
        Get
            Return "\\" & MyStore.DisplayName & If(RelativePath = "", "", "\" & RelativePath)
        End Get
    End Property

    Public ReadOnly Property Folders As Folders Implements MAPIFolder.Folders
        Get
            Return New FoldersClass(Me, SubFolders)
        End Get
    End Property

    Public ReadOnly Property Items As Items Implements MAPIFolder.Items
        Get
            Return NewView(Nothing)
        End Get
    End Property

    ' Renaming renames the directory on disk.
    Public Property Name As String Implements MAPIFolder.Name
        Get
            Return MyName
        End Get
        Set(value As String)
            If Dir IsNot Nothing AndAlso ParentFolder IsNot Nothing Then
                Dim NewDir = Path.Combine(ParentFolder.Dir, value)
                Directory.Move(Dir, NewDir)
                Relocate(Dir, NewDir)
            End If
            MyName = value
        End Set
    End Property

    ' The parent folder; for a store's root folder the session.
    Public ReadOnly Property Parent As Object Implements MAPIFolder.Parent
        Get
            If ParentFolder Is Nothing Then Return MyStore.App.Session
            Return ParentFolder
        End Get
    End Property

    Public ReadOnly Property Store As Store Implements MAPIFolder.Store
        Get
            Return MyStore
        End Get
    End Property

    Public ReadOnly Property StoreID As String Implements MAPIFolder.StoreID
        Get
            Return MyStore.StoreID
        End Get
    End Property

    ' The fields the folder defines for its items (see View.vb).
    Public ReadOnly Property UserDefinedProperties As New UserDefinedPropertiesClass()

    ' The folder's table view, read from its ".view" file when there is one.
    Public ReadOnly Property CurrentView As TableViewClass
        Get
            If MyView Is Nothing Then MyView = New TableViewClass(Me)
            Return MyView
        End Get
    End Property

    Friend ReadOnly Property StoreObject As StoreClass
        Get
            Return MyStore
        End Get
    End Property

    Private Sub Relocate(OldDir As String, NewDir As String)
        Dir = NewDir
        For Each Item In ItemList
            If Item.FilePath IsNot Nothing Then Item.FilePath = Path.Combine(NewDir, Path.GetFileName(Item.FilePath))
        Next
        For Each SubFolder In SubFolders
            SubFolder.Relocate(SubFolder.Dir, Path.Combine(NewDir, SubFolder.MyName))
        Next
    End Sub

    Friend Function Child(Name As String) As FolderClass
        Return SubFolders.FirstOrDefault(Function(F) String.Equals(F.MyName, Name, StringComparison.OrdinalIgnoreCase))
    End Function

    Friend Function AddFolder(Name As String) As FolderClass
        If Child(Name) IsNot Nothing Then Throw New System.Runtime.InteropServices.COMException("A folder named " & Name & " already exists.")
        Dim SubDir As String = Nothing
        If Dir IsNot Nothing Then
            SubDir = Path.Combine(Dir, Name)
            Directory.CreateDirectory(SubDir)
        End If
        Dim NewFolder As New FolderClass(MyStore, Me, Name, SubDir)
        SubFolders.Add(NewFolder)
        Return NewFolder
    End Function

    Friend Function FindFolder(ID As String) As FolderClass
        If String.Equals(EntryID, ID, StringComparison.OrdinalIgnoreCase) Then Return Me
        For Each SubFolder In SubFolders
            Dim Found = SubFolder.FindFolder(ID)
            If Found IsNot Nothing Then Return Found
        Next
        Return Nothing
    End Function

    Friend Function FindItem(ID As String) As ItemBase
        Dim Found = ItemList.FirstOrDefault(Function(I) String.Equals(I.EntryID, ID, StringComparison.OrdinalIgnoreCase))
        If Found IsNot Nothing Then Return Found
        For Each SubFolder In SubFolders
            Found = SubFolder.FindItem(ID)
            If Found IsNot Nothing Then Return Found
        Next
        Return Nothing
    End Function

    ' A file name in this folder that is not taken yet.
    ' Wanted is a file name such as "Subject.msg"; characters no file name may hold become "_".
    Friend Function FreeFileName(Wanted As String) As String
        Dim Ext = Wanted.Substring(Wanted.LastIndexOf("."c) + 1)
        Dim Name = Wanted.Substring(0, Wanted.Length - Ext.Length - 1)
        For Each Bad In Path.GetInvalidFileNameChars().Concat("\/:*?""<>|")
            Name = Name.Replace(Bad, "_"c)
        Next
        If Name.Length > 60 Then Name = Name.Substring(0, 60)
        If Name.Trim() = "" Then Name = "Untitled"
        Dim Result = Path.Combine(Dir, Name & "." & Ext)
        Dim Nr As Integer = 1
        While File.Exists(Result)
            Nr += 1
            Result = Path.Combine(Dir, Name & " (" & Nr & ")." & Ext)
        End While
        Return Result
    End Function

    ' Copies a mail file into this folder and adds it as an item.
    Friend Function AddFile(MailFile As String) As ItemBase
        Dim Target As String = Nothing
        If Dir IsNot Nothing Then
            Target = FreeFileName(Path.GetFileName(MailFile))
            File.Copy(MailFile, Target)
        End If
        Dim Item = ItemBase.Load(MyStore.App, Me, MailFile)
        Item.FilePath = Target
        Attach(Item)
        Return Item
    End Function

    Friend Sub Attach(Item As ItemBase)
        Item.ParentFolder = Me
        ItemList.Add(Item)
        SaveUserProperties()
        ForEachView(Sub(V) V.OnItemAdd(Item))
    End Sub

    Friend Sub Detach(Item As ItemBase)
        ItemList.Remove(Item)
        SaveUserProperties()
        ForEachView(Sub(V) V.OnItemRemove())
    End Sub

    Friend Sub Changed(Item As ItemBase)
        SaveUserProperties()
        ForEachView(Sub(V) V.OnItemChange(Item))
    End Sub

    ' The user properties of the folder's items, kept in the file ".userprops" beside them
    ' (a line per property: file name, name, type, value).
    Private Sub SaveUserProperties()
        If Dir Is Nothing Then Return
        Dim Target = Path.Combine(Dir, ".userprops")
        Dim Lines As New List(Of String)
        For Each Item In ItemList.Where(Function(I) I.FilePath IsNot Nothing)
            For Each Prop In CType(Item.UserProperties, UserPropertiesClass).List
                Lines.Add(String.Join(ControlChars.Tab, Path.GetFileName(Item.FilePath), Uri.EscapeDataString(Prop.Name), CInt(Prop.Type).ToString(), Uri.EscapeDataString(Prop.Text)))
            Next
        Next
        If Lines.Count > 0 Then
            File.WriteAllLines(Target, Lines)
        ElseIf File.Exists(Target) Then
            File.Delete(Target)
        End If
    End Sub

    Private Sub LoadUserProperties()
        Dim Source = Path.Combine(Dir, ".userprops")
        If Not File.Exists(Source) Then Return
        For Each Line In File.ReadAllLines(Source)
            Dim Parts = Line.Split(ControlChars.Tab)
            If Parts.Length <> 4 Then Continue For
            Dim Item = ItemList.FirstOrDefault(Function(I) String.Equals(Path.GetFileName(I.FilePath), Parts(0), StringComparison.OrdinalIgnoreCase))
            If Item Is Nothing Then Continue For
            Dim Prop = CType(Item.UserProperties.Add(Uri.UnescapeDataString(Parts(1)), CType(CInt(Parts(2)), OlUserPropertyType)), UserPropertyClass)
            Prop.Text = Uri.UnescapeDataString(Parts(3))
        Next
    End Sub

    Private Sub ForEachView(Action As Action(Of ItemsClass))
        Views.RemoveAll(Function(W) Not W.TryGetTarget(Nothing))
        For Each View In Views.ToList()
            Dim Target As ItemsClass = Nothing
            If View.TryGetTarget(Target) Then Action(Target)
        Next
    End Sub

    Friend Function NewView(Filter As Func(Of ItemBase, Boolean)) As ItemsClass
        Dim View As New ItemsClass(Me, Filter)
        Views.Add(New WeakReference(Of ItemsClass)(View))
        Return View
    End Function
End Class

Public Interface Folders
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As MAPIFolder
    Function Add(Name As String, Optional Type As Object = Nothing) As MAPIFolder
End Interface

Public Class FoldersClass
    Implements Folders

    Private ReadOnly Owner As FolderClass
    Private ReadOnly List As List(Of FolderClass)

    Friend Sub New(Owner As FolderClass, List As List(Of FolderClass))
        Me.Owner = Owner
        Me.List = List
    End Sub

    Public ReadOnly Property Count As Integer Implements Folders.Count
        Get
            Return List.Count
        End Get
    End Property

    ' By 1-based number or by name.
    Default Public ReadOnly Property Item(Index As Object) As MAPIFolder Implements Folders.Item
        Get
            If TypeOf Index Is String Then
                Dim Found = List.FirstOrDefault(Function(F) String.Equals(F.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If Found Is Nothing Then Throw NotFound("The folder " & CStr(Index) & " was not found.")
                Return Found
            End If
            Return List(CInt(Index) - 1)
        End Get
    End Property

    ' A new subfolder (and its directory).
    Public Function Add(Name As String, Optional Type As Object = Nothing) As MAPIFolder Implements Folders.Add
        ' The Type argument is ignored in this stub, so the new folder gets no folder type,
        ' whereas Outlook's Folders.Add uses it to make, for example, a calendar or contacts
        ' folder.
        If Owner Is Nothing Then Throw New NotSupportedException("A store is not added through Folders.Add.")
        Return Owner.AddFolder(Name)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class

Public Interface Items
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As Object
    Function Restrict(Filter As String) As Items
    Sub Sort([Property] As String, Optional Descending As Object = Nothing)
    Event ItemAdd(Item As Object)
    Event ItemChange(Item As Object)
    Event ItemRemove()
End Interface

Public Class ItemsClass
    Implements Items

    Private ReadOnly Folder As FolderClass
    Private ReadOnly Filter As Func(Of ItemBase, Boolean)
    Private SortProperty As String
    Private SortDescending As Boolean

    Friend Sub New(Folder As FolderClass, Filter As Func(Of ItemBase, Boolean))
        Me.Folder = Folder
        Me.Filter = Filter
    End Sub

    Public Event ItemAdd(Item As Object) Implements Items.ItemAdd
    Public Event ItemChange(Item As Object) Implements Items.ItemChange
    Public Event ItemRemove() Implements Items.ItemRemove

    Friend Sub OnItemAdd(Item As ItemBase)
        If Filter Is Nothing OrElse Filter(Item) Then RaiseEvent ItemAdd(Item)
    End Sub

    Friend Sub OnItemChange(Item As ItemBase)
        If Filter Is Nothing OrElse Filter(Item) Then RaiseEvent ItemChange(Item)
    End Sub

    Friend Sub OnItemRemove()
        RaiseEvent ItemRemove()
    End Sub

    ' The items now in the folder that pass the filter, in the sort order.
    Private Function Current() As List(Of ItemBase)
        Dim List As IEnumerable(Of ItemBase) = Folder.ItemList
        If Filter IsNot Nothing Then List = List.Where(Filter)
        If SortProperty IsNot Nothing Then
            Dim Key = Function(I As ItemBase) I.PropertyValue(SortProperty)
            List = If(SortDescending, List.OrderByDescending(Key, ValueComparer.Instance), List.OrderBy(Key, ValueComparer.Instance))
        End If
        Return List.ToList()
    End Function

    Public ReadOnly Property Count As Integer Implements Items.Count
        Get
            Return Current().Count
        End Get
    End Property

    ' By 1-based number or by subject.
    Default Public ReadOnly Property Item(Index As Object) As Object Implements Items.Item
        Get
            If TypeOf Index Is String Then
                Dim Found = Current().FirstOrDefault(Function(I) I.Subject = CStr(Index))
                If Found Is Nothing Then Throw NotFound("No item with subject " & CStr(Index))
                Return Found
            End If
            Return Current()(CInt(Index) - 1)
        End Get
    End Property

    Public Function Restrict(Filter As String) As Items Implements Items.Restrict
        ' Only the Jet form [Property] op value joined by AND/OR is read here. NOT and DASL
        ' filters starting with @SQL=, both of which Outlook accepts, fail with an
        ' ArgumentException. Parentheses are stripped rather than used for grouping, so AND always
        ' binds before OR.
        Dim Test = ItemFilter.Parse(Filter)
        Dim Outer = Me.Filter
        Dim View = Folder.NewView(Function(I) (Outer Is Nothing OrElse Outer(I)) AndAlso Test(I))
        View.SortProperty = SortProperty
        View.SortDescending = SortDescending
        Return View
    End Function

    Public Sub Sort([Property] As String, Optional Descending As Object = Nothing) Implements Items.Sort
        SortProperty = [Property].Trim().Trim("["c, "]"c)
        SortDescending = Descending IsNot Nothing AndAlso CBool(Descending)
    End Sub

    ' Enumerates a copy, so items may be moved or deleted meanwhile.
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Enumerating a copy differs from Outlook. There, deleting or moving items inside a For
        ' Each over Items skips some of them, so code that passes here may still miss items in
        ' Outlook.
        Return Current().GetEnumerator()
    End Function
End Class

' Compares property values of mixed kinds: dates and numbers by value, text without case.
Friend Class ValueComparer
    Implements IComparer(Of Object)

    Friend Shared ReadOnly Instance As New ValueComparer()

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer(Of Object).Compare
        If x Is Nothing OrElse y Is Nothing Then Return If(x Is Nothing, If(y Is Nothing, 0, -1), 1)
        If TypeOf x Is Date OrElse TypeOf y Is Date Then Return CDate(x).CompareTo(CDate(y))
        If TypeOf x Is String OrElse TypeOf y Is String Then Return String.Compare(CStr(x), CStr(y), StringComparison.OrdinalIgnoreCase)
        If TypeOf x Is Boolean Then Return CBool(x).CompareTo(CBool(y))
        Return CDbl(x).CompareTo(CDbl(y))
    End Function
End Class

' Outlook's Jet filter syntax: [Property] op value, joined by AND / OR (AND binds first); values
' in "..." or '...' or bare numbers, TRUE/FALSE.
Friend Module ItemFilter
    Private ReadOnly Condition As New Text.RegularExpressions.Regex(
        "^\s*\[(?<prop>[^\]]+)\]\s*(?<op><>|<=|>=|=|<|>)\s*(?:""(?<val>[^""]*)""|'(?<val>[^']*)'|(?<val>\S+))\s*$")

    Friend Function Parse(Filter As String) As Func(Of ItemBase, Boolean)
        Dim Alternatives = Text.RegularExpressions.Regex.Split(Filter, "\s+OR\s+", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim Tests = Alternatives.Select(Function(Alt) Text.RegularExpressions.Regex.Split(Alt, "\s+AND\s+", Text.RegularExpressions.RegexOptions.IgnoreCase).Select(AddressOf ParseCondition).ToList()).ToList()
        Return Function(I) Tests.Any(Function(AllOf) AllOf.All(Function(T) T(I)))
    End Function

    Private Function ParseCondition(Text As String) As Func(Of ItemBase, Boolean)
        Dim M = Condition.Match(Text.Trim().TrimStart("("c).TrimEnd(")"c))
        If Not M.Success Then Throw New ArgumentException("Cannot read the filter condition: " & Text)
        Dim Prop = M.Groups("prop").Value
        Dim Op = M.Groups("op").Value
        Dim Wanted As String = M.Groups("val").Value
        Return Function(I)
                   Dim Actual = I.PropertyValue(Prop)
                   Dim Other As Object = Wanted
                   If TypeOf Actual Is Date Then
                       Other = CDate(Wanted)
                   ElseIf TypeOf Actual Is Boolean Then
                       Other = CBool(Wanted)
                   ElseIf Actual IsNot Nothing AndAlso Not TypeOf Actual Is String Then
                       Other = CDbl(Wanted)
                   End If
                   Dim C = ValueComparer.Instance.Compare(Actual, Other)
                   Select Case Op
                       Case "=" : Return C = 0
                       Case "<>" : Return C <> 0
                       Case "<" : Return C < 0
                       Case ">" : Return C > 0
                       Case "<=" : Return C <= 0
                       Case Else : Return C >= 0
                   End Select
               End Function
    End Function
End Module

Public Interface Selection
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As Object
End Interface

' The items selected in an explorer.
Public Class SelectionClass
    Implements Selection

    Private ReadOnly List As List(Of Object)

    Friend Sub New(List As IEnumerable(Of Object))
        Me.List = List.ToList()
    End Sub

    Public ReadOnly Property Count As Integer Implements Selection.Count
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As Object Implements Selection.Item
        Get
            Return List(CInt(Index) - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class
