' Stand-in for the VSTO runtime's add-in base (Microsoft.Office.Tools.AddInBase) and the
' Outlook add-in base and Factory (Microsoft.Office.Tools.Outlook). The host program creates the
' add-in with a Factory and a service provider that hands out its host objects, then calls the
' IEntryPoint steps in the order the VSTO loader does: Initialize, InitializeDataBindings,
' RequestService for the ribbon, FinishInitialization (which raises Startup), and at the end
' OnShutdown (which raises Shutdown).
Imports System.ComponentModel
Imports Microsoft.VisualStudio.Tools.Applications.Runtime

Namespace Microsoft.Office.Tools

    ' A store for cached data members; Outlook add-ins have none, so DataHost is Nothing.
    Public Interface ICachedDataHost
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(Owner As Object)
        Sub StartCaching(Owner As Object, MemberName As String)
        Sub StopCaching(Owner As Object, MemberName As String)
        Function IsCached(Owner As Object, MemberName As String) As Boolean
        Function NeedsFill(Owner As Object, MemberName As String) As Boolean
    End Interface

    Public MustInherit Class AddInBase
        Implements IEntryPoint, ISupportInitialize

        ' The IRibbonExtensibility interface's id, as Office asks for it through RequestService.
        Public Shared ReadOnly RibbonExtensibilityGuid As New Guid("000C0396-0000-0000-C000-000000000046")

        Private ReadOnly HostServices As IServiceProvider
        Private Initializing As Boolean

        Protected Sub New(Factory As Object, ServiceProvider As IServiceProvider, PrimaryCookie As String, Identifier As String)
            HostServices = ServiceProvider
            Me.PrimaryCookie = PrimaryCookie
            Me.Identifier = Identifier
        End Sub

        Public ReadOnly Property PrimaryCookie As String
        Public ReadOnly Property Identifier As String

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Protected ReadOnly Property DataHost As ICachedDataHost

        ' The host object of the given type (e.g. Outlook's Application) from the host's services.
        Protected Function GetHostItem(Of T)(Type As Type, Cookie As String) As T
            If HostServices Is Nothing Then Return Nothing
            Return CType(HostServices.GetService(Type), T)
        End Function

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Sub FinishInitialization()
            OnStartup()
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Function CreateRibbonExtensibilityObject() As Global.Microsoft.Office.Core.IRibbonExtensibility
            Return Nothing
        End Function

        ' What the host asks the add-in for: its ribbon (RibbonExtensibilityGuid), else Nothing.
        Public Function RequestService(ServiceGuid As Guid) As Object
            If ServiceGuid = RibbonExtensibilityGuid Then Return CreateRibbonExtensibilityObject()
            Return Nothing
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            Initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Initializing = False
        End Sub

        Private Sub EntryInitialize() Implements IEntryPoint.Initialize
            Initialize()
        End Sub

        Private Sub EntryInitializeDataBindings() Implements IEntryPoint.InitializeDataBindings
            InitializeDataBindings()
        End Sub

        Private Sub EntryFinishInitialization() Implements IEntryPoint.FinishInitialization
            FinishInitialization()
        End Sub

        Private Sub EntryOnShutdown() Implements IEntryPoint.OnShutdown
            OnShutdown()
        End Sub
    End Class

    ' One task pane: a user control shown beside the host's window.
    Public Class CustomTaskPane
        Friend Sub New(Control As Windows.Forms.UserControl, Title As String, Window As Object)
            Me.Control = Control
            Me.Title = Title
            Me.Window = Window
        End Sub

        Public ReadOnly Property Control As Windows.Forms.UserControl
        Public ReadOnly Property Title As String
        Public ReadOnly Property Window As Object
        Public Property Visible As Boolean
    End Class

    Public Class CustomTaskPaneCollection
        Implements IDisposable, ISupportInitialize, IEnumerable

        Private ReadOnly Panes As New List(Of CustomTaskPane)

        Public ReadOnly Property Count As Integer
            Get
                Return Panes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As CustomTaskPane
            Get
                Return Panes(Index)
            End Get
        End Property

        Public Function Add(Control As Windows.Forms.UserControl, Title As String, Optional Window As Object = Nothing) As CustomTaskPane
            Dim Pane As New CustomTaskPane(Control, Title, Window)
            Panes.Add(Pane)
            Return Pane
        End Function

        Public Function Remove(Pane As CustomTaskPane) As Boolean
            Return Panes.Remove(Pane)
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ' Drops every pane and disposes its control.
        Public Sub Dispose() Implements IDisposable.Dispose
            For Each Pane In Panes
                If Pane.Control IsNot Nothing Then Pane.Control.Dispose()
            Next
            Panes.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Panes.GetEnumerator()
        End Function
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Outlook

    ' What the VSTO runtime hands an Outlook add-in for making its runtime objects.
    Public Class Factory
        Public Function CreateCustomTaskPaneCollection(HostItemProvider As Object, ServiceProvider As IServiceProvider, PrimaryCookie As String, Identifier As String, ContainerComponent As Object) As Global.Microsoft.Office.Tools.CustomTaskPaneCollection
            Return New Global.Microsoft.Office.Tools.CustomTaskPaneCollection()
        End Function
    End Class

    Public MustInherit Class OutlookAddInBase
        Inherits Global.Microsoft.Office.Tools.AddInBase

        Protected Sub New(Factory As Factory, ServiceProvider As IServiceProvider, PrimaryCookie As String, Identifier As String)
            MyBase.New(Factory, ServiceProvider, PrimaryCookie, Identifier)
        End Sub
    End Class

End Namespace

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime

    ' The steps the VSTO loader calls on an add-in, in this order.
    Public Interface IEntryPoint
        Sub Initialize()
        Sub InitializeDataBindings()
        Sub FinishInitialization()
        Sub OnShutdown()
    End Interface

    ' Marks the add-in's entry class; the number orders several entry classes.
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(Order As Integer)
            Me.Order = Order
        End Sub

        Public ReadOnly Property Order As Integer
    End Class

End Namespace
