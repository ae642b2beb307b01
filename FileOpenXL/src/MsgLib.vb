''' <summary>
''' Reads filed mail that has no index file: one .msg at a time, through its document properties.
''' </summary>
Friend Module MsgLib

    ''' <summary>
    ''' Reads one .msg file into a MsgFile through GetProperties21 (summary and custom properties).
    ''' When the properties can't be read, the MsgFile holds only the file's name and the error is
    ''' logged.
    ''' </summary>
    Friend Function ReadSingleFile(ByVal FullName As String) As MsgFile
        ' MsgFile splits the name at "\"; Mono hands out "/" paths, which GetDir turns round.
        Dim m As New MsgFile(GetDir(FullName, False))
        Dim p As New GetProperties21
        If Not p.ReadProperties(FullName) Then
            MainScreen.Logger.Error_("ReadSingleFile", p.ErrorMessage)
            Return m
        End If
        With m
            .Title = p.Title
            .Subject = p.Subject
            .Author = p.Author
            .Comments = p.Comments
            .Too = p.Too
            .CC = p.CC
            .BCC = p.BCC
            .From = p.From
            .Attachments = p.Attachments
            .MailToFile = p.MailToFile
            .MailID = p.MailID
            .InOut = p.InOut
            .Ref = p.Ref
            .Body = p.Body
            .OutlookVersion = p.OutlookVersion
            .WindowsVersion = p.WindowsVersion
            .Conversation = p.Conversation
        End With
        Return m
    End Function

End Module
