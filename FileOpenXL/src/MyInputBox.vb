''' <summary>
''' A small input dialog: Prompt above a text box, Title as caption, DefaultResponse as the first
''' text. ShowDialog returns OK when the user confirms; the answer is in txtInput.Text.
''' </summary>
Public Class MyInputBox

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
