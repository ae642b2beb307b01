' Stand-in for Outlook's windows (Microsoft.Office.Interop.Outlook): explorers (a folder's item
' list, drawn by the host program) and inspectors (one item, shown here in a plain read-only
' window). Explorers.Add raises NewExplorer, Inspectors.Add raises NewInspector; the windows raise
' Activate, Close and FolderSwitch.

Public Enum OlInspectorClose
    olSave = 0
    olDiscard = 1
    olPromptForSave = 2
End Enum

Public Interface _Explorer
    ReadOnly Property Application As Application
    ReadOnly Property [Class] As OlObjectClass
    ReadOnly Property Caption As String
    ReadOnly Property CommandBars As Core.CommandBars
    Property CurrentFolder As MAPIFolder
    ReadOnly Property Selection As Selection
    Sub Activate()
    Sub Close()
    Sub Display()
    Sub AddToSelection(Item As Object)
    Sub RemoveFromSelection(Item As Object)
    Sub ClearSelection()
End Interface

' The events hide the methods of the same name (call those through _Explorer).
Public Interface Explorer
    Inherits _Explorer
    Shadows Event Activate()
    Shadows Event Close()
    Event FolderSwitch()
End Interface

Public Class ExplorerClass
    Implements Explorer

    Private ReadOnly App As ApplicationClass
    Private Folder As MAPIFolder
    Private ReadOnly Selected As New List(Of Object)
    Private ReadOnly Bars As New Core.CommandBarsClass()

    Friend Sub New(App As ApplicationClass, Folder As MAPIFolder)
        Me.App = App
        Me.Folder = Folder
    End Sub

    Public Event ExplorerActivate() Implements Explorer.Activate
    Public Event ExplorerClose() Implements Explorer.Close
    Public Event FolderSwitch() Implements Explorer.FolderSwitch

    ' The view of the current folder.
    Public ReadOnly Property CurrentView As Object
        Get
            Return CType(Folder, FolderClass).CurrentView
        End Get
    End Property

    Public ReadOnly Property Application As Application Implements _Explorer.Application
        Get
            Return App
        End Get
    End Property

    Public ReadOnly Property [Class] As OlObjectClass Implements _Explorer.Class
        Get
            Return OlObjectClass.olExplorer
        End Get
    End Property

    Public ReadOnly Property Caption As String Implements _Explorer.Caption
        Get
            Return Folder.Name & " - " & Folder.Store.DisplayName & " - Outlook"
        End Get
    End Property

    Public ReadOnly Property CommandBars As Core.CommandBars Implements _Explorer.CommandBars
        Get
            Return Bars
        End Get
    End Property

    ' Switching the folder empties the selection and raises FolderSwitch.
    Public Property CurrentFolder As MAPIFolder Implements _Explorer.CurrentFolder
        Get
            Return Folder
        End Get
        Set(value As MAPIFolder)
            Folder = value
            Selected.Clear()
            RaiseEvent FolderSwitch()
        End Set
    End Property

    Public ReadOnly Property Selection As Selection Implements _Explorer.Selection
        Get
            Selected.RemoveAll(Function(I) CType(I, ItemBase).ParentFolder IsNot Folder)
            Return New SelectionClass(Selected)
        End Get
    End Property

    ' The host's window showing this explorer.
    Public Property Form As Form

    Public Sub Activate() Implements _Explorer.Activate
        CType(App.Explorers, ExplorersClass).Active = Me
        RaiseEvent ExplorerActivate()
    End Sub

    Public Sub Display() Implements _Explorer.Display
        ' Display only activates the explorer in this stub and shows no window, since the host
        ' draws explorers; Outlook's Explorer.Display opens the explorer's window on screen.
        Activate()
    End Sub

    ' Close is raised while the explorer is still in Explorers, then it leaves.
    Public Sub Close() Implements _Explorer.Close
        ' No window is closed here, only the list entry is dropped; Outlook's Explorer.Close also
        ' shuts the explorer window.
        RaiseEvent ExplorerClose()
        CType(App.Explorers, ExplorersClass).Remove(Me)
    End Sub

    Public Sub AddToSelection(Item As Object) Implements _Explorer.AddToSelection
        If Selected.Contains(Item) Then Return
        Selected.Add(Item)
    End Sub

    Public Sub RemoveFromSelection(Item As Object) Implements _Explorer.RemoveFromSelection
        Selected.Remove(Item)
    End Sub

    Public Sub ClearSelection() Implements _Explorer.ClearSelection
        Selected.Clear()
    End Sub
End Class

Public Interface Explorers
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As Explorer
    Function Add(Folder As Object, Optional DisplayMode As Object = Nothing) As Explorer
    Event NewExplorer(Explorer As Explorer)
End Interface

Public Class ExplorersClass
    Implements Explorers

    Private ReadOnly App As ApplicationClass
    Private ReadOnly List As New List(Of Explorer)
    Private MyActive As Explorer

    Friend Sub New(App As ApplicationClass)
        Me.App = App
    End Sub

    Public Event NewExplorer(Explorer As Explorer) Implements Explorers.NewExplorer

    Public ReadOnly Property Count As Integer Implements Explorers.Count
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As Explorer Implements Explorers.Item
        Get
            Return List(CInt(Index) - 1)
        End Get
    End Property

    ' A new explorer on Folder (a folder, or its path such as "Inbox"), raising NewExplorer.
    Public Function Add(Folder As Object, Optional DisplayMode As Object = Nothing) As Explorer Implements Explorers.Add
        ' The DisplayMode argument is ignored in this stub, whereas Outlook uses it to set how the
        ' new explorer window is shown.
        Dim Target As MAPIFolder = TryCast(Folder, MAPIFolder)
        If Target Is Nothing Then Target = App.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox)
        Dim Expl As New ExplorerClass(App, Target)
        List.Add(Expl)
        RaiseEvent NewExplorer(Expl)
        Return Expl
    End Function

    ' The last activated explorer still open, else the first one.
    Friend Property Active As Explorer
        Get
            If MyActive IsNot Nothing AndAlso List.Contains(MyActive) Then Return MyActive
            Return List.FirstOrDefault()
        End Get
        Set(value As Explorer)
            MyActive = value
        End Set
    End Property

    Friend Sub Remove(Expl As Explorer)
        List.Remove(Expl)
    End Sub

    Friend Function ToList() As List(Of Explorer)
        Return List.ToList()
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.ToList().GetEnumerator()
    End Function
