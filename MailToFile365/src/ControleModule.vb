Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Checks on what kind of Outlook item, and which direction of mail, is being handled.
''' </summary>
Module ControleModule

    Public Function IsEmail(ByVal OLItem As Object) As Boolean
        Return TypeOf OLItem Is Outlook.MailItem
    End Function

    Public Function IsReport(ByVal OLItem As Object) As Boolean
        Return TypeOf OLItem Is Outlook.ReportItem
    End Function

    Public Function IsMeetingItem(ByVal OLItem As Object) As Boolean
        Return TypeOf OLItem Is Outlook.MeetingItem
    End Function

    ''' <summary>
    ''' By name, as VB reports an Outlook item's type, so that no PostItem type is needed.
    ''' </summary>
    Public Function IsPostItem(ByVal OLItem As Object) As Boolean
        If OLItem Is Nothing Then Return False
        Return TypeName(OLItem) = "PostItem"
    End Function

    ''' <summary>
    ''' True for outgoing mail ("uitgaande mail"). Redetermine makes M2F_Mail work the status out
    ''' again instead of using the one it holds.
    ''' </summary>
    Friend Function isUitMail(ByVal EMail As M2F_Mail, Optional ByVal Redetermine As Boolean = False) As Boolean
        If EMail Is Nothing Then Return False
        Return EMail.MailStatus(Redetermine) = M2F_Mail.M2F_MailStatus.Outgoing
    End Function

    ''' <summary>
    ''' True for incoming mail only; internal mail and mail of unknown direction are not "in".
    ''' </summary>
    Friend Function isInMail(ByVal EMail As M2F_Mail) As Boolean
        If EMail Is Nothing Then Return False
        Return EMail.MailStatus = M2F_Mail.M2F_MailStatus.Incoming
    End Function

End Module
