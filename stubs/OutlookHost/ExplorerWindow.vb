' Outlook's explorer window, plain: the add-in's explorer ribbon controls and a "New mail" button
' on a toolbar, the folders as a tree, the items of the current folder as a list. The list's
' selection is the explorer's Selection; a double-click opens the item (NewInspector); selected
' rows are dragged as text, as Outlook's list drags them; the right-click menu holds the add-in's
' item context-menu controls. Closing the window closes the explorer and shuts the add-in down.
Imports Microsoft.Office.Interop.Outlook

Public Class ExplorerWindow
    Inherits Form

    Private ReadOnly Host As AddInHost
    Public ReadOnly Explorer As ExplorerClass
    Friend ReadOnly Ribbon As New ToolStrip With {.Dock = DockStyle.Top}
    Friend ReadOnly NewMail As New ToolStripButton("New mail")
    Friend ReadOnly FolderTree As New TreeView With {.Dock = DockStyle.Left, .Width = 200, .HideSelection = False}
    Friend ReadOnly ItemList As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False}
    Private ReadOnly ItemMenu As New ContextMenuStrip()
    Private ReadOnly OneItemControls As List(Of ToolStripItem)
    Private ReadOnly ItemsControls As List(Of ToolStripItem)
    ' The items shown (held, so that their ItemAdd/ItemRemove/ItemChange keep coming).
    Private ShownItems As Items
    Private Filling As Boolean
    Private Pressed As New List(Of ListViewItem)

    Public Sub New(Host As AddInHost, Explorer As ExplorerClass)
        Me.Host = Host
        Me.Explorer = Explorer
        Explorer.Form = Me
        Width = 1000
        Height = 600
        ItemList.Columns.Add("From", 180)
        ItemList.Columns.Add("To", 180)
        ItemList.Columns.Add("Subject", 290)
        ItemList.Columns.Add("Date", 130)
        ItemList.ContextMenuStrip = ItemMenu
        Controls.Add(ItemList)
        Controls.Add(New Splitter With {.Dock = DockStyle.Left})
        Controls.Add(FolderTree)
        Controls.Add(Ribbon)

        Ribbon.Items.Add(NewMail)
        Host.ExplorerRibbon.AddTo(Ribbon, Explorer)
        OneItemControls = Host.ExplorerRibbon.ContextMenu("ContextMenuMailItem", Explorer)
        ItemsControls = Host.ExplorerRibbon.ContextMenu("ContextMenuMultipleItems", Explorer)

        AddHandler NewMail.Click, Sub() ComposeWindow.Open(Host.Outlook, Me)
        AddHandler FolderTree.AfterSelect, Sub(s, e) If e.Node.Tag IsNot Explorer.CurrentFolder Then Explorer.CurrentFolder = CType(e.Node.Tag, MAPIFolder)
        AddHandler Explorer.FolderSwitch, AddressOf ShowFolder
        AddHandler ItemList.SelectedIndexChanged, AddressOf SelectItems
        AddHandler ItemList.DoubleClick, Sub() If ItemList.SelectedItems.Count > 0 Then CType(ItemList.SelectedItems(0).Tag, ItemCommon).Display()
        AddHandler ItemList.MouseDown, Sub() Pressed = ItemList.SelectedItems.Cast(Of ListViewItem).ToList()
        AddHandler ItemList.ItemDrag, AddressOf DragRows
        AddHandler ItemMenu.Opening, AddressOf ShowItemMenu
        AddHandler Activated, Sub() Explorer.Activate()
    End Sub

    ' The folders as they are when the window opens (after the add-in's start made its own).
    Protected Overrides Sub OnLoad(e As EventArgs)
        For Each Root As MAPIFolder In Host.Outlook.Session.Folders
            FolderTree.Nodes.Add(FolderNode(Root))
        Next
        FolderTree.ExpandAll()
        ShowFolder()
        MyBase.OnLoad(e)
    End Sub

    Private Function FolderNode(Folder As MAPIFolder) As TreeNode
        Dim Node As New TreeNode(Folder.Name) With {.Tag = Folder}
        For Each Child As MAPIFolder In Folder.Folders
            Node.Nodes.Add(FolderNode(Child))
        Next
        Return Node
    End Function

    ' The explorer's current folder: its node and its items.
    Private Sub ShowFolder()
        Dim Folder = Explorer.CurrentFolder
        Text = Explorer.Caption
        Dim Node = AllNodes(FolderTree.Nodes).FirstOrDefault(Function(N) N.Tag Is Folder)
        If Node IsNot Nothing AndAlso FolderTree.SelectedNode IsNot Node Then FolderTree.SelectedNode = Node
        If ShownItems IsNot Nothing Then
            RemoveHandler ShownItems.ItemAdd, AddressOf ItemsChanged
            RemoveHandler ShownItems.ItemChange, AddressOf ItemsChanged
            RemoveHandler ShownItems.ItemRemove, AddressOf FillItems
        End If
        ShownItems = Folder.Items
        AddHandler ShownItems.ItemAdd, AddressOf ItemsChanged
        AddHandler ShownItems.ItemChange, AddressOf ItemsChanged
        AddHandler ShownItems.ItemRemove, AddressOf FillItems
        FillItems()
    End Sub

    Private Shared Iterator Function AllNodes(Nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        For Each Node As TreeNode In Nodes
            Yield Node
            For Each Child In AllNodes(Node.Nodes)
                Yield Child
            Next
        Next
    End Function

    Private Sub ItemsChanged(Item As Object)
        FillItems()
    End Sub

    ' The folder's items; those still selected in the explorer stay selected.
    Private Sub FillItems()
        Filling = True
        Dim Selected = Explorer.Selection.Cast(Of Object).ToList()
        ItemList.BeginUpdate()
        ItemList.Items.Clear()
        For Each Item As ItemBase In ShownItems
            Dim Row As New ListViewItem({Item.SenderName, Item.To, Item.Subject, If(Item.ReceivedTime = ItemBase.NoDate, "", Item.ReceivedTime.ToString("g"))}) With {.Tag = Item}
            If Item.UnRead Then Row.Font = New Drawing.Font(ItemList.Font, Drawing.FontStyle.Bold)
            ItemList.Items.Add(Row).Selected = Selected.Contains(Item)
        Next
        ItemList.EndUpdate()
        Filling = False
        SelectItems()
    End Sub

    ' The list's selection becomes the explorer's Selection.
    Private Sub SelectItems()
        If Filling Then Return
        Dim Wanted = ItemList.SelectedItems.Cast(Of ListViewItem).Select(Function(R) R.Tag).ToList()
        For Each Item In Explorer.Selection.Cast(Of Object).ToList()
            If Not Wanted.Contains(Item) Then Explorer.RemoveFromSelection(Item)
        Next
        For Each Item In Wanted
            Explorer.AddToSelection(Item)
        Next
    End Sub

    ' A drag from a selected row drags the whole selection, as text (Mono's list keeps only the
    ' pressed row selected, Outlook's keeps the rows selected when the button went down).
    Private Sub DragRows(sender As Object, e As ItemDragEventArgs)
        If Pressed.Contains(CType(e.Item, ListViewItem)) Then Pressed.ForEach(Sub(Row) Row.Selected = True)
        ItemList.DoDragDrop(String.Join(vbCrLf, ItemList.SelectedItems.Cast(Of ListViewItem).Select(Function(Row) Row.SubItems(2).Text)), DragDropEffects.Copy Or DragDropEffects.Move)
    End Sub

    ' The add-in's controls for one item or for several.
    Private Sub ShowItemMenu(sender As Object, e As ComponentModel.CancelEventArgs)
        ItemMenu.Items.Clear()
        Dim Shown = If(ItemList.SelectedItems.Count = 1, OneItemControls, If(ItemList.SelectedItems.Count > 1, ItemsControls, Nothing))
        If Shown Is Nothing OrElse Shown.Count = 0 Then
            e.Cancel = True
            Return
        End If
        ItemMenu.Items.AddRange(Shown.ToArray())
        Host.ExplorerRibbon.Refresh(Shown)
    End Sub

    ' Outlook ends with its last window: the explorer closes, then the add-in shuts down.
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If Host.Outlook.Explorers.Count > 0 Then Explorer.Close()
        Host.Shutdown()
        MyBase.OnFormClosed(e)
    End Sub
End Class
