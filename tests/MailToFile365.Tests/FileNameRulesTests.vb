Imports System.IO
Imports MailToFile365

' The string rules (StringManipulations) as the add-in uses them for file names, titles and
' addresses.
Public Class FileNameRulesTests
    Inherits AddInState

    <Fact>
    Public Sub CleanFileNameDropsWhatWindowsRefusesInEachFolderAndName()
        Dim Name As String = "D:\Klant: Café" & vbTab & "\Re: offer? <v2> ""final"" | ok.msg"
        Assert.Equal("D:\Klant Café\Re offer v2 final  ok.msg", FCBewaar.CleanFileName(Name))
    End Sub

    <Fact>
    Public Sub AddressSuffixesGoWhateverTheirCase()
        Assert.Equal("Piet Jansen  <piet@firma.nl>", EmailBewerkingen.NoDefaultAddition("Piet Jansen (E-MAIL 2) <piet@firma.nl>(e-mail)"))
    End Sub

    ' A filed .msg named "<prefix date> <subject> [<sender>].msg" whose title still carries the
    ' " >]<folder>" marker: the title is the subject without the marker.
    <Fact>
    Public Sub TitleOfAFiledMailLosesTheFolderMarkerAndTheDatePrefix()
        LanReg.REG().UsePrefix = True
        LanReg.REG().PrefixDate = "yyyy-MM-dd"
        Dim File As String = MyDocuments & "\2024-05-01 Offer [Piet].msg"
        IO.File.WriteAllText(File, "")
        Try
            Dim Props As New DSO21Properties.PropertiesToUpdate With {.GP_FullName = File, .DP_Title = "Offer >]D:\Klant\Piet"}
            Dim RefVoorloop As String = "", Name As String = ""
            Assert.Equal("Offer", DSO21Properties.FixSubjectTitle(Props, RefVoorloop, Name))
            Assert.Equal("Offer", Props.DP_Title)
            Assert.Equal("2024-05-01 Offer [Piet]", Name)
        Finally
            IO.File.Delete(File)
        End Try
    End Sub

    <Fact>
    Public Sub AFileThatIsNoMsgKeepsItsWholeNameAsTitle()
        Dim File As String = MyDocuments & "\Offer.msg.txt"
        IO.File.WriteAllText(File, "")
        Try
            Dim Props As New DSO21Properties.PropertiesToUpdate With {.GP_FullName = File, .DP_Title = "Other"}
            Assert.Equal("Offer.msg.txt", DSO21Properties.FixSubjectTitle(Props, "", ""))
        Finally
            IO.File.Delete(File)
        End Try
    End Sub
End Class
