' Turns an M2F_Mail into the values used when saving it: attachment save and inline status,
' display strings for sender, recipients, attachments, urgency and body, a usable mail date, and
' file name data. CalcAttachmentList and CalcSingleAttachment first call EMail.FillAttachments or
' read EMail.MyAttachments, then ask FCBewaar.IsInlineAttachmentM2F_Item to classify each item
' against the body. The mail date from EMailDate feeds both attachment timestamps and
' GetMailIDFormat. Most functions log errors and return an empty or neutral value instead of
' throwing.
Imports System.Collections.Generic
Imports MailToFile365.PublicValues
Imports MailToFile365.ControleModule
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports M2FRoutines

Partial Module SaveProcedures

#Region "Calculate Filenames/Paths"

  ''' <summary>
  ''' Fills EMail.MyAttachments and classifies each entry as error, inline or real attachment, then
  ''' returns EMail.MyAttachments. Each list index l is paired with Redemption attachment l + 1,
  ''' because that collection is 1-based, so both must hold the same items in the same order. The
  ''' letters added to tr record the path taken and are written to the exit trace, for example
  ''' "adefgmnoq" for one real attachment. Any exception outside the loop gives an empty list.
  ''' </summary>
  Friend Function CalcAttachmentList(ByRef EMail As M2F_Mail, ByRef SaveAtt As Boolean, Optional ByRef Sending As Boolean = False) As List(Of M2F_Attachment)
    Dim tr As String = "a"

    Try
      LogMethodTrace("CalcAttachmentList", True)
      EMail.FillAttachments(False)
      Dim Attachments As List(Of M2F_Attachment) = EMail.MyAttachments

      ' With no Redemption attachments the filled list is returned as it is, with no inline
      ' classification and no status set.
      If EMail.oRDOMail.Attachments Is Nothing Then
        tr &= "b"
        Return Attachments
      End If

      If EMail.oRDOMail.Attachments.Count = 0 Then
        tr &= "c"
        Return Attachments

      End If

      tr &= "d"
      Dim InLineResult As M2F_Attachment.InLineResult = M2F_Attachment.InLineResult.ILError
      Dim HTMLbody As String = EMail.oRDOMail.HTMLBody
      Dim BodyFormat As Redemption.rdoBodyFormat = EMail.oRDOMail.BodyFormat
      Dim Attachment As M2F_Attachment = Nothing
      Dim MyAttachments As List(Of M2F_Attachment) = EMail.MyAttachments

      tr &= "e"
      For l As Integer = 0 To MyAttachments.Count - 1
        tr &= "f"
        Attachment = MyAttachments(l)

        ' A failure while classifying one attachment only marks that entry as an error, so the
        ' loop goes on with the rest.
        Try
          If Attachment.AttObject IsNot Nothing Then
            tr &= "g"
            InLineResult = FCBewaar.IsInlineAttachmentM2F_Item(Attachment.AttObject, BodyFormat, HTMLbody)
          Else
            tr &= "h"
            Dim aAttachment As Redemption.RDOAttachment = EMail.oRDOMail.Attachments.Item(l + 1)
            tr &= "i"
            InLineResult = FCBewaar.IsInlineAttachmentM2F_Item(aAttachment, BodyFormat, HTMLbody)
            LogValue("IsInLineResult", InLineResult.ToString)
          End If
        Catch ex As Exception
          tr += "J"
          InLineResult = M2F_Attachment.InLineResult.ILError
        End Try

        LogValue("IsInLineResult", InLineResult.ToString)
        ' Error and unknown results both end up as IOError with InlineStatus ILError, so callers
        ' only see three inline states.
        If InLineResult = M2F_Attachment.InLineResult.ILError Or InLineResult = M2F_Attachment.InLineResult.ILUnknown Then
          tr += "k"
          Attachment.Status = M2F_Attachment.AttachmentSaveIO.IOError
          Attachment.InlineStatus = M2F_Attachment.InLineResult.ILError
        ElseIf InLineResult = M2F_Attachment.InLineResult.ILIsInline Then
          tr += "l"
          Attachment.Status = M2F_Attachment.AttachmentSaveIO.IODont
          Attachment.InlineStatus = M2F_Attachment.InLineResult.ILIsInline
        ElseIf InLineResult = M2F_Attachment.InLineResult.ILIsAttachment Then
          tr += "m"
          ' Only real attachments get the mail date and a filename, and OriginalName keeps that
          ' filename even if Filename is changed later.
          Attachment.DateTime = EMailDate(EMail)
          If Attachment.AttObject IsNot Nothing Then
            tr += "n"
            Attachment.Filename = Attachment.AttObject.FileName
          End If
          Attachment.OriginalName = Attachment.Filename
          Attachment.Status = M2F_Attachment.AttachmentSaveIO.IOWant
          Attachment.InlineStatus = M2F_Attachment.InLineResult.ILIsAttachment
        End If


        tr += "o"
        ' Runs after classification, so with SaveAtt False every entry becomes IODont but its
        ' InlineStatus is still recorded for GetAttachmentsFormat.
        If Not SaveAtt Then
          tr += "p"
          Attachment.Status = M2F_Attachment.AttachmentSaveIO.IODont
        End If
        tr += "q"
        MyAttachments(l) = Attachment

      Next
      MyAttachments = Nothing

      Return EMail.MyAttachments

    Catch ex As Exception
      LogError(ex)
      Return New List(Of M2F_Attachment)()
    Finally
      LogMethodTrace("CalcAttachmentList (" & tr & ")", False)
    End Try
  End Function

  ''' <summary>
  ''' Classifies the single attachment at list index l, using Redemption attachment l + 1, and
  ''' returns that list entry. It maps the inline result the same way as CalcAttachmentList, except
  ''' that with Sending True a real attachment gets status IOError instead of IOWant. On an
  ''' exception it returns the entry with empty names and IOError.
  ''' </summary>
  Public Function CalcSingleAttachment(ByRef EMail As M2F_Mail, ByRef l As Integer, ByRef SaveAtt As Boolean, Optional ByRef Sending As Boolean = False, Optional ByRef ff As Short = 0) As M2F_Attachment
    Dim Attachment As New M2F_Attachment
    Try
      LogMethodTrace("CalcSingleAttachment", True)

      ' The early return happens only when EMail exists, has no Outlook item, report or meeting,
      ' and also has no Redemption mail. All other cases go on to the lookup below.
      If EMail Is Nothing OrElse EMail.OLItem Is Nothing And EMail.OLReport Is Nothing And EMail.OLMeeting Is Nothing Then
        If EMail IsNot Nothing AndAlso EMail.oRDOMail Is Nothing Then
          Attachment.Status = M2F_Attachment.AttachmentSaveIO.IOError
          Attachment.InlineStatus = M2F_Attachment.InLineResult.ILError

          Return Attachment
        End If
      End If

      Attachment.Filename = ""

      Dim tHTML As String = EMail.HTMLBody
      Dim tBodyFormat As OlBodyFormat = EMail.BodyFormat
      ' Replaces the fresh instance with the existing list entry, so the status changes below are
      ' made on that entry.
      Attachment = EMail.MyAttachments.Item(l)


      Dim InLineResult As M2F_Attachment.InLineResult = FCBewaar.IsInlineAttachmentM2F_Item(EMail.oRDOMail.Attachments.Item(l + 1), tBodyFormat, tHTML)

      LogValue("IsInLineResult", InLineResult.ToString)
      If InLineResult = M2F_Attachment.InLineResult.ILError Or InLineResult = M2F_Attachment.InLineResult.ILUnknown Then
        Attachment.Status = M2F_Attachment.AttachmentSaveIO.IOError
        Attachment.InlineStatus = M2F_Attachment.InLineResult.ILError
      ElseIf InLineResult = M2F_Attachment.InLineResult.ILIsInline Then
        Attachment.Status = M2F_Attachment.AttachmentSaveIO.IODont
        Attachment.InlineStatus = M2F_Attachment.InLineResult.ILIsInline
      ElseIf InLineResult = M2F_Attachment.InLineResult.ILIsAttachment Then
        Attachment.DateTime = EMailDate(EMail)
        Attachment.Filename = EMail.oRDOMail.Attachments.Item(l + 1).FileName
        Attachment.OriginalName = Attachment.Filename
        If Sending Then
          Attachment.Status = M2F_Attachment.AttachmentSaveIO.IOError
          Attachment.InlineStatus = M2F_Attachment.InLineResult.ILIsAttachment
        Else
          Attachment.Status = M2F_Attachment.AttachmentSaveIO.IOWant
          Attachment.InlineStatus = M2F_Attachment.InLineResult.ILIsAttachment
        End If
      End If

      ' SaveAtt False overrides every earlier status, including the IOError set while sending.
      If Not SaveAtt Then
        Attachment.Status = M2F_Attachment.AttachmentSaveIO.IODont
      End If

      LogValue("CalcSingleAttachment.Status", Attachment.Status.ToString)
      Return Attachment
    Catch ex As Exception
      LogError(ex)
      Attachment.Filename = ""
      Attachment.OriginalName = ""
      Attachment.Status = M2F_Attachment.AttachmentSaveIO.IOError
      Return Attachment
    Finally
      LogMethodTrace("CalcSingleAttachment", False)
    End Try

  End Function

#End Region

#Region "GetFormats"

  ''' <summary>
  ''' Returns the To line with each name expanded to "Name (address)" where a matching recipient is
  ''' found. A null mail or an error gives an empty string.
  ''' </summary>
  Public Function GetToFormat(ByRef M2FMail As M2F_Mail) As String
    Try
      If M2FMail Is Nothing Then Return ""
      Return AddRecipientAddress(M2FMail, M2FMail.MyTo())
    Catch ex As Exception
      LogError(ex, "GetToFormat")
      Return ""
    End Try
  End Function

  Public Function GetCCFormat(ByRef EMail As M2F_Mail) As String
    Try
      If EMail Is Nothing Then Return ""
      Return AddRecipientAddress(EMail, EMail.MyCC())
    Catch ex As Exception
      LogError(ex, "GetCCFormat")
      Return ""
    End Try
  End Function

  Public Function GetBCCFormat(ByRef EMail As M2F_Mail) As String
    Try
      If EMail Is Nothing Then Return ""
      Return AddRecipientAddress(EMail, EMail.MyBCC())
    Catch ex As Exception
      LogError(ex, "GetBCCFormat")
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Expands a ";"-separated name list into a ", "-separated list. Each part whose trimmed text
  ''' matches a recipient name, ignoring case, becomes JoinM2F(name, address). For example "A;B",
  ''' where only A matches a recipient, gives "A (address), B". Parts that do not match keep their
  ''' original text and spacing. Msg files and mails without a Redemption item skip the lookup. On
  ''' error the input is returned.
  ''' </summary>
  Private Function AddRecipientAddress(ByRef M2FMail As M2F_Mail, ByRef RecipientName As String) As String
    Try

      Dim FullAddress As String = ""

      If M2FMail Is Nothing Then Return RecipientName
      If RecipientName = "" Then Return ""

      ' A list such as "A;" splits into "A" and an empty part, which is kept, so the result ends
      ' with ", ".
      If InStr(RecipientName, ";") > 0 Then
        Dim aStr() As String = Split(RecipientName, ";")

        FullAddress = ""

        For ii As Short = LBound(aStr) To UBound(aStr)
          Dim PartAddress As String = aStr(ii)
          If Not M2FMail.IsMsgFile AndAlso M2FMail.oRDOMail IsNot Nothing Then
            With M2FMail.oRDOMail.Recipients
              Dim aCount As Short = .Count
              For jj As Short = 1 To aCount
                If StrComp(.Item(jj).Name, Trim(PartAddress), vbTextCompare) = 0 Then
                  PartAddress = JoinM2F(.Item(jj).Name, M2FMain.GetValidAddress(.Item(jj).Address))
                  Exit For
                End If
              Next
            End With
          End If
          FullAddress &= PartAddress & ", "
        Next
        ' Removes the trailing ", " added after the last part.
        FullAddress = Left(FullAddress, Len(FullAddress) - 2)
      Else
        FullAddress = RecipientName
        If Not M2FMail.IsMsgFile AndAlso M2FMail.oRDOMail IsNot Nothing Then
          With M2FMail.oRDOMail.Recipients
            Dim aCount As Short = .Count
            For jj As Short = 1 To aCount
              If StrComp(.Item(jj).Name, FullAddress, vbTextCompare) = 0 Then
                FullAddress = JoinM2F(.Item(jj).Name, M2FMain.GetValidAddress(.Item(jj).Address))
                Exit For
              End If
            Next
          End With
        End If


      End If

      Return FullAddress
    Catch ex As Exception
      LogError(ex, "AddRecipientAddress")
      Return RecipientName
    End Try
  End Function

  ''' <summary>
  ''' Appends " (address)" only when the address is not empty and differs from the name, ignoring
  ''' case. Otherwise it returns the name alone.
  ''' </summary>
  Function JoinM2F(ByRef Naam As String, ByRef EmailAdres As String) As String
    Try
      Dim tTo As String = Naam

      If StrComp(Naam, EmailAdres, vbTextCompare) <> 0 And EmailAdres <> "" Then
        tTo = tTo & " (" & EmailAdres & ")"
        tTo = tTo.Trim()
      End If

      Return tTo
    Catch ex As Exception
      LogError(ex, "JoinM2F")
      Return Naam
    End Try
  End Function


  ''' <summary>
  ''' Combines the sender name and address through CombineRecipient, then trims the trailing space
  ''' that form can leave.
  ''' </summary>
  Public Function GetFromFormat(ByRef M2FMail As M2F_Mail) As String
    Try
      Dim tFrom As String = GetSenderName(M2FMail)
      Dim tFromAddress As String = GetSenderAddress(M2FMail)
      GetFromFormat = Trim(CombineRecipient(tFrom, tFromAddress))
    Catch ex As Exception
      LogError(ex, "GetFromFormat")
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Joins the OriginalName of every non-inline attachment with ";", so entries marked as errors
  ''' are listed too. A separator is written only before a non-empty name once the result is
  ''' non-empty. For example "a.pdf", "" and "b.doc" give "a.pdf;b.doc". Null entries are skipped. A
  ''' null list raises, which is caught and returns "".
  ''' </summary>
  Public Function GetAttachmentsFormat(ByRef EMail As M2F_Mail) As String
    Try
      Dim tAttachments As String = ""

      If EMail.MyAttachments.Count = 0 Then Return ""

      For Each Attachment As M2F_Attachment In EMail.MyAttachments
        If Attachment IsNot Nothing AndAlso Attachment.InlineStatus <> M2F_Attachment.InLineResult.ILIsInline Then
          If Attachment.OriginalName <> "" AndAlso tAttachments <> "" Then tAttachments &= ";"
          tAttachments &= Attachment.OriginalName
        End If
      Next

      LogValue("GetAttachmentsFormat", tAttachments)

      Return tAttachments
    Catch ex As Exception
      LogError(ex, "GetAttachmentsFormat")
      Return ""
    End Try

  End Function

  ''' <summary>
  ''' Builds an identifier from the formatted mail date, a space and the From text.
  ''' </summary>
  Public Function GetMailIDFormat(ByRef EMail As M2F_Mail) As String
    Dim tMailID As String = M2FDateFormat(EMailDate(EMail)) & " " & GetFromFormat(EMail)
    GetMailIDFormat = tMailID
  End Function

  ''' <summary>
  ''' Maps high and low importance to text. Normal importance, or any failure to read it, gives an
  ''' empty string.
  ''' </summary>
  Public Function GetStatusFormat(ByRef EMail As M2F_Mail) As String
    Try
      Select Case EMail.Importance
        Case OlImportance.olImportanceHigh
          Return "High Urgency"
        Case OlImportance.olImportanceLow
          Return "Low Urgency"
        Case Else
          Return ""
      End Select
    Catch ex As Exception
      Return ""
    End Try

  End Function

  ''' <summary>
  ''' Uses MySenderName when it is set. When it is empty and isUitMail is True, it tries in turn the
  ''' current user's name, SentOnBehalfOfName, and the Redemption session's current user. Otherwise
  ''' it returns an empty string.
  ''' </summary>
  Private Function GetSenderName(ByRef EMail As M2F_Mail) As String
    Try
      Dim tSenderName As String = EMail.MySenderName

      If tSenderName = "" Then
        If isUitMail(EMail) Then
          tSenderName = GetSafeCurrentUser.Name

          If tSenderName = "" Then tSenderName = EMail.SentOnBehalfOfName

          If tSenderName = "" AndAlso EMail.oRDOMail IsNot Nothing Then
            tSenderName = EMail.oRDOMail.ReplyRecipients.Session.CurrentUser.Name
          End If
        End If
      End If

      Return tSenderName
    Catch ex As Exception
      LogError(ex, "GetSenderName [M2F_Mail]")
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Uses the same fallback chain as GetSenderName, but for addresses. The final IsValidEmailFormat
  ''' check applies to every path, so a fallback such as SentOnBehalfOfName is kept only if it looks
  ''' like an e-mail address.
  ''' </summary>
  Private Function GetSenderAddress(ByRef EMail As M2F_Mail) As String
    Dim tSenderAddress As String

    Try
      LogMethodTrace("GetSenderAddress", True)

      tSenderAddress = M2FMain.GetValidAddress(EMail.MySenderAddress)
      LogValue("EMail.MySenderAddress", tSenderAddress)
      If tSenderAddress = "" Then
        If isUitMail(EMail) Then
          tSenderAddress = GetSafeCurrentUser.Address
          LogValue("GetSafeCurrentUser.Address", tSenderAddress)
          If tSenderAddress = "" Then
            tSenderAddress = EMail.SentOnBehalfOfName
            LogValue("EMail.SentOnBehalfOfName", tSenderAddress)
          End If
          If tSenderAddress = "" AndAlso EMail.oRDOMail IsNot Nothing Then
            tSenderAddress = EMail.oRDOMail.ReplyRecipients.Session.CurrentUser.Address
            LogValue("EMail.oRDOMail.ReplyRecipients.Session.CurrentUser.Address", tSenderAddress)
          End If
          If Not M2FMain.IsValidEmailFormat(tSenderAddress) Then tSenderAddress = ""
        End If
      End If

      If Not M2FMain.IsValidEmailFormat(tSenderAddress) Then
        tSenderAddress = ""
      End If

      LogValue("Return Value", tSenderAddress)

      Return tSenderAddress
    Catch ex As Exception
      LogError(ex)
      Return ""
    Finally
      LogMethodTrace("GetSenderAddress", False)
    End Try
  End Function

  ''' <summary>
  ''' Like with an empty pattern matches only an empty string, so these tests are emptiness checks.
  ''' When both values are empty, Name is replaced with the localized undefined text, or with the
  ''' current user's address if that text is empty. Because Name is ByRef, the caller's variable
  ''' changes too. When both values are set and differ, the result is "Name (Address) " with a
  ''' trailing space.
  ''' </summary>
  Private Function CombineRecipient(ByRef Name As String, ByRef Address As String) As String
    If Name Like "" And Address Like "" Then
      If Name Like "" Then Name = LAN().ResString(Langid_Common.RS_String_Undefined)
      If Name Like "" Then Name = GetSafeCurrentUser.Address
      Return Name
    End If

    If Name Like "" Then Return Address
    If Address Like "" Then Return Name

    If Name Like Address Then
      Return Name
    Else
      Return Name & " (" & Address & ") "
    End If
  End Function

  ''' <summary>
  ''' Returns the plain body. When it is empty but an HTML body exists, the Redemption HTMLBody is
  ''' assigned to itself before the plain body is read again.
  ''' </summary>
  Public Function GetFullBody(EMail As M2F_Mail) As String
    Try
      Dim Body As String = ""

      If EMail.Body = "" Then
        If EMail.HTMLBody <> "" Then
          If EMail.oRDOMail IsNot Nothing Then EMail.oRDOMail.HTMLBody = EMail.oRDOMail.HTMLBody 'deze regel activeert het copieren van de MHTMLProps naar de HTMLBody
        End If
      End If
      Body = EMail.Body


      If Body <> "" Then
        Body = MyReplace(Body, Chr(39), Chr(39))
        Body = MyReplace(Body, Chr(34), Chr(34))
        Body = MyReplace(Body, Chr(42), Chr(42))

        ' Any Chr(18) characters in the body are replaced with an apostrophe, Chr(39).
        If InStr(Body, Chr(18)) > 0 Then
          Body = MyReplace(Body, Chr(18), Chr(39))
        End If
      End If

      Return Body
    Catch ex As Exception
      LogError(ex, "GetFullBody")
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Returns the HTML body, or the plain body when the HTML body is empty.
  ''' </summary>
  Public Function GetHTMLBody(EMail As M2F_Mail) As String
    Try
      LogMethodTrace("GetHTMLBody", True)
      Dim HTMLBody As String = ""
      If EMail.HTMLBody = "" Then
        HTMLBody = EMail.Body
      Else
        HTMLBody = EMail.HTMLBody
      End If

      Return HTMLBody
    Catch ex As Exception
      LogError(ex)
      Return ""
    Finally
      LogMethodTrace("GetHTMLBody", False)
    End Try
  End Function
#End Region

#Region "EMailProperties"

  ''' <summary>
  ''' Chooses the date used for names and IDs. It uses Now when the mail is being sent, has no
  ''' sender, or has one of the two listed SentOn values. It falls back to ReceivedOn when SentOn is
  ''' more than one calendar year ahead of the current year, for example SentOn in year Y+2 while
  ''' Now is in year Y. It uses Now again if ReceivedOn also has one of those two values. Otherwise
  ''' it uses SentOn. An exception returns the Now value taken on entry.
  ''' </summary>
  Public Function EMailDate(ByRef EMail As M2F_Mail) As DateTime
    Dim tDate As DateTime = Now()
    Try
      If EMail.ItemSending Or (EMail.MySender = "" And EMail.MySenderName = "") Then
        tDate = Now
      ElseIf EMail.SentOn = #1/1/0100 12:00:01 AM# Or EMail.SentOn = #1/1/4501# Then
        tDate = Now
      ElseIf DateDiff("yyyy", Now, EMail.SentOn) > 1 Then
        If EMail.ReceivedOn = #1/1/0100 12:00:01 AM# Or EMail.ReceivedOn = #1/1/4501# Then
          tDate = Now
        Else
          tDate = EMail.ReceivedOn
        End If
      Else
        tDate = EMail.SentOn
      End If

      Return tDate
    Catch ex As Exception
      LogError(ex, "EMailDate")
      Return tDate
    End Try
  End Function

  ''' <summary>
  ''' Gives the enum name as text for logging. Any value outside the four cases gets a fixed marker
  ''' string.
  ''' </summary>
  Private Function GetStatus(ByRef ST As M2F_Attachment.AttachmentSaveIO) As String

    Select Case ST
      Case M2F_Attachment.AttachmentSaveIO.IODont
        Return "IODont"
      Case M2F_Attachment.AttachmentSaveIO.IOWant
        Return "IOWant"
      Case M2F_Attachment.AttachmentSaveIO.IOSaved
        Return "IOSaved"
      Case M2F_Attachment.AttachmentSaveIO.IOError
        Return "IOerror"
      Case Else
        Return "KAN NIET!!!"
    End Select
  End Function

#End Region

#Region "Bestandsbewerkingen"
  ''' <summary>
  ''' Takes the name parts from ConstructFileNameParts, limited by Meta and MaxAtt, and sets the
  ''' extension for the chosen save format. An error gives an empty FileName_Data.
  ''' </summary>
  Private Function ConstructFileName(ByRef EMail As M2F_Mail, ByRef FileType As SaveAsOption, ByVal Meta As mcInterface.FCMeta, ByRef MaxAtt As Integer) As M2F_Mail.FileName_Data
    Try

      Dim FileNameData As New M2F_Mail.FileName_Data
      FileNameData = ConstructFileNameParts(EMail, Meta, MaxAtt)

      FileNameData.Extension = GetExt(FileType)

      Return FileNameData
    Catch ex As Exception
      LogError(ex, "ConstructFileName")
      Return New M2F_Mail.FileName_Data()
    End Try
  End Function

#End Region
End Module
