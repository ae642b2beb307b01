' Works out who an Outlook mail is addressed to or from, and remembers which folder each address
' or domain was filed to. It also keeps a list of MAPI folder names mapped to paths, decides
' whether a mail stays within the configured company domains, and migrates older settings values
' once. GetPrevious and VoorstelDomein build one ";"-separated addressee string: they try
' GeadresseerdeAdressen first, then Geadresseerde by address, then by name, then MyTo. They then
' look each entry up in a stored list. The recipient renderers (OntvangersEMailWeergave, its List
' variant, the OntvangerWeergave overloads and AddressEntryWeergave) share fallback chains from
' recipient to address entry to raw address. Shared state lives in settings strings: "EmailFolder"
' holds "address*folder" entries joined by "|", REG.MAPIFolder holds "name*:*path" entries joined
' by "*|*", and the Dir1/Dir2 connection strings hold concatenated "@domain;subdir" entries.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Office.Core
Imports System.Text.RegularExpressions
Imports IntExt.Functions
Imports Microsoft.Office.Interop

Module EmailBewerkingen
	''' <summary>
	''' AD separates entries in an addressee string, and DS marks where the domain part of an
	''' address starts.
	''' </summary>
	Private Const AD As String = ";"
	Private Const DS As String = "@"
	''' <summary>
	''' Standard MAPI property tags, read through the Redemption AddressEntry indexer: address type
	''' ("EX" for Exchange) and SMTP address.
	''' </summary>
	Private Const PR_ADDRTYPE As Integer = &H3002001E
	Private Const PR_SMTP_ADDRESS As Integer = &H39FE001E

	Const NFDelimiter As String = "*|*"
	Const NFSeparator As String = "*:*"

	''' <summary>
	''' MAPIDelimiter separates entries in REG.MAPIFolder, and MAPISeparator splits each entry into
	''' folder name and path.
	''' </summary>
	Const MAPIDelimiter As String = "*|*"
	Const MAPISeparator As String = "*:*"

	''' <summary>
	''' Separators of the "EmailFolder" list: "|" between entries, and "*" between the address and
	''' its folder inside an entry.
	''' </summary>
	Friend Const SepExternal As String = "|"
	Friend Const SepInternal As String = "*"

	Private Const m_SepExt As String = "|"
	Private Const m_SepInt As String = "*"

	''' <summary>
	''' Chooses which part of a recipient the renderers return; Beide combines name and address
	''' through JoinM2F.
	''' </summary>
	Public Enum EMailWeergave
		Adres = 1
		Naam = 2
		Beide = 3
	End Enum

	''' <summary>
	''' Result of AdresMode: Exchange when the entry's address type is "EX", IMO for any other type,
	''' and Unknown when the property read throws.
	''' </summary>
	Public Enum OutlookMode
		Unknown = 0
		IMO = 1
		Exchange = 2
	End Enum

	Public Enum Shrink
		NoShrink = 0
		ShrinkAt = 1
		ShrinkSpace = 2
		ShrinkAdresses = 3
		ShrinkToTen = 4
	End Enum

	''' <summary>
	''' Returns False without saving when pDontSave is set, and treats mails loaded from a .msg file
	''' as already saved. Otherwise it passes the wrapped Outlook object to the matching Save*Item
	''' routine. Object types not listed in the Select fall through and still return True. On an
	''' exception it logs, optionally shows a message box, and returns False.
	''' </summary>
	Friend Function EMailSave(ByRef EMail As M2F_Mail,
													Optional ByRef MeldingAan As Boolean = True,
													Optional ByRef SetRead As Boolean = False) As Boolean
		Try
			If pDontSave Then
				Logger.ErrorR("EmailSave niet uitgevoerd want pDontSave=True!", 0)
				Return False
			End If

			If EMail.IsMsgFile Then Return True

			If SetRead Then EMail.IsRead()

			LogLog("> Saving M2F_Mail if not saved.")
			Select Case EMail.M2F_ObjectType
				Case M2F_Mail.ObjectType.OutlookEmail
					SaveMailItem(EMail, "z")
				Case M2F_Mail.ObjectType.OutlookMeeting
					SaveMeetingItem(EMail.OLMeeting, "z")
				Case M2F_Mail.ObjectType.OutlookReport
					SaveReportItem(EMail.OLReport, "z")
			End Select

			Return True
		Catch ex As Exception
			LogError(ex, "EMailSave [M2F_Mail]")
			If MeldingAan Then MsgBox(LAN().ResString(12, ILang.ResStringType.RSMsgBoxes), MsgBoxStyle.Information)
			Return False
		End Try
	End Function

	''' <summary>
	''' Saves only if pAlwaysSaveMailItem, ForceSave or pAlwaysSaveOverride is set. A skipped save
	''' still returns True, so False means only that the save threw.
	''' </summary>
	Friend Function EMailSave(ByRef OLMail As Outlook.MailItem, Optional ByVal ForceSave As Boolean = False) As Boolean
		Try
			If Not pAlwaysSaveMailItem And Not ForceSave AndAlso Not pAlwaysSaveOverride Then
				LogLog("> NOT Saving Outlook MailItem!")
				Return True
			End If

			LogLog("> Saving Outlook MailItem")
			SaveMailItem(OLMail, "z")

			Return True
		Catch ex As Exception
			LogError(ex, "EMailSave [MailItem]")
			Return False
		End Try
	End Function

	''' <summary>
	''' Creates the current-user COM object by its ProgID; if the class is not registered,
	''' CreateObject throws to the caller. GetOutmailSender uses it as a fallback source for the
	''' sender address.
	''' </summary>
	Function GetSafeCurrentUser() As Redemption.SafeCurrentUser
		Dim SCU = CType(CreateObject("M2f_Rdm.SafeCurrentUser", ""), Redemption.SafeCurrentUser)

		Return SCU
	End Function

	''' <summary>
	''' Builds a subject for filing. The " Ref " marker is the prefix produced by
	''' Get_Reference_Token, and RemoveFromNew is applied to it and to " &gt;]" before the result is
	''' cut to REG().MaxSubLength characters. Returns "" for a missing mail and whatever was built
	''' so far if a step throws.
	''' </summary>
	Function GetSubject(ByRef EMail As M2F_Mail) As String
		Dim Subject As String = ""

		Try
			If EMail Is Nothing Then Return ""

			Subject = EMail.MySubject(True)
			Subject = RemoveFromNew(Subject, " >]")
			Subject = RemoveFromNew(Subject, " Ref ")
			Subject = Left(Subject, REG().MaxSubLength)

			Return Subject
		Catch ex As Exception
			LogError(ex, "GetSubject [M2F_Mail]")
			Return Subject
		End Try
	End Function

	Function VoorstelDomein(ByRef M2FMail As M2F_Mail,
													ByVal RootOf As String,
													ByVal DomainNames As String) As String
		Try
			PublicValues.LogMethodTrace("VoorstelDomein")

			If M2FMail Is Nothing Then
				LogLog("M2FMail Is Nothing !!")
				Return ""
			End If

			Dim Geadressee, Reeds, DomeinNaam, Root As String

			Reeds = ""
			Geadressee = GeadresseerdeAdressen(M2FMail)
			If Geadressee = "" Then Geadressee = Geadresseerde(M2FMail, EMailWeergave.Adres, True, False)
			If Geadressee = "" Then Geadressee = Geadresseerde(M2FMail, EMailWeergave.Naam, True, False)
			If Geadressee = "" Then Geadressee = M2FMail.MyTo(False)

			' Each domain result is taken as a candidate and checked at once as a folder under
			' RootOf. An existing folder ends the search; a missing one clears the candidate so
			' the next addressee is tried.
			For Each sGeadressee As String In Split(Geadressee, AD)
				sGeadressee = sGeadressee.Trim
				If sGeadressee <> "" Then

					DomeinNaam = Domein(DomainNames, GetFromWhere(sGeadressee, DS, True))

					If Reeds = "" Then Reeds = DomeinNaam
					' Reeds was just set from DomeinNaam when it was empty, so this test is true
					' for any non-empty candidate.
					If Reeds <> "" And StrComp(Reeds, DomeinNaam, vbTextCompare) = 0 Then
						Root = GetDir(RootOf, True) & Reeds
						If FileDirLib.isFolder(Root) Then
							Exit For
						Else
							Reeds = ""
						End If
					End If
				End If
			Next

			LogValue("Geadresseerden", Geadressee)
			LogValue("VoorstelDomein", Reeds)
			Return Reeds
		Catch ex As Exception
			LogError(ex)
			Return ""
		Finally
			PublicValues.LogMethodTrace("VoorstelDomein", False)
		End Try
	End Function

	''' <summary>
	''' With a Selection, each item of class olMail contributes its Geadresseerde result, joined
	''' with ";". Other item types are skipped. Without a Selection, only EMail is used. Flow
	''' records the path taken so the error log shows how far the loop got.
	''' </summary>
	Function Geadresseerden(Optional ByRef Selectie As Outlook.Selection = Nothing,
													Optional ByRef EMail As M2F_Mail = Nothing,
													Optional ByRef Weergave As EMailWeergave = EMailWeergave.Adres,
													Optional ByRef AllesBehalveBCC As Boolean = False) As String

		Dim Flow As String = "a"
		Dim gEMailWeergave As String = ""

		Try
			If Selectie Is Nothing Then
				Flow &= "b"
				gEMailWeergave = Geadresseerde(EMail, Weergave, True, AllesBehalveBCC)
			Else
				Flow &= "c"
				Dim SingleMail As Object
				For Each SingleMail In Selectie
					Flow &= "d"
					If SingleMail.Class = Outlook.OlObjectClass.olMail Then
						Flow &= "e"
						If gEMailWeergave <> "" Then
							Flow &= "f"
							gEMailWeergave &= AD
						End If
						Flow &= "g"
						gEMailWeergave &= Geadresseerde(SingleMail, Weergave, True, AllesBehalveBCC)
					End If
				Next
			End If

			Flow &= "h"

			Return gEMailWeergave

		Catch ex As Exception
			LogError(ex, "Geadresseerden (flow=" & Flow & ")")
			Return gEMailWeergave
		End Try
	End Function

	''' <summary>
	''' Outgoing mail (per isUitMail) yields its recipients with every space removed, which also
	''' removes spaces inside names when Weergave is Naam. Incoming mail yields the sender from
	''' GetFrom.
	''' </summary>
	Function Geadresseerde(ByRef M2FMail As M2F_Mail,
												Optional ByRef Weergave As EMailWeergave = EMailWeergave.Adres,
												Optional ByRef AlleenAan As Boolean = True,
												Optional ByRef AllesBehalveBCC As Boolean = False) As String

		Try
			Dim GEAdres As String = ""

			If ControleModule.isUitMail(M2FMail, False) Then
				GEAdres = StringManipulations.Remove(OntvangersEMailWeergave(M2FMail, Weergave, False, AlleenAan, AllesBehalveBCC), " ")
			Else
				GEAdres = GetFrom(M2FMail)
			End If

			' OntvangersEMailWeergave leaves a single ";" when its list holds one empty entry;
			' this maps that case to "".
			If GEAdres = ";" Then GEAdres = ""
			Return GEAdres

		Catch ex As Exception
			LogError(ex, "Geadresseerde")
			Return ""
		End Try
	End Function

	''' <summary>
	''' For outgoing mail, the Redemption recipients are used when present and are taken unfiltered.
	''' Otherwise only the Outlook To recipients are used, resolved through GeadresseerdeEenAdres.
	''' For incoming mail, GetFrom is used, falling back to SenderEmailAddress from the Outlook
	''' item, then from the Redemption item.
	''' </summary>
	Friend Function GeadresseerdeAdressen(ByRef M2FMail As M2F_Mail) As String

		Dim Flow As String = "a"

		Try
			Dim GEAdres As String = ""
			Dim Separator As String = ""

			If ControleModule.isUitMail(M2FMail, False) Then
				Flow &= "b"
				If M2FMail.oRDOMail IsNot Nothing Then
					Flow &= "c"
					For Each Rec As String In M2FMail.MyRecipients(True)
						Flow &= "d"
						GEAdres &= Rec & AD
					Next
				ElseIf M2FMail.OLItem IsNot Nothing Then
					Flow &= "e"
					For Each OLRecip As Microsoft.Office.Interop.Outlook.Recipient In M2FMail.OLItem.Recipients
						Flow &= "f"
						If OLRecip.Type = Outlook.OlMailRecipientType.olTo Then
							Flow &= "g"
							GEAdres &= GeadresseerdeEenAdres(OLRecip) & AD
							Separator &= AD
						End If
					Next
				End If
				' A list with one empty address ends up as ";", which is treated as no addressees.
				' Otherwise only the trailing separator is dropped.
				If GEAdres = AD Then
					Flow &= "h"
					GEAdres = ""
				Else
					Flow &= "i"
					If GEAdres.EndsWith(AD) Then GEAdres = GEAdres.Substring(0, GEAdres.Length - 1)
				End If
			Else
				Flow &= "j"
				GEAdres = GetFrom(M2FMail)
				If GEAdres = "" Then
					Flow &= "k"
					If M2FMail.OLItem IsNot Nothing Then
						Flow &= "l"
						GEAdres = M2FMail.OLItem.SenderEmailAddress
					ElseIf M2FMail.oRDOMail IsNot Nothing Then
						Flow &= "m"
						GEAdres = M2FMail.oRDOMail.SenderEmailAddress
					End If
				End If
			End If

			Return GEAdres

		Catch ex As Exception
			LogError(ex, "GeadresseerdeAdressen (" & Flow & ")")
			Return ""
		End Try

	End Function

	''' <summary>
	''' Tries the recipient's address, its name if it looks like an address, the address entry's
	''' address, then the entry's name if it looks like an address. The first non-empty result wins;
	''' "" means none qualified.
	''' </summary>
	Private Function GeadresseerdeEenAdres(Recip As Outlook.Recipient) As String

		Try
			Dim Adres As String = M2FMain.GetValidAddress(Recip.Address)

			If Adres = "" AndAlso M2FMain.IsValidEmailFormat(Recip.Name) Then _
				Adres = Recip.Name

			If Adres = "" AndAlso Recip.AddressEntry IsNot Nothing Then Adres = M2FMain.GetValidAddress(Recip.AddressEntry.Address)
			If Adres = "" AndAlso Recip.AddressEntry IsNot Nothing AndAlso M2FMain.IsValidEmailFormat(Recip.AddressEntry.Name) Then _
				Adres = Recip.AddressEntry.Name

			Return Adres

		Catch ex As Exception
			LogError(ex, "GeadresseerdeEenAdres [Outlook]")
			Return ""
		End Try

	End Function

	''' <summary>
	''' Same fallback order as the Outlook overload, applied to a Redemption recipient.
	''' </summary>
	Private Function GeadresseerdeEenAdres(Recip As Redemption.RDORecipient) As String

		Try
			Dim Adres As String = M2FMain.GetValidAddress(Recip.Address)

			If Adres = "" AndAlso M2FMain.IsValidEmailFormat(Recip.Name) Then _
				Adres = Recip.Name

			If Adres = "" AndAlso Recip.AddressEntry IsNot Nothing Then Adres = M2FMain.GetValidAddress(Recip.AddressEntry.Address)
			If Adres = "" AndAlso Recip.AddressEntry IsNot Nothing AndAlso M2FMain.IsValidEmailFormat(Recip.AddressEntry.Name) Then _
				Adres = Recip.AddressEntry.Name

			Return Adres

		Catch ex As Exception
			LogError(ex, "GeadresseerdeEenAdres [RDO]")
			Return ""
		End Try

	End Function

	Function Domein(ByRef Info As String, ByRef Search As String) As String

		Dim I0 As Integer
		Dim I1 As Integer

		Try
			I0 = InStr(1, Info, Search & AD, vbTextCompare)

			If I0 Then
				I1 = InStr(I0 + 1, Info, DS)

				Dim IEnd0 As Integer = I0 + Len(Search) + Len(AD)

				' When the only "@" found lies before IEnd0, it is inside the matched text itself,
				' so the rest of the string is returned.
				If I1 Then
					If I1 > IEnd0 Then
						Return Mid(Info, IEnd0, I1 - IEnd0)
					Else
						Return Right(Info, Len(Info) - IEnd0 + Len(DS))
					End If
				Else
					Return Right(Info, Len(Info) - IEnd0 + Len(DS))
				End If
			Else
				Return ""
			End If

		Catch ex As Exception
			LogError(ex, "Domein")
			Return ""
		End Try
	End Function

	Function UpdateDomein(Info As String, ByRef Search As String, ByRef Update As String) As String

		Dim I0 As Integer
		Dim I1 As Integer

		Try
			I0 = InStr(1, Info, Search & AD, vbTextCompare)

			If I0 Then
				I1 = InStr(I0 + 1, Info, DS)
				Dim IEnd0 As Integer = I0 + Len(Search)
				If I1 Then
					Return Left(Info, IEnd0) & Update & Right(Info, Len(Info) - I1 + Len(DS))
				Else
					Return Left(Info, IEnd0) & Update
				End If
			Else
				If Len(Info) = 0 Then
					Return Search & AD & Update
				Else
					Return Info & Search & AD & Update
				End If
			End If

		Catch ex As Exception
			LogError(ex)
			Return ""
		End Try

	End Function

	''' <summary>
	''' Looks up the folder last used for one of the mail's addressees in the "EmailFolder" setting.
	''' A first pass needs an exact address, and a second pass accepts any stored address with the
	''' same domain. Returns "" when nothing matches or the mail has no addressees.
	''' </summary>
	Function GetPrevious(ByRef M2FMail As M2F_Mail) As String

		Dim Flow As String = "a"

		Try
			PublicValues.LogMethodTrace("GetPrevious")

			If M2FMail Is Nothing Then
				LogLog("Mail Is Nothing!!")
				Return ""
			End If

			Dim Geadressee As String = GeadresseerdeAdressen(M2FMail)
			Dim AddressRow As List(Of String) = RegToList(M2FRegType.MailToFile_USER_SETTINGS, "EmailFolder", SepExternal, "")

			Dim StartAt As Integer = -1
			Dim EmFolder As String = ""

			If ControleModule.isUitMail(M2FMail, False) Then
				LogLog("OUT MAIL")
			Else
				LogLog("IN MAIL")
			End If

			If Geadressee = "" Then Geadressee = Geadresseerde(M2FMail, EMailWeergave.Adres, True, False)
			If Geadressee = "" Then Geadressee = Geadresseerde(M2FMail, EMailWeergave.Naam, True, False)
			If Geadressee = "" Then Geadressee = M2FMail.MyTo(False)

			If Geadressee.EndsWith(AD) Then Geadressee = Geadressee.Substring(0, Geadressee.Length - 1)

			If Geadressee = "" Then
				LogError("Mail has no recipients", -529)
				Return ""
			End If
			Logger.Value("Addressed", Geadressee)

			LogLog("First loop: searching for emailaddress")
			For Each AddressEntry As String In Geadressee.Split(AD)
				AddressEntry = AddressEntry.Trim
				If AddressEntry <> "" Then
					LogValue("Addressee", AddressEntry)
					If Not IsValidEmailFormat(AddressEntry) Then
						LogLog("Not a valid email address, skipping this one...")
						Continue For
					End If

					StartAt = AddressRow.FindIndex(Function(element) element.ToLower.StartsWith(AddressEntry.ToLower & m_SepInt))

					EmFolder = ""
					If StartAt >= 0 Then EmFolder = AddressRow.Item(StartAt).Substring(AddressRow.Item(StartAt).IndexOf(m_SepInt) + 1)
					If EmFolder <> "" Then Exit For
				End If
			Next

			If EmFolder = "" Then
				LogLog("Second loop: searching for domain")

				Flow &= "b"
				' Domain pass: the domain is taken from the "@" onward (for example "@acme.com"),
				' and any entry containing "@acme.com*" matches. FindIndex returns the earliest
				' such entry in list order. Only an "@" is required here, not a valid address
				' format.
				For Each AddressEntry As String In Geadressee.Split(AD)
					Flow &= "c"
					AddressEntry = AddressEntry.Trim
					If AddressEntry <> "" Then
						LogValue("Addressee", AddressEntry)

						Flow &= "d"
						If Not AddressEntry.Contains(DS) Then
							LogLog("Address still not valid (no '@' found)..")
							Continue For
						End If

						Dim Domein As String = AddressEntry.Substring(AddressEntry.IndexOf(DS))
						StartAt = AddressRow.FindIndex(Function(element) element.ToLower.Contains(Domein.ToLower & m_SepInt))

						Flow &= "e"
						If StartAt >= 0 Then EmFolder = AddressRow.Item(StartAt).Substring(AddressRow.Item(StartAt).IndexOf(m_SepInt) + 1)

						Flow &= "f"
						If EmFolder <> "" Then Exit For

					End If
				Next
			End If

			LogValue("GetPrevious", EmFolder)
			Return EmFolder
		Catch ex As Exception
			LogError(ex, "f=" & Flow)
			Return ""
		Finally
			PublicValues.LogMethodTrace("GetPrevious", False)
		End Try
	End Function

	''' <summary>
	''' Records Foldername (normalised by GetDir) as the folder for each valid address in Addressed.
	''' An existing entry is overwritten in place and later duplicates of it are removed. New
	''' addresses are appended at the end, so GetPrevious's domain pass prefers older entries. The
	''' whole list is written back in one call.
	''' </summary>
	Sub AddPrevious(ByRef Addressed As String, ByRef Foldername As String)
		Try
			PublicValues.LogMethodTrace("AddPrevious")

			' Either value empty means there is nothing to store; both are logged so the skipped
			' call can be traced.
			If Addressed = "" Or Foldername = "" Then
				LogValue("Addressed", Addressed)
				LogValue("Foldername", Foldername)
				Exit Sub
			End If

			Dim AddressRow As List(Of String) = RegToList(M2FRegType.MailToFile_USER_SETTINGS, "EmailFolder", SepExternal, "")

			Dim StartAt As Integer = -1
			Dim lastIndex As Integer = -1

			LogValue("Len(EmailFolderConnection)", AddressRow.Count.ToString)

			For Each AddressEntry As String In Split(Addressed, ";")
				AddressEntry = AddressEntry.ToString.Trim
				If AddressEntry <> "" Then

					If Not IsValidEmailFormat(AddressEntry) Then
						LogValue("Addressee", AddressEntry)
						LogLog("Not a valid email address, not added to list...")
						Continue For
					End If

					StartAt = AddressRow.FindIndex(Function(element) element.ToLower.StartsWith(AddressEntry.ToLower & m_SepInt))

					If StartAt >= 0 Then
						AddressRow.Item(StartAt) = AddressEntry & m_SepInt & GetDir(Foldername, True)

						' The duplicate removal scans from the end toward StartAt, so removing
						' items never shifts the index being kept.
						lastIndex = AddressRow.FindLastIndex(Function(element) element.ToLower.StartsWith(AddressEntry.ToLower & m_SepInt))
						Do While lastIndex > StartAt
							AddressRow.RemoveAt(lastIndex)
							lastIndex = AddressRow.FindLastIndex(Function(element) element.ToLower.StartsWith(AddressEntry.ToLower & m_SepInt))
						Loop

					Else
						AddressRow.Add(AddressEntry & m_SepInt & GetDir(Foldername, True))
					End If
				End If
			Next

			ListToReg(M2FRegType.MailToFile_USER_SETTINGS, "EmailFolder", SepExternal, AddressRow)

		Catch ex As Exception
			LogError(ex)
		Finally
			PublicValues.LogMethodTrace("AddPrevious", False)
		End Try
	End Sub

	''' <summary>
	''' Returns the Redemption sender name, or failing that the current user's validated address. A
	''' missing Redemption mail throws and yields "".
	''' </summary>
	Function GetOutmailSender(ByRef EMail As M2F_Mail) As String

		Try
			Dim ret As String = EMail.oRDOMail.SenderName

			If ret = "" Then ret = GetValidAddress(GetSafeCurrentUser().Address)

			Return ret

		Catch ex As Exception
			LogError(ex, "GetOutmailSender")
			Return ""
		End Try
	End Function

	''' <summary>
	''' A missing Redemption mail or sender throws and yields "".
	''' </summary>
	Private Function GetFrom(ByRef M2FMail As M2F_Mail) As String
		' Sender's addresses will be filled first with the SMTPAddress, and only
		' if this cannot be obtained with the Email Address.
		Try
			Dim Adres As String = M2FMail.oRDOMail.Sender.SMTPAddress
			If IsValidEmailFormat(Adres) Then Return Adres

			Adres = M2FMail.oRDOMail.SenderEmailAddress
			If IsValidEmailFormat(Adres) Then Return Adres

			' A non-empty address that is not in valid format is still returned, with the
			' "(E-mail)" suffixes stripped by NoDefaultAddition.
			If Adres <> "" Then Return NoDefaultAddition(Adres)
			Return ""

		Catch ex As Exception
			LogError(ex, "GetFrom")
			Return ""
		End Try
	End Function

	''' <summary>
	''' Joins the recipient list with ";". The list is always built with shortening off (False is
	''' passed), whatever BedrijfsAdressenInkorten holds. A one-character result (a single empty
	''' entry) keeps its ";".
	''' </summary>
	Function OntvangersEMailWeergave(M2FMail As M2F_Mail,
																		Optional ByRef Weergave As EMailWeergave = EMailWeergave.Adres,
																		Optional ByRef BedrijfsAdressenInkorten As Boolean = False,
																		Optional ByRef AlleenAan As Boolean = False,
																		Optional ByRef AllesBehalveBCC As Boolean = False) As String

		Dim Ontvangers As String = ""

		Try
			For Each Ontvanger As String In OntvangersEMailWeergaveList(M2FMail, Weergave, False, AlleenAan, AllesBehalveBCC)
				Ontvangers &= Ontvanger & AD
			Next
			If Ontvangers.Length > 1 Then Ontvangers = Ontvangers.Substring(0, Ontvangers.Length - 1)
			Return Ontvangers

		Catch ex As Exception
			LogError(ex, "OntvangersEMailWeergave")
			Return Ontvangers
		Finally
			Logger.Value("OntvangersEMailWeergave", Ontvangers)
		End Try
	End Function

	''' <summary>
	''' Without an Outlook item, the Redemption recipient list is returned as is, and Weergave,
	''' AlleenAan and AllesBehalveBCC have no effect. With an Outlook item, the 1-based Recipients
	''' collection is rendered through OntvangerWeergave.
	''' </summary>
	Function OntvangersEMailWeergaveList(ByRef M2FMail As M2F_Mail,
																				Optional ByRef Weergave As EMailWeergave = EMailWeergave.Adres,
																				Optional ByRef BedrijfsAdressenInkorten As Boolean = False,
																				Optional ByRef AlleenAan As Boolean = False,
																				Optional ByRef AllesBehalveBCC As Boolean = False) As List(Of String)

		Dim RecList As New List(Of String)

		Try
			PublicValues.LogMethodTrace("OntvangersEMailWeergaveList")
			Dim RecipientCount As Integer = 0

			LogValue("AlleenAan", AlleenAan.ToString)
			LogValue("AllesBehalveBCC", AllesBehalveBCC.ToString)
			LogValue("M2FMail.OLItem Is Nothing", (M2FMail.OLItem Is Nothing).ToString)

			If M2FMail.OLItem Is Nothing Then
				Dim ReceiverFound As Integer = M2FMail.MyRecipients(False).Count

				For i As Integer = 1 To ReceiverFound
					RecList.Add(M2FMail.MyRecipients(False)(i - 1))
				Next

				LogValue("RecList.Count", RecList.Count.ToString)
				Return RecList
			End If

			RecipientCount = M2FMail.OLItem.Recipients.Count
			LogValue("RecipientCount", RecipientCount.ToString)

			' All except BCC: To recipients are added first and CC recipients second, so To
			' entries come first whatever the original order.
			If AllesBehalveBCC Then
				For i As Integer = 1 To RecipientCount
					If M2FMail.OLItem.Recipients(i).Type = Outlook.OlMailRecipientType.olTo Then _
						RecList.Add(OntvangerWeergave(M2FMail.OLItem.Recipients(i), Weergave, BedrijfsAdressenInkorten))
				Next
				For i As Integer = 1 To RecipientCount
					If M2FMail.OLItem.Recipients(i).Type = Outlook.OlMailRecipientType.olCC Then _
						RecList.Add(OntvangerWeergave(M2FMail.OLItem.Recipients(i), Weergave, BedrijfsAdressenInkorten))
				Next
			Else
				' When AlleenAan is False, every recipient is taken, BCC included; when it is
				' True, only To recipients are taken.
				For i As Integer = 1 To RecipientCount
					If (AlleenAan And M2FMail.OLItem.Recipients(i).Type = Outlook.OlMailRecipientType.olTo) Or
				   Not AlleenAan Then RecList.Add(OntvangerWeergave(M2FMail.OLItem.Recipients(i), Weergave, BedrijfsAdressenInkorten))
				Next
			End If

			LogValue("RecList.Count", RecList.Count.ToString)
			Return RecList

		Catch ex As Exception
			LogError(ex)
			Return RecList
		Finally
			PublicValues.LogMethodTrace("OntvangersEMailWeergaveList", False)
		End Try
	End Function

	''' <summary>
	''' Late-bound overload that works with any recipient object exposing Name, Address and
	''' AddressEntry. Flow is reset to "1" after the null check, so a logged "a" means it stopped
	''' before that point.
	''' </summary>
	Private Function OntvangerWeergave(ByRef Ontvanger As Object,
																			ByRef Weergave As EMailWeergave,
																			ByRef BedrijfsAdressenInkorten As Boolean) As String

		Dim OntWeergave As String = ""
		Dim Flow As String = "a"

		Try
			PublicValues.LogMethodTrace("OntvangerWeergave (object)")

			If Ontvanger Is Nothing Then
				Logger.ErrorR("Ontvanger Is Nothing!", -669)
				Return ""
			End If

			Flow = "1"

			' Without an address entry, the value comes straight from the recipient. For any
			' Weergave value outside the enum, the result stays "".
			If Ontvanger.AddressEntry Is Nothing Then
				Flow &= "2"
				If Weergave = EMailWeergave.Naam Then
					Flow &= "3"
					OntWeergave = Ontvanger.Name
				ElseIf Weergave = EMailWeergave.Adres Then
					Flow &= "4"
					OntWeergave = GetValidAddress(Ontvanger.Address)

				ElseIf Weergave = EMailWeergave.Beide Then
					Flow &= "5"
					OntWeergave = JoinM2F(Ontvanger.Name, GetValidAddress(Ontvanger.Address))
				End If
			Else
				Flow &= "6"

				If Weergave = EMailWeergave.Naam Then
					Flow &= "8"
					OntWeergave = Ontvanger.AddressEntry.Name
				ElseIf Weergave = EMailWeergave.Adres Then
					Flow &= "9"
					OntWeergave = GetValidAddress(Ontvanger.AddressEntry.Address)

				ElseIf Weergave = EMailWeergave.Beide Then
					Flow &= "A"
					' Beide uses the recipient's own name and address even when an address entry
					' exists.
					OntWeergave = JoinM2F(Ontvanger.Name, GetValidAddress(Ontvanger.Address))

				Else
					Flow &= "B"
					OntWeergave = ""
				End If

				' Like "" is true only for an empty string. A non-empty value returns here, before
				' the shortening step below, so shortening applies only to values reached through
				' the fallbacks or the no-entry branch.
				If Not OntWeergave Like "" Then Return OntWeergave

				Flow &= "C"
				' Fallbacks when the entry gave nothing: AddressEntryWeergave, then the recipient
				' name for Naam, then the recipient's validated address.
				OntWeergave = AddressEntryWeergave(Ontvanger.AddressEntry, Weergave)
				Flow &= "D"

				If OntWeergave Like "" Then
					If Weergave = EMailWeergave.Naam Then
						Flow &= "E"
						OntWeergave = Ontvanger.Name
					End If

					If OntWeergave Like "" Then
						Flow &= "F"
						OntWeergave = GetValidAddress(Ontvanger.Address)
					End If
				End If

			End If

			If BedrijfsAdressenInkorten Then
				Flow &= "G"
				OntWeergave = VersimpelEmailAdressen(OntWeergave, "")
				Flow &= "H"
			End If

			Return OntWeergave

		Catch ex As Exception
			LogError(ex)
			Return ""
		Finally
			LogValue("Flow", Flow)
			LogValue("OntvangerWeergave", OntWeergave)
			PublicValues.LogMethodTrace("OntvangerWeergave", False)
		End Try
	End Function

	''' <summary>
	''' Outlook-typed version of the renderer, with the same branches and fallbacks as the
	''' late-bound one, plus the extra address-entry fallbacks below.
	''' </summary>
	Private Function OntvangerWeergave(ByRef Ontvanger As Outlook.Recipient,
																		ByRef Weergave As EMailWeergave,
																		ByRef BedrijfsAdressenInkorten As Boolean) As String

		Dim OntWeergave As String = ""
		Dim Flow As String = "a"

		Try
			PublicValues.LogMethodTrace("OntvangerWeergave (object)")

			If Ontvanger Is Nothing Then
				Logger.ErrorR("Ontvanger Is Nothing!", -669)
				Return ""
			End If

			Flow = "1"

			If Ontvanger.AddressEntry Is Nothing Then
				Flow &= "2"
				If Weergave = EMailWeergave.Naam Then
					Flow &= "3"
					OntWeergave = Ontvanger.Name
				ElseIf Weergave = EMailWeergave.Adres Then
					Flow &= "4"
					OntWeergave = GetValidAddress(Ontvanger.Address)
					If OntWeergave = "" AndAlso Ontvanger.AddressEntry IsNot Nothing Then OntWeergave = GetValidAddress(Ontvanger.AddressEntry.Address)

				ElseIf Weergave = EMailWeergave.Beide Then
					Flow &= "5"
					Dim Naam As String = Ontvanger.Name
					Dim EmailAdres As String = GetValidAddress(Ontvanger.Address)

					OntWeergave = JoinM2F(Naam, EmailAdres)
				End If

			Else
				Flow &= "6"

				' If reading the address entry throws, its Name is used whatever Weergave asks
				' for.
				Try
					If Weergave = EMailWeergave.Naam Then
						Flow &= "8"
						OntWeergave = Ontvanger.AddressEntry.Name
					ElseIf Weergave = EMailWeergave.Adres Then
						Flow &= "9"
						OntWeergave = GetValidAddress(Ontvanger.AddressEntry.Address)

					ElseIf Weergave = EMailWeergave.Beide Then
						Flow &= "A"
						Dim Naam As String = Ontvanger.Name
						Dim EmailAdres As String = GetValidAddress(Ontvanger.Address)

						OntWeergave = JoinM2F(Naam, EmailAdres)

					Else
						Flow &= "B"
						OntWeergave = ""
					End If
				Catch ex As Exception
					OntWeergave = Ontvanger.AddressEntry.Name
				End Try

				If Not OntWeergave Like "" Then Return OntWeergave

				Flow &= "C"
				OntWeergave = AddressEntryWeergave(Ontvanger.AddressEntry, Weergave)
				Flow &= "D"

				If OntWeergave Like "" Then
					If Weergave = EMailWeergave.Naam Then
						Flow &= "E"
						OntWeergave = Ontvanger.Name
					End If

					If OntWeergave Like "" Then
						Flow &= "F"
						OntWeergave = GetValidAddress(Ontvanger.Address)
						' Last resort after the recipient address: the address entry's own
						' address.
						If OntWeergave = "" Then OntWeergave = GetValidAddress(Ontvanger.AddressEntry.Address)
					End If
				End If

			End If

			If BedrijfsAdressenInkorten Then
				Flow &= "G"
				OntWeergave = VersimpelEmailAdressen(OntWeergave, "")
				Flow &= "H"
			End If

			Return OntWeergave

		Catch ex As Exception
			LogError(ex)
			Return ""
		Finally
			LogValue("Flow", Flow)
			LogValue("OntvangerWeergave", OntWeergave)
			PublicValues.LogMethodTrace("OntvangerWeergave", False)
		End Try
	End Function

	''' <summary>
	''' Redemption version of the renderer. It adds SMTPAddress as a further fallback when Address
	''' does not pass GetValidAddress.
	''' </summary>
	Private Function OntvangerWeergave(ByRef Ontvanger As Redemption.RDORecipient,
																		ByRef Weergave As EMailWeergave,
																		ByRef BedrijfsAdressenInkorten As Boolean) As String

		Dim OntWeergave As String = ""
		Dim Flow As String = "a"

		Try
			PublicValues.LogMethodTrace("OntvangerWeergave (object)")

			If Ontvanger Is Nothing Then
				Logger.ErrorR("Ontvanger Is Nothing!", -669)
				Return ""
			End If

			Flow = "1"

			If Ontvanger.AddressEntry Is Nothing Then
				Flow &= "2"
				If Weergave = EMailWeergave.Naam Then
					Flow &= "3"
					OntWeergave = Ontvanger.Name
				ElseIf Weergave = EMailWeergave.Adres Then
					Flow &= "4"
					OntWeergave = GetValidAddress(Ontvanger.Address)
					If OntWeergave = "" Then OntWeergave = Ontvanger.SMTPAddress

				ElseIf Weergave = EMailWeergave.Beide Then
					Flow &= "5"
					OntWeergave = JoinM2F(Ontvanger.Name, GetValidAddress(Ontvanger.Address))
				End If

			Else
				Flow &= "6"

				If Weergave = EMailWeergave.Naam Then
					Flow &= "8"
					OntWeergave = Ontvanger.AddressEntry.Name
				ElseIf Weergave = EMailWeergave.Adres Then
					Flow &= "9"
					OntWeergave = GetValidAddress(Ontvanger.AddressEntry.Address)
					If OntWeergave = "" Then OntWeergave = GetValidAddress(Ontvanger.AddressEntry.SMTPAddress)

				ElseIf Weergave = EMailWeergave.Beide Then
					Flow &= "A"
					OntWeergave = JoinM2F(Ontvanger.Name, GetValidAddress(Ontvanger.Address))

				Else
					Flow &= "B"
					OntWeergave = ""
				End If

				If Not OntWeergave Like "" Then Return OntWeergave

				Flow &= "C"
				OntWeergave = AddressEntryWeergave(Ontvanger.AddressEntry, Weergave)
				Flow &= "D"

				If OntWeergave Like "" Then
					If Weergave = EMailWeergave.Naam Then
						Flow &= "E"
						OntWeergave = Ontvanger.Name
					End If

					If OntWeergave Like "" Then
						Flow &= "F"
						OntWeergave = GetValidAddress(Ontvanger.Address)
						If OntWeergave = "" Then OntWeergave = GetValidAddress(Ontvanger.SMTPAddress)
					End If
				End If

			End If

			If BedrijfsAdressenInkorten Then
				Flow &= "G"
				OntWeergave = VersimpelEmailAdressen(OntWeergave, "")
				Flow &= "H"
			End If

			Return OntWeergave

		Catch ex As Exception
			LogError(ex)
			Return ""
		Finally
			LogValue("Flow", Flow)
			LogValue("OntvangerWeergave", OntWeergave)
			PublicValues.LogMethodTrace("OntvangerWeergave", False)
		End Try
	End Function

	''' <summary>
	''' Uses On Error rather than Try. On an error, the handler returns the function's implicit
	''' return variable, which this method never assigns, so callers get Nothing.
	''' </summary>
	Private Function AddressEntryWeergave(ByRef AE As Redemption.AddressEntry, ByRef Weergave As EMailWeergave) As String
		Dim ret As String = ""

		On Error GoTo LE

		PublicValues.LogMethodTrace("AddressEntryWeergave")

		' AEMembersIsNothing is False only for an existing entry whose Members is set. Such an
		' entry yields its name, or name plus address, and Adres yields "".
		If Not AEMembersIsNothing(AE) Then
			LogValue("AE.Members", "Nothing")
			If Weergave = EMailWeergave.Naam Then
				ret = AE.Name
			ElseIf Weergave = EMailWeergave.Beide Then
				ret = JoinM2F(AE.Name, GetValidAddress(AE.Address))
			Else
				ret = ""
			End If

			PublicValues.LogMethodTrace("AddressEntryWeergave", False)
			Return ret
		End If

		Dim AM As OutlookMode
		AM = AdresMode(AE)

		' For a non-Exchange entry, Naam strips the "(E-mail)" suffixes and returns when the
		' result is non-empty. An empty name falls through to the common return, still "".
		If AM = OutlookMode.IMO Then
			LogLog("AdresMode=IMO")

			If Weergave = EMailWeergave.Naam Then
				ret = NoDefaultAddition(AE.Name)
				If StrComp(ret, "", vbBinaryCompare) Then
					PublicValues.LogMethodTrace("AddressEntryWeergave", False)
					Return ret
				End If
			ElseIf Weergave = EMailWeergave.Adres Then
				ret = GetValidAddress(AE.Address)
			ElseIf Weergave = EMailWeergave.Beide Then
				Dim Naam As String = NoDefaultAddition(AE.Name)
				Dim EmailAdres As String = GetValidAddress(AE.Address)

				ret = JoinM2F(Naam, EmailAdres)
			End If
		ElseIf AM = OutlookMode.Exchange Then
			LogLog("AdresMode=Exchange")
			ret = AE(PR_SMTP_ADDRESS)
		Else
			LogLog("AdresMode=<unknown>")
		End If

		PublicValues.LogMethodTrace("AddressEntryWeergave", False)
		Return ret

LE:
		Logger.ErrorR(Err.Description, Err.Number)
		PublicValues.LogMethodTrace("AddressEntryWeergave", False)
		Return AddressEntryWeergave

	End Function

	''' <summary>
	''' A missing entry and a failing Members read both count as "no members", so those entries go
	''' on to the address-type check.
	''' </summary>
	Private Function AEMembersIsNothing(ByRef AE As Redemption.AddressEntry) As Boolean
		On Error GoTo LE

		If AE Is Nothing Then Return True
		Return AE.Members Is Nothing

LE:
		Logger.ErrorR("AEMembersIsNothing: " & Err.Description, Err.Number)
		Return True
	End Function

	''' <summary>
	''' A failing property read gives Unknown, which makes AddressEntryWeergave return "".
	''' </summary>
	Private Function AdresMode(ByRef AE As Redemption.AddressEntry) As OutlookMode
		Try
			If CStr(AE(PR_ADDRTYPE)) = "EX" Then Return OutlookMode.Exchange
			Return OutlookMode.IMO

		Catch ex As Exception
			LogError(ex, "AdresMode")
			Return OutlookMode.Unknown

		End Try
	End Function

	''' <summary>
	''' Removes the "(E-mail)", "(E-mail 2)" and "(E-mail 3)" suffixes, case-insensitively.
	''' "(E-mail)" is not a substring of the numbered forms, so removing it first leaves them intact
	''' for their own pass.
	''' </summary>
	Function NoDefaultAddition(ByRef CurrentAddress As String) As String
		Dim StripPhrases() As String = {"(E-mail)", "(E-mail 2)", "(E-mail 3)"}
		Return RemoveMultiple(CurrentAddress, StripPhrases, CompareMethod.Text)
	End Function

	''' <summary>
	''' Produces " Ref " plus the trimmed prefix and the separator; GetSubject strips text starting
	''' at this " Ref " marker.
	''' </summary>
	Friend Function Get_Reference_Token() As String
		Return " Ref " & Trim(LanReg.REG.Voorloop) & LanReg.REG.BBVoorloopSeparator
	End Function

	''' <summary>
	''' Builds the reference token for a mail or project folder; ProjDir is replaced by the mail's
	''' ProjectDir when a mail is given. A project-type mail gets only " Ref ". With the letter-book
	''' ini present under the project's FlexDB path, the prefix can come from FlexVoorloop, falling
	''' back to the registry prefix when that is empty. The token with " Ref " and separator is
	''' returned only when UseDB is set; otherwise the bare registry prefix is returned.
	''' </summary>
	Function Get_Reference_Token_M2F(ByRef EMail As M2F_Mail, Optional ByVal ProjDir As String = "") As String

		Try
			If EMail IsNot Nothing Then
				If EMail.DirProject Then Return " Ref "
			End If

			Dim VoorloopToken As String = LanReg.REG.Voorloop
			If EMail IsNot Nothing Then ProjDir = EMail.ProjectDir

			If LanReg.REG.BrievenboekINI _
				AndAlso ProjDir <> "" _
				AndAlso IO.File.Exists(GetDir(ProjDir, True) & GetFlexDBPath() & "brievenboek.ini") Then
				If pFlexCentralDB Then
					VoorloopToken = FlexVoorloop()
				Else
					VoorloopToken = LanReg.REG.Voorloop
				End If
				If VoorloopToken = "" Then VoorloopToken = LanReg.REG.Voorloop
			End If

			If LanReg.REG.UseDB Then
				Return " Ref " & Trim(VoorloopToken) & LanReg.REG.BBVoorloopSeparator
			End If

			Return LanReg.REG.Voorloop

		Catch ex As Exception
			LogError(ex, "Get_Reference_Token_M2F")
			Return ""
		End Try
	End Function

	''' <summary>
	''' For an .mdb path, keeps the folder with its trailing "\" and drops a final "data\" folder.
	''' Example: "C:\Flex\Data\flex.mdb" becomes "C:\Flex\Data\" (13 characters), then Left(13 - 5)
	''' = "C:\Flex\". Any other value is returned unchanged and is appended after the project folder
	''' by the caller.
	''' </summary>
	Private Function GetFlexDBPath() As String
		Try
			Dim FDB As String = LanReg.REG.FlexDB

			If Right(FDB.ToLower, 4) Like ".mdb" Then
				Dim iTemp As Short = InStrRev(FDB, "\")

				If iTemp > 0 Then
					FDB = Left(FDB, iTemp)

					If LCase(Right(FDB, 6)) Like "\data\" Then
						FDB = Left(FDB, Len(FDB) - 5)
					End If
				End If
			End If

			Return FDB

		Catch ex As Exception
			LogError(ex, "GetFlexDBPath")
			Return ""
		End Try
	End Function

	''' <summary>
	''' Finds the path stored for a MAPI folder name (case-insensitive) in REG.MAPIFolder; only the
	''' first matching entry is used. If its path fails isPath, the entry is removed from the stored
	''' list and "" is returned. Returns Nothing when the On Error handler runs, because the return
	''' value is not assigned there.
	''' </summary>
	Function GetFolderMAPIFromReg(MAPIFolderName As String) As String

		If MAPIFolderName Like "" Then Return ""

		Dim gMapiFolderList As String
		gMapiFolderList = REG.MAPIFolder
		If gMapiFolderList Like "" Then Return ""

		On Error GoTo LE
		PublicValues.LogMethodTrace("GetFolderMAPIFromReg")
		PublicValues.LogValue("MAPIFolderName", MAPIFolderName)
		PublicValues.LogValue("MapiFolderList", gMapiFolderList)

		Dim CurMAPIFolder, Folderpath As String
		Dim ISep As Short

		For Each CurMAPIFolder In Split(gMapiFolderList, MAPIDelimiter)
			ISep = InStr(CurMAPIFolder, MAPISeparator)
			If ISep > 0 Then

				If StrComp(MAPIFolderName, Left(CurMAPIFolder, ISep - 1), vbTextCompare) = 0 Then

					Folderpath = Trim(Mid(CurMAPIFolder, ISep + Len(MAPISeparator)))
					If Not isPath(Folderpath) Then

						' Removing the first entry cuts it plus the following delimiter. Example:
						' "A*:*x*|*B*:*C:\B" becomes "*|*B*:*C:\B" and then "B*:*C:\B". A middle
						' entry leaves "*|**|*", which is collapsed below, and a last entry leaves
						' a trailing delimiter, which is trimmed.
						ISep = InStr(gMapiFolderList, CurMAPIFolder)
						If ISep = 1 Then
							gMapiFolderList = Mid(gMapiFolderList, Len(CurMAPIFolder) + 1)
							If Left(gMapiFolderList, Len(MAPIDelimiter)) = MAPIDelimiter Then _
								gMapiFolderList = Mid(gMapiFolderList, Len(MAPIDelimiter) + 1)
						ElseIf ISep > 1 Then
							gMapiFolderList = Left(gMapiFolderList, ISep - 1) & Mid(gMapiFolderList, ISep + Len(CurMAPIFolder))
						End If

						gMapiFolderList = MyReplace(gMapiFolderList, "*|**|*", "*|*", vbBinaryCompare)
						If Not gMapiFolderList Like "" Then
							If Right(gMapiFolderList, Len(MAPIDelimiter)) = MAPIDelimiter Then
								gMapiFolderList = Left(gMapiFolderList, Len(gMapiFolderList) - Len(MAPIDelimiter))
							End If
						End If

						REG().MAPIFolder = gMapiFolderList

						Folderpath = ""
					End If

					GetFolderMAPIFromReg = Folderpath
					PublicValues.LogMethodTrace("GetFolderMAPIFromReg [" & GetFolderMAPIFromReg & "]", False)
					Exit Function
				End If
			End If
		Next

		GetFolderMAPIFromReg = ""
		PublicValues.LogMethodTrace("GetFolderMAPIFromReg [empty]", False)

		Exit Function

LE:
		Logger.ErrorR(Err.Description, Err.Number)
		PublicValues.LogMethodTrace("GetFolderMAPIFromReg", False)

	End Function

	''' <summary>
	''' Adds or updates the path for a MAPI folder name; empty arguments are ignored. An empty list
	''' gets a single entry. An existing name has its entry text replaced (case-insensitive)
	''' throughout the list. A new name is appended after a delimiter.
	''' </summary>
	Sub AddFolderMAPIToReg(ByRef MAPIFolderName As String,
										ByRef Foldername As String)

		If MAPIFolderName Like "" Or Foldername Like "" Then Exit Sub

		Dim gMapiFolderList As String = REG.MAPIFolder

		If gMapiFolderList Like "" Then
			REG.MAPIFolder = MAPIFolderName & MAPISeparator & Foldername
			Exit Sub
		End If

		Dim CurMAPIFolder As String
		Dim ISep As Short

		For Each CurMAPIFolder In Split(gMapiFolderList, MAPIDelimiter)
			ISep = InStr(CurMAPIFolder, MAPISeparator)
			If ISep > 0 Then
				If StrComp(MAPIFolderName, Left(CurMAPIFolder, ISep - 1), vbTextCompare) = 0 Then
					gMapiFolderList = MyReplace(gMapiFolderList, CurMAPIFolder, MAPIFolderName & MAPISeparator & Foldername, CompareMethod.Text)
					REG.MAPIFolder = gMapiFolderList
					Exit Sub
				End If
			End If
		Next

		REG.MAPIFolder = gMapiFolderList & MAPIDelimiter & MAPIFolderName & MAPISeparator & Foldername
	End Sub

	''' <summary>
	''' Returns True only when every collected domain of the recipients (and of the sender, unless
	''' ExcludeSender) is an Exchange-style address or equals one of the ";"-separated company
	''' extensions. It returns False when no extensions are configured, no domains were collected,
	''' or any other domain occurs.
	''' </summary>
	Function InternalMail(ByRef M2FMail As M2F_Mail,
												Optional ByVal ExcludeSender As Boolean = False) As Boolean

		Dim Flow As String = "a"

		Try
			PublicValues.LogMethodTrace("InternalMail")

			Dim BedrijfsExt As String = GetBedrijfsExtensie()
			If BedrijfsExt Like "" Then Return False

			Dim CorpExt() As String
			Dim Recipients() As String
			Dim AllRecip As String = ""
			Dim Internal As Boolean = True
			Dim RecEmail As String
			Dim IsInternal As Boolean = False

			LogValue("GetBedrijfsExtensie", BedrijfsExt)
			CorpExt = Split(BedrijfsExt, ";")

			Dim RDORec As Redemption.RDORecipient
			' A resolve failure is only logged; the loop below then works with whatever the
			' recipients already hold.
			Try
				Flow &= "b"
				M2FMail.oRDOMail.Recipients.ResolveAll()
			Catch ex As Exception
				Flow &= "c"
				LogError(ex, "M2FMail.oRDOMail.Recipients.ResolveAll()")
			End Try

			' Each recipient's address is taken from its name if it looks like an address, else
			' SMTPAddress, else the validated Address. Surrounding single quotes are stripped
			' before GetFromWhere extracts the domain part.
			For Each RDORec In M2FMail.oRDOMail.Recipients
				Flow &= "d"
				RecEmail = ""
				If IsValidEmailFormat(RDORec.Name) Then RecEmail = RDORec.Name
				If RecEmail = "" Then
					Flow &= "e"
					If IsValidEmailFormat(RDORec.SMTPAddress) Then
						RecEmail = RDORec.SMTPAddress
					End If
				End If
				If RecEmail = "" Then
					Flow &= "f"
					If IsValidEmailFormat(GetValidAddress(RDORec.Address)) Then
						RecEmail = GetValidAddress(RDORec.Address)
					End If
				End If

				If RecEmail <> "" Then
					Flow &= "g"
					If RecEmail.StartsWith("'") And RecEmail.EndsWith("'") Then _
						RecEmail = RecEmail.Substring(1, RecEmail.Length - 2)

					AllRecip &= GetFromWhere(RecEmail, "@", True) & AD
				End If
				Flow &= "h"
			Next

			If Not ExcludeSender Then
				Flow &= "i"
				If M2FMail.oRDOMail.Sender IsNot Nothing Then _
					AllRecip &= GetFromWhere(M2FMail.oRDOMail.Sender.SMTPAddress, "@", True)
			End If

			' Internal here is True while an outside domain has been found. It starts True, is set
			' to False for a matching domain, and the loop exits on the first non-matching one.
			' The result is its negation.
			If AllRecip = "" Then
				Flow &= "j"
				Internal = True
			Else
				Flow &= "k"
				Recipients = Split(AllRecip, AD)
				Internal = True
				For i As Integer = LBound(Recipients) To UBound(Recipients)
					Flow &= "l"
					If Recipients(i) <> "" Then
						Flow &= "m"
						Internal = True

						' Exchange distinguished names containing "/O=", "/OU=" or "/CN=" count as
						' matching, without checking the company list.
						If InStr(Recipients(i), "/O=") > 0 Or InStr(Recipients(i), "/OU=") > 0 Or InStr(Recipients(i), "/CN=") > 0 Then
							Flow &= "n"
							LogValue("InternalMail>Exchange adres internal", Recipients(i))
							Internal = False
						Else
							Flow &= "o"
							For CorpExtTurnr As Integer = LBound(CorpExt) To UBound(CorpExt)
								If Trim(CorpExt(CorpExtTurnr)) = "" Then Continue For
								Flow &= "p"
								If StrComp(Recipients(i), CorpExt(CorpExtTurnr), vbTextCompare) = 0 Then
									Flow &= "q"
									LogValue("InternalMail>owndomain adres internal", Recipients(i))
									Internal = False
								End If
							Next CorpExtTurnr
						End If

						If Internal Then
							Flow &= "r"
							Exit For
						End If
					End If
				Next
			End If

			Flow &= "s"

			IsInternal = Not Internal
			LogValue("InternalMail", IsInternal.ToString)
			InternalMail = IsInternal

		Catch ex As Exception
			LogError(ex)
			Return False
		Finally
			PublicValues.LogMethodTrace("InternalMail (" & Flow & ")", False)
		End Try
	End Function

	''' <summary>
	''' One-time migration of older settings into their current formats, skipped once MRUsChecked is
	''' "true". Any exception before the final write skips writing the flag, and a failed list check
	''' writes "False"; either way the routine runs again next time. The status screen is hidden in
	''' Finally only if it was initialised.
	''' </summary>
	Friend Sub CompressUpdateAndRepair()
		Dim Flow As String = "a"
		Dim ScrVisible As Boolean = False

		Try
			PublicValues.LogMethodTrace("CompressUpdateAndRepair")
			If INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "MRUsChecked", "").ToLower = "true" _
			Then
				Exit Sub
			End If

			Dim cFolderValue As String
			Dim Succesful As Boolean = False
			Dim MRUInvalidCheck As Boolean = False
			Dim MailString As String
			Dim ArrayLists As New List(Of clsLargeRegVals)
			Dim subItem As clsLargeRegVals
			Dim MailItem As Integer = -1

			StScr().CancelSavingVisible = False
			StScr().Initialize()
			ScrVisible = True

			' Converts "EmailFolderConnection" ("addr*:*path" entries joined by "*|*") into
			' "EmailFolder" ("addr*path" joined by "|"), the format GetPrevious and AddPrevious
			' read. Values are lowercased first, a leading "@" and anything from ";" are cut, and
			' only valid addresses with a non-empty path are kept.
			cFolderValue = INIRegistryLib.GetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "EmailFolderConnection", "-1")
			If cFolderValue <> "-1" Then
				Flow &= "b"
				StScr().Show()
				StScr().UpdateStatus("Compressing EmailFolderConnection...")
				LogLog("Compressing 'EmailFolderConnection' and saving as 'EmailFolder'")
				cFolderValue = cFolderValue.ToLower
				Dim Entries() As String = Split(cFolderValue, "*|*", , CompareMethod.Text)
				StScr().UpdateStatus("Compressing EmailFolderConnection 1/5...")
				For Each MailString In Entries
					If Not MailString.Contains("*:*") Then Continue For
					subItem = New clsLargeRegVals(Split(MailString, "*:*", , CompareMethod.Text)(0),
												   Split(MailString, "*:*", , CompareMethod.Text)(1))

					If Not subItem.MailAddress = "" Then
						If subItem.MailAddress.StartsWith("@") Then subItem.MailAddress = subItem.MailAddress.Substring(1)
						If subItem.MailAddress.Contains(";"c) Then subItem.MailAddress = subItem.MailAddress.Substring(0, subItem.MailAddress.IndexOf(";"c))
						If IsValidEmailFormat(subItem.MailAddress) Then
							If subItem.MailPath <> "" Then
								subItem.MailPath = GetDir(subItem.MailPath, True)
								ArrayLists.Add(subItem)
							End If
						End If
					End If

				Next
				StScr().UpdateStatus("Compressing EmailFolderConnection 2/5...")

				' Sorting brings equal addresses together so the backward loop can drop
				' neighbours. List.Sort is not stable, so which of two equal entries survives does
				' not depend on their original order.
				ArrayLists.Sort(Function(x, y) x.MailAddress.ToLower.CompareTo(y.MailAddress.ToLower))
				StScr().UpdateStatus("Compressing EmailFolderConnection 3/5...")
				For i As Integer = ArrayLists.Count - 2 To 0 Step -1
					If ArrayLists(i).MailAddress = ArrayLists(i + 1).MailAddress Then ArrayLists.RemoveAt(i + 1)
				Next
				StScr().UpdateStatus("Compressing EmailFolderConnection 4/5...")
				cFolderValue = ""
				For i As Integer = 0 To ArrayLists.Count - 1
					cFolderValue &= ArrayLists(i).MailAddress & "*" & ArrayLists(i).MailPath & m_SepExt
				Next
				If ArrayLists.Count > 0 Then cFolderValue = cFolderValue.Substring(0, cFolderValue.Length - m_SepExt.Length)
				INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "EmailFolder", cFolderValue, Microsoft.Win32.RegistryValueKind.String)
				StScr().UpdateStatus("Compressing EmailFolderConnection 5/5...")
				INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "EmailFolderConnection")
				INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "EmailFolderConnection")

				StScr().UpdateStatus("One moment please...")
			End If
			' Converts "KlantDomein" into "Dir1Connection" as concatenated "@domain;subdir"
			' entries, the format Domein and UpdateDomein parse. Each entry's leading "@" is what
			' ends the previous entry's value. Only the text before the first and second ";" of
			' each part is used.
			cFolderValue = INIRegistryLib.GetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "KlantDomein", "-1")
			If cFolderValue <> "-1" Then
				Flow &= "c"
				StScr().Show()
				StScr().UpdateStatus("Compressing DefaultDir1...")
				LogLog("Compressing 'KlantDomein' and saving as 'DefaultDir1'")
				ArrayLists.Clear()
				Dim Entries() As String = Split(cFolderValue, "@")
				MailItem = 0
				StScr().UpdateStatus("Compressing DefaultDir1 1/5...")
				Dim AddRess As String
				For Each AddRess In Entries

					If AddRess = "" Then Continue For
					If AddRess.Contains(";"c) Then
						subItem = New clsLargeRegVals()
						subItem.DomainName = Split(AddRess, ";")(0)
						subItem.SubdirName = Split(AddRess, ";")(1)

						If Not (subItem.DomainName = "" Or subItem.SubdirName = "") Then

							If Not subItem.DomainName.StartsWith("@") Then subItem.DomainName = "@" & subItem.DomainName
							subItem.DomainName = subItem.DomainName.Replace("'", "")

							' A domain is accepted only if "info" plus the domain passes the
							' address format check.
							If IsValidEmailFormat("info" & subItem.DomainName) Then ArrayLists.Add(subItem)
						End If
					End If
				Next
				StScr().UpdateStatus("Compressing DefaultDir1 2/5...")

				ArrayLists.Sort(Function(x, y) x.DomainName.ToLower.CompareTo(y.DomainName.ToLower))

				StScr().UpdateStatus("Compressing DefaultDir1 3/5...")
				For i As Integer = ArrayLists.Count - 2 To 0 Step -1
					If StrComp(ArrayLists(i).DomainName, ArrayLists(i + 1).DomainName, CompareMethod.Text) = 0 Then _
						ArrayLists.RemoveAt(i + 1)
				Next
				StScr().UpdateStatus("Compressing DefaultDir1 4/5...")
				cFolderValue = ""

				For i As Integer = 0 To ArrayLists.Count - 1
					cFolderValue &= (ArrayLists(i).DomainName & ";" & ArrayLists(i).SubdirName)
				Next
				INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "Dir1Connection", cFolderValue, Microsoft.Win32.RegistryValueKind.String)
				StScr().UpdateStatus("Compressing DefaultDir1 5/5...")
				INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "KlantDomein")
				INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "KlantDomein")

				StScr().UpdateStatus("One moment please...")
			End If
			' Same conversion for "CorrespondentieDomein" into "Dir2Connection", with identical
			' filtering, sorting and case-insensitive de-duplication.
			cFolderValue = INIRegistryLib.GetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "CorrespondentieDomein", "-1")
			If cFolderValue <> "-1" Then
				Flow &= "d"
				StScr().Show()
				StScr().UpdateStatus("Compressing DefaultDir2...")
				LogLog("Compressing 'CorrespondentieDomein' and saving as 'DefaultDir2'")
				ArrayLists.Clear()
				Dim Entries() As String = Split(cFolderValue, "@")
				MailItem = 0
				Flow &= "e"
				StScr().UpdateStatus("Compressing DefaultDir2 1/5...")
				For Each AddRess In Entries

					If AddRess = "" Then Continue For
					If AddRess.Contains(";"c) Then
						subItem = New clsLargeRegVals()
						subItem.DomainName = Split(AddRess, ";")(0)
						subItem.SubdirName = Split(AddRess, ";")(1)

						If Not (subItem.DomainName = "" Or subItem.SubdirName = "") Then

							If Not subItem.DomainName.StartsWith("@") Then subItem.DomainName = "@" & subItem.DomainName
							subItem.DomainName = subItem.DomainName.Replace("'", "")

							If IsValidEmailFormat("info" & subItem.DomainName) Then ArrayLists.Add(subItem)
						End If
					End If
				Next
				Flow &= "f"
				StScr().UpdateStatus("Compressing DefaultDir2 2/5...")

				ArrayLists.Sort(Function(x, y) x.DomainName.ToLower.CompareTo(y.DomainName.ToLower))

				Flow &= "g"
				StScr().UpdateStatus("Compressing DefaultDir2 3/5...")
				For i As Integer = ArrayLists.Count - 2 To 0 Step -1
					If StrComp(ArrayLists(i).DomainName, ArrayLists(i + 1).DomainName, CompareMethod.Text) = 0 Then _
						ArrayLists.RemoveAt(i + 1)
				Next
				Flow &= "h"
				StScr().UpdateStatus("Compressing DefaultDir2 4/5...")
				cFolderValue = ""

				For i As Integer = 0 To ArrayLists.Count - 1
					cFolderValue &= (ArrayLists(i).DomainName & ";" & ArrayLists(i).SubdirName)
				Next
				INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "Dir2Connection", cFolderValue, Microsoft.Win32.RegistryValueKind.String)
				StScr().UpdateStatus("Compressing DefaultDir2 5/5...")
				INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "CorrespondentieDomein")
				INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "CorrespondentieDomein")

				StScr().UpdateStatus("One moment please...")
			End If
			' Converts ";"-separated "MRUList" into "MRUFolders". Each path gets its original
			' position in PathIndex, and duplicates are removed case-insensitively after a path
			' sort. A second sort on PathIndex then restores the original order.
			cFolderValue = INIRegistryLib.GetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "MRUList", "-1")
			If cFolderValue <> "-1" Then
				Flow &= "i"
				StScr().Show()
				StScr().UpdateStatus("Compressing MRU Folders...")
				LogLog("Compressing 'MRUList' and saving as 'MRUFolders'")
				ArrayLists.Clear()
				Dim Entries() As String = Split(cFolderValue, ";")
				MailItem = 0
				StScr().UpdateStatus("Compressing MRU Folders 1/5...")
				For Each AddRess In Entries
					If AddRess = "" Then Continue For
					AddRess = GetDir(AddRess, True)
					subItem = New clsLargeRegVals(AddRess, MailItem)
					If IsValidPath(subItem.MailPath) Then
						ArrayLists.Add(subItem)
						MailItem += 1
					End If

				Next
				StScr().UpdateStatus("Compressing MRU Folders 2/5...")
				ArrayLists.Sort(Function(x, y) x.MailPath.ToLower.CompareTo(y.MailPath.ToLower))
				StScr().UpdateStatus("Compressing MRU Folders 3/5...")
				For i As Integer = ArrayLists.Count - 2 To 0 Step -1
					If ArrayLists(i).MailPath.ToLower = ArrayLists(i + 1).MailPath.ToLower Then
						ArrayLists.RemoveAt(i + 1)
					End If
				Next
				StScr().UpdateStatus("Compressing MRU Folders 4/5...")
				ArrayLists.Sort(Function(x, y) x.PathIndex.CompareTo(y.PathIndex))

				StScr().UpdateStatus("Compressing MRU Folders 5/5...")

				cFolderValue = ""
				For i As Integer = 0 To ArrayLists.Count - 1
					cFolderValue &= ArrayLists(i).MailPath & ";"
				Next
				If ArrayLists.Count > 0 Then cFolderValue = cFolderValue.Substring(0, cFolderValue.Length - ";".Length)
				INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "MRUFolders", cFolderValue, Microsoft.Win32.RegistryValueKind.String)
				INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "MRUList")
				INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "MRUList")
			End If
			' A "MRUFolders" value containing ";" is rewritten with "|" as "MRUFolderList". A
			' value with a single folder (no ";") is left in place.
			cFolderValue = INIRegistryLib.GetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "MRUFolders", "-1")
			If cFolderValue <> "-1" Then
				Flow &= "j"
				If cFolderValue.Contains(";") Then
					LogLog("Compressing 'MRUFolders' and saving as 'MRUFolderList'")
					cFolderValue = cFolderValue.Replace(";", "|")
					INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "MRUFolderList", cFolderValue, Microsoft.Win32.RegistryValueKind.String)
					INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "MRUFolders")
				End If
			End If
			Succesful = True
			Try
				Flow &= "k"
				LogLog("Checking 'MRUFolderList'")
				Dim MRUFolderList As List(Of String) = RegToList(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "MRUFolderList", "|")
				Dim ListOfInvalids As New List(Of Integer)
				Dim MRuPath As String = ""
				'Check for paths that aren't valid on the beginning
				For i As Integer = 0 To MRUFolderList.Count - 1
					MRuPath = MRUFolderList.Item(i)
					If MRuPath.Length < 3 Then
						ListOfInvalids.Add(i)
						Continue For
					End If
					If Not (MRuPath.Substring(1, 2) = ":\" Or MRuPath.StartsWith("\\")) Then
						ListOfInvalids.Add(i)
					End If
				Next
				MRUInvalidCheck = False
				If ListOfInvalids.Count > 0 Then
					Flow &= "l"
					' Removing from the highest collected index down keeps the lower stored
					' indexes valid.
					For i As Integer = ListOfInvalids.Count - 1 To 0 Step -1
						MRUFolderList.RemoveAt(ListOfInvalids(i))
					Next
					MRUInvalidCheck = True
				End If
				' Distinct compares exactly, so entries differing only in case both stay. The list
				' is written back only when something changed.
				If MRUFolderList.Count <> MRUFolderList.Distinct.ToList().Count Then
					Flow &= "m"
					MRUFolderList = MRUFolderList.Distinct.ToList()
					MRUInvalidCheck = True
				End If
				If MRUInvalidCheck Then
					LogLog("'MRUFolderList' has been fixed and will be saved")
					ListToReg(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "MRUFolderList", "|", MRUFolderList)
				End If
				Succesful = True
			Catch ex As Exception
				LogError(ex, "Check MRUList")
				Succesful = False
			End Try

			INIRegistryLib.SetM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "MRUsChecked", Succesful.ToString, Microsoft.Win32.RegistryValueKind.String)

		Catch ex As Exception
			LogError(ex)
		Finally
			If ScrVisible Then StScr().Verberg()
			LogMethodTrace("CompressUpdateAndRepair (" & Flow & ")", False)
		End Try
	End Sub

	''' <summary>
	''' Accepts only paths starting with a drive root such as "C:\". The remainder may not contain
	''' invalid path characters or ":", "/", "?", "*" or a double quote. For example "C:\Data\x"
	''' passes, while "C:\a:b" and "\\server\share" fail. A string shorter than 3 characters makes
	''' Substring throw, which is logged and gives False.
	''' </summary>
	Friend Function IsValidPath(PathName As String) As Boolean
		Try
			Dim DriveRegex As New Regex("^[a-zA-Z]:\\$")
			If Not DriveRegex.IsMatch(PathName.Substring(0, 3)) Then Return False
			Dim strTheseAreInvalidFileNameChars As String = New String(System.IO.Path.GetInvalidPathChars())
			strTheseAreInvalidFileNameChars += ":/?*" & ChrW(34)
			Dim containsABadCharacter As New Regex("[" + Regex.Escape(strTheseAreInvalidFileNameChars) + "]")
			If containsABadCharacter.IsMatch(PathName.Substring(3, PathName.Length - 3)) Then Return False

			Return True
		Catch ex As Exception
			LogError(ex, "IsValidPath (" & PathName & ")")
			Return False
		End Try
	End Function

	''' <summary>
	''' Holder for one entry during the migration in CompressUpdateAndRepair. The address/path
	''' constructor is used for email-folder links, the parameterless one for domain/subfolder
	''' pairs, and the path/index constructor for MRU folders, where PathIndex keeps the original
	''' order.
	''' </summary>
	Class clsLargeRegVals

		Sub New()
			MailAddress = ""
			MailPath = ""
			PathIndex = -1
			DomainName = ""
			SubdirName = ""

		End Sub

		Sub New(ByVal MailAddress As String, ByVal MailPath As String)
			Me.MailAddress = MailAddress
			Me.MailPath = MailPath
		End Sub
		Sub New(ByVal MailPath As String, ByVal PathIndex As Integer)
			Me.MailPath = MailPath
			Me.PathIndex = PathIndex
		End Sub

		Property MailAddress As String = ""
		Property MailPath As String = ""
		Property PathIndex As Integer = -1

		Property DomainName As String = ""
		Property SubdirName As String = ""
	End Class

End Module
