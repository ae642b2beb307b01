''' <summary>
''' Small form whose button handler hides it rather than closing it.
''' </summary>
Public Class InfoForm
    Private Sub Button1_Click(sender As Object, e As EventArgs)
        Me.Hide()
    End Sub

    Private Sub InfoForm_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
    End Sub
End Class
