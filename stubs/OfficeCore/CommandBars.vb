' Stand-in for Office's command bars (Microsoft.Office.Core): menus and toolbars held in memory.
' A host that shows them calls Execute on a button to raise its Click.

Public Enum MsoControlType
    msoControlButton = 1
    msoControlPopup = 10
End Enum

Public Enum MsoButtonStyle
    msoButtonAutomatic = 0
    msoButtonIcon = 1
    msoButtonCaption = 2
    msoButtonIconAndCaption = 3
End Enum

Public Interface CommandBars
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As CommandBar
    Function Add(Optional Name As Object = Nothing, Optional Position As Object = Nothing, Optional MenuBar As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBar
End Interface

Public Interface CommandBar
    ReadOnly Property Controls As CommandBarControls
    Property Enabled As Boolean
    Property Name As String
    Property NameLocal As String
    Property Visible As Boolean
    Sub Delete()
End Interface

Public Interface CommandBarControls
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As Object
    Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
End Interface

Public Interface CommandBarControl
    Property Caption As String
    Property Tag As String
    Property Visible As Boolean
    Property BeginGroup As Boolean
    Property TooltipText As String
    Property Priority As Integer
    ReadOnly Property Parent As CommandBar
    Function Move(Optional Bar As Object = Nothing, Optional Before As Object = Nothing) As CommandBarControl
    Sub Delete(Optional Temporary As Object = Nothing)
    Sub Execute()
End Interface

Public Interface CommandBarButton
    Inherits CommandBarControl
    Property Style As MsoButtonStyle
    Sub PasteFace()
    Event Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
End Interface

Public Interface CommandBarPopup
    Inherits CommandBarControl
    ReadOnly Property CommandBar As CommandBar
    ReadOnly Property Controls As CommandBarControls
End Interface

Public Class CommandBarsClass
    Implements CommandBars

    Private ReadOnly Bars As New List(Of CommandBar)

    Public ReadOnly Property Count As Integer Implements CommandBars.Count
        Get
            Return Bars.Count
        End Get
    End Property

    ' By 1-based number or by name; Nothing when no bar has that name.
    Default Public ReadOnly Property Item(Index As Object) As CommandBar Implements CommandBars.Item
        Get
            ' For a name it does not know, Office raises an error instead of giving Nothing.
            If TypeOf Index Is String Then Return Bars.FirstOrDefault(Function(B) B.Name = CStr(Index) OrElse B.NameLocal = CStr(Index))
            Return Bars(CInt(Index) - 1)
        End Get
    End Property

    ''' <summary>
    ''' Position, MenuBar and Temporary are ignored, and a name already in use is added again.
    ''' Office places the bar by Position and refuses a duplicate name.
    ''' </summary>
    Public Function Add(Optional Name As Object = Nothing, Optional Position As Object = Nothing, Optional MenuBar As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBar Implements CommandBars.Add
        Dim Bar As New CommandBarClass(Me, If(Name Is Nothing, "Custom " & (Bars.Count + 1), CStr(Name)))
        Bars.Add(Bar)
        Return Bar
    End Function

    Friend Sub Remove(Bar As CommandBar)
        Bars.Remove(Bar)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Bars.GetEnumerator()
    End Function
End Class

Public Class CommandBarClass
    Implements CommandBar

    Private ReadOnly Owner As CommandBarsClass

    Friend Sub New(Owner As CommandBarsClass, Name As String)
        Me.Owner = Owner
        Me.Name = Name
        NameLocal = Name
        Controls = New CommandBarControlsClass(Me)
    End Sub

    Public ReadOnly Property Controls As CommandBarControls Implements CommandBar.Controls
    Public Property Enabled As Boolean = True Implements CommandBar.Enabled
    Public Property Name As String Implements CommandBar.Name
    Public Property NameLocal As String Implements CommandBar.NameLocal
    ''' <summary>
    ''' New bars start visible here, while a bar added in Office stays hidden until Visible is set.
    ''' </summary>
    Public Property Visible As Boolean = True Implements CommandBar.Visible

    Public Sub Delete() Implements CommandBar.Delete
        If Owner IsNot Nothing Then Owner.Remove(Me)
    End Sub
End Class

Public Class CommandBarControlsClass
    Implements CommandBarControls

    Private ReadOnly Bar As CommandBar
    Friend ReadOnly List As New List(Of CommandBarControl)

    Friend Sub New(Bar As CommandBar)
        Me.Bar = Bar
    End Sub

    Public ReadOnly Property Count As Integer Implements CommandBarControls.Count
        Get
            Return List.Count
        End Get
    End Property

    ' By 1-based number or by caption; Nothing when no control has that caption. The control is
    ' given as Object, so what only some kinds of control have is reached late-bound.
    Default Public ReadOnly Property Item(Index As Object) As Object Implements CommandBarControls.Item
        Get
            ' As with bars, Office raises an error for a caption it does not find instead of
            ' giving Nothing.
            If TypeOf Index Is String Then Return List.FirstOrDefault(Function(C) C.Caption = CStr(Index))
            Return List(CInt(Index) - 1)
        End Get
    End Property

    ' A button or a popup menu, placed before the 1-based position Before or last.
    Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl Implements CommandBarControls.Add
        Dim Control As CommandBarControl
        ' Any type other than a popup gives a button, and Id, Parameter and Temporary are ignored.
        ' Office builds the type asked for and copies a built-in control for an Id.
        If Type IsNot Nothing AndAlso CInt(Type) = MsoControlType.msoControlPopup Then
            Control = New CommandBarPopupClass(Bar)
        Else
            Control = New CommandBarButtonClass(Bar)
        End If
        Place(Control, Before)
        Return Control
    End Function

    Friend Sub Place(Control As CommandBarControl, Before As Object)
        List.Remove(Control)
        If Before Is Nothing OrElse CInt(Before) < 1 OrElse CInt(Before) > List.Count Then List.Add(Control) Else List.Insert(CInt(Before) - 1, Control)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class

Public MustInherit Class CommandBarControlBase
    Implements CommandBarControl

    Friend Sub New(Parent As CommandBar)
        Me.Parent = Parent
    End Sub

    Public Property Caption As String = "" Implements CommandBarControl.Caption
    Public Property Tag As String = "" Implements CommandBarControl.Tag
    Public Property Visible As Boolean = True Implements CommandBarControl.Visible
    Public Property BeginGroup As Boolean Implements CommandBarControl.BeginGroup
    Public Property TooltipText As String = "" Implements CommandBarControl.TooltipText
    Public Property Priority As Integer Implements CommandBarControl.Priority
    Public ReadOnly Property Parent As CommandBar Implements CommandBarControl.Parent

    ' Moves the control to another bar (or within its own) before the 1-based position Before.
    Public Function Move(Optional Bar As Object = Nothing, Optional Before As Object = Nothing) As CommandBarControl Implements CommandBarControl.Move
        Dim Target As CommandBar = If(TryCast(Bar, CommandBar), Parent)
        If Target IsNot Parent Then CType(Parent.Controls, CommandBarControlsClass).List.Remove(Me)
        CType(Target.Controls, CommandBarControlsClass).Place(Me, Before)
        _Parent = Target
        Return Me
    End Function

    Public Sub Delete(Optional Temporary As Object = Nothing) Implements CommandBarControl.Delete
        CType(Parent.Controls, CommandBarControlsClass).List.Remove(Me)
    End Sub

    Public Overridable Sub Execute() Implements CommandBarControl.Execute
    End Sub
End Class

Public Class CommandBarButtonClass
    Inherits CommandBarControlBase
    Implements CommandBarButton

    Friend Sub New(Parent As CommandBar)
        MyBase.New(Parent)
    End Sub

    Public Property Style As MsoButtonStyle Implements CommandBarButton.Style
    ' The button face, taken from the clipboard's image by PasteFace.
    Public Property Picture As Drawing.Image

    Public Event Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Implements CommandBarButton.Click

    Public Sub PasteFace() Implements CommandBarButton.PasteFace
        Dim Data = Windows.Forms.Clipboard.GetDataObject()
        If Data IsNot Nothing AndAlso Data.GetDataPresent(Windows.Forms.DataFormats.Bitmap) Then Picture = CType(Data.GetData(Windows.Forms.DataFormats.Bitmap), Drawing.Image)
    End Sub

    ' Raises Click, as a user's click on the button does.
    Public Overrides Sub Execute()
        Dim Cancel As Boolean = False
        RaiseEvent Click(Me, Cancel)
    End Sub
End Class

Public Class CommandBarPopupClass
    Inherits CommandBarControlBase
    Implements CommandBarPopup

    Friend Sub New(Parent As CommandBar)
        MyBase.New(Parent)
        CommandBar = New CommandBarClass(Nothing, "")
    End Sub

    ' The menu the popup opens.
    Public ReadOnly Property CommandBar As CommandBar Implements CommandBarPopup.CommandBar

    Public ReadOnly Property Controls As CommandBarControls Implements CommandBarPopup.Controls
        Get
            Return CommandBar.Controls
        End Get
    End Property
End Class
