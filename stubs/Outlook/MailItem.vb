' Stand-in for Outlook's MailItem (Microsoft.Office.Interop.Outlook): a mail held in memory.
' Display shows it in a plain read-only window.
Imports System.Runtime.InteropServices

<ComImport, Guid("00063034-0000-0000-C000-000000000046"), CoClass(GetType(MailItemClass))>
Public Interface MailItem
    Property [To] As String
    Property Subject As String
    Property Body As String
    Sub Display(Optional Modal As Object = Nothing)
End Interface

Public Class MailItemClass
    Implements MailItem

    Public Property [To] As String = "" Implements MailItem.To
    Public Property Subject As String = "" Implements MailItem.Subject
    Public Property Body As String = "" Implements MailItem.Body

    Public Sub Display(Optional Modal As Object = Nothing) Implements MailItem.Display
        Dim Window As New Form With {.Text = Subject, .Width = 600, .Height = 400}
        Dim Header As New Label With {.Dock = DockStyle.Top, .Height = 40, .Text = "To: " & [To] & vbCrLf & "Subject: " & Subject}
        Dim Text As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Text = Body}
        Window.Controls.Add(Text)
        Window.Controls.Add(Header)
        If Modal IsNot Nothing AndAlso CBool(Modal) Then Window.ShowDialog() Else Window.Show()
    End Sub
End Class
