' Persists one mail row from a DataGridView as an XML file beside its .msg or .m2f file, and
' rewrites folder paths inside a gzip-compressed XML mail index. SaveAsXml reads the grid cells
' into an ordered string list and cleans the free-text cells with RemoveUnwantedControlChars. It
' writes the list through MailSave to a .m2ftmp file, and only then renames that file to .m2fxml.
' ReplaceFolderXml decompresses the index and points every mi_MsgFile entry at a new folder. It
' then serialises the document through XDocToByteArray and recompresses it in place, keeping the
' original timestamps.
Imports System.Text
Imports System.IO
Imports System.IO.MemoryMappedFiles
Imports System.IO.Compression
Imports System.Xml

Module XmlLibrary
    ''' <summary>
    ''' Name of the compressed mail index that ReplaceFolderXml looks for inside the target folder.
    ''' </summary>
    Friend Const MailToFileXmlMail_File As String = "mailtofileindex.xml.gz"
    Friend Const MailToFileXmlDir_File As String = "mailtofiledir.xml.gz"

    ''' <summary>
    ''' Returns True only after the temporary file has replaced the .m2fxml file. Every failure is
    ''' logged and returns False, and that includes exceptions such as a Nothing mi_MsgFile cell.
    ''' </summary>
    Public Function SaveAsXml(dgRow As System.Windows.Forms.DataGridViewRow, SourceDir As String, ByRef CheckStatus As MainScreen.CheckXml) As Boolean
        Dim fiMsg As IO.FileInfo
        Dim fiXml As IO.FileInfo
        Dim fiTmp As IO.FileInfo
        Dim FileDir As System.IO.DirectoryInfo
        Dim X As MailSave
        Dim properties As List(Of String)
        Try
            If dgRow Is Nothing Then
                MainScreen.Logger.Error_("SaveAsXml", "DatagridRow Is Nothing")
                Return False
            End If

            Dim SaveAsFile As String = CType(dgRow.Cells.Item("mi_MsgFile").Value, String)
            ' A result of -1 (no backslash) or 0 (a leading backslash) is rejected, so a bare name
            ' like "m1.msg" fails here.
            If SaveAsFile.LastIndexOf("\") <= 0 Then
                MainScreen.Logger.Error_("SaveAsXml", "Unexpected Filename: " & SaveAsFile)
                Return False
            End If
            If SourceDir <> "" Then
                FileDir = New System.IO.DirectoryInfo(SourceDir)
                If Not FileDir.Exists Then
                    MainScreen.Logger.Error_("SaveAsXml", "Directory does not exist: " & SourceDir)
                    Return False
                End If
                ' Keeps only the file name and puts it after the folder that Library.GetDir
                ' returns. With "C:\old\m1.msg", only "m1.msg" is kept.
                SaveAsFile = Library.GetDir(SourceDir, True) & SaveAsFile.Substring(SaveAsFile.LastIndexOf("\") + 1)
            End If
            properties = New List(Of String)
            fiMsg = New IO.FileInfo(SaveAsFile)
            ' Both accepted extensions are four characters long, so Length - 4 removes them.
            ' "m1.MSG" becomes "m1.m2fxml" and "m1.m2ftmp", because ToLower makes the check
            ' case-insensitive.
            If fiMsg.FullName.ToLower.EndsWith(".msg") _
            Or fiMsg.FullName.ToLower.EndsWith(".m2f") Then
                fiXml = New IO.FileInfo(fiMsg.FullName.Substring(0, fiMsg.FullName.Length - 4) & ".m2fxml")
                fiTmp = New IO.FileInfo(fiMsg.FullName.Substring(0, fiMsg.FullName.Length - 4) & ".m2ftmp")
            Else
                MainScreen.Logger.Error_("SaveAsXml", "Unexpected filename: " & fiMsg.FullName)
                Return False
            End If
            ' The list order is the order in which values are handed to MailSave. Inserting or
            ' moving an entry changes what every later position holds.
            properties.Add(fiMsg.FullName)
            properties.Add(RemoveUnwantedControlChars(dgRow.Cells.Item("mi_MailID").Value))
            properties.Add(RemoveUnwantedControlChars(dgRow.Cells.Item("mi_Title").Value))
            properties.Add(RemoveUnwantedControlChars(dgRow.Cells.Item("mi_Subject").Value))
            ' For "Out" rows, position 4 holds To and position 5 holds From. Any other value swaps
            ' the two, so position 4 always holds the other party.
            If dgRow.Cells.Item("mi_InOut").Value = "Out" Then
                properties.Add(RemoveUnwantedControlChars(dgRow.Cells.Item("mi_To").Value))
                properties.Add(RemoveUnwantedControlChars(dgRow.Cells.Item("mi_From").Value))
            Else
                properties.Add(RemoveUnwantedControlChars(dgRow.Cells.Item("mi_From").Value))
                properties.Add(RemoveUnwantedControlChars(dgRow.Cells.Item("mi_To").Value))
            End If
            properties.Add(RemoveUnwantedControlChars(dgRow.Cells.Item("mi_CC").Value))
            properties.Add(RemoveUnwantedControlChars(dgRow.Cells.Item("mi_BCC").Value))
            properties.Add(dgRow.Cells.Item("mi_MailToFile").Value)
            properties.Add(dgRow.Cells.Item("mi_InOut").Value)
            properties.Add(dgRow.Cells.Item("mi_OutlookVersion").Value)
            properties.Add(dgRow.Cells.Item("mi_WindowsVersion").Value)
            properties.Add(dgRow.Cells.Item("mi_Attachments").Value)
            properties.Add(dgRow.Cells.Item("mi_DBRef").Value)
            properties.Add(dgRow.Cells.Item("mi_Database").Value)
            properties.Add(RemoveUnwantedControlChars(dgRow.Cells.Item("mi_Body").Value))
            properties.Add(dgRow.Cells.Item("mi_Conversation").Value)

            X = New MailSave(properties)
            X.Legacy = False
            X.MailFileName = fiTmp.FullName
            ' CloseXmlWriter(True) runs on both failure paths before returning.
            If Not X.CreateXmlFile(fiTmp.FullName) Then
                X.CloseXmlWriter(True)
                MainScreen.Logger.Error_("SaveAsXml (CreateXmlTmpFile)", X.ErrorMsg)
                Return False
            End If
            If X.AddProperties(fiMsg.FullName, properties) Then
                If X.SaveFile() Then

                    ' FileInfo.MoveTo throws when the destination exists, so the old .m2fxml is
                    ' deleted first.
                    If fiXml.Exists Then fiXml.Delete()
                    fiTmp.MoveTo(fiXml.FullName)
                    Return True
                Else
                    MainScreen.Logger.Error_("SaveAsXml (SaveFile)", X.ErrorMsg)
                End If
            Else
                MainScreen.Logger.Error_("SaveAsXml (AddProperties)", X.ErrorMsg)
                X.CloseXmlWriter(True)
            End If
            Return False
        Catch ex As Exception
            MainScreen.Logger.Error_("SaveAsXml", ex.Message)
            Return False
        Finally
            fiMsg = Nothing
            fiXml = Nothing
            fiTmp = Nothing
            FileDir = Nothing
            X = Nothing
            properties = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes characters 0-8, 11, 12 and 14-31 but keeps 9, 10 and 13 (tab, line feed,
    ''' carriage return). Nothing and "" both return "". On an error the input is returned
    ''' unchanged.
    ''' </summary>
    Private Function RemoveUnwantedControlChars(ByVal Input As String) As String
        If Input = "" Then Return ""
        Try
            Dim s As String = Input
            ' Runs one Replace pass per code point, which makes 27 passes in total across the
            ' three steps.
            For icnt As Integer = 0 To 8
                s = s.Replace(Chr(icnt), "")
            Next

            s = s.Replace(Chr(11), "").Replace(Chr(12), "")

            For icnt As Integer = 14 To 31
                s = s.Replace(Chr(icnt), "")
            Next
            Return s
        Catch ex As Exception
            MainScreen.Logger.Error_("RemoveUnwanted: ", ex.Message)
            Return Input
        End Try
    End Function

    ''' <summary>
    ''' CloseOutput closes the underlying stream when a writer built with these settings is closed.
    ''' CheckCharacters makes such a writer throw on characters that XML forbids.
    ''' </summary>
    Friend Function WriterSettings() As XmlWriterSettings
        Dim ws As New XmlWriterSettings
        With ws
            .Indent = True
            .IndentChars = "  "
            .Encoding = System.Text.Encoding.UTF8
            .CloseOutput = True
            .CheckCharacters = True
        End With
        Return ws
    End Function

    ''' <summary>
    ''' Returns True when the index is absent or nothing changed. Returns False only when an
    ''' exception is caught.
    ''' </summary>
    Friend Function ReplaceFolderXml(NewFolder As String) As Boolean
        Dim fi As IO.FileInfo
        Dim xmlDoc As XDocument
        Dim xmlReader As XmlReader
        Dim NewDir As String = Library.GetDir(NewFolder, True)
        Try
            fi = New IO.FileInfo(NewDir & MailToFileXmlMail_File)
            If Not fi.Exists Then Return True
            ' The timestamps are captured before the rewrite so they can be restored afterwards,
            ' and the index then does not look modified.
            Dim LastAccessTime As Date = fi.LastAccessTime
            Dim LastWriteTime As Date = fi.LastWriteTime
            Using inStream As FileStream = fi.OpenRead()
                Using gzStream As New GZipStream(inStream, CompressionMode.Decompress)
                    xmlReader = XmlReader.Create(gzStream, New XmlReaderSettings())
                    xmlDoc = XDocument.Load(xmlReader)
                End Using
            End Using
            ' Selects the mi_MsgFile children of every MailItem under the root. An index with none
            ' gives an empty sequence, which leaves Changed False and the file untouched.
            Dim Elements = From el In xmlDoc.Root.Elements("MailItem").Elements("mi_MsgFile")
            Dim Changed As Boolean = False
            Dim GZString As String = ""
            If Elements IsNot Nothing Then
                For Each el As XElement In Elements
                    ' newElement refers to the same XElement as el, so setting its Value edits the
                    ' loaded document directly.
                    Dim newElement = el
                    ' "C:\old\m1.msg" becomes NewDir followed by "m1.msg".
                    newElement.Value = NewDir & newElement.Value.Substring(newElement.Value.LastIndexOf("\") + 1)
                    ' Each pass overwrites GZString, so only the last replacement reaches the log
                    ' line.
                    GZString = "Replacing '" & el.Value & "' with '" & newElement.Value & "'"
                    el.ReplaceWith(newElement)
                    Changed = True
                Next
            End If
            If Not Changed Then Return True
            fi.Delete()
            ' The whole document is serialised before the new file is opened, and written through
            ' a fresh GZipStream.
            Dim buffer As Byte() = XDocToByteArray(xmlDoc)
            Using outStream As FileStream = fi.Create()
                Using gzStream As New GZipStream(outStream, CompressionMode.Compress)
                    gzStream.Write(buffer, 0, buffer.Length)
                End Using
            End Using
            ' Adding the two flag values sets the attributes to exactly Hidden and Archive, and
            ' clears any others.
            fi.Attributes = FileAttributes.Hidden + FileAttributes.Archive
            fi.LastAccessTime = LastAccessTime
            fi.LastWriteTime = LastWriteTime

            MainScreen.Logger.Log("GZ CHANGED! " & GZString)
            Return True

        Catch ex As Exception
            MainScreen.Logger.Error_("ReplaceFolderXml", ex.Message)
            Return False
        Finally
            fi = Nothing
            xmlDoc = Nothing
            xmlReader = Nothing
        End Try
    End Function
    ''' <summary>
    ''' XmlWriter.Create with no settings writes UTF-8. Close flushes the writer into the
    ''' MemoryStream before the bytes are read.
    ''' </summary>
    Private Function XDocToByteArray(XDoc As XDocument) As Byte()
        Dim buffer As Byte()
        Using msXml As MemoryStream = New MemoryStream
            Dim xWriter As XmlWriter = XmlWriter.Create(msXml)
            XDoc.Save(xWriter)
            xWriter.Close()
            msXml.Position = 0
            ReDim buffer(CInt(msXml.Length))
            ' ToArray returns exactly Length bytes and replaces the array from the ReDim above.
            buffer = msXml.ToArray
        End Using
        Return buffer
    End Function
End Module
