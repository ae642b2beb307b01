Imports System.Text

''' <summary>
''' The user32 calls on window handles that the window helpers (WindowAPICalls, InspectorControl)
''' use through "APIs.". Handles are 32-bit Integers here, as in WindowAPICalls.
''' </summary>
Friend NotInheritable Class APIs
    Friend Declare Auto Function FindWindow Lib "user32" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Friend Declare Auto Function GetWindowText Lib "user32" (ByVal hWnd As Integer, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer) As Integer
    Friend Declare Auto Function GetWindowTextLength Lib "user32" (ByVal hWnd As Integer) As Integer
    Friend Declare Function GetForegroundWindow Lib "user32" () As IntPtr
    Friend Declare Function SetActiveWindow Lib "user32" (ByVal hWnd As Integer) As Integer
End Class

''' <summary>
''' SetForegroundWindow, called as "APICalls.SetForegroundWindow" by the status screen (with its
''' IntPtr handle) and without the module name by InteropForms (with an Integer handle).
''' </summary>
Module APICalls
    Friend Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Friend Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Integer) As Boolean
End Module
