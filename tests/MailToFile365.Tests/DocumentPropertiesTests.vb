Imports System.IO
Imports MailToFile365
Imports Microsoft.Office.Interop.Outlook

' The properties a filed .msg carries (DSO21Properties): the body goes into the custom
' properties Body0, Body1, ... in pieces of 255 characters, at most MaxBodyLines of them.
Public Class DocumentPropertiesTests
    Inherits WithOutlook

    Private ReadOnly Filed As String = Path.Combine(Path.GetTempPath(), "m2f-" & Guid.NewGuid.ToString("N") & ".msg")

    <Fact>
    Public Sub TheBodyIsKeptInPiecesUpToMaxBodyLines()
        INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "MaxBodyLines", "2")
        Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox).Items(1).SaveAs(Filed, OlSaveAsType.olMSG)
        Dim Body As String = New String("a"c, 255) & New String("b"c, 255) & "ccc"
        Dim Props As New DSO21Properties.PropertiesToUpdate With {.GP_FullName = Filed, .DP_Title = "Offer 12", .DP_Subject = "Offer 12", .CP_From = "piet@klant.nl", .CP_MailID = "0001", .CP_FullBody = Body}

        DSO21Properties.UpdateProperties(Props)

        Dim Back As DSO21Properties.PropertiesToUpdate = DSO21Properties.GetAllProps(Filed)
        Assert.Equal(Body.Substring(0, 510), Back.CP_FullBody)
        Assert.Equal(Back.CP_FullBody, Back.DP_Comments)
        Assert.Equal("0001", Back.CP_MailID)
    End Sub

    ' Every recipient of a mail to several people gets its address in the filed To.
    <Fact>
    Public Sub EveryToRecipientGetsItsAddress()
        Dim Item = CType(Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox).Items(1), MailItem)
        Item.To = "Me <me@firma.nl>; Anna Smit <anna@klant.nl>"
        Item.Save()
        Assert.Equal("Me (me@firma.nl), Anna Smit (anna@klant.nl)", SaveProcedures.GetToFormat(FiledMail(OlDefaultFolders.olFolderInbox)))
    End Sub

    Public Overrides Sub Dispose()
        If File.Exists(Filed) Then
            File.SetAttributes(Filed, FileAttributes.Normal)
            File.Delete(Filed)
        End If
        MyBase.Dispose()
    End Sub
End Class