End Class

Public Interface _Inspector
    ReadOnly Property Application As Application
    ReadOnly Property [Class] As OlObjectClass
    ReadOnly Property Caption As String
    ReadOnly Property CommandBars As Core.CommandBars
    ReadOnly Property CurrentItem As Object
    ReadOnly Property IsWordMail As Boolean
    Sub Activate()
    Sub Close(SaveMode As OlInspectorClose)
    Sub Display(Optional Modal As Object = Nothing)
End Interface

' The events hide the methods of the same name (call those through _Inspector).
Public Interface Inspector
    Inherits _Inspector
    Shadows Event Activate()
    Shadows Event Close()
End Interface

Public Class InspectorClass
    Implements Inspector

    Private ReadOnly App As ApplicationClass
    Private ReadOnly Item As ItemBase
    Private ReadOnly Bars As New Core.CommandBarsClass()
    Private Window As Form
    Private Closing As Boolean

    Friend Sub New(App As ApplicationClass, Item As ItemBase)
        Me.App = App
        Me.Item = Item
    End Sub

    Public Event InspectorActivate() Implements Inspector.Activate
    Public Event InspectorClose() Implements Inspector.Close

    Public ReadOnly Property Application As Application Implements _Inspector.Application
        Get
            Return App
        End Get
    End Property

    Public ReadOnly Property [Class] As OlObjectClass Implements _Inspector.Class
        Get
            Return OlObjectClass.olInspector
        End Get
    End Property

    Public ReadOnly Property Caption As String Implements _Inspector.Caption
        Get
            Return Item.Subject
        End Get
    End Property

    Public ReadOnly Property CommandBars As Core.CommandBars Implements _Inspector.CommandBars
        Get
            Return Bars
        End Get
    End Property

    Public ReadOnly Property CurrentItem As Object Implements _Inspector.CurrentItem
        Get
            Return Item
        End Get
    End Property

    ' The window here is a plain text window, not Word.
    Public ReadOnly Property IsWordMail As Boolean Implements _Inspector.IsWordMail
        Get
            Return False
        End Get
    End Property

    ' The open window, for the host.
    Public ReadOnly Property Form As Form
        Get
            Return Window
        End Get
    End Property

    Public Sub Activate() Implements _Inspector.Activate
        CType(App.Inspectors, InspectorsClass).Active = Me
        If Window IsNot Nothing AndAlso Window.Visible Then Window.Activate()
        RaiseEvent InspectorActivate()
    End Sub

    ' Shows the item in a plain read-only window; closing the window closes the inspector.
    Public Sub Display(Optional Modal As Object = Nothing) Implements _Inspector.Display
        If Window Is Nothing Then
            Window = New Form With {.Text = Item.Subject, .Width = 600, .Height = 400}
            Dim Header As New Label With {.Dock = DockStyle.Top, .Height = 40, .Text = "To: " & Item.To & vbCrLf & "Subject: " & Item.Subject}
            Dim Text As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Text = Item.Body}
            Window.Controls.Add(Text)
            Window.Controls.Add(Header)
            AddHandler Window.FormClosed, Sub() If Not Closing Then Close(OlInspectorClose.olDiscard)
        End If
        Activate()
        If Modal IsNot Nothing AndAlso CBool(Modal) Then Window.ShowDialog() Else Window.Show()
    End Sub

    ' Saves the item with olSave; Close is raised while the inspector is still in Inspectors.
    Public Sub Close(SaveMode As OlInspectorClose) Implements _Inspector.Close
        If Closing Then Return
        Closing = True
        ' olPromptForSave is treated like olDiscard in this stub: the item is not saved and nobody
        ' is asked, whereas Outlook prompts the user whether to save changes.
        If SaveMode = OlInspectorClose.olSave AndAlso Not Item.Saved Then Item.Save()
        RaiseEvent InspectorClose()
        CType(App.Inspectors, InspectorsClass).Remove(Me)
        If Window IsNot Nothing AndAlso Not Window.IsDisposed Then Window.Close()
    End Sub
