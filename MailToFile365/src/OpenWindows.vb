Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' The visible top-level windows that have a caption, in Z-order (topmost first), as user32's
''' EnumWindows gives them. Used to find an Outlook window by (part of) its caption.
''' </summary>
Public Class OpenWindows

    Public Class SingleWindow
        Public hWnd As Integer
        Public sCaption As String
    End Class

    Private Delegate Function EnumWindowsProc(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean
    <DllImport("user32")>
    Private Shared Function EnumWindows(ByVal lpEnumFunc As EnumWindowsProc, ByVal lParam As IntPtr) As Boolean
    End Function
    <DllImport("user32")>
    Private Shared Function IsWindowVisible(ByVal hWnd As IntPtr) As Boolean
    End Function

    Public Shared Function GetOpenWindows() As List(Of SingleWindow)
        Dim Found As New List(Of SingleWindow)
        EnumWindows(Function(hWnd As IntPtr, lParam As IntPtr) As Boolean
                        If IsWindowVisible(hWnd) Then
                            Dim Len As Integer = APIs.GetWindowTextLength(hWnd.ToInt32)
                            If Len > 0 Then
                                Dim buf As New StringBuilder(Len + 1)
                                APIs.GetWindowText(hWnd.ToInt32, buf, buf.Capacity)
                                Found.Add(New SingleWindow With {.hWnd = hWnd.ToInt32, .sCaption = buf.ToString})
                            End If
                        End If
                        Return True
                    End Function, IntPtr.Zero)
        Return Found
    End Function

End Class
