' Converts between the mail-saving objects and flat text: booleans to integers, dates to
' fixed-pattern strings, attachments and whole save records to delimited strings and back, and
' reference text to post-book info structures. SaveInformation2Str writes a record of 22 fields,
' and Str2SaveInformation and Str2SaveInformationM2FMail read it back by position, passing each
' embedded attachment string to StrToAttachIO or StrToAttachIOM2FItem, the readers of
' AttachIOToStr's output. Each nesting level is joined with its own separator, and the readers
' split on the same ones. Many of the functions catch errors, log them through LogError and return
' an empty or default value.
Option Explicit On


Friend Module Conversions

    ''' <summary>
    ''' Both patterns put dots between hours, minutes and seconds, so the text holds no colon; the
    ''' year-first one also sorts chronologically as plain text.
    ''' </summary>
    Friend Const cM2FDateFormatDayFirst As String = "dd-MM-yyyy HH.mm.ss"
    Friend Const cM2FDateFormatYearFirst As String = "yyyy-MM-dd HH.mm.ss"

    ' Steeds proberen om direct een teken te gebruiken, daarna control characters, daarna ipv "
    ' Ook altijd steeds 1 verschillend teken geven: *-&^%:$#@!?~;><+=?
    ' daarna ophogen door verschillende tekens te gebruiken "--" "-=" "=-" "-%" ...

    Public Function BoolToInt(ByRef b As Boolean) As Integer
        ' True gives 1 and False gives 0; the parameter is ByRef but is only read.
        If b = True Then
            BoolToInt = 1
        Else
            BoolToInt = 0
        End If
    End Function

    ''' <summary>
    ''' Any nonzero value, negatives included, gives True; only 0 gives False.
    ''' </summary>
    Public Function IntToBool(ByRef l As Integer) As Boolean
        IntToBool = CBool(l <> 0)
    End Function

    ''' <summary>
    ''' Returns Integer, the same result as BoolToInt: 1 for True, 0 for False.
    ''' </summary>
    Public Function BoolToLong(ByRef b As Boolean) As Integer
        If b = True Then
            BoolToLong = CInt(1)
        Else
            BoolToLong = CInt(0)
        End If
    End Function

    ''' <summary>
    ''' Same rule as IntToBool: any nonzero value is True.
    ''' </summary>
    Public Function LongToBool(ByRef l As Integer) As Boolean
        LongToBool = CBool(l <> 0)
    End Function


    ''' <summary>
    ''' Extension on Date. On a formatting error the failure is logged and the default ToString is
    ''' returned, which follows the current culture rather than either fixed pattern.
    ''' </summary>
    <Runtime.CompilerServices.Extension()> Friend Function M2FDateFormat(ByVal d As Date, Optional ByVal DayFirst As Boolean = False) As String

        Try
            If DayFirst Then
                M2FDateFormat = d.ToString(cM2FDateFormatDayFirst)
            Else
                M2FDateFormat = d.ToString(cM2FDateFormatYearFirst)
            End If

        Catch ex As Exception
            LogError(ex, "M2FDate")
            M2FDateFormat = d.ToString
        End Try

    End Function

#Region " IO To String "

    ''' <summary>
    ''' Writes seven fields in the fixed order Status, Filename, FullName, OriginalName, DateTime,
    ''' RenameToZip, InlineStatus, joined by "?". The readers take them back by position, so no
    ''' field may itself contain "?". The date goes through CStr and so follows the current culture.
    ''' </summary>
    Private Function AttachIOToStr(ByRef Attach As M2F_Attachment) As String

        Try
            Dim tmpStr As String
            tmpStr = CStr(Attach.Status) & "?" & Attach.Filename & "?" & Attach.FullName & "?" & Attach.OriginalName
            tmpStr = tmpStr & "?" & CStr(Attach.DateTime) & "?" & Attach.RenameToZip & "?" & CStr(Attach.InlineStatus)
            Return tmpStr
        Catch ex As Exception
            ' An empty string is what the readers treat as no attachment.
            LogError(ex, "AttachIOToStr")
            Return ""
        End Try

    End Function

    Private Function StrToAttachIO(ByRef Info As String) As M2F_Mail.AttIO

        Try
            ' An empty string yields Nothing before any splitting.
            If Info Like "" Then Return Nothing

            Dim RetVal As M2F_Mail.AttIO, TmpArr() As String, ReturnArr(6) As String, Index As Short
            TmpArr = Split(Info, "?")
            ' ReturnArr has one slot per written field, so a string with fewer fields leaves the
            ' later slots Nothing instead of indexing past the end of TmpArr.
            For Index = 0 To min(6, UBound(TmpArr))
                ReturnArr(Index) = TmpArr(Index)
            Next Index
            RetVal.Status = CShort(ReturnArr(0))
            RetVal.filename = ReturnArr(1)
            RetVal.FullName = ReturnArr(2)
            RetVal.OriginalName = ReturnArr(3)
            ' In Visual Basic a Nothing string compares equal to "", so a missing or empty date
            ' leaves DateTime unset.
            If ReturnArr(4) <> "" Then RetVal.DateTime = ReturnArr(4)
            RetVal.RenameToZip = ReturnArr(5)
            RetVal.InlineStatus = CShort(ReturnArr(6))
            Return RetVal
        Catch ex As Exception
            LogError(ex, "StrToAttachIO")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same layout as StrToAttachIO, but builds an M2F_Attachment and converts the date with CDate.
    ''' RetVal is created before the Try, so a parse error returns the partly filled object rather
    ''' than Nothing; only an empty input returns Nothing.
    ''' </summary>
    Private Function StrToAttachIOM2FItem(ByRef Info As String) As M2F_Attachment
        Dim RetVal As New M2F_Attachment
        Try
            If Info Like "" Then Return Nothing

            Dim TmpArr() As String, ReturnArr(6) As String, Index As Short
            TmpArr = Split(Info, "?")
            For Index = 0 To min(6, UBound(TmpArr))
                ReturnArr(Index) = TmpArr(Index)
            Next Index
            With RetVal
                .Status = CShort(ReturnArr(0))
                .Filename = ReturnArr(1)
                .FullName = ReturnArr(2)
                .OriginalName = ReturnArr(3)
                If Not ReturnArr(4) Like "" Then .DateTime = CDate(ReturnArr(4))
                .RenameToZip = ReturnArr(5)
                .InlineStatus = CShort(ReturnArr(6))
            End With
            Return RetVal
        Catch ex As Exception
            LogError(ex, "StrToAttachIOM2FItem")
            Return RetVal
        End Try

    End Function

    ' SCHEMA: "VVR1234A"
    ' VV = Voorloop Referentie
    ' R1234 = Referentie
    ' A = achterreferentie (Ja/Nee)
    Public Function TPBIToStr(ByRef tpbi As M2F_Mail.TypPostBoekInfo) As String
        Try
            ' Plain concatenation; with an empty prefix and an empty AchterRef the result is just
            ' the Referentie, which StrToTPBI_M2F reads back unchanged when GebruikAchterRef is
            ' off.
            Return tpbi.VoorloopRef & tpbi.Referentie & tpbi.AchterRef
        Catch ex As Exception
            ' Errors here give an empty string without logging.
            Return ""
        End Try
    End Function

    Public Function StrToTPBI_M2F(ByRef Info As String) As M2F_Mail.TypPostBoekInfo

        Try
            Dim RetVal As M2F_Mail.TypPostBoekInfo
            RetVal = Nothing
            ' Empty input returns Nothing before any parsing.
            If Info Like "" Then Return Nothing

            ' The prefix runs up to and including the first dot. This matches a year prefix that
            ' keeps its dot, as DBRefToTPBIm2f produces. Without a dot there is no prefix.
            Dim ix As Integer = InStr(Info, ".")
            RetVal.VoorloopRef = Left$(Info, ix)
            ' Unlike DBRefToTPBIm2f, GebruikJaar is not checked: the prefix is taken whenever a
            ' dot is present, and with GebruikAchterRef the final character is split off whatever
            ' it is.
            If REG.GebruikAchterRef Then
                ' Example with GebruikAchterRef: "24.1234u" gives VoorloopRef "24.", Referentie
                ' "1234" and AchterRef "u". When nothing follows the prefix the length goes
                ' negative, Mid$ throws, and Nothing is returned.
                RetVal.Referentie = Mid$(Info, ix + 1, Len(Info) - ix - 1)
                RetVal.AchterRef = Right$(Info, 1)
            Else
                RetVal.Referentie = Mid$(Info, ix + 1)
                RetVal.AchterRef = ""
            End If

            Return RetVal
        Catch ex As Exception
            LogError(ex, "StrToTPBI")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Has no Try, so exceptions reach the caller. Example: "24.1234" with Outgoing True and both
    ''' settings on gives VoorloopRef "24.", Referentie "1234" and AchterRef "u"; with GebruikJaar
    ''' off the prefix is dropped and Referentie is still "1234".
    ''' </summary>
    Public Function DBRefToTPBIm2f(ByRef DBRef As String, ByRef Outgoing As Boolean) As M2F_Mail.TypPostBoekInfo

        Dim RetVal As M2F_Mail.TypPostBoekInfo, ix As Short, VoorloopRef As String, Reference As String
        RetVal = Nothing
        If DBRef Like "" Then
            Return Nothing
        Else
            ' The prefix keeps its dot, so TPBIToStr can rebuild the reference by simple
            ' concatenation.
            ix = InStr(DBRef, ".")
            If ix = 0 Then VoorloopRef = "" : Reference = DBRef _
            Else VoorloopRef = Left$(DBRef, ix) : Reference = Mid$(DBRef, ix + 1)

            If LanReg.REG.GebruikJaar Then RetVal.VoorloopRef = VoorloopRef Else RetVal.VoorloopRef = ""
            RetVal.Referentie = Reference
            If LanReg.REG.GebruikAchterRef Then
                ' The suffix comes from the Outgoing flag, not from DBRef: "u" for outgoing, "i"
                ' otherwise.
                If Outgoing Then RetVal.AchterRef = "u" Else RetVal.AchterRef = "i"
            Else
                RetVal.AchterRef = ""
            End If
            Return RetVal
        End If

    End Function

