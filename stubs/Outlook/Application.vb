' Stand-in for Outlook's Application object (Microsoft.Office.Interop.Outlook), the host program,
' which can't be had here. As in the real interop assembly, the types are interfaces and New
' reaches them through their CoClass; CreateObject("Outlook.Application") finds the ProgId.
Imports System.Runtime.InteropServices

Public Enum OlItemType
    olMailItem = 0
End Enum

<ComImport, Guid("00063001-0000-0000-C000-000000000046")>
Public Interface _Application
    Function CreateItem(ItemType As OlItemType) As Object
End Interface

<ComImport, Guid("00063001-0000-0000-C000-000000000046"), CoClass(GetType(ApplicationClass))>
Public Interface Application
    Inherits _Application
End Interface

<ProgId("Outlook.Application")>
Public Class ApplicationClass
    Implements Application

    ' A new, unsent item of the given type.
    Public Function CreateItem(ItemType As OlItemType) As Object Implements _Application.CreateItem
        Return New MailItemClass()
    End Function
End Class
