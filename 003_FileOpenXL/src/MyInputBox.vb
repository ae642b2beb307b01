''' <summary>
''' A small input dialog: Prompt above a text box, Title as caption, DefaultResponse as the first
''' text. ShowDialog returns OK when the user confirms; the answer is in txtInput.Text.
''' </summary>
Public Class MyInputBox
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblPrompt As New Label With {.AutoSize = False, .Location = New Point(12, 9), .Size = New Size(360, 36)}
    Friend WithEvents txtInput As New TextBox With {.Location = New Point(12, 48), .Size = New Size(360, 20)}
    Friend WithEvents OK_Button As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(216, 80), .Size = New Size(75, 23)}
    Friend WithEvents Cancel_Button As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(297, 80), .Size = New Size(75, 23)}

    Public Sub New()
        Me.ClientSize = New Size(384, 112)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Controls.AddRange(New Control() {lblPrompt, txtInput, OK_Button, Cancel_Button})
        Me.AcceptButton = OK_Button
        Me.CancelButton = Cancel_Button
    End Sub

    Friend Property Prompt As String
        Get
            Return lblPrompt.Text
        End Get
        Set(value As String)
            lblPrompt.Text = value
        End Set
    End Property

    Friend Property Title As String
        Get
            Return Me.Text
        End Get
        Set(value As String)
            Me.Text = value
        End Set
    End Property

    Friend Property DefaultResponse As String
        Get
            Return txtInput.Text
        End Get
        Set(value As String)
            txtInput.Text = value
        End Set
    End Property
End Class
