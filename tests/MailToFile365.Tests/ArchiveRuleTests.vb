Imports MailToFile365
Imports Microsoft.Win32

' The rules auto-archive rests on: AA_Rules read into rules (folder*subfolders*document folder*
' document*day@time, separated by |) and when a rule is due (ExecuteNow: its day, its time, and
' not yet run today unless "run again" is on; AA_Executed holds the day and one flag per rule).
Public Class ArchiveRuleTests
    Inherits AddInState

    Public Overrides Sub Dispose()
        PublicValues.pAutoArchiveAgain = False
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub RulesAreReadFromTheSettingAndIncompleteOnesLeftOut()
        INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Rules",
            "\\Mail\Inbox*True*/srv/rules*Offers.docx*Weekdays@07:30|\\Mail\Inbox*False*/srv/rules|\\Mail\Sent*False*/srv/rules*Sent.docx*Daily")
        Dim Rules = AutoArchive.GetRules("")
        Assert.Single(Rules)
        With Rules(0)
            Assert.Equal("\\Mail\Inbox", .OutlookFolder)
            Assert.True(.SubFolders)
            Assert.Equal("/srv/rules", .RuleDocFolder)
            Assert.Equal("Offers.docx", .RuleDocName)
            Assert.Equal("Weekdays", .ScheduleDay)
            Assert.Equal("07:30", .ScheduleTime1)
        End With
    End Sub

    Private Function Rule(DayTime As String) As AutoArchive.RuleType
        Return AutoArchive.GetRules("\\Mail\Inbox*False*/srv/rules*Offers.docx*" & DayTime)(0)
    End Function

    <Fact>
    Public Sub ARuleIsDueOnItsDayFromItsTimeOnceADay()
        Dim OtherDay As String = Now.AddDays(1).DayOfWeek.ToString()
        Assert.True(AutoArchive.ExecuteNow(Rule("Daily@00:01"), 0) OrElse Now.ToString("HH:mm") < "00:01")
        Assert.False(AutoArchive.ExecuteNow(Rule(OtherDay & "@00:01"), 0))
        Assert.False(AutoArchive.ExecuteNow(Rule("Daily@23:59"), 0) AndAlso Now.ToString("HH:mm") < "23:59")
        ' 00:00 means no time set.
        Assert.False(AutoArchive.ExecuteNow(Rule("Daily@00:00"), 0))

        ' Rule 2 has run today; rule 1 not.
        INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Executed", Now.Day.ToString("00") & "001".PadRight(100, "0"c))
        Assert.False(AutoArchive.ExecuteNow(Rule("Daily@00:01"), 2))
        Assert.True(AutoArchive.ExecuteNow(Rule("Daily@00:01"), 1) OrElse Now.ToString("HH:mm") < "00:01")
        PublicValues.pAutoArchiveAgain = True
        Assert.True(AutoArchive.ExecuteNow(Rule("Daily@00:01"), 2) OrElse Now.ToString("HH:mm") < "00:01")

        ' Flags of another day count for nothing: the day starts afresh.
        PublicValues.pAutoArchiveAgain = False
        INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "AA_Executed", Now.AddDays(-1).Day.ToString("00") & "111".PadRight(100, "0"c))
        Assert.True(AutoArchive.ExecuteNow(Rule("Daily@00:01"), 2) OrElse Now.ToString("HH:mm") < "00:01")
    End Sub
End Class
