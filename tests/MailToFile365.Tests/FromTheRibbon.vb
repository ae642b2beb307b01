Imports System.Reflection
Imports System.Windows.Forms
Imports MailToFile365
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook

' A job started as the user starts it in the host: the add-in logged on, an explorer on the Inbox
' active, and a click on a ribbon control (RibbonM2F.R_Action). The windows the job opens are
' worked in turn by the steps given to Click: each step is offered the window that is up and says
' whether it handled it. A window no step handles is noted (with its text) and closed.
Public MustInherit Class FromTheRibbon
    Inherits WithOutlook

    Protected ReadOnly Unexpected As New List(Of String)

    Friend Class RibbonButton
        Implements IRibbonControl
        Public Sub New(Id As String)
            Me.Id = Id
        End Sub
        Public ReadOnly Property Id As String Implements IRibbonControl.Id
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
    End Class

    Protected Sub New()
        ' Windows names the temporary folder %temp%, where the add-in makes its mailtofile.tmp; the
        ' test run has one of its own (runs at the same time would share mailtofile.tmp).
        Environment.SetEnvironmentVariable("temp", IO.Path.Combine(MyDocuments, "Temp"))
        Prepare()
        Outlook.Session.Logon()
        CType(Outlook.Explorers.Add(Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox)), _Explorer).Activate()
        Unexpected.Clear()
    End Sub

    ' Settings the add-in reads as it logs on.
    Protected Overridable Sub Prepare()
    End Sub

    ' GetUpdateInfo (maintenance, registration) turns the log off for the session when the update
    ' site doesn't answer, as it never does here; the next test starts with it on.
    Public Overrides Sub Dispose()
        PublicValues.SkipLog = False
        MyBase.Dispose()
    End Sub

    Protected Sub Click(Id As String, ParamArray Steps() As Func(Of Form, Boolean))
        Work(Sub() Call New RibbonM2F().R_Action(New RibbonButton(Id)), Steps)
    End Sub

    ' Runs Job while the steps work the windows it opens.
    Protected Sub Work(Job As System.Action, ParamArray Steps() As Func(Of Form, Boolean))
        Dim Pending As New Queue(Of Func(Of Form, Boolean))(Steps)
        Dim Seen As New Dictionary(Of Form, Integer)
        Dim Tick As New Timer With {.Interval = 150}
        AddHandler Tick.Tick,
            Sub()
                Dim Top As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form).LastOrDefault(Function(F) F.Visible)
                If Top Is Nothing Then Exit Sub
                Tick.Stop()
                Try
                    If Pending.Count > 0 AndAlso Pending.Peek()(Top) Then
                        Pending.Dequeue()
                        Seen.Remove(Top)
                    Else
                        ' A window waits a while (it may be the one a later step needs to see change).
                        Seen(Top) = If(Seen.ContainsKey(Top), Seen(Top), 0) + 1
                        If Seen(Top) > 10 Then Unexpected.Add(WindowText(Top)) : Top.Close()
                    End If
                Finally
                    Tick.Start()
                End Try
            End Sub
        Tick.Start()
        Try
            Job()
        Finally
            Tick.Dispose()
        End Try
        Assert.Equal(0, Pending.Count)
    End Sub

    ' A window's title and, for a message box, its message.
    Protected Shared Function WindowText(Window As Form) As String
        Dim Message As FieldInfo = Window.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return Window.Text & If(Message Is Nothing, "", ": " & CStr(Message.GetValue(Window)))
    End Function

    ' A step that answers a message box (or any plain window) with the button of that text.
    Protected Shared Function Answer(Button As String) As Func(Of Form, Boolean)
        Return Function(Window)
                   Dim Found As Button = FindButton(Window, Button)
                   If Found Is Nothing Then Return False
                   Window.BeginInvoke(New MethodInvoker(AddressOf Found.PerformClick))
                   Return True
               End Function
    End Function

    ' A step that works a window of type T.
    Protected Shared Function Use(Of T As Form)(Act As Action(Of T)) As Func(Of Form, Boolean)
        Return Function(Window)
                   If Not TypeOf Window Is T Then Return False
                   ' Later, so that a window the act opens doesn't hold up the steps.
                   Window.BeginInvoke(New MethodInvoker(Sub() Act(DirectCast(Window, T))))
                   Return True
               End Function
    End Function

    ' A step that answers a file dialog (Mono's own window) with that file: typed into its file name
    ' box, then its Save or Open button.
    Protected Shared Function ChooseFile(FileName As String) As Func(Of Form, Boolean)
        Return Function(Window)
                   Dim NameBox As ComboBox = FindAll(Of ComboBox)(Window).FirstOrDefault(Function(C) C.DropDownStyle = ComboBoxStyle.DropDown)
                   Dim Button As Button = If(FindButton(Window, "Save"), FindButton(Window, "Open"))
                   If NameBox Is Nothing OrElse Button Is Nothing Then Return False
                   NameBox.Text = FileName
                   Window.BeginInvoke(New MethodInvoker(AddressOf Button.PerformClick))
                   Return True
               End Function
    End Function

    Private Shared Iterator Function FindAll(Of T As Control)(Parent As Control) As IEnumerable(Of T)
        For Each C As Control In Parent.Controls
            If TypeOf C Is T Then Yield DirectCast(C, T)
            For Each Inner As T In FindAll(Of T)(C)
                Yield Inner
            Next
        Next
    End Function

    Private Shared Function FindButton(Parent As Control, Text As String) As Button
        For Each C As Control In Parent.Controls
            If TypeOf C Is Button AndAlso C.Visible AndAlso C.Text.Replace("&", "") = Text Then Return DirectCast(C, Button)
            Dim Inner As Button = FindButton(C, Text)
            If Inner IsNot Nothing Then Return Inner
        Next
        Return Nothing
    End Function
End Class
