' A new mail in Outlook, plain: To, Cc, Subject and text, and Send. The new item is opened in an
' inspector (NewInspector) while it is written; Send raises ItemSend and, unless a handler cancels
' it, the item goes to its SaveSentMessageFolder or Sent Items. Closing without sending discards it.
Imports Microsoft.Office.Interop.Outlook

Public Class ComposeWindow
    Inherits Form

    Public ReadOnly Mail As MailItemClass
    Private ReadOnly Inspector As Inspector
    Friend ReadOnly ToBox As New TextBox With {.Dock = DockStyle.Top}
    Friend ReadOnly CCBox As New TextBox With {.Dock = DockStyle.Top}
    Friend ReadOnly SubjectBox As New TextBox With {.Dock = DockStyle.Top}
    Friend ReadOnly BodyBox As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Vertical}
    Friend ReadOnly SendButton As New Button With {.Text = "Send", .Dock = DockStyle.Top}

    Public Shared Function Open(Outlook As ApplicationClass, Owner As Form) As ComposeWindow
        Dim Window As New ComposeWindow(Outlook)
        Window.Show(Owner)
        Return Window
    End Function

    Private Sub New(Outlook As ApplicationClass)
        Mail = CType(Outlook.CreateItem(OlItemType.olMailItem), MailItemClass)
        Inspector = Outlook.Inspectors.Add(Mail)
        Text = "Untitled - Message"
        Width = 600
        Height = 450
        Controls.Add(BodyBox)
        For Each Field In {New KeyValuePair(Of String, TextBox)("Subject:", SubjectBox), New KeyValuePair(Of String, TextBox)("Cc:", CCBox), New KeyValuePair(Of String, TextBox)("To:", ToBox)}
            Controls.Add(Field.Value)
            Controls.Add(New Label With {.Text = Field.Key, .Dock = DockStyle.Top, .Height = 16})
        Next
        Controls.Add(SendButton)
        ToBox.TabIndex = 0 : CCBox.TabIndex = 1 : SubjectBox.TabIndex = 2 : BodyBox.TabIndex = 3 : SendButton.TabIndex = 4
        ActiveControl = ToBox
        AddHandler SubjectBox.TextChanged, Sub() Text = If(SubjectBox.Text = "", "Untitled", SubjectBox.Text) & " - Message"
        AddHandler SendButton.Click, AddressOf Send
    End Sub

    Private Sub Send()
        Mail.To = ToBox.Text
        Mail.CC = CCBox.Text
        Mail.Subject = SubjectBox.Text
        Mail.Body = BodyBox.Text
        Mail.Send()
        ' A cancelled send leaves the mail open.
        If Mail.Sent Then Close()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If Not Mail.Sent Then CType(Inspector, _Inspector).Close(OlInspectorClose.olDiscard)
        MyBase.OnFormClosed(e)
    End Sub
End Class
