Imports MailToFile365

' The view column button adds the archive column ("Arch. OK") to the current folder's view,
' and a second click takes it out again; each time after the user says yes.
Public Class ViewColumnTests
    Inherits FromTheRibbon

    Private Function Columns() As List(Of String)
        Dim Labels As New List(Of String)
        For Each Field As Object In CObj(Outlook.ActiveExplorer()).CurrentView.ViewFields
            Labels.Add(CStr(Field.ColumnFormat.Label))
        Next
        Return Labels
    End Function

    <Fact>
    Public Sub TheArchiveColumnIsAddedAndRemoved()
        Click("M2F_VCs", Answer("Yes"))
        Assert.Contains(UserProp_ArchOK(), Columns())

        Click("M2F_VCs", Answer("Yes"))
        Assert.DoesNotContain(UserProp_ArchOK(), Columns())
        Assert.Equal("", String.Join(" | ", Unexpected))
    End Sub
End Class