End Class

Public Interface Inspectors
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As Inspector
    Function Add(Item As Object) As Inspector
    Event NewInspector(Inspector As Inspector)
End Interface

Public Class InspectorsClass
    Implements Inspectors

    Private ReadOnly App As ApplicationClass
    Private ReadOnly List As New List(Of InspectorClass)
    Private MyActive As Inspector

    Friend Sub New(App As ApplicationClass)
        Me.App = App
    End Sub

    Public Event NewInspector(Inspector As Inspector) Implements Inspectors.NewInspector

    Public ReadOnly Property Count As Integer Implements Inspectors.Count
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As Inspector Implements Inspectors.Item
        Get
            Return List(CInt(Index) - 1)
        End Get
    End Property

    ' A new inspector on the item (not shown until Display), raising NewInspector.
    Public Function Add(Item As Object) As Inspector Implements Inspectors.Add
        Dim Insp As New InspectorClass(App, CType(Item, ItemBase))
        List.Add(Insp)
        RaiseEvent NewInspector(Insp)
        Return Insp
    End Function

    Friend Property Active As Inspector
        Get
            If MyActive IsNot Nothing AndAlso List.Contains(CType(MyActive, InspectorClass)) Then Return MyActive
            Return List.LastOrDefault()
        End Get
        Set(value As Inspector)
            MyActive = value
        End Set
    End Property

    Friend Function ForItem(Item As ItemBase) As Inspector
        Return List.FirstOrDefault(Function(I) I.CurrentItem Is Item)
    End Function

    Friend Sub Remove(Insp As InspectorClass)
        List.Remove(Insp)
    End Sub

    Friend Function ToList() As List(Of Inspector)
        Return List.Cast(Of Inspector)().ToList()
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.ToList().GetEnumerator()
    End Function
End Class
