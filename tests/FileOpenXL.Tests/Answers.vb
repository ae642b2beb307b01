Imports System.Reflection

' Answers the modal windows a handler opens, in order, as a user would: a DialogResult closes a
' message box or form with that result; a String is a folder picked in the folder dialog or the
' text typed into a form's first text box before its OK; an Action(Of Form) does anything else.
' What the message boxes said is kept in Said. A window with no answer left is cancelled.
Public Class Answers
    Implements IDisposable

    Private ReadOnly Replies As New Queue(Of Object)
    Private ReadOnly Done As New HashSet(Of Form)
    Public ReadOnly Said As New List(Of String)
    Private WithEvents Tick As New Timer With {.Interval = 50}

    Public Sub New(ParamArray Replies As Object())
        For Each r In Replies
            Me.Replies.Enqueue(r)
        Next
        Tick.Start()
    End Sub

    Private Shared Function Field(o As Object, Name As String) As FieldInfo
        Dim t = o.GetType
        While t IsNot Nothing
            Dim f = t.GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance)
            If f IsNot Nothing Then Return f
            t = t.BaseType
        End While
        Return Nothing
    End Function

    Private Sub Tick_Tick(sender As Object, e As EventArgs) Handles Tick.Tick
        For Each f In Application.OpenForms.Cast(Of Form).ToList
            If Not f.Modal OrElse Not f.Visible OrElse Done.Contains(f) Then Continue For
            Done.Add(f)
            Dim Text = Field(f, "msgbox_text")
            If Text IsNot Nothing Then Said.Add(CStr(Text.GetValue(f)))
            Dim Reply As Object = If(Replies.Count > 0, Replies.Dequeue, DialogResult.Cancel)
            ' Answered after this tick, so a window the answer opens gets its own tick.
            f.BeginInvoke(New Action(Sub() Answer(f, Reply)))
        Next
    End Sub

    Private Shared Sub Answer(f As Form, Reply As Object)
        If TypeOf Reply Is DialogResult Then
            f.DialogResult = CType(Reply, DialogResult)
        ElseIf TypeOf Reply Is Action(Of Form) Then
            CType(Reply, Action(Of Form))(f)
        ElseIf f.GetType.Name = "DialogForm" Then
            Dim Dialog = Field(f, "owner").GetValue(f)
            Field(Dialog, "selectedPath").SetValue(Dialog, CStr(Reply))
            f.DialogResult = DialogResult.OK
        Else
            Dim Box = Descendants(f).OfType(Of TextBox).First
            Box.Text = CStr(Reply)
            If f.AcceptButton IsNot Nothing Then f.AcceptButton.PerformClick() Else f.DialogResult = DialogResult.OK
        End If
    End Sub

    Public Shared Function Descendants(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Tick.Stop()
        Tick.Dispose()
    End Sub
End Class
