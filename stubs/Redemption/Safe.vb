' Stand-in for Redemption's Safe objects and MAPIUtils (Redemption namespace), created with New or
' through their ProgIds (M2f_Rdm.*, Redemption.SafeExplorer, Redemption.MAPIUtils).
Imports System.Runtime.InteropServices
Imports OL = Microsoft.Office.Interop.Outlook

<ComImport, Guid("4A5E947E-C407-4DCC-A0B5-5658E457153B"), CoClass(GetType(MAPIUtilsClass))>
Public Interface MAPIUtils
    Function HrArrayToString(Value As Object) As String
End Interface

<ProgId("Redemption.MAPIUtils")>
Public Class MAPIUtilsClass
    Implements MAPIUtils

    ' A binary value (such as an entry id) as hex text.
    Public Function HrArrayToString(Value As Object) As String Implements MAPIUtils.HrArrayToString
        Return BitConverter.ToString(CType(Value, Byte())).Replace("-", "")
    End Function
End Class

<ComImport, Guid("C5A1D9E7-F2E4-4B2A-B3A2-9B9A1E3C6F01"), CoClass(GetType(SafeApplicationClass))>
Public Interface SafeApplication
    Property Item As Object
    ReadOnly Property Bitness As Integer
    ReadOnly Property ApplicationPath As String
End Interface

<ProgId("M2f_Rdm.SafeApplication")>
Public Class SafeApplicationClass
    Implements SafeApplication

    ' The Outlook Application.
    Public Property Item As Object Implements SafeApplication.Item

    ' Outlook runs in this process: its bitness.
    Public ReadOnly Property Bitness As Integer Implements SafeApplication.Bitness
        Get
            Return IntPtr.Size * 8
        End Get
    End Property

    ' Where Outlook (here the Outlook stand-in) is installed.
    Public ReadOnly Property ApplicationPath As String Implements SafeApplication.ApplicationPath
        Get
            Return IO.Path.GetDirectoryName(GetType(OL.ApplicationClass).Assembly.Location)
        End Get
    End Property
End Class

<ComImport, Guid("7ED1E95E-3AF0-4B7E-8B8E-4E6C51F8E4B2"), CoClass(GetType(SafeCurrentUserClass))>
Public Interface SafeCurrentUser
    ReadOnly Property Name As String
    ReadOnly Property Address As String
End Interface

' The user of the running Outlook's session.
<ProgId("M2f_Rdm.SafeCurrentUser")>
Public Class SafeCurrentUserClass
    Implements SafeCurrentUser

    Private ReadOnly Property User As OL.Recipient
        Get
            If OL.ApplicationClass.Running Is Nothing Then Throw New COMException("Outlook is not running.", &H80040111)
            Return OL.ApplicationClass.Running.Session.CurrentUser
        End Get
    End Property

    Public ReadOnly Property Name As String Implements SafeCurrentUser.Name
        Get
            Return User.Name
        End Get
    End Property

    Public ReadOnly Property Address As String Implements SafeCurrentUser.Address
        Get
            Return User.Address
        End Get
    End Property
End Class

<ComImport, Guid("2B8E6E0E-5C7A-4C8B-9C1E-2F7E3F6B8A11"), CoClass(GetType(SafeExplorerClass))>
Public Interface SafeExplorer
    Property Item As Object
    ReadOnly Property HWnd As Integer
End Interface

<ProgId("M2f_Rdm.SafeExplorer")>
Public Class SafeExplorerClass
    Implements SafeExplorer

    ' The Outlook Explorer.
    Public Property Item As Object Implements SafeExplorer.Item

    ' The handle of the explorer's window; 0 when it has none.
    Public ReadOnly Property HWnd As Integer Implements SafeExplorer.HWnd
        Get
            Dim Window = CType(Item, OL.ExplorerClass).Form
            If Window Is Nothing OrElse Window.IsDisposed Then Return 0
            Return Window.Handle.ToInt32()
        End Get
    End Property
End Class

' The same, under Redemption's own ProgId.
<ProgId("Redemption.SafeExplorer")>
Public Class RedemptionSafeExplorerClass
    Inherits SafeExplorerClass
End Class

<ComImport, Guid("9E4F1A2B-6D3C-4E5F-8A7B-1C2D3E4F5A6B"), CoClass(GetType(SafeInspectorClass))>
Public Interface SafeInspector
    Property Item As Object
    ReadOnly Property HWnd As Integer
End Interface

<ProgId("M2f_Rdm.SafeInspector")>
Public Class SafeInspectorClass
    Implements SafeInspector

    ' The Outlook Inspector.
    Public Property Item As Object Implements SafeInspector.Item

    ' The handle of the inspector's window; 0 when it is not shown.
    Public ReadOnly Property HWnd As Integer Implements SafeInspector.HWnd
        Get
            Dim Window = CType(Item, OL.InspectorClass).Form
            If Window Is Nothing OrElse Window.IsDisposed Then Return 0
            Return Window.Handle.ToInt32()
        End Get
    End Property
End Class
