' Writes mail data to XML files through one shared XmlWriter, plus two small side files (a list of
' subdirectory names and a folder date) inside a given directory. For a mail file, call
' CreateXmlFile or CreateLegacyXml to open the writer and root element, then AddProperties one or
' more times, then SaveFile to close it. Legacy must match the create call used: when it is set,
' AddProperties wraps each property set in its own MailItem inside the MailItems root. Each method
' clears ErrorMsg on entry and leaves its failure text there. CloseXmlWriter releases the writer
' on every path.
Imports System.IO
Imports System.Xml
Imports EFLibrary

Friend Class MailSave
	''' <summary>
	''' Shared by every method, so a mail file and WriteAllSubdirs or WriteFolderDate must not be
	''' interleaved; the later call replaces the open writer.
	''' </summary>
	Private _XmlWriter As XmlWriter
	Private _ErrorMsg As String = ""
	Private _Directory As String = ""
	Private _LegacyFileName As String = ""
	''' <summary>
	''' When True, AddProperties opens and closes a MailItem element around each property set.
	''' </summary>
	Private _Legacy As Boolean = False

	Private _MSFlow As String = ""

	Friend Property Legacy() As Boolean
		Get
			Return _Legacy
		End Get
		Set(ByVal value As Boolean)
			_Legacy = value
		End Set
	End Property

	Friend Property LegacyFileName() As String
		Get
			Return _LegacyFileName
		End Get
		Set(ByVal value As String)
			_LegacyFileName = value
		End Set
	End Property

	''' <summary>
	''' The target directory must already exist and is not created. An existing file of the same
	''' name is deleted first. On success the writer stays open with the MailItem root started,
	''' ready for AddProperties.
	''' </summary>
	Friend Function CreateXmlFile(ByVal FullName As String) As Boolean
		ClearErrorMsg()
		Dim fi As FileInfo
		Try
			fi = New FileInfo(FullName)
			If Not System.IO.Directory.Exists(fi.DirectoryName) Then
				_ErrorMsg = "Directory not found: '" & fi.DirectoryName & "'"
				Return False
			End If
			If FileFound(fi.FullName, _MSFlow) Then File.Delete(fi.FullName)
			_XmlWriter = XmlWriter.Create(fi.FullName, WriterSettings)

			' The True argument writes standalone="yes" in the XML declaration.
			_XmlWriter.WriteStartDocument(True)
			_XmlWriter.WriteComment("MailToFile Single Email Data")
			_XmlWriter.WriteComment("----------------------------")
			_XmlWriter.WriteComment("This file should have been processed by the MailToFile Service Software.")
			_XmlWriter.WriteComment("Please contact your helpdesk or ICT desk immediately!")
			_XmlWriter.WriteComment("Or check www.product-support.example and send an email to helpdesk@product-support.example.")

			_XmlWriter.WriteStartElement("MailItem")
			Return True
		Catch ex As Exception
			_ErrorMsg = "CreateXmlFile: " & ex.Message
			' KeepErrorMsg True keeps the CreateXmlFile message rather than replacing it with a
			' close error.
			CloseXmlWriter(True)
			Return False
		Finally
			fi = Nothing
		End Try
	End Function

	''' <summary>
	''' Opens LegacyFileName with a MailItems root. Nothing is written until a file name has been
	''' set.
	''' </summary>
	Friend Function CreateLegacyXml() As Boolean
		ClearErrorMsg()
		Try
			If _LegacyFileName = "" Then
				_ErrorMsg = "No Legacy filename provided!"
				Return False
			End If
			_XmlWriter = XmlWriter.Create(_LegacyFileName, WriterSettings)
			_XmlWriter.WriteStartDocument(True)
			_XmlWriter.WriteComment("MailToFile Mail Data - (C) " & Year(Now).ToString & " Example Software bv, Sampletown, The Netherlands")
			_XmlWriter.WriteComment("---------------------------------------------------------------------------------")

			_XmlWriter.WriteStartElement("MailItems")
			Return True
		Catch ex As Exception
			_ErrorMsg = "CreateLegacyXml: " & ex.Message
			CloseXmlWriter(True)
			Return False
		End Try
	End Function

	''' <summary>
	''' Writes each XmlName/XmlValue pair as a text element in list order. When MailID is given, an
	''' mi_MailID value that differs from it, ignoring case, sets ErrorMsg and makes the result
	''' False. The loop still finishes, so the element is written and the file stays well formed.
	''' </summary>
	Friend Function AddProperties(ByVal PropertyList As List(Of Values), Optional ByVal MailID As String = "") As Boolean
		If _XmlWriter Is Nothing Then
			_ErrorMsg = "Xml file not yet created. Call 'CreateXmlFile' first!"
			Return False
		End If

		ClearErrorMsg()
		' Breadcrumb trail appended to the error text on failure. With Legacy set and no MailID,
		' an exception while writing the second property gives "abcc" then "j", reported as
		' "(abccj)".
		Dim Where As String = "a"
		Try
			Dim returnvalue As Boolean = True
			Dim ElementName As String = ""
			Dim ElementValue As String = ""
			If _Legacy Then _XmlWriter.WriteStartElement("MailItem")
			Where = Where & "b"
			For i As Integer = 0 To PropertyList.Count - 1
				Where = Where & "c"
				ElementName = PropertyList(i).XmlName
				ElementValue = PropertyList(i).XmlValue
				If ElementName = "mi_Body" Then
					ElementValue = ConvertToUnicode(ElementValue)
				End If
				_XmlWriter.WriteElementString(ElementName, ElementValue)
				If MailID <> "" Then
					Where = Where & "d"
					If ElementName = "mi_MailID" Then
						Where = Where & "e"
						' CompareMethod.Text makes "ABC" equal to "abc". With several mismatches,
						' only the last message is kept.
						If StrComp(ElementValue, MailID, CompareMethod.Text) <> 0 Then
							Where = Where & "f"
							_ErrorMsg = "Unexpected MailID, expected '" & MailID & "' but got '" & ElementValue & "'"
							returnvalue = False
						End If
					End If
				End If
			Next
			Where = Where & "g"
			If _Legacy Then
				Where = Where & "h"
				_XmlWriter.WriteEndElement()
			End If
			Where = Where & "i"
			Return returnvalue
		Catch ex As Exception
			Where = Where & "j"
			_ErrorMsg = "AddProperties: " & ex.Message & " (" & Where & ")"
			Return False
		End Try

	End Function

	''' <summary>
	''' Writes a name to Subdirs.m2ftmp first and moves it to Subdirs.m2fxml only after closing, so
	''' the final name never holds a half-written file. Any old copies of either file are deleted
	''' beforehand.
	''' </summary>
	Friend Function WriteAllSubdirs(ByVal DirName As String, Optional ByVal DirList As String = "") As Boolean
		Dim tmpVal As Boolean
		_Directory = M2FLib.GetDir(DirName, True)
		ClearErrorMsg()
		Try
			If Not System.IO.Directory.Exists(_Directory) Then
				_ErrorMsg = "Directory not found: '" & _Directory & "'"
				Return False
			End If

			Dim DestName As String = _Directory & "Subdirs.m2fxml"
			Dim TmpName As String = _Directory & "Subdirs.m2ftmp"
			If FileFound(DestName, _MSFlow) Then File.Delete(DestName)
			If FileFound(TmpName, _MSFlow) Then File.Delete(TmpName)

			_XmlWriter = XmlWriter.Create(TmpName, WriterSettings)
			_XmlWriter.WriteStartDocument(True)
			_XmlWriter.WriteComment("MailToFile Subdir Data")
			_XmlWriter.WriteComment("----------------------")
			_XmlWriter.WriteComment("This file should have been processed by the MailToFile Service Software.")
			_XmlWriter.WriteComment("Please contact your helpdesk or ICT desk immediately!")
			_XmlWriter.WriteComment("Or check www.product-support.example and send an email to helpdesk@product-support.example.")
			_XmlWriter.WriteStartElement("Subdirs")

			If DirList = "" Then
				Dim subdirarray() As String
				' Lists only top-level directories. The names are not sorted.
				subdirarray = System.IO.Directory.GetDirectories(_Directory, "*.*", SearchOption.TopDirectoryOnly)
				For Each Subdir As String In subdirarray
					' Strips the directory prefix by its length, so each entry is the name as seen
					' relative to _Directory.
					Subdir = Subdir.Substring(_Directory.Length)
					_XmlWriter.WriteElementString("Subdir", Subdir)
				Next
			Else
				Dim subdirarray() As String
				' DirList is pipe-separated, and empty entries are skipped: "a||b|" yields the two
				' entries a and b.
				subdirarray = DirList.Split(New Char() {"|"c})
				For Each Subdir As String In subdirarray
					If Subdir <> "" Then
						_XmlWriter.WriteElementString("Subdir", Subdir)
					End If
				Next
			End If
			tmpVal = CloseXmlWriter()

			If FileFound(DestName, _MSFlow) Then File.Delete(DestName)
			' The move happens even when the close failed, in which case the file is kept but
			' False is returned.
			File.Move(TmpName, DestName)
			Return tmpVal
		Catch ex As Exception
			_ErrorMsg = "WriteAllSubdirs: " & ex.Message
			CloseXmlWriter(True)
			Return False
		Finally
			_XmlWriter = Nothing
		End Try
	End Function

	''' <summary>
	''' Uses the same temporary-then-move pattern as WriteAllSubdirs.
	''' </summary>
	Friend Function WriteFolderDate(ByVal DirName As String, ByVal MyDirDate As Date) As Boolean
		Dim tmpVal As Boolean
		_Directory = M2FLib.GetDir(DirName, True)
		ClearErrorMsg()
		Try
			If Not System.IO.Directory.Exists(_Directory) Then
				_ErrorMsg = "Directory not found: '" & _Directory & "'"
				Return False
			End If
			tmpVal = True
			Dim TmpName As String = _Directory & "Dirdate.m2ftmp"
			Dim DestName As String = _Directory & "Dirdate.m2fxml"
			If FileFound(TmpName, _MSFlow) Then File.Delete(TmpName)
			' An existing Dirdate.m2fxml is moved to the temporary name and back unchanged.
			' MyDirDate is written only when no such file exists yet.
			If FileFound(DestName, _MSFlow) Then
				File.Move(DestName, TmpName)
			Else
				_XmlWriter = XmlWriter.Create(TmpName, WriterSettings)
				_XmlWriter.WriteStartDocument(True)
				_XmlWriter.WriteComment("MailToFile Folder Date and Time")
				_XmlWriter.WriteComment("-------------------------------")
				_XmlWriter.WriteComment("This file should have been processed by the MailToFile Service Software.")
				_XmlWriter.WriteComment("Please contact your helpdesk or ICT desk immediately!")
				_XmlWriter.WriteComment("Or check www.product-support.example and send an email to helpdesk@product-support.example.")
				_XmlWriter.WriteStartElement("Folder")
				' Date.ToString uses the current culture's format, so the text depends on the
				' machine settings.
				_XmlWriter.WriteElementString("DateTime", MyDirDate.ToString)
				tmpVal = CloseXmlWriter()
			End If
			File.Move(TmpName, DestName)
			Return tmpVal
		Catch ex As Exception
			_ErrorMsg = "WriteFolderDate: " & ex.Message
			CloseXmlWriter(True)
			Return False
		Finally
			_XmlWriter = Nothing
		End Try
	End Function

	''' <summary>
	''' Closes the root element and the document. The writer is always released afterwards, whether
	''' or not the close succeeded.
	''' </summary>
	Friend Function SaveFile() As Boolean
		If _XmlWriter Is Nothing Then
			_ErrorMsg = "XmlWriter Is Nothing!"
			Return False
		End If
		ClearErrorMsg()
		Try
			Dim Succeeded As Boolean = CloseXmlWriter()
			If Not Succeeded Then
				' CloseXmlWriter has already put its own message in ErrorMsg, so this suffix is
				' appended to it.
				_ErrorMsg &= ", SaveFile returns False."
				Return False
			End If
			Return Succeeded
		Catch ex As Exception
			_ErrorMsg = "SaveFile: " & ex.Message
			Return False
		Finally
			_XmlWriter = Nothing
		End Try
	End Function

	''' <summary>
	''' Returns True when no writer is open. One WriteEndElement closes the root, and
	''' WriteEndDocument closes anything still open. Callers in catch blocks pass KeepErrorMsg True
	''' so the original error text survives.
	''' </summary>
	Friend Function CloseXmlWriter(Optional ByVal KeepErrorMsg As Boolean = False) As Boolean
		Try
			If Not KeepErrorMsg Then ClearErrorMsg()
			If _XmlWriter Is Nothing Then Return True
			_XmlWriter.WriteEndElement()
			_XmlWriter.WriteEndDocument()
			_XmlWriter.Flush()
			_XmlWriter.Close()
			Return True
		Catch ex As Exception
			If Not KeepErrorMsg Then _ErrorMsg = "CloseXmlWriter: " & ex.Message
			Return False
		Finally
			' A second Close in its own Try makes sure the file handle is released even after a
			' failed write, without masking the first result.
			Try
				If _XmlWriter IsNot Nothing Then _XmlWriter.Close()
			Catch
			End Try
			_XmlWriter = Nothing
		End Try
	End Function

	Friend ReadOnly Property ErrorMsg() As String
		Get
			Return _ErrorMsg
		End Get
	End Property

	Friend ReadOnly Property Directory() As String
		Get
			Return _Directory
		End Get
	End Property

	Private Sub ClearErrorMsg()
		_ErrorMsg = ""
	End Sub

End Class
