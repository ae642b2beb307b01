' Stand-in for Office's list of loaded COM add-ins (Microsoft.Office.Core.COMAddIns). The host
' program registers each add-in it loads with Add.

Public Interface COMAddIn
    Property Description As String
    ReadOnly Property ProgId As String
    Property Connect As Boolean
    Property [Object] As Object
End Interface

Public Interface COMAddIns
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As COMAddIn
End Interface

Public Class COMAddInClass
    Implements COMAddIn

    Public Sub New(ProgId As String, Description As String)
        Me.ProgId = ProgId
        Me.Description = Description
    End Sub

    Public Property Description As String Implements COMAddIn.Description
    Public ReadOnly Property ProgId As String Implements COMAddIn.ProgId
    ''' <summary>
    ''' Connect only stores the flag here. In Office, setting it connects or disconnects the add-in.
    ''' </summary>
    Public Property Connect As Boolean = True Implements COMAddIn.Connect
    Public Property [Object] As Object Implements COMAddIn.Object
End Class

Public Class COMAddInsClass
    Implements COMAddIns

    Private ReadOnly List As New List(Of COMAddIn)

    ' Host side: registers a loaded add-in.
    Public Function Add(ProgId As String, Description As String) As COMAddIn
        Dim AddIn As New COMAddInClass(ProgId, Description)
        List.Add(AddIn)
        Return AddIn
    End Function

    Public ReadOnly Property Count As Integer Implements COMAddIns.Count
        Get
            Return List.Count
        End Get
    End Property

    ' By 1-based number or by ProgId.
    Default Public ReadOnly Property Item(Index As Object) As COMAddIn Implements COMAddIns.Item
        Get
            If TypeOf Index Is String Then Return List.First(Function(A) String.Equals(A.ProgId, CStr(Index), StringComparison.OrdinalIgnoreCase))
            Return List(CInt(Index) - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class
