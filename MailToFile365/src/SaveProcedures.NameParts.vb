' Builds the pieces of the file names under which a mail and its attachments are saved.
' ConstructFileNameParts turns the mail's title, reference, attachment flag, date, sender or
' recipients and the configured prefix texts into a FileName_Data, shortening the sender/recipient
' part and then the title when the total exceeds the allowed length. ConstructAttachmentName
' combines an attachment's cleaned original name with the sender/recipient part read from
' Email.FileName, the save date and an attachment prefix, trimming it to MaxLenAll and MaxAttLen.
' The remaining functions are helpers for prefixes, extensions, subject filters, date-format
' checks and reserved device names.
Option Explicit On

Partial Friend Module SaveProcedures

    ''' <summary>
    ''' EMail is changed on the way: its FileTitle is cleaned, MyDateTime is set when the date goes
    ''' into the name, and MyRecipients may be refilled. MaxAtt is written only when the title has
    ''' to be cut. Returns Nothing when any step throws.
    ''' </summary>
    Public Function ConstructFileNameParts(ByRef EMail As M2F_Mail, ByRef Meta As mcInterface.FCMeta, _
                                           ByRef MaxAtt As Int32) As M2F_Mail.FileName_Data

        'Path separated from name by
        'optional file title part
        'optional file reference
        'compulsory subject (can be empty)
        'optional date-time of email
        'optional sender/reciever
        Dim FS As String = "a"
        Try
            Dim FileTitlePart As String, _
            SubjectPart As String, _
            FileRefPart As String, _
            DateTimePart As String, _
            SndRecPrefix As String, _
            SndRecPart As String, _
            InitStartPos As Int32, _
            HelpL As Int16, _
            MaxLenAll As Short, _
            FileNameLenAll As Short, _
            PrefixStr As String, _
            PrefixFileName As M2F_Mail.FileName_Data, _
            MailIsInąInbox = False, _
            ToSndDoRcv As List(Of String), display As String, ilp As Int32


            FileRefPart = ""
            SubjectPart = ""
            DateTimePart = ""
            PrefixStr = ""
            PrefixFileName = Nothing
            ToSndDoRcv = New List(Of String)
            display = ""

            'STEP 1 Build file title and subject
            Dim SignOpen = EMail.Settings.SignOpen
            Dim SignClose = EMail.Settings.SignClose
            ' The marker placed before the sender/recipient part comes from the public value when
            ' one is set, and otherwise from the mail's settings; outgoing mail uses the "to"
            ' marker and any other status uses the "from" marker.
            If EMail.MailStatus(False) = M2F_Mail.M2F_MailStatus.Outgoing Then
                FS = FS & "b"
                'For mail outbox folder add recipient(s)
                If PublicValues.pSignTo Like "" Then
                    SndRecPrefix = EMail.Settings.SignTo
                Else
                    SndRecPrefix = PublicValues.pSignTo
                End If
            Else
                FS = FS & "c"
                'For mail in inbox folder add sender
                If PublicValues.pSignFrom Like "" Then
                    SndRecPrefix = EMail.Settings.SignFrom
                Else
                    SndRecPrefix = PublicValues.pSignFrom
                End If
            End If
            'Step 1d
            If EMail.FileTitle Like "" Then
                FileTitlePart = LanReg.LAN.ResString(103, ILang.ResStringType.RSCaptions)
            Else
                If EMail.FileTitle = Chr(1) & Chr(1) Then
                    FS = FS & "d"
                    FileTitlePart = LanReg.LAN.ResString(103, ILang.ResStringType.RSCaptions)  '"should not happen anymore? but just in case"
                Else
                    FS = FS & "e"
                    EMail.FileTitle = EMail.FileTitle.RemoveFromNew(" >]")
                    FileTitlePart = FixTitle(EMail.FileTitle)
                    ' Round-tripping through ASCII turns every non-ASCII character into "?", which
                    ' is then replaced by "_", so "Café" becomes "Caf_".
                    Dim enc = System.Text.Encoding.ASCII
                    FileTitlePart = New String(enc.GetChars(enc.GetBytes(FileTitlePart)))
                    FileTitlePart = FileTitlePart.Replace("?", "_")
                    enc = Nothing
                End If
            End If

            ' With a file reference set, the reference marker already in the title is located so
            ' that it can be removed before FileRef is appended. The marker is " Ref " or Voorloop
            ' in the book/project modes, and the reference token otherwise.
            If Not EMail.FileRef Like "" Then
                FS = FS & "f"
                If LanReg.REG.BrievenboekINI Or LanReg.REG.AddProject2Subject Then
                    If LanReg.REG.UseDB Then
                        InitStartPos = InStr(FileTitlePart, " Ref ")
                    Else
                        InitStartPos = InStr(FileTitlePart, LanReg.REG.Voorloop)
                    End If
                Else
                    InitStartPos = InStr(FileTitlePart, EmailBewerkingen.Get_Reference_Token)
                End If

                If InitStartPos > 0 Then
                    Dim RemRest As String
                    ' In the book/project modes everything from the marker on is dropped.
                    ' Otherwise only the token and the word right after it are removed. With the
                    ' title "Offer <token>123 draft", RemRest is "123 draft", then " draft", and
                    ' the title becomes "Offer draft".
                    If LanReg.REG.BrievenboekINI Or LanReg.REG.AddProject2Subject Then
                        RemRest = ""
                    Else
                        RemRest = Mid(FileTitlePart, InitStartPos + Len(EmailBewerkingen.Get_Reference_Token))
                    End If
                    If InStr(RemRest, " ") > 0 Then
                        RemRest = Mid(RemRest, InStr(RemRest, " "))
                    Else
                        RemRest = ""
                    End If
                    FileTitlePart = Trim(Left(FileTitlePart, InitStartPos - 1)) & RemRest
                End If
                FileRefPart = EMail.FileRef
            End If

            ' FileRef is appended without a separator before the combined text is filtered.
            FileTitlePart = Trim(FileTitlePart & FileRefPart)
            FileTitlePart = FilterName(FileTitlePart)

            'STEP 2 add attachment marker to Subject if there are attachments
            ' A real attachment only (inline not counted)
            For ilp = 0 To EMail.MyAttachments.Count - 1
                FS = FS & "g"
                If Not EMail.MyAttachments(ilp) Is Nothing Then
                    If EMail.MyAttachments(ilp).InlineStatus = M2F_Attachment.InLineResult.ILIsAttachment Then
                        MailIsInąInbox = True
                        Exit For
                    End If
                End If
            Next
            If MailIsInąInbox Then
                FS = FS & "h"
                ' The attachment marker is "A" between the configured open and close signs,
                ' preceded by a space.
                SubJectPart = " " & SignOpen & "A" & SignClose
            End If
            PrefixFileName.MsgSubjectPart = Trim(FileTitlePart & SubJectPart)
            PrefixFileName.MsgSubjectPart = PrefixFileName.MsgSubjectPart.RemoveFromNew(" >]")

            Dim DateInFilename = EMail.Settings.DateInFileName

            'Step 4 continued
            If LanReg.REG.UsePrefix And LanReg.REG.PrefixDate <> "" And DateInFilename Then
                FS = FS & "i"
                If AllDateTimeElementsUsed(LanReg.REG.PrefixDate) Then
                    DateInFilename = False
                End If
            End If

            'STEP 4 add Datetime
            If DateInFilename Then
                FS = FS & "j"
                EMail.MyDateTime = EMailDate(EMail)
                DateTimePart = EMail.MyDateTime.M2FDateFormat
            End If

            PrefixFileName.DateTimePart = DateTimePart


            'STEP 5 add sender/recipient(s)
            If EMail.MyRecipients.Count = 0 Then
                FS = FS & "k"
                ToSndDoRcv = EMail.MyRecipients
            Else
                FS = FS & "l"
                Dim R As String = "", SMTPMyBedrijf = M2FLib.GetBedrijfsExtensie
                For Each Recpt As Redemption.RDORecipient In EMail.oRDOMail.Recipients
                    FS = FS & "m"
                    display = Recpt.Name
                    R = ""
                    ' For Cc/Bcc-type recipients, when a company extension is known, the SMTP
                    ' address is tried from four sources in turn. Each failure is ignored. A
                    ' recipient whose domain (the text from "@" on, e.g. "@corp.com") is contained
                    ' in the company extension is left out of the name.
                    If Recpt.Type <> Redemption.rdoRecipientType.olTo And SMTPMyBedrijf <> "" Then

                        Try
                            R = Recpt.SMTPAddress
                        Catch ex2 As Exception

                        End Try

                        If R = "" Then
                            Try
                                R = Recpt.Address
                            Catch ex2 As Exception

                            End Try
                        End If

                        If R = "" Then
                            Try
                                R = Recpt.AddressEntry.SMTPAddress
                            Catch ex2 As Exception

                            End Try
                        End If

                        If R = "" Then
                            Try
                                R = CStr(CObj(Recpt.AddressEntry).GetExchangeUser.PrimarySmtpAddress)
                            Catch ex2 As Exception

                            End Try
                        End If

                        If M2FMain.IsValidEMailFormat(R) Then
                            R = R.Substring(R.IndexOf("@"))

                            If R <> "" Then
                                If SMTPMyBedrijf.ToLower.Contains(R.ToLower) Then
                                    Continue For
                                End If
                            End If
                        End If
                    End If
                    ' Display names are shortened before they are added: "Jan (Sales)" becomes
                    ' "Jan" and "'Jan'" becomes "Jan".
                    If display.ToString <> "" Then
                        FS = FS & "n"
                        If InStr(display, "(") > 0 Then
                            display = Trim(Left(display, InStr(display, "(") - 1))
                        End If
                        If display.StartsWith("'") And display.EndsWith("'") Then
                            display = display.Substring(1, display.Length - 2)
                        End If
                        ToSndDoRcv.Add(display)
                    End If
                Next
            End If
            FS = FS & "o"

            ' If no name was collected, the first address from the recipient address list is used
            ' instead.
            If ToSndDoRcv.Count = 0 Then
                FS = FS & "p"
                EMail.MyRecipients = EmailBewerkingen.OntvangersEMailWeergaveList(EMail, EmailBewerkingen.EMailWeergave.Adres, True, False, False)
                If EMail.MyRecipients.Count > 0 Then
                    If EMail.MyRecipients()(0).ToString <> "" Then
                        ToSndDoRcv.Add(EMail.MyRecipients()(0).ToString)
                    End If
                End If
            End If

            ' Outgoing mail lists the joined recipients, and any other mail lists the sender.
            ' Semicolons become commas, and anything from the first "(" on is cut away.
            If EMail.MailStatus(False) = M2F_Mail.M2F_MailStatus.Outgoing Then
                FS = FS & "q"
                SndRecPart = SndRecPrefix & MyJoin(ToSndDoRcv, ",")
            Else
                SndRecPart = SndRecPrefix & EMail.MySender
            End If
            'Step 5h cleanup
            SndRecPart = SndRecPart.MyReplace(";", ",", CompareMethod.Binary)
            SndRecPart = FilterName(SndRecPart)
            If InStr(SndRecPart, "(") > 0 Then SndRecPart = Trim(Left(SndRecPart, InStr(SndRecPart, "(") - 1)).Trim

            SndRecPart = SignOpen & SndRecPart & SignClose

            ' Without an attachment marker, the leading space keeps the sender/recipient part
            ' apart from the title.
            If SubJectPart Like "" Then SndRecPart = " " & SndRecPart
            PrefixFileName.SndRecPart = SndRecPart

            ' The allowed name length is reduced so that path plus name stay within 240
            ' characters. For example, a 210-character path with a limit of 60 leaves 30. Values
            ' under 45 are logged.
            MaxLenAll = InteropForms.GetMaxLen()
            FileNameLenAll = Len(EMail.FilePath)
            If FileNameLenAll + MaxLenAll > 240 Then
                MaxLenAll = 240 - FileNameLenAll
            End If
            If MaxLenAll < 45 Then
                LogLog("LenAllowed = " & MaxLenAll & "!!", CLogger.LogCommandType.StandardLog_Command)
            End If
            'END STEP 5 add sender/recipient(s)

            'STEP 6 is not needed because it is part of the subject

            'STEP 7 cut of if max lenght is exceeded
            If CShort(Len(FileTitlePart) + Len(SubJectPart) + Len(SndRecPart) + Len(DateTimePart)) > MaxLenAll Then
                FS = FS & "r"
                HelpL = BasicFunctions.Min(Int(MaxLenAll / 3), Len(SndRecPart))

                Dim snd = EMail.MySender
                SndRecPart = SndRecPrefix & ShrinkIt(snd, ToSndDoRcv, (EMail.MailStatus(False) = M2F_Mail.M2F_MailStatus.Outgoing), HelpL)

                SndRecPart = Replace(SndRecPart, ";", ",")

                SndRecPart = FilterName(SndRecPart)

                SndRecPart = SignOpen & SndRecPart & SignClose

                If SubJectPart Like "" Then SndRecPart = " " & SndRecPart
                PrefixFileName.SndRecPart = SndRecPart
            End If

            FileNameLenAll = Len(FileTitlePart) + Len(SubJectPart) + Len(SndRecPart) + Len(DateTimePart)
            FS = FS & "s"
            ' Second remedy: the title gets whatever length remains. For example, a limit of 60
            ' with a 4-character marker, a 20-character sender part and a 16-character date leaves
            ' 20 characters of title. If nothing remains, the title is cut to 3 characters.
            If FileNameLenAll > MaxLenAll Then
                HelpL = MaxLenAll - (Len(SubJectPart) + Len(SndRecPart) + Len(DateTimePart))
                If HelpL > 0 Then
                    FileTitlePart = FileTitlePart.Substring(0, HelpL)
                Else
                    If Len(Trim(FileTitlePart)) > 3 Then
                        FileTitlePart = FileTitlePart.Substring(0, 3)
                    End If
                End If
                PrefixFileName.MsgSubjectPart = Trim(Trim(FileTitlePart) & SubJectPart)
                ' The reported length is the sum of the three stored parts plus 3.
                MaxAtt = Len(PrefixFileName.MsgSubjectPart) + Len(PrefixFileName.DateTimePart) + Len(PrefixFileName.SndRecPart) + 3
            End If

            ' The prefix is the before-date text, the date in PrefixDate format and the after-date
            ' text, each present only when configured, joined by single spaces; e.g. "IN <date>
            ' X". The date comes from EMail.MyDateTime.
            If Not LanReg.REG.PrefixEmailBeforeDate Like "" Then PrefixStr = LanReg.REG.PrefixEmailBeforeDate
            FS = FS & "t"
            If LanReg.REG.UsePrefix And Not LanReg.REG.PrefixDate Like "" Then
                FS = FS & "u"
                If PrefixStr Like "" Then
                    PrefixStr = EMail.MyDateTime.ToString(LanReg.REG.PrefixDate)
                Else
                    PrefixStr = Trim(PrefixStr) & " " & EMail.MyDateTime.ToString(LanReg.REG.PrefixDate)
                End If
            End If
            If Not LanReg.REG.PrefixEmailAfterDate Like "" Then
                FS = FS & "v"
                If PrefixStr Like "" Then
                    PrefixStr = LanReg.REG.PrefixEmailAfterDate
                Else
                    PrefixStr = Trim(PrefixStr) & " " & LanReg.REG.PrefixEmailAfterDate
                End If
            End If
            PrefixFileName.Prefix = Trim(PrefixStr)

            ' The extension is always the one for the MSG save option, whatever format is used
            ' later.
            PrefixFileName.Extension = GetExt(SaveAsOption.saoMSG)
            FS = FS & "w"
            Return PrefixFileName

        Catch ex As Exception
            LogError(ex, "ConstructFileNameParts (" & FS & ")")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' On any exception the unmodified original attachment name is returned, path included.
    ''' </summary>
    Private Function ConstructAttachmentName(ByRef Email As M2F_Mail, ByRef AttNumber As Int32, _
                                             ByVal SaveDate As Date, ByVal MaxAttLen As Integer) As String

        Dim FullName As String, OrigName As String = "", Extension As String, _
        ColonPos As Short, AttName As String

        Try

            ' Only the part after the last backslash is kept. Unusable characters and Chr(149) are
            ' then removed.
            OrigName = Email.MyAttachments(AttNumber).OriginalName

            ' remove path
            If InStrRev(OrigName, "\") > 0 Then
                FullName = GetFromWhereRev(OrigName, "\", False)
            Else
                FullName = OrigName
            End If

            ' remove signs that are unusable for filenames
            FullName = Trim(FilterFileASCII(FullName))
            FullName = FullName.Replace(Chr(149), "")

            ' find file extension
            ColonPos = InStrRev(FullName, ".")
            If ColonPos > 0 Then
                Extension = Trim(Mid(FullName, ColonPos))
                FullName = Trim(Left(FullName, ColonPos - 1))
            Else
                Extension = ""
            End If
            With Email
                ' With renaming switched off, only the cleaned original name is returned.
                If Not .Settings.RenameAttachments Then Return FullName & Extension

                Dim AttLen As Integer, MaxLenAll = InteropForms.GetMaxLen()
                ' With DateFirst set, the date comes before the sender part. Otherwise it follows
                ' inside the open/close signs, unless the prefix format already holds every
                ' date-time element.
                If .Settings.DateInFileName Then
                    If LanReg.REG.DateFirst Then
                        AttName = SaveDate.M2FDateFormat & " " & .FileName.SndRecPart
                    Else
                        If LanReg.REG.UsePrefix AndAlso AllDateTimeElementsUsed(LanReg.REG.PrefixDate) Then
                            AttName = .FileName.SndRecPart
                        Else
                            AttName = .FileName.SndRecPart & .Settings.SignOpen & SaveDate.M2FDateFormat & .Settings.SignClose
                        End If
                    End If
                Else
                    AttName = .FileName.SndRecPart
                End If
                ' If the date/sender text alone reaches the limit, the original name is dropped
                ' and a short "A" plus one-based number form is used. The first attachment gives
                ' "A1" between the signs, followed by the sender part or AttName and the
                ' extension.
                If Len(AttName) >= MaxLenAll Then
                    If LanReg.REG.DateFirst Then
                        Return GetAttPrefix(SaveDate) & SaveDate.M2FDateFormat & " " & .Settings.SignOpen & "A" & AttNumber + 1 & .Settings.SignClose _
                            & .FileName.SndRecPart & Extension
                    Else
                        Return GetAttPrefix(SaveDate) & .Settings.SignOpen & "A" & AttNumber + 1 & .Settings.SignClose _
                            & AttName & Extension
                    End If
                End If

                ' The base name is cut so that base name, one separating space and AttName fit
                ' within MaxLenAll.
                If (Len(AttName) + Len(FullName)) >= MaxLenAll Then
                    If MaxLenAll - Len(AttName) - 1 > 0 Then
                        FullName = Left(FullName, MaxLenAll - Len(AttName) - 1).Trim
                    End If
                End If

                ' MaxAttLen shortens the base name by the overrun. For example, with AttName 30,
                ' base name 25 and MaxAttLen 50, the total of 55 leaves Left(name, 20). If the
                ' overrun is larger than the name, Left throws and the name is kept unchanged.
                If MaxAttLen > 0 Then
                    AttLen = Len(AttName) + Len(FullName)
                    If AttLen >= MaxAttLen Then
                        Try
                            FullName = Left(FullName, FullName.Length - AttLen + MaxAttLen)
                        Catch ex As Exception
                        End Try
                    End If
                End If
                ' Final layout: with DateFirst, date, name and sender part; otherwise name, then
                ' the trimmed date/sender text. The attachment prefix is put in front of either.
                If LanReg.REG.DateFirst Then
                    AttName = SaveDate.M2FDateFormat & " " & FullName & " " & .FileName.SndRecPart & Extension
                Else
                    AttName = FullName & " " & Trim(AttName) & Extension
                End If
                AttName = GetAttPrefix(SaveDate) & AttName
            End With

            Return AttName

        Catch ex As Exception
            LogError(ex, "ConstructAttachmentName")
            Return OrigName
        End Try

    End Function

    ''' <summary>
    ''' Builds the same before-date / date / after-date combination as the mail prefix, but from the
    ''' attachment settings and SaveDate. A non-empty result ends with one space so it can be put
    ''' directly before the name, and an empty one stays empty.
    ''' </summary>
    Private Function GetAttPrefix(ByVal SaveDate As Date) As String

        Dim AttPref As String = ""
        If Not LanReg.REG.PrefixAttBeforeDate Like "" Then AttPref = LanReg.REG.PrefixAttBeforeDate
        If LanReg.REG.UsePrefix And Not LanReg.REG.PrefixDate Like "" Then
            If AttPref Like "" Then
                AttPref = SaveDate.ToString(LanReg.REG.PrefixDate)
            Else
                AttPref = Trim(AttPref) & " " & SaveDate.ToString(LanReg.REG.PrefixDate)
            End If
        End If
        If Not LanReg.REG.PrefixAttAfterDate Like "" Then
            If AttPref Like "" Then
                AttPref = LanReg.REG.PrefixAttAfterDate
            Else
                AttPref = Trim(AttPref) & " " & LanReg.REG.PrefixAttAfterDate
            End If
        End If

        If Not AttPref Like "" Then Return Trim(AttPref) & " " Else Return ""

    End Function

    ''' <summary>
    ''' Applies the same path stripping and character filtering as ConstructAttachmentName and
    ''' returns the text from the last dot on, e.g. ".pdf" for "C:\x\report.pdf", or "" when there
    ''' is no dot.
    ''' </summary>
    Private Function GetExtension(ByRef FullName As String) As String

        Dim Filenaam As String, Extension As String, ColonPos As Int16

        ' remove path
        If InStrRev(FullName, "\") > 0 Then
            Filenaam = GetFromWhereRev(FullName, "\", False)
        Else
            Filenaam = FullName
        End If

        ' remove signs that are unusable for filenames
        Filenaam = Trim(FilterFileASCII(Filenaam))

        ' find file extension
        ColonPos = InStrRev(Filenaam, ".")
        If ColonPos > 0 Then
            Extension = Trim(Mid(Filenaam, ColonPos))
        Else
            Extension = ""
        End If
        Return Extension

    End Function

    ''' <summary>
    ''' The SubjectFilter setting holds semicolon-separated Like patterns. The first pattern that
    ''' matches the start of the title, over the pattern's own length, is removed and the rest
    ''' trimmed. For example, the pattern "RE:" turns "RE: Offer" into "Offer". A title no longer
    ''' than the pattern is left untouched.
    ''' </summary>
    Private Function FilterSubject(ByRef OriginalTitle As String) As String

        Dim FilterList As String, _
        filter

        FilterList = LanReg.REG.GetAppValue("SubjectFilter", "")

        If FilterList Like "" Then
            Return OriginalTitle
        Else
            For Each filter In Split(FilterList, ";")
                If Not filter Like "" Then
                    Dim Filt As String = CStr(filter)
                    If Len(OriginalTitle) > Len(Filt) AndAlso Left(OriginalTitle, Len(Filt)) Like Filt Then
                        Return Trim(Mid(OriginalTitle, Len(Filt) + 1))
                    End If
                End If
            Next
            Return OriginalTitle
        End If

    End Function

    ''' <summary>
    ''' Returns True only when every character of OnlyDateTimeChars occurs somewhere in the format.
    ''' Errors are logged and give False.
    ''' </summary>
    Private Function AllDateTimeElementsUsed(ByVal CustomFormat As String) As Boolean
        Try
            Dim cd = Options.OnlyDateTimeChars
            For A = 0 To cd.Length - 1
                If Not CustomFormat.Contains(cd.Substring(A, 1)) Then Return False
            Next
            Return True
        Catch ex As Exception
            LogError(ex, "AllDateTimeElementsUsed")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Breaks reserved device names by replacing the dot after them with "_". Without a length,
    ''' "CLOCK$.txt" becomes "CLOCK$_txt", compared case-insensitively. With length 3, "con.txt"
    ''' becomes "con_txt", and the same applies to prn, aux and nul.
    ''' </summary>
    Private Function FixReservedWords(ByRef SubjectString As String, Optional ByRef ReservedWordsLength As Short = 0) As String

        Dim onrld = SubjectString, stel As String
        If ReservedWordsLength = 0 Then
            If Len(onrld) >= 7 AndAlso Left(LCase(onrld), 7) Like "clock$." Then
                stel = onrld
                onrld = Left(onrld, 6) & "_"
                If Len(stel) > 7 Then
                    onrld = onrld & Mid(stel, 8)
                End If
            End If
        Else

            If Len(onrld) >= ReservedWordsLength + 1 Then
                If Mid(onrld, ReservedWordsLength + 1, 1) Like "." Then
                    Select Case LCase(Left(onrld, ReservedWordsLength))
                        Case "con", "prn", "aux", "nul"
                            stel = onrld
                            onrld = Left(onrld, ReservedWordsLength) & "_"
                            If Len(stel) >= ReservedWordsLength + 2 Then
                                onrld = onrld & Mid(stel, ReservedWordsLength + 2)
                            End If
                    End Select
                End If
                ' With length 4, "com" or "lpt" followed by a digit and a dot is handled too, so
                ' "LPT1.doc" becomes "LPT1_doc". The length check at the top ensures at least five
                ' characters, so the fourth character exists.
                If ReservedWordsLength = 4 Then
                    Select Case LCase(Left(onrld, 3))
                        Case "com", "lpt"
                            If Asc(Mid(onrld, 4, 1)) >= 48 And Asc(Mid(onrld, 4, 1)) <= 57 AndAlso Len(onrld) >= 5 AndAlso Mid(onrld, 5, 1) Like "." Then
                                stel = onrld
                                onrld = Left(onrld, 4) & "_"
                                If Len(stel) >= 6 Then
                                    onrld = onrld & Mid(stel, 6)
                                End If
                            End If
                    End Select
                End If
            End If
        End If
        Return onrld

    End Function

End Module
