Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports MailToFile365
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook

' Filing from the drag-and-drop pad (M5).
Public Class FilingFromWindowsTests
    Inherits Filing

    Private Class RibbonButton
        Implements IRibbonControl
        Public Sub New(Id As String)
            Me.Id = Id
        End Sub
        Public ReadOnly Property Id As String Implements IRibbonControl.Id
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
    End Class

    ' The pad opens from its ribbon button; a mail dragged from the explorer onto it is filed
    ' into the pad's folder.
    <Fact>
    Public Sub ThePadFilesTheExplorersSelectionIntoItsFolder()
        Dim Mail As Object = Deliver("Order 22")
        Explorer.AddToSelection(Mail)
        Call New RibbonM2F().R_Action(New RibbonButton("M2F_Drop"))
        Dim Pad As frmDragDrop = InteropForms.frmDragNDrop
        Try
            Pad.cboSaveIn.Text = Target
            ' What Outlook drags is text; the pad files the selection.
            Dim Drop As New DragEventArgs(New DataObject(DataFormats.StringFormat, "Order 22"), 0, 0, 0, DragDropEffects.All, DragDropEffects.All)
            Answering(Nothing, Sub() GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Pad.lblDrop, {Drop}))
        Finally
            Pad.Close()
        End Try
        Assert.Equal("", String.Join(";", Shown))
        Assert.Equal({"Order 22 [«piet@klant.nl][2024-05-02 09.30.00].msg"}, FiledFiles())
    End Sub
End Class