#End Region

    ''' <summary>
    ''' DateDiff counts Time2 minus Time1 in hours, so the order matters. Example: Time2 two hours
    ''' after Time1 gives 2 and True, five hours after gives 5 and False, five hours before gives -5
    ''' and also True.
    ''' </summary>
    Public Function CompareTimes(ByRef Time1 As Date, ByRef Time2 As Date) As Boolean

        Try
            Return (DateDiff(DateInterval.Hour, Time1, Time2) < 3)

        Catch ex As Exception
            LogError(ex, "CompareTimes")
            LogValue("Time1.ToString", Time1.ToString)
            LogValue("Time2.ToString", Time2.ToString)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Steps records how far the comparison got and reaches the log only through the outer handler;
    ''' a failed parse returns False from an inner handler without logging. Time1 and Time2 start at
    ''' Now so the log always has values to show.
    ''' </summary>
    Public Function CompareTimes(Time1String As String, Time2String As String) As Boolean

        Dim Time1 As Date = Now, Time2 As Date = Now, Steps As String = "a"

        Try
            If Time1String = Time2String Then Steps &= "b" : Return True
            ' Treats "-", "/" and ":" as equal to ".", so "12-34" and "12.34" match without any
            ' parsing.
            If Time1String.Replace("-", ".").Replace("/", ".").Replace(":", ".") = Time2String.Replace("-", ".").Replace("/", ".").Replace(":", ".") Then Steps &= "c" : Return True

            Try
                Time1 = CDate(Time1String)
                Steps &= "d"
            Catch ex As Exception
                Steps &= "E" : Return False
            End Try

            Try
                Time2 = CDate(Time2String)
                Steps &= "f"
            Catch ex As Exception
                Steps &= "G" : Return False
            End Try

            Steps &= "h"
            ' Both strings were parsed with CDate under the current culture, so the three-hour
            ' rule of the Date overload decides.
            Return CompareTimes(Time1, Time2)

        Catch ex As Exception
            LogError(ex, "CompareTimes (string) (" & Steps & ")")
            LogValue("Time1.ToString", Time1.ToString)
            LogValue("Time2.ToString", Time2.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Builds label/pattern pairs, each part ended by a null character, plus one more null closing
    ''' the list. Example: description "PDF" with extension "pdf" gives " PDF (*.pdf)", NUL,
    ''' "*.pdf", NUL, NUL. An empty array yields a single null character.
    ''' </summary>
    Public Function FileFilterToStr(ByRef Filter_Renamed() As PublicValues.FileFilter) As String

        Dim FileFilterText As String = "", Index As Integer
        For Index = LBound(Filter_Renamed) To UBound(Filter_Renamed)
            FileFilterText &= " " & Filter_Renamed(Index).description & " (*." & Filter_Renamed(Index).Extension & ")" & vbNullChar & "*." & Filter_Renamed(Index).Extension & vbNullChar
        Next Index
        FileFilterText &= vbNullChar
        Return FileFilterText

    End Function
    ''' <summary>
    ''' Writes 22 fields joined by "#$%^" in the positions both readers expect; nested values use
    ''' "%&amp;*~" for the five file-name parts, ";" for the two save flags, "~%~" for attachments
    ''' and "@*&amp;%" for recipients. Returns Nothing on failure.
    ''' </summary>
    Public Function SaveInformation2Str(ByRef EMail As M2F_Mail) As String

        Try
            Dim SaveIOParams(1) As String, AttIO() As String = Nothing, ItmRef(4) As Object, DetailsInfo(21) As String

            SaveIOParams(0) = EMail.SaveAsMsgMail.ToString
            SaveIOParams(1) = EMail.SaveAttsMail.ToString
            If EMail.MyAttachments.Count > 0 Then
                Try

                    ' Walks backwards so RemoveAt does not shift entries that are still to be
                    ' checked.
                    For Index As Integer = EMail.MyAttachments.Count - 1 To 0 Step -1
                        If EMail.MyAttachments(Index) Is Nothing Then
                            LogError("MyAttachment.Item(" & Index.ToString & ") Is Nothing and will be removed!", -523)
                            EMail.MyAttachments.RemoveAt(Index)
                        End If
                    Next Index
                Catch ex As Exception
                    LogError(ex, "Check MyAttachments")
                End Try
                ' AttIO stays Nothing when there are no attachments; otherwise it gets one slot
                ' per remaining attachment.
                ReDim AttIO(EMail.MyAttachments.Count - 1)

                For IX As Integer = 1 To EMail.MyAttachments.Count
                    AttIO(IX - 1) = AttachIOToStr(EMail.MyAttachments(IX - 1))
                Next
            End If
            ItmRef(0) = EMail.FileName.MsgSubjectPart
            ItmRef(1) = EMail.FileName.SndRecPart
            ItmRef(2) = EMail.FileName.DateTimePart
            ItmRef(3) = EMail.FileName.Extension
            ItmRef(4) = EMail.FileName.Prefix
            DetailsInfo(0) = EMail.FilePath
            DetailsInfo(1) = Join(ItmRef, "%&*~")
            DetailsInfo(2) = EMail.AttMailPath
            DetailsInfo(3) = EMail.AttParentPath
            DetailsInfo(4) = EMail.NewName
            DetailsInfo(5) = CStr(EMail.RemoveFromOL)
            DetailsInfo(6) = CStr(EMail.MyDateTime)
            DetailsInfo(7) = CStr(EMail.ItemSending)
            DetailsInfo(8) = CStr(EMail.NewMail)
            DetailsInfo(9) = Join(SaveIOParams, ";")
            DetailsInfo(10) = Join(AttIO, "~%~")
            DetailsInfo(11) = EMail.FileTitle
            LogValue(".Data.Sender", EMail.MySender)
            DetailsInfo(12) = EMail.MySender
            DetailsInfo(13) = JoinList(EMail.MyRecipients(False), "@*&%")
            DetailsInfo(14) = EMail.FileRef
            ' Only whether the status is Outgoing is stored; both readers map False back to
            ' Incoming or to Outgoing False.
            DetailsInfo(15) = (EMail.MailStatus = M2F_Mail.M2F_MailStatus.Outgoing).ToString
            DetailsInfo(16) = EMail.FolderID
            DetailsInfo(17) = EMail.MailStoreID
            ' Always written as False; Str2SaveInformation reads it as ProblemMail and
            ' Str2SaveInformationM2FMail skips it.
            DetailsInfo(18) = CStr(False)
            DetailsInfo(19) = EMail.ProjectDir
            DetailsInfo(20) = CStr(EMail.PrintMail)
            DetailsInfo(21) = CStr(EMail.SaveMailAtts)

            Return Join(DetailsInfo, "#$%^")
        Catch ex As Exception
            LogError(ex, "SaveInformation2Str")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' To be removed when the system is build to create M2F_Mail() item from cursor
    ''' </summary>
    ''' <param name="Data"></param>
    ''' <returns></returns>
    Public Function Str2SaveInformation(ByRef Data As String) As M2F_Mail.SaveInformation

        ' On any error, including a record with fewer than 22 fields, the handler returns RetVal
        ' as filled so far rather than Nothing.
        Dim RetVal As M2F_Mail.SaveInformation
        RetVal = Nothing
        Try
            Dim MainArr() As String = Split(Data, "#$%^")
            Dim SaveOptionsArr() As String = Split(MainArr(9), ";")
            Dim AttIOArr() As String = Split(MainArr(10), "~%~")
            Dim metaData() As String = Split(MainArr(1), "%&*~")
            ' Seven option slots are reserved though the writer stores two; unused slots keep
            ' their default.
            ReDim RetVal.SaveAsOptions(6)
            ' One slot per attachment part; an empty field splits into a single empty part, which
            ' StrToAttachIO turns into Nothing.
            ReDim RetVal.AttachmentIO(UBound(AttIOArr) - LBound(AttIOArr))

            RetVal.Data.FilePath = MainArr(0)
            RetVal.Data.FileName.MsgSubjectPart = metaData(0)
            RetVal.Data.FileName.SndRecPart = metaData(1)
            RetVal.Data.FileName.DateTimePart = metaData(2)
            RetVal.Data.FileName.Extension = metaData(3)
            RetVal.Data.FileName.Prefix = metaData(4)
            RetVal.Data.SI_AttMailPath = MainArr(2)
            RetVal.Data.SI_AttParentPath = MainArr(3)
            RetVal.Data.NewName = MainArr(4)
            RetVal.Data.RemoveFromOL = CBool(MainArr(5))
            If IsDate(MainArr(6)) Then RetVal.Data.SI_DateTime = CDate(MainArr(6))
            RetVal.ItemSending = CBool(MainArr(7))
            RetVal.NewMail = CBool(MainArr(8))
            ' Each option may be numeric text, taken as is, or boolean text such as "True", turned
            ' into 1 or 0; the writer's Boolean.ToString values take the second path.
            For Index As Integer = 0 To min(6, UBound(SaveOptionsArr))
                If IsNumeric(SaveOptionsArr(Index - LBound(SaveOptionsArr))) Then
                    RetVal.SaveAsOptions(Index) = CInt(SaveOptionsArr(Index - LBound(SaveOptionsArr)))
                Else
                    RetVal.SaveAsOptions(Index) = BoolToInt(CBool(SaveOptionsArr(Index - LBound(SaveOptionsArr))))
                End If
            Next

            For Index As Integer = LBound(RetVal.AttachmentIO) To UBound(RetVal.AttachmentIO)
                RetVal.AttachmentIO(Index) = StrToAttachIO(AttIOArr(Index))
            Next
            RetVal.Data.FileTitle = MainArr(11)
            RetVal.Data.Sender = MainArr(12)
            RetVal.Data.Receivers = Split(MainArr(13), "@*&%")
            RetVal.Data.FileRef = MainArr(14)
            RetVal.Data.Outgoing = CBool(MainArr(15))
            RetVal.Data.FolderID = MainArr(16)
            RetVal.Data.MailStoreID = MainArr(17)
            RetVal.ProblemMail = CBool(MainArr(18))
            RetVal.ProjectFolder = MainArr(19)
            RetVal.Data.PrintIt = CBool(MainArr(20))
            RetVal.SaveMailAtts = CBool(MainArr(21))
            If UBound(MainArr) > 21 Then
                If UBound(MainArr) = 28 Then
                    StrComp(MainArr(22), CStr(True), CompareMethod.Text)
                End If
            End If

            Return RetVal
        Catch ex As Exception
            LogError(ex, "Str2SaveInformation")
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' Unlike Str2SaveInformation it returns Nothing on any error, reads only the first two save
    ''' flags, skips empty attachment and recipient parts, and ignores field 18.
    ''' </summary>
    Public Function Str2SaveInformationM2FMail(ByRef Data As String) As M2F_Mail

        Try
            Dim fn As New M2F_Mail.FileName_Data
            Dim RetVal As New M2F_Mail

            Dim MainArr() As String = Split(Data, "#$%^")
            Dim metaData() As String = Split(MainArr(1), "%&*~")
            Dim SaveOptionsArr() As String = Split(MainArr(9), ";")
            Dim AttIOArr() As String = Split(MainArr(10), "~%~")


            fn.MsgSubjectPart = metaData(0)
            fn.SndRecPart = metaData(1)
            fn.DateTimePart = metaData(2)
            fn.Extension = metaData(3)
            fn.Prefix = metaData(4)

            With RetVal
                .FilePath = MainArr(0)
                .FileName = fn
                .AttMailPath = MainArr(2)
                .AttParentPath = MainArr(3)
                .NewName = MainArr(4)
                .RemoveFromOL = CBool(MainArr(5))
                If IsDate(MainArr(6)) Then .MyDateTime = CDate(MainArr(6))
                .ItemSending = CBool(MainArr(7))
                .NewMail = CBool(MainArr(8))
                .SaveAsMsgMail = CBool(SaveOptionsArr(0))
                .SaveAttsMail = CBool(SaveOptionsArr(1))

                For Index As Integer = LBound(AttIOArr) To UBound(AttIOArr)
                    ' Skipping empty parts means a mail saved without attachments gets no
                    ' placeholder entry.
                    If AttIOArr(Index) <> "" Then .MyAttachments.Add(StrToAttachIOM2FItem(AttIOArr(Index)))
                Next
                .FileTitle = MainArr(11)
                .MySender = MainArr(12)
                For Each Str As String In Split(MainArr(13), "@*&%")
                    If Str <> "" Then .AddRecipients(Str)
                Next
                .FileRef = MainArr(14)
                ' Field 15 holds the outgoing flag; False maps to Incoming.
                If CBool(MainArr(15)) Then
                    .SetMailStatus = M2F_Mail.M2F_MailStatus.Outgoing
                Else
                    .SetMailStatus = M2F_Mail.M2F_MailStatus.Incoming
                End If
                .FolderID = MainArr(16)
                .MailStoreID = MainArr(17)
                .ProjectDir = MainArr(19)
                .PrintMail = CBool(MainArr(20))
                .SaveMailAtts = CBool(MainArr(21))

            End With

            Return RetVal
        Catch ex As Exception
            LogError(ex, "Str2SaveInformation [M2F_Mail]")
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Appends the separator after every item, then cuts the last one off. Example: {"a","b"} with
    ''' "@*&amp;%" gives "a@*&amp;%b"; an empty list gives "".
    ''' </summary>
    Private Function JoinList(ByVal AList As List(Of String), Separator As String) As String

        Try
            Dim RetStr As String = ""
            For Each s As String In AList
                RetStr &= s & Separator
            Next
            ' A list holding one empty string gives "@*&%" here and "" after the cut.
            If RetStr <> "" Then RetStr = RetStr.Substring(0, RetStr.Length - Separator.Length)
            Return RetStr
        Catch ex As Exception
            LogError(ex, "JoinList")
            Return ""
        End Try

    End Function

End Module
