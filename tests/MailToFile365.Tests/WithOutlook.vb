Imports System.IO
Imports MailToFile365
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.VisualStudio.Tools.Applications.Runtime

' The add-in started the way the VSTO loader starts it, inside the Outlook stand-in over a store
' folder that holds one received mail in the Inbox and one sent mail in Sent Items; started up to
' the point where the add-in's logon handling begins (its log is made).
Public MustInherit Class WithOutlook
    Inherits AddInState

    Protected ReadOnly StoreFolder As String = Path.Combine(Path.GetTempPath(), "m2f-store-" & Guid.NewGuid.ToString("N"))
    Protected ReadOnly Outlook As ApplicationClass
    Protected ReadOnly AddIn As ThisAddIn

    Protected Sub New()
        WriteMail("Inbox", "offer.eml", "Piet Jansen <piet@klant.nl>", "Me <me@firma.nl>", "Offer 12")
        WriteMail("Sent Items", "reply.eml", "Me <me@firma.nl>", "Piet Jansen <piet@klant.nl>", "Re: Offer 12")
        Outlook = New ApplicationClass(StoreFolder)
        AddIn = New ThisAddIn(New Microsoft.Office.Tools.Outlook.Factory(), New OutlookHost.AddInHost.HostServices(Outlook))
        DirectCast(AddIn, IEntryPoint).Initialize()
        DirectCast(AddIn, IEntryPoint).FinishInitialization()
        ' As at logon: the log (off outside debug mode) is there before anything is filed.
        PublicValues.InitLogger()
    End Sub

    Private Sub WriteMail(Folder As String, Name As String, From As String, [To] As String, Subject As String)
        Directory.CreateDirectory(Path.Combine(StoreFolder, Folder))
        File.WriteAllText(Path.Combine(StoreFolder, Folder, Name),
            "From: " & From & vbCrLf & "To: " & [To] & vbCrLf & "Subject: " & Subject & vbCrLf &
            "Date: Wed, 1 May 2024 10:00:00 +0000" & vbCrLf & "Content-Type: text/plain" & vbCrLf & vbCrLf & "Hello" & vbCrLf)
    End Sub

    ' The one mail of a default folder, as the add-in wraps it.
    Protected Function FiledMail(Folder As OlDefaultFolders) As M2F_Mail
        Dim Mail As New M2F_Mail
        Assert.True(Mail.Make(Outlook.Session.GetDefaultFolder(Folder).Items(1), True))
        Return Mail
    End Function

    Public Overrides Sub Dispose()
        FolderManipulation.DestroyRDO_S()
        PublicValues.MainAddIn = Nothing
        Directory.Delete(StoreFolder, True)
        MyBase.Dispose()
    End Sub
End Class
