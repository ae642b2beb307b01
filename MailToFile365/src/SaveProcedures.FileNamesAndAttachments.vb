' Builds file names for saved mails and their attachments, links attachment records to Redemption
' attachments, saves attachments, and files a mail in Outlook once it has been archived.
' GetFileName joins the parts held on M2F_Mail.FileName with separator text from user settings.
' GetExt supplies extensions that can override the stored one. MoveMail first closes any open
' inspector through GetInspector and TryCloseInspector, with RunCollect switched off around the
' close. It then stamps user properties, saves the item and moves it. Several routines append
' letters to an ErrorPart string as they run and log it, so a failure shows how far the routine
' got.
Option Compare Binary
Option Explicit On

Imports System.IO
Imports M2FRoutines

Imports Redemption
Imports Microsoft.Office.Interop.Outlook
Imports M2FRoutines.BasicFunctions
Imports Microsoft.Office.Interop
Imports MailToFile365.M2F_Attachment


Partial Module SaveProcedures

	''' <summary>
	''' Splits the attachment's Filename into name and extension, finding the dot in OriginalName.
	''' Example: OriginalName "report.pdf" gives Pos 7, and Filename "report_1.pdf" has "_1.pdf"
	''' from position 7, which does not match ".pdf". Ext therefore becomes ".pdf", and the last dot
	''' of Filename, at 9, gives Name "report_1".
	''' </summary>
	Private Function GetAttFileNameParts(ByRef AttData As M2F_Attachment) As FNParts
		Try
			GetAttFileNameParts = New FNParts

			Dim Pos As Short = CShort(InStrRev(AttData.OriginalName, "."))
			' Without a dot in the original name, the whole Filename is the name and the extension
			' is empty.
			If Pos = 0 Then
				' There must be an extension.
				GetAttFileNameParts.Name = AttData.Filename
				GetAttFileNameParts.Ext = ""
			ElseIf Mid$(AttData.Filename, Pos) Like Mid$(AttData.OriginalName, Pos) Then
				GetAttFileNameParts.Name = Left$(AttData.Filename, Pos - 1)
				GetAttFileNameParts.Ext = Mid$(AttData.Filename, Pos)
			Else
				' The extension always comes from the original name, even when the stored Filename
				' ends differently.
				GetAttFileNameParts.Ext = Mid$(AttData.OriginalName, Pos)
				Pos = CShort(InStrRev(AttData.Filename, "."))
				If Pos = 0 Then
					' This should not be possible.
					GetAttFileNameParts.Name = AttData.Filename
				Else
					GetAttFileNameParts.Name = Left$(AttData.Filename, Pos - 1)
				End If
			End If
		Catch Ex As Exception
			' Any error, including a dot position too large for Short, is logged and gives Nothing
			' instead of parts.
			LogError(Ex, "GetAttFileNameParts")
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Composes the mail's file name from its FileName parts. With DateFirst the order is date,
	''' separator, subject, sender/receiver part and extra. Otherwise the date comes after the
	''' subject, wrapped in SignOpen and SignClose. Example: subject "Offer", date part "D", signs
	''' "[" "]" and Extension ".msg" give "Offer[D].msg". A non-empty Ext, such as a GetExt result,
	''' replaces .FileName.Extension.
	''' </summary>
	Public Function GetFileName(ByRef MyMail As M2F_Mail, Optional ByRef Ext As String = "") As String
		Try
			Dim fn As String = ""
			' fixed 6.10.0: continued...
			Dim Sender As String
			With MyMail
				' Direction picks which user setting supplies the separator text held in Sender;
				' the variable holds no address.
				If .MailStatus(False) = M2F_Mail.M2F_MailStatus.Outgoing Then
					Sender = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, LanReg.REG().PrefixOutBeforeSubjectIDString, LanReg.REG().PrefixOutBeforeSubjectValueDefault)
				Else
					Sender = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, LanReg.REG().PrefixInBeforeSubjectIDString, LanReg.REG().PrefixInBeforeSubjectValueDefault)
				End If
				' Strips one enclosing pair of matching single or double quotes, so a setting can
				' keep outer spaces. "' - '" becomes " - ". And binds tighter than Or, so each
				' quote type is checked as a pair.
				If Left$(Sender, 1) = Chr(39) And Right$(Sender, 1) = Chr(39) Or Left$(Sender, 1) = Chr(34) And Right$(Sender, 1) = Chr(34) Then
					Sender = Sender.Substring(1, Sender.Length - 2)
				End If
				' fixed 6.10.0: until here....
				If LanReg.REG().DateFirst Then
					' Like "" matches only an empty string, and then a single space separates the
					' date from the subject.
					If Sender Like "" Then
						fn = .FileName.DateTimePart & Chr(32) & .FileName.MsgSubjectPart & .FileName.SndRecPart & .FileName.Extra
					Else
						' changed Version 4.3.10
						fn = .FileName.DateTimePart & Sender & .FileName.MsgSubjectPart & .FileName.SndRecPart & .FileName.Extra
					End If
				Else
					' Without a date part, no SignOpen/SignClose are added, and LTrim drops
					' leading spaces from the subject part.
					If .FileName.DateTimePart = "" Then
						fn = LTrim(.FileName.MsgSubjectPart & .FileName.SndRecPart & .FileName.Extra)
					Else
						fn = LTrim(.FileName.MsgSubjectPart & .FileName.SndRecPart & MyMail.Settings.SignOpen & .FileName.DateTimePart & MyMail.Settings.SignClose & .FileName.Extra)
					End If
				End If
				If Ext = "" Then
					fn = fn & .FileName.Extension
				Else
					fn = fn & Ext
				End If
				' The prefix goes before everything, joined by the same separator text or by a
				' space when that text is empty.
				If .FileName.Prefix <> "" Then
					If Sender = "" Then
						fn = .FileName.Prefix & Chr(32) & fn
					Else
						fn = .FileName.Prefix & Sender & fn
					End If
				End If
			End With
			Return fn

		Catch Ex As Exception
			' On error the result is "", so callers must treat an empty name as a failure.
			LogError(Ex, "GetFileName [1]")
			Return ""
		End Try
	End Function

	''' <summary>
	''' Returns "" for null or blank arguments. Otherwise the result is GetDir(PathName, True)
	''' followed directly by FileName, with no separator added here.
	''' </summary>
	Public Function GetFileName(ByVal PathName As String, ByVal FileName As String) As String
		Try
			If PathName Is Nothing Then Return ""
			If FileName Is Nothing Then Return ""
			If PathName.ToString.Trim = "" Then Return ""
			If FileName.ToString.Trim = "" Then Return ""

			GetFileName = M2FLib.GetDir(PathName, True) & FileName
		Catch Ex As Exception
			LogError(Ex, "GetFileName [2]")
			Return ""
		End Try
	End Function

	''' <summary>
	''' Links every attachment record lacking an AttObject to an attachment of oRDOMail with the
	''' same file name. Returns True when there are no records or the pass completes. Returns False
	''' on a missing RDO mail or collection, or on an error. In that case the letters in ErrorPart
	''' are logged to show the last step reached.
	''' </summary>
	Private Function CheckAttachments(ByRef m2f As M2F_Mail) As Boolean
		Dim ErrorPart As String = ""
		Try
			If m2f Is Nothing Then Return False

			ErrorPart &= "a"

			' An empty list needs no RDO mail at all, so success comes before the null checks.
			If m2f.MyAttachments.Count = 0 Then Return True     ' OoK (0 or more)
			ErrorPart &= "b"

			If m2f.oRDOMail Is Nothing Then
				ErrorPart &= "c1"
				LogLog("[Err???]: RDOMail Object is Nothing!")
				Return False
			End If
			If m2f.oRDOMail.Attachments Is Nothing Then
				ErrorPart &= "c2"
				LogLog("[Err???]: RDOMail.Attachments is Nothing!")
				Return False
			End If

			' Assign AttObject to MyAttachment
			' Lees eerst de Attachment filenames in
			Dim Checked As New List(Of Integer)
			Dim AttFiles As New List(Of String)
			' The RDO collection is 1-based while AttFiles is 0-based, which is why index tdx
			' later maps to Item(tdx + 1).
			For C As Integer = 1 To m2f.oRDOMail.Attachments.Count
				ErrorPart &= "d"
				AttFiles.Add(m2f.oRDOMail.Attachments.Item(C).FileName)
			Next

			LogValue("m2f.MyAttachments.Count", m2f.MyAttachments.Count.ToString)
			If m2f.MyAttachments.Count > 0 Then
				ErrorPart &= "e"
				LogValue("m2f.MyAttachments(0) Is Nothing", (m2f.MyAttachments(0) Is Nothing).ToString)
			End If

			' OK, cycle through the attachments.
			For AttX As Integer = 0 To m2f.MyAttachments.Count - 1
				ErrorPart &= "f"
				If m2f.MyAttachments(AttX) Is Nothing Then
					ErrorPart &= "1"
				Else
					' Search in the ClassFileAttachment file for AttData (by forcing ref AttObject and error generation).
					If m2f.MyAttachments(AttX).AttObject Is Nothing Then
						ErrorPart &= "g"
						' XLsearch the array for the matching name.
						For tdx As Integer = 0 To AttFiles.Count - 1
							ErrorPart &= "h"
							' Names must match exactly, including case. Checked stops two records
							' with the same name from binding to one attachment: two "image.png"
							' records get items 1 and 2 in order. A record whose name matches
							' nothing keeps a Nothing AttObject, yet the result is still True.
							If AttFiles(tdx) = m2f.MyAttachments(AttX).OriginalName Then
								ErrorPart &= "i"
								If Not Checked.Contains(tdx) Then
									' It is a bargain.
									ErrorPart &= "j"
									m2f.MyAttachments(AttX).AttObject = m2f.oRDOMail.Attachments.Item(tdx + 1)
									Checked.Add(tdx)
									Exit For
								End If
							End If
						Next
					End If
				End If
			Next
			ErrorPart &= "k"
			CheckAttachments = True
		Catch Ex As Exception
			LogError(Ex, "CheckAttachments (" & ErrorPart & ")")
			Return False
		End Try
	End Function

#Region "Item Move"
	''' <summary>
	''' Compares two full paths without regard to case. When both end in a four-character ".xxx"
	''' suffix, base and suffix are compared separately; otherwise the whole strings are. Either
	''' way, "C:\A\Mail.MSG" equals "c:\a\mail.msg".
	''' </summary>
	Private Function FullNamesEqual(ByRef Name1 As String, ByRef Name2 As String) As Boolean
		' Old Filename is the complete file path+file.
		' Eliminate possible case differences, but it must be the same path, file, and extension!

		If Len(Name1) >= 4 AndAlso Len(Name2) >= 4 AndAlso Mid$(Name1, Len(Name1) - 3, 1) Like "." AndAlso Mid$(Name2, Len(Name2) - 3, 1) Like "." Then
			Dim n0 As String = LCase(Left$(Name1, Len(Name1) - 4))
			Dim n1 As String = LCase(Left$(Name2, Len(Name2) - 4))
			Return n0 = n1 AndAlso LCase(Right$(Name1, 4)) = LCase(Right$(Name2, 4))
		End If
		Return LCase(Name1) = LCase(Name2)
	End Function

	''' <summary>
	''' Renames the file so its extension becomes .zip and returns the new path. Returns "" without
	''' renaming when the name already ends in .zip, in any case. "C:\out\m.msg" becomes
	''' "C:\out\m.zip". "C:\x.y\mail" becomes "C:\x.y\mail.zip", because its last dot lies before
	''' the last backslash. Rename errors are not caught here.
	''' </summary>
	Private Function RenameExtensionToZip(ByVal FullNameOld As String) As String
		'  1. Prepare the msg file for zipping - rename the extension to .zip - to avoid conflicts when both .exe and .msg exist.

		If StrComp(Right$(FullNameOld, Len(".zip")), ".zip", CompareMethod.Text) = 0 Then Return ""
		Dim PosLastDir As Integer
		Dim PosLastDot As Integer
		Dim FullNameNew As String

		PosLastDir = InStrRev(FullNameOld, "\", -1, CompareMethod.Binary)

		PosLastDot = InStrRev(FullNameOld, ".", -1, CompareMethod.Binary)
		If PosLastDot = 0 Or PosLastDot < PosLastDir Then
			FullNameNew = FullNameOld & ".zip"
		Else
			' Left$ keeps the dot, so only "zip" is appended.
			FullNameNew = Left$(FullNameOld, PosLastDot) & "zip"
		End If

		' Deleting an existing target first keeps Rename from failing on an existing name.
		If File.Exists(FullNameNew) Then Kill(FullNameNew)
		Rename(FullNameOld, FullNameNew)

		Return FullNameNew
	End Function

	''' <summary>
	''' Success is judged by the file existing after the save and a DoEvents pass, not just by the
	''' absence of an exception. Errors are logged and reported as False.
	''' </summary>
	Private Function TrySaveAtt(ByVal Att As Microsoft.Office.Interop.Outlook.Attachment, ByVal FullName As String) As Boolean
		Try
			Att.SaveAsFile(FullName)
			System.Windows.Forms.Application.DoEvents()
			Return File.Exists(FullName)
		Catch Ex As Exception
			LogError(Ex, "TrySaveAtt (FullName= " & FullName & ")")
			Return False
		End Try
	End Function

	''' <summary>
	''' Same steps as the Outlook overload, for a Redemption attachment.
	''' </summary>
	Private Function TrySaveAtt(ByVal Att As Redemption.RDOAttachment, ByVal FullName As String) As Boolean
		Try
			Att.SaveAsFile(FullName)
			System.Windows.Forms.Application.DoEvents()
			Return File.Exists(FullName)
		Catch Ex As Exception
			LogError(Ex, "TrySaveAtt (FullName= " & FullName & ")")
			Return False
		End Try
	End Function

	''' <summary>
	''' Checks every item in the folder, considering only MailItems, and returns True at the first
	''' whose stored ID equals IDValue; the cost grows with folder size.
	''' </summary>
	Private Function InFolder(ByRef FolderObj As MAPIFolder, ByRef IDValue As Integer) As Boolean
		For Each itm As Object In FolderObj.Items
			If TypeOf itm Is Microsoft.Office.Interop.Outlook.MailItem AndAlso UserPropsModule.OLMail_getID(CType(itm, Microsoft.Office.Interop.Outlook.MailItem)) = IDValue Then Return True
		Next
		Return False
	End Function

	''' <summary>
	''' Files an archived mail in Outlook. It goes to Deleted Items when RemoveFromOL is set, or to
	''' Sent Mail when it sits in the add-in's temp folder and is not being sent. Returns False only
	''' when MyItem is lost or an exception occurs, so True does not prove that a move took place.
	''' </summary>
	Public Function MoveMail(ByRef MyItem As M2F_Mail, Optional ByVal FullName As String = "", Optional ByVal UserProp As String = "") As Boolean
		' Properties are used rather than arguments so the function could possibly also being used externally.
		Dim fldrArchive As MAPIFolder = Nothing
		Dim ErrorPart As String = "a"
		Try
			LogMethodTrace("MoveMail", True)
			Dim StoreIDValue As String = ""

			Dim tEntryID As String
			Dim Insp As Inspector = GetInspector(MyItem)
			Dim TempItem As M2F_Mail = Nothing
			If Insp Is Nothing Then
				ErrorPart &= "b"
				LogLog("Geen inspector gevonden")
			Else
				ErrorPart &= "c"
				' The EntryID read before closing decides how MyItem is restored afterwards. An
				' item without one is put back from the reference kept in TempItem.
				tEntryID = MyItem.EntryID
				' ReSharper disable once ConditionIsAlwaysTrueOrFalse
				If tEntryID Is Nothing Or tEntryID = "" Then
					ErrorPart &= "d"
					TempItem = MyItem
				End If
				LogLog("Nu inspector.close aanroepen..")
				' Inspector.Close results in AddInCode -> WindowBeforeClosing(ByVal Wn As Microsoft.Office.Interop.Outlook.Inspector, ByRef Cancel As Boolean) 
				RunCollect = False
				If Not TryCloseInspector(Insp, MyItem) Then
					ErrorPart &= "e"
					LogLog("Closing Inspector FAILED!")
				End If
				RunCollect = True
				' ReSharper disable once ConditionIsAlwaysTrueOrFalse
				If tEntryID Is Nothing Or tEntryID = "" Then
					ErrorPart &= "f"
					MyItem = TempItem
					LogLog("MyItem weer aangemaakt via MyItemCopy")
				Else
					If MyItem Is Nothing Then
						ErrorPart &= "g"
						MyItem.Make(FolderManipulation.getMAPI.GetItemFromID(tEntryID), False)
						LogLog("MyItem weer aangemaakt via EntryID")
					End If
				End If
			End If
			Insp = Nothing
			If MyItem Is Nothing Then
				ErrorPart &= "h"
				LogError("MyItem is nothing!", -292624)
				Return False
			End If
			LogValue("MyItem.IsMsgFile", MyItem.IsMsgFile.ToString)
			ErrorPart &= "i"
			' A .msg file is not an Outlook item, so there is nothing to move and the call counts
			' as success.
			If MyItem.IsMsgFile Then Return True
			StoreIDValue = MyItem.MailStoreID
			' Falls back to the parent folder's store ID. A failure here is swallowed and leaves
			' StoreIDValue empty for the folder lookups below.
			If StoreIDValue = "" Then
				Try
					ErrorPart &= "j"
					StoreIDValue = MyItem.ParentMAPIFolder.StoreID
					MyItem.MailStoreID = StoreIDValue
				Catch Ex As Exception
					ErrorPart &= "K"
				End Try
			End If
			With MyItem
				If .RemoveFromOL And FullName <> "" Then
					Try
						ErrorPart &= "l"
						' Removal is cancelled when the saved file cannot be found. With an empty
						' FullName, no check is made and RemoveFromOL stands.
						If Not File.Exists(FullName) Then
							ErrorPart &= "m"
							' 003
							.RemoveFromOL = False
							LogLog("Changed remove value: FILE NOT FOUND SO DON'T REMOVE FROM OUTLOOK!")
							' 002
						End If
					Catch Ex As Exception
						ErrorPart &= "N"
						LogError(Ex, "FileExists of this file: '" & FullName & "'")
					End Try
				End If
				LogStoreID(StoreIDValue, "StoreID", False)
				LogValue(".RemoveFromOL", Bool2String(.RemoveFromOL))

				If .RemoveFromOL Then
					ErrorPart &= "o"
					fldrArchive = GetMAPIDefaultFolder(OlDefaultFolders.olFolderDeletedItems, StoreIDValue, True)
					' A mail already in Deleted Items gets no target, so it is not moved.
					If MyItem.ParentMAPIFolder Is fldrArchive Then
						fldrArchive = Nothing
					End If
				Else
					ErrorPart &= "p"
					If PublicValues.MainAddIn.OLMailTempFolder IsNot Nothing Then
                        ErrorPart &= "q"
                        If MyItem.ParentMAPIFolder IsNot Nothing Then
                            ErrorPart &= "r"
                            ' The temp folder is recognised by name and store ID together, since
                            ' names alone can repeat across stores.
                            If MyItem.ParentMAPIFolder.Name = PublicValues.MainAddIn.OLMailTempFolder.Name And MyItem.ParentMAPIFolder.StoreID = PublicValues.MainAddIn.OLMailTempFolder.StoreID Then
                                ErrorPart &= "s"
                                LogLog("Mail staat in M2F Temp folder")
                                If Not MyItem.ItemSending Then
                                    ErrorPart &= "t"
                                    fldrArchive = GetMAPIDefaultFolder(OlDefaultFolders.olFolderSentMail, StoreIDValue, True)
                                    If fldrArchive Is Nothing Then
                                        ErrorPart &= "u"
                                        LogError("Store Folder Is Nothing ondanks StoreID", -447)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
				If fldrArchive Is Nothing Then
					ErrorPart &= "v"
					LogLog("MyItem NOT moved, or already deleted (fldr Is Nothing)")
				End If

				ErrorPart &= "w"
				' User props added up front, merely in case the mail is being moved due to an error.
				.AddUserProperty(UserProp_MailToFile_Info, OlUserPropertyType.olText, ">]")
				' 003
				.AddUserProperty(UserProp_ArchDD, OlUserPropertyType.olDateTime, Now())
				' 005
				' 007
				Try
					' ArchNr receives nextID when it is missing or zero, and also whenever reading
					' it throws.
					If .UserProperties.Find(UserProp_ArchNr) Is Nothing Then
						.AddUserProperty(UserProp_ArchNr, OlUserPropertyType.olNumber, nextID)
					ElseIf .UserProperties(UserProp_ArchNr).Value = 0 Then
						'  -> If there - OK.
						.AddUserProperty(UserProp_ArchNr, OlUserPropertyType.olNumber, nextID)
					End If
				Catch Ex As Exception
					.AddUserProperty(UserProp_ArchNr, OlUserPropertyType.olNumber, nextID)
				End Try
				' 007
				If UserProp = "" Then
					.AddUserProperty(UserProp_ArchOK, OlUserPropertyType.olText, ">]")
				Else
					' Basically false: the OL item is not checked at all.
					.AddUserProperty(UserProp_ArchOK, OlUserPropertyType.olText, UserProp)
				End If
				' 0B006
				If .OutlookSubject <> .MySubject Then
					' The Outlook subject is overwritten with MySubject so the saved item matches
					' the archived copy.
					.OLItem.Subject = .MySubject
					LogLog("Outlook Subject changed into '" & .OLItem.Subject & "'")
				End If
				' 0B006
				.Save()

				Dim NewLoc As Object = Nothing
				' Move returns the moved object, but NewLoc and FolderPath only steer the log
				' messages here.
				If Not fldrArchive Is Nothing AndAlso .ParentMAPIFolder IsNot fldrArchive Then
					ErrorPart &= "x"
					NewLoc = .Move(fldrArchive)
					If fldrArchive.FolderPath <> "" And Not NewLoc Is Nothing Then
						ErrorPart &= "y"
						LogLog("Mail moved to " & fldrArchive.FolderPath)
					Else
						If fldrArchive.FolderPath = "" Then
							ErrorPart &= "z"
							LogLog("Mail possibly NOT moved: FolderPath is Nothing")
						End If
						If NewLoc Is Nothing Then
							ErrorPart &= "1"
							LogLog("Mail possibly NOT moved: Moved Object is Nothing")
						End If
						Try
							ErrorPart &= "5"
						Catch Ex As Exception
							ErrorPart &= "6"
						End Try
					End If
				Else
					ErrorPart &= "2"
					LogLog("Mail NOT moved")
				End If

				.Save()
			End With
			ErrorPart &= "3"
			Return True
		Catch Ex As Exception
			ErrorPart &= "4"
			LogError(Ex)
			Return False
		Finally
			fldrArchive = Nothing
			LogMethodTrace("MoveMail (" & ErrorPart & ")", False)
		End Try
	End Function

	''' <summary>
	''' A .msg file is discarded on close, while an Outlook item is saved. Errors are logged and
	''' reported as False.
	''' </summary>
	Private Function TryCloseInspector(ByVal Insp As Inspector, ByVal EMail As M2F_Mail) As Boolean
		Try
			Dim CloseOption As OlInspectorClose
			If EMail.IsMsgFile Then
				CloseOption = OlInspectorClose.olDiscard
			Else
				CloseOption = OlInspectorClose.olSave
			End If
			Insp.CurrentItem.Close(CloseOption)
			Return True
		Catch Ex As Exception
			LogError(Ex, "TryCloseInspector")
			Return False
		End Try
	End Function

#End Region

	''' <summary>
	''' Searches the top-level folders whose FolderPath starts with OLStore, then their direct
	''' subfolders, for a FolderPath matching OLFolderPath. Both tests use Like, so wildcard
	''' characters act as patterns. Only one level below the top is searched. On error it logs and
	''' returns the function's default, Nothing.
	''' </summary>
	Private Function GetOLStoreFolder(ByRef OLStore As String, ByRef OLFolderPath As String) As MAPIFolder

		On Error GoTo leave
		' An empty store name gives Nothing at once.
		If OLStore Like "" Then Return Nothing
		Dim topchildfolder As MAPIFolder
		Dim SF1 As MAPIFolder
		Dim SF2 As Folders

		For Each topchildfolder In FolderManipulation.getMAPI.Folders
			If Left$(topchildfolder.FolderPath, Len(OLStore)) Like OLStore Then
				SF2 = topchildfolder.Folders
				If SF2.Count <= 0 Then Exit For
				For Each SF1 In SF2
					If SF1.FolderPath Like OLFolderPath Then
						Return SF1
					End If
				Next
			End If
		Next
		Return Nothing

leave:
		PublicValues.Logger.ErrorR("GetOLStoreFolder: " & Err.Description, Err.Number)
	End Function

	Private Function GetInspector(ByRef MyItem As M2F_Mail) As Microsoft.Office.Interop.Outlook.Inspector
		Return AddInCode.GetInsp(MyItem)
	End Function

	''' <summary>
	''' Maps a save option to its extension, including the dot. Unknown options give "", which
	''' GetFileName treats as keeping the mail's stored extension.
	''' </summary>
	Public Function GetExt(ByRef sao As SaveAsOption) As String
		Select Case sao
			Case SaveAsOption.saoMSG
				Return ".msg"
			Case SaveAsOption.saoPDF
				Return ".pdf"
			Case SaveAsOption.saoRTF
				Return ".rtf"
			Case SaveAsOption.saoTXT
				Return ".txt"
			Case SaveAsOption.saoHTM
				Return ".htm"
			Case Else
				Return ""
		End Select
	End Function


End Module
