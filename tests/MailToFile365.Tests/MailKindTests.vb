Imports MailToFile365
Imports Microsoft.Office.Interop.Outlook

' What kind of item and which direction a mail is (ControleModule), as M2F_Mail.Make and the
' filing code ask it.
Public Class MailKindTests
    Inherits WithOutlook

    <Fact>
    Public Sub AMailInTheInboxIsAnIncomingEmail()
        Dim Mail As M2F_Mail = FiledMail(OlDefaultFolders.olFolderInbox)
        Assert.Equal(M2F_Mail.ObjectType.OutlookEmail, Mail.M2F_ObjectType)
        Assert.True(ControleModule.isInMail(Mail))
        Assert.False(ControleModule.isUitMail(Mail))
    End Sub

    <Fact>
    Public Sub AMailInSentItemsIsOutgoing()
        Dim Mail As M2F_Mail = FiledMail(OlDefaultFolders.olFolderSentMail)
        Assert.True(ControleModule.isUitMail(Mail, True))
        Assert.False(ControleModule.isInMail(Mail))
    End Sub
End Class
