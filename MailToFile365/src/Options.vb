''' <summary>
''' Takes the Options dialog (clsOptions) back into the settings. RunOptionsScreenNET in
''' InteropForms fills the dialog from the settings; SaveOptions is its inverse, entry by entry.
''' </summary>
Module Options

    ''' <summary>
    ''' The .NET format letters of a full date and time: year, month, day, hour (24-hour clock, as
    ''' M2FDateFormat), minute and second.
    ''' </summary>
    Public Function OnlyDateTimeChars() As String
        Return "yMdHms"
    End Function

    ''' <summary>
    ''' What a date prefix may hold: the date and time letters and the separators a file name
    ''' allows.
    ''' </summary>
    Public Function ValidDateChars() As String
        Return OnlyDateTimeChars() & " -_."
    End Function

    ''' <summary>
    ''' True for a custom .NET date pattern that holds at least one date or time letter and formats
    ''' a date without error. One letter alone is a .NET standard format (such as "d", with
    ''' slashes), not a pattern, so it is refused.
    ''' </summary>
    Public Function ValidDateFormat(ByVal DateFormat As String) As Boolean
        Try
            If DateFormat Is Nothing OrElse DateFormat.Length < 2 Then Return False
            If DateFormat.IndexOfAny(OnlyDateTimeChars.ToCharArray) < 0 Then Return False
            Dim Test As String = Now.ToString(DateFormat)
            Return Test <> ""
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The text the Options dialog shows for a ConfigKey value (MailToFile, SaveAs, Easy, Smart):
    ''' the name itself, so SaveOptions can take it back.
    ''' </summary>
    Public Function ConfigKey2DisplayString(ByVal ConfigKey As String) As String
        Return ConfigKey
    End Function

    ''' <summary>
    ''' Stores the dialog's choices. Indexes follow the lists RunOptionsScreenNET fills; the texts
    ''' of the save screen, save-in-Outlook and attachment lists are matched to the texts it put
    ''' there. Returns "" when all went well, otherwise the error.
    ''' </summary>
    Public Function SaveOptions(ByVal SaveScreen As String,
                                ByVal ActionOnSendIndex As Integer,
                                ByVal SaveInOL As String,
                                ByVal InitialSelectionIndex As Integer,
                                ByVal DateFirstIndex As Integer,
                                ByVal JolietEnabled As Boolean,
                                ByVal JolietIndex As Integer,
                                ByVal AttachSeparate As String,
                                ByVal RenameAttachmentsIndex As Integer,
                                ByVal DatePrefix As String,
                                ByVal LanguageIndex As Integer,
                                ByVal RootKlPr As String,
                                ByVal RootCorr As String,
                                ByVal RootFldr As String,
                                ByVal ShortcutFolder As String) As String
        Dim Flow As String = "a"
        Try
            LogMethodTrace("SaveOptions", True)
            With REG()
                ' The save screen list is ConfigKeyValue 1, 3, 2, 4; the text finds its key.
                For Each Key As String In New String() {.ConfigKeyValue1, .ConfigKeyValue3, .ConfigKeyValue2, .ConfigKeyValue4}
                    If StrComp(ConfigKey2DisplayString(Key), SaveScreen, CompareMethod.Text) = 0 Then
                        If StrComp(.ConfigKey, Key, CompareMethod.Text) <> 0 Then .ConfigKey = Key
                        Exit For
                    End If
                Next
                Flow &= "b"
                ' The first entry means "on send" (index = 1 - ActionOnSend).
                If ActionOnSendIndex >= 0 Then .ActionOnSend = (ActionOnSendIndex = 0)
                Flow &= "c"
                ' Entries 16, 17, 18 stand for Behouden value 3, 2, 1.
                If StrComp(SaveInOL, LAN().ResString(18, ILang.ResStringType.RSConstants), CompareMethod.Text) = 0 Then
                    .Behouden = .BehoudenValue1
                ElseIf StrComp(SaveInOL, LAN().ResString(17, ILang.ResStringType.RSConstants), CompareMethod.Text) = 0 Then
                    .Behouden = .BehoudenValue2
                ElseIf StrComp(SaveInOL, LAN().ResString(16, ILang.ResStringType.RSConstants), CompareMethod.Text) = 0 Then
                    .Behouden = .BehoudenValue3
                End If
                Flow &= "d"
                If InitialSelectionIndex >= 0 And InitialSelectionIndex <= 5 Then .InitialSelection = CStr(InitialSelectionIndex)
                Flow &= "e"
                ' The third entry is a date prefix; the first two choose the date first or last.
                If DateFirstIndex = 2 Then
                    .UsePrefix = True
                    .PrefixDate = DatePrefix
                ElseIf DateFirstIndex >= 0 Then
                    .UsePrefix = False
                    .DateFirst = (DateFirstIndex = 1)
                End If
                Flow &= "f"
                ' The second entry keeps names to 64 characters (Joliet CD); the first gives back
                ' the default length when a Joliet length was set. A disabled list (setting
                ' MaxLenCustom) leaves the length alone.
                If JolietEnabled Then
                    If JolietIndex = 1 Then
                        SetM2FRegValue(M2FRegType.MailToFile_SETTINGS, "MaxLen", "64")
                    ElseIf JolietIndex = 0 AndAlso GetMaxLen() <= 64 Then
                        SetM2FRegValue(M2FRegType.MailToFile_SETTINGS, "MaxLen", "100")
                    End If
                End If
                Flow &= "g"
                ' Entries 22, 23, 24 stand for AttachmentsOpslaan value 1, 2, 3.
                If StrComp(AttachSeparate, LAN().ResString(22, ILang.ResStringType.RSConstants), CompareMethod.Text) = 0 Then
                    .AttachmentsOpslaan = .AttachmentsOpslaanValue1
                ElseIf StrComp(AttachSeparate, LAN().ResString(23, ILang.ResStringType.RSConstants), CompareMethod.Text) = 0 Then
                    .AttachmentsOpslaan = .AttachmentsOpslaanValue2
                ElseIf StrComp(AttachSeparate, LAN().ResString(24, ILang.ResStringType.RSConstants), CompareMethod.Text) = 0 Then
                    .AttachmentsOpslaan = .AttachmentsOpslaanValue3
                End If
                Flow &= "h"
                If RenameAttachmentsIndex >= 0 Then .HernoemAttachments = (RenameAttachmentsIndex = 0)
                Flow &= "i"
                ' The language list is only filled when ShowLanguage is on; otherwise nothing is
                ' selected.
                If LanguageIndex >= 0 Then LAN().Language = CShort(LanguageIndex)
                Flow &= "j"
                .RootKlPr = RootKlPr
                .RootCorr = RootCorr
                .RootFldr = RootFldr
                .ShortcutFolder = ShortcutFolder
                Flow &= "k"
            End With
            Return ""
        Catch ex As Exception
            LogError(ex, "SaveOptions (" & Flow & ")")
            Return "SaveOptions (" & Flow & "): " & ex.Message
        Finally
            LogMethodTrace("SaveOptions", False)
        End Try
    End Function

End Module
