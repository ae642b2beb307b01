' One ribbon of the add-in (the XML it returned for a ribbon id), drawn the plain way: buttons as
' toolbar buttons, menus as drop-down buttons, context-menu controls as menu items. As Office does,
' the host calls the callbacks the XML names on the add-in's ribbon object by name (onLoad with this
' IRibbonUI; getLabel, getImage, getScreentip, getSupertip, getVisible, getEnabled with the
' control; onAction on a click), and asks again on Invalidate/InvalidateControl. A callback that
' fails leaves that property at Office's default (no image, visible, enabled).
Imports System.Reflection
Imports System.Xml.Linq
Imports Microsoft.Office.Core

Public Class HostRibbon
    Implements IRibbonUI

    Private ReadOnly AddInRibbon As IRibbonExtensibility
    Private ReadOnly CustomUI As XElement
    Private ReadOnly Controls As New List(Of RibbonControl)
    Private Loaded As Boolean

    Public Sub New(AddInRibbon As IRibbonExtensibility, RibbonID As String)
        Me.AddInRibbon = AddInRibbon
        Dim Xml = AddInRibbon.GetCustomUI(RibbonID)
        If Not String.IsNullOrEmpty(Xml) Then CustomUI = XElement.Parse(Xml)
    End Sub

    ' One control of the ribbon as the callbacks see it, with the item that draws it.
    Public Class RibbonControl
        Implements IRibbonControl

        Friend ReadOnly Element As XElement
        Public ReadOnly Item As ToolStripItem

        Friend Sub New(Element As XElement, Item As ToolStripItem, Context As Object)
            Me.Element = Element
            Me.Item = Item
            Me.Context = Context
        End Sub

        Public ReadOnly Property Id As String Implements IRibbonControl.Id
            Get
                Return If(Element.Attribute("id")?.Value, "")
            End Get
        End Property

        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
            Get
                Return If(Element.Attribute("tag")?.Value, "")
            End Get
        End Property

        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
    End Class

    ' The controls of the ribbon's tabs, group after group, on a window's toolbar (Context: the
    ' explorer or inspector). The first window calls onLoad.
    Public Sub AddTo(Bar As ToolStrip, Context As Object)
        If CustomUI Is Nothing Then Return
        Load()
        For Each Group In CustomUI.Descendants().Where(Function(E) E.Name.LocalName = "group")
            If Bar.Items.Count > 0 Then Bar.Items.Add(New ToolStripSeparator())
            For Each Element In Group.Elements()
                Dim Item = Make(Element, Context, True)
                If Item IsNot Nothing Then Bar.Items.Add(Item)
            Next
        Next
    End Sub

    ' The controls of the context menu IdMso (e.g. "ContextMenuMailItem") as menu items.
    Public Function ContextMenu(IdMso As String, Context As Object) As List(Of ToolStripItem)
        Dim Items As New List(Of ToolStripItem)
        If CustomUI Is Nothing Then Return Items
        Load()
        For Each Menu In CustomUI.Descendants().Where(Function(E) E.Name.LocalName = "contextMenu" AndAlso E.Attribute("idMso")?.Value = IdMso)
            For Each Element In Menu.Elements()
                Dim Item = Make(Element, Context, False)
                If Item IsNot Nothing Then Items.Add(Item)
            Next
        Next
        Return Items
    End Function

    Private Sub Load()
        If Loaded Then Return
        Loaded = True
        Dim OnLoad = CustomUI.Attribute("onLoad")
        If OnLoad IsNot Nothing Then Invoke(OnLoad.Value, Me)
    End Sub

    Private Function Make(Element As XElement, Context As Object, OnBar As Boolean) As ToolStripItem
        Dim Item As ToolStripItem
        Select Case Element.Name.LocalName
            Case "button"
                Item = If(OnBar, New ToolStripButton(), CType(New ToolStripMenuItem(), ToolStripItem))
                If OnBar AndAlso Element.Attribute("size")?.Value = "large" Then Item.TextImageRelation = TextImageRelation.ImageAboveText
            Case "menu"
                Item = If(OnBar, New ToolStripDropDownButton(), CType(New ToolStripMenuItem(), ToolStripItem))
                Dim Menu = CType(Item, ToolStripDropDownItem)
                For Each Child In Element.Elements()
                    Dim ChildItem = Make(Child, Context, False)
                    If ChildItem IsNot Nothing Then Menu.DropDownItems.Add(ChildItem)
                Next
            Case "menuSeparator", "separator"
                Return New ToolStripSeparator()
            Case Else
                Return Nothing
        End Select
        Dim Control As New RibbonControl(Element, Item, Context)
        Controls.Add(Control)
        If Element.Attribute("onAction") IsNot Nothing Then AddHandler Item.Click, Sub() Click(Control)
        Refresh(Control)
        Return Item
    End Function

    ' Asks the callbacks again for the control's label, image, tips and state.
    Public Sub Refresh(Control As RibbonControl)
        Dim Item = Control.Item
        Item.Text = CStr(Value(Control, "getLabel", "label", ""))
        Item.Image = Picture(Value(Control, "getImage", Nothing, Nothing))
        Dim Tip = CStr(Value(Control, "getScreentip", "screentip", ""))
        Dim SuperTip = CStr(Value(Control, "getSupertip", "supertip", ""))
        Item.ToolTipText = If(SuperTip = "", Tip, Tip & vbCrLf & SuperTip)
        Item.Available = CBool(Value(Control, "getVisible", "visible", True))
        Item.Enabled = CBool(Value(Control, "getEnabled", "enabled", True))
    End Sub

    ' The controls drawn for the context menu items, asked again (as each time a menu opens).
    Public Sub Refresh(Items As IEnumerable(Of ToolStripItem))
        For Each Control In Controls.Where(Function(C) Items.Contains(C.Item)).ToList()
            Refresh(Control)
        Next
    End Sub

    Private Sub Click(Control As RibbonControl)
        ' Clicking in a window makes it the active one.
        If TypeOf Control.Context Is Microsoft.Office.Interop.Outlook._Inspector Then CType(Control.Context, Microsoft.Office.Interop.Outlook._Inspector).Activate()
        If TypeOf Control.Context Is Microsoft.Office.Interop.Outlook._Explorer Then CType(Control.Context, Microsoft.Office.Interop.Outlook._Explorer).Activate()
        Try
            Invoke(Control.Element.Attribute("onAction").Value, Control)
        Catch ex As Exception
            Console.Error.WriteLine("OutlookHost: onAction of " & Control.Id & " failed: " & ex.ToString())
        End Try
    End Sub

    ' The callback's answer, else the XML's fixed value, else Office's default.
    Private Function Value(Control As RibbonControl, Callback As String, Fixed As String, [Default] As Object) As Object
        Dim Name = Control.Element.Attribute(Callback)
        If Name IsNot Nothing Then
            Try
                Return If(Invoke(Name.Value, Control), [Default])
            Catch ex As Exception
                Console.Error.WriteLine("OutlookHost: " & Callback & " of " & Control.Id & " failed: " & ex.Message)
                Return [Default]
            End Try
        End If
        If Fixed IsNot Nothing AndAlso Control.Element.Attribute(Fixed) IsNot Nothing Then
            Dim Text = Control.Element.Attribute(Fixed).Value
            If TypeOf [Default] Is Boolean Then Return Text = "true" OrElse Text = "1"
            Return Text
        End If
        Return [Default]
    End Function

    ' A picture as the add-in hands it: an image, or an IPictureDisp (converted through AxHost).
    Private Shared Function Picture(Value As Object) As Drawing.Image
        If Value Is Nothing OrElse TypeOf Value Is Drawing.Image Then Return CType(Value, Drawing.Image)
        Try
            Return PictureConverter.ToImage(Value)
        Catch ex As Exception
            Console.Error.WriteLine("OutlookHost: picture not shown: " & ex.Message)
            Return Nothing
        End Try
    End Function

    Private Class PictureConverter
        Inherits AxHost

        Private Sub New()
            MyBase.New(Nothing)
        End Sub

        Public Shared Function ToImage(Picture As Object) As Drawing.Image
            Return GetPictureFromIPictureDisp(Picture)
        End Function
    End Class

    ' Calls the add-in's callback Method (a public method of its ribbon object) with Args.
    Private Function Invoke(Method As String, ParamArray Args As Object()) As Object
        Dim Target = AddInRibbon.GetType().GetMethod(Method, BindingFlags.Public Or BindingFlags.Instance)
        If Target Is Nothing Then Throw New MissingMethodException(AddInRibbon.GetType().Name, Method)
        Try
            Return Target.Invoke(AddInRibbon, Args)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Return Nothing
        End Try
    End Function

    Public Sub Invalidate() Implements IRibbonUI.Invalidate
        Controls.RemoveAll(Function(C) C.Item.IsDisposed)
        For Each Control In Controls
            Refresh(Control)
        Next
    End Sub

    Public Sub InvalidateControl(ControlID As String) Implements IRibbonUI.InvalidateControl
        Controls.RemoveAll(Function(C) C.Item.IsDisposed)
        For Each Control In Controls.Where(Function(C) C.Id = ControlID)
            Refresh(Control)
        Next
    End Sub

    ' One toolbar shows every tab.
    Public Sub ActivateTabMso(ControlID As String) Implements IRibbonUI.ActivateTabMso
    End Sub
End Class
