''' <summary>
''' Writes email metadata and folder information as XML files through one shared XmlWriter field.
''' For a mail item the calls must run in order: CreateXmlFile opens the document and its MailItem
''' root, AddProperties writes the elements, and SaveFile closes it. When Legacy is set, SaveFile
''' also merges the finished mail file into an accumulated legacy file through DataSets.
''' WriteAllSubdirs and WriteFolderDate each open, fill and close their own document, then rename a
''' temporary file into place. Failures come back as False return values with the text in ErrorMsg,
''' and most methods clear that text on entry.
''' </summary>
Friend Class MailSave
    ''' <summary>
    ''' Holds the open document between CreateXmlFile and SaveFile or CloseXmlWriter. It is reset to
    ''' Nothing after every close, which is how AddProperties and SaveFile detect that no document
    ''' is open.
    ''' </summary>
    Private _XmlWriter As Xml.XmlWriter
    Private _RootNode As Xml.XmlElement = Nothing

    Private _ErrorMsg As String = ""
    ''' <summary>
    ''' Set by WriteAllSubdirs and WriteFolderDate from GetDir. File names are appended to it with
    ''' no separator, so the returned value is used as the path prefix exactly as it is.
    ''' </summary>
    Private _Directory As String = ""

    ''' <summary>
    ''' Read back by SaveFile with DataSet.ReadXml after the writer is closed, so it must name the
    ''' file that CreateXmlFile produced.
    ''' </summary>
    Private _MailFileName As String = ""
    ''' <summary>
    ''' Accumulating file for legacy mode. SaveFile creates it with an empty MailItems root when it
    ''' does not exist.
    ''' </summary>
    Private _LegacyFileName As String = ""
    ''' <summary>
    ''' Element names in a fixed order. Its count of 17 sets how many values AddProperties expects.
    ''' </summary>
    Private _PropNames As List(Of Values)
    Private _Legacy As Boolean = False

    Friend Sub New()

    End Sub

    ''' <summary>
    ''' ValueList needs at least 17 items. With fewer, Item throws, the message lands in ErrorMsg,
    ''' and _PropNames keeps only the entries added before the failure, so the AddProperties count
    ''' check then fails. The stored values themselves are not used by AddProperties.
    ''' </summary>
    Friend Sub New(ValueList As List(Of String))
        Try
            _PropNames = New List(Of Values)
            _PropNames.Add(New Values("mi_MsgFile", ValueList.Item(0)))
            _PropNames.Add(New Values("mi_MailID", ValueList.Item(1)))
            _PropNames.Add(New Values("mi_Title", ValueList.Item(2)))
            _PropNames.Add(New Values("mi_Subject", ValueList.Item(3)))
            _PropNames.Add(New Values("mi_From", ValueList.Item(4)))
            _PropNames.Add(New Values("mi_To", ValueList.Item(5)))
            _PropNames.Add(New Values("mi_CC", ValueList.Item(6)))
            _PropNames.Add(New Values("mi_BCC", ValueList.Item(7)))
            _PropNames.Add(New Values("mi_MailToFile", ValueList.Item(8)))
            _PropNames.Add(New Values("mi_InOut", ValueList.Item(9)))
            _PropNames.Add(New Values("mi_OutlookVersion", ValueList.Item(10)))
            _PropNames.Add(New Values("mi_WindowsVersion", ValueList.Item(11)))
            _PropNames.Add(New Values("mi_Attachments", ValueList.Item(12)))
            _PropNames.Add(New Values("mi_DBRef", ValueList.Item(13)))
            _PropNames.Add(New Values("mi_Database", ValueList.Item(14)))
            _PropNames.Add(New Values("mi_Body", ValueList.Item(15)))
            _PropNames.Add(New Values("mi_Conversation", ValueList.Item(16)))
        Catch ex As System.Exception
            _ErrorMsg = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Read by SaveFile to decide whether the mail is merged into the legacy file.
    ''' </summary>
    Friend Property Legacy As Boolean
        Set(value As Boolean)
            _Legacy = value
        End Set
        Get
            Return _Legacy
        End Get
    End Property

    Friend WriteOnly Property MailFileName As String
        Set(value As String)
            _MailFileName = value
        End Set
    End Property

    Friend WriteOnly Property LegacyFileName As String
        Set(value As String)
            _LegacyFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves the MailItem root open for AddProperties; the matching WriteEndElement comes from
    ''' CloseXmlWriter. On an exception it closes with KeepErrorMsg so that the CreateXmlFile
    ''' message survives.
    ''' </summary>
    Friend Function CreateXmlFile(FullName As String) As Boolean
        Dim fi As New System.IO.FileInfo(FullName)
        ClearErrorMsg()
        Try
            If Not System.IO.Directory.Exists(fi.DirectoryName) Then
                _ErrorMsg = "Directory not found: '" & fi.DirectoryName & "'"
                Return False
            End If
            If System.IO.File.Exists(fi.FullName) Then System.IO.File.Delete(fi.FullName)
            _XmlWriter = Xml.XmlWriter.Create(fi.FullName, WriterSettings())
            ' True writes standalone="yes" in the XML declaration.
            _XmlWriter.WriteStartDocument(True)

            _XmlWriter.WriteComment("MailToFile Single Email Data")
            _XmlWriter.WriteComment("----------------------------")
            _XmlWriter.WriteComment("This file should have been processed by the MailToFile Service Software.")
            _XmlWriter.WriteComment("Please contact your helpdesk or ICT desk immediately!")
            _XmlWriter.WriteComment("Or check www.support-site.example and send an email to helpdesk@support-site.example.")

            _XmlWriter.WriteStartElement("MailItem")
            Return True
        Catch ex As System.Exception
            _ErrorMsg = "CreateXmlFile: " & ex.Message
            CloseXmlWriter(True)
            Return False
        Finally
            fi = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Needs the list constructor: with the parameterless one _PropNames is Nothing and the
    ''' Count check below throws outside the Try. The elements are named as in the constructor and
    ''' written from the values in PropertyList.
    ''' </summary>
    Friend Function AddProperties(MsgName As String, PropertyList As List(Of String)) As Boolean
        ' For example, 16 values against the 17 names produces "(16 instead of 17)" and nothing is
        ' written.
        If PropertyList.Count <> _PropNames.Count Then
            _ErrorMsg = "Property list has incorrect number of items (" & PropertyList.Count.ToString & " instead of " & _PropNames.Count.ToString & ")"
            Return False
        End If
        If _XmlWriter Is Nothing Then
            _ErrorMsg = "Xml file not yet created. Call 'CreateXmlFile' first!"
            Return False
        End If
        ClearErrorMsg()
        Try
            For i = 0 To _PropNames.Count - 1
                ' Item i of PropertyList is paired with name i, so item 0 becomes mi_MsgFile and
                ' item 15 becomes mi_Body. WriteElementString escapes the text.
                _XmlWriter.WriteElementString(_PropNames.Item(i).XmlName, PropertyList.Item(i))
            Next
            Return True
        Catch ex As Exception
            _ErrorMsg = "AddProperties: " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' With DirList empty it lists the immediate subfolders itself. Otherwise it writes the
    ''' pipe-separated names it is given. The result is Subdirs.m2fxml inside the directory.
    ''' </summary>
    Friend Function WriteAllSubdirs(DirName As String, Optional DirList As String = "") As Boolean
        _Directory = GetDir(DirName, True)

        ClearErrorMsg()
        Try
            If Not System.IO.Directory.Exists(_Directory) Then
                _ErrorMsg = "Directory not found: '" & _Directory & "'"
                Return False
            End If

            Dim TmpFileName As String = _Directory & "Subdirs.m2ftmp"
            Dim XmlFileName As String = _Directory & "Subdirs.m2fxml"
            ' The old final file is removed first, so no outdated list remains while the new one
            ' is being built under the temporary name.
            If System.IO.File.Exists(XmlFileName) Then System.IO.File.Delete(XmlFileName)
            If System.IO.File.Exists(TmpFileName) Then System.IO.File.Delete(TmpFileName)
            _XmlWriter = Xml.XmlWriter.Create(TmpFileName, WriterSettings())

            _XmlWriter.WriteStartDocument(True)
            _XmlWriter.WriteComment("MailToFile Subdir Data")
            _XmlWriter.WriteComment("----------------------")
            _XmlWriter.WriteComment("This file should have been processed by the MailToFile Service Software.")
            _XmlWriter.WriteComment("Please contact your helpdesk or ICT desk immediately!")
            _XmlWriter.WriteComment("Or check www.support-site.example and send an email to helpdesk@support-site.example.")
            _XmlWriter.WriteStartElement("Subdirs")

            If DirList = "" Then
                'find and write myself:
                Dim FullDirs As String() = System.IO.Directory.GetDirectories(_Directory, "*.*", System.IO.SearchOption.TopDirectoryOnly)
                For Each FullDir In FullDirs
                    ' Strips the _Directory prefix from each path that GetDirectories returns. For
                    ' example, "C:\Mail\" and "C:\Mail\Inbox" give "Inbox".
                    Dim Dir As String = FullDir.Substring(_Directory.Length)
                    _XmlWriter.WriteElementString("Subdir", Dir)
                Next
            Else
                'Write whatever is passed:
                Dim FullDirs As String() = DirList.Split("|")
                For Each FullDir In FullDirs
                    _XmlWriter.WriteElementString("Subdir", FullDir)
                Next
            End If

            ' Closes the Subdirs root and clears ErrorMsg. The rename below is attempted whatever
            ' ResultC is; only an exception skips it.
            Dim ResultC As Boolean = CloseXmlWriter(False)
            ' Deleted again because File.Move throws if the target already exists.
            If System.IO.File.Exists(XmlFileName) Then System.IO.File.Delete(XmlFileName)
            System.IO.File.Move(TmpFileName, XmlFileName)
            Return ResultC
        Catch ex As Exception
            _ErrorMsg = "WriteAllSubdirs: " & ex.Message
            CloseXmlWriter(True)
            Return False
        Finally
            ' Clears the shared writer so a later AddProperties or SaveFile cannot write into this
            ' closed document.
            _XmlWriter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same temporary-then-rename pattern as WriteAllSubdirs. DirDate is written verbatim as text
    ''' without any parsing.
    ''' </summary>
    Friend Function WriteFolderDate(DirName As String, DirDate As String) As Boolean
        _Directory = GetDir(DirName, True)

        ClearErrorMsg()
        Try
            If Not System.IO.Directory.Exists(_Directory) Then
                _ErrorMsg = "Directory not found: '" & _Directory & "'"
                Return False
            End If

            Dim TmpFileName As String = _Directory & "Dirdate.m2ftmp"
            Dim XmlFileName As String = _Directory & "Dirdate.m2fxml"
            If System.IO.File.Exists(TmpFileName) Then System.IO.File.Delete(TmpFileName)
            If System.IO.File.Exists(XmlFileName) Then System.IO.File.Delete(XmlFileName)
            _XmlWriter = Xml.XmlWriter.Create(TmpFileName, WriterSettings())

            _XmlWriter.WriteStartDocument(True)
            _XmlWriter.WriteComment("MailToFile Folder Date and Time")
            _XmlWriter.WriteComment("-------------------------------")
            _XmlWriter.WriteComment("This file should have been processed by the MailToFile Service Software.")
            _XmlWriter.WriteComment("Please contact your helpdesk or ICT desk immediately!")
            _XmlWriter.WriteComment("Or check www.support-site.example and send an email to helpdesk@support-site.example.")
            _XmlWriter.WriteStartElement("Folder")
            _XmlWriter.WriteElementString("DateTime", DirDate)
            Dim ResultC As Boolean = CloseXmlWriter(False)

            ' No second delete here, so if Dirdate.m2fxml reappeared after the earlier delete,
            ' Move throws and the Catch reports it.
            System.IO.File.Move(TmpFileName, XmlFileName)
            Return ResultC
        Catch ex As Exception
            _ErrorMsg = "WriteFolderDate: " & ex.Message
            CloseXmlWriter(True)
            Return False
        Finally
            _XmlWriter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Must follow CreateXmlFile. With no open writer it only sets ErrorMsg and returns False.
    ''' </summary>
    Friend Function SaveFile() As Boolean
        If _XmlWriter Is Nothing Then
            _ErrorMsg = "XmlWriter Is Nothing!"
            Return False
        End If

        ClearErrorMsg()
        Try
            ' With the default False, CloseXmlWriter clears ErrorMsg and sets its own message on
            ' failure, to which the text below is appended.
            Dim ResultC As Boolean = CloseXmlWriter()
            If ResultC = False Then
                _ErrorMsg &= ", SaveFile returns False."
                If _Legacy Then
                    _ErrorMsg &= " Mail not added to legacy.m2ftmp!"
                End If
                Return False
            End If

            'for legacy support:
            If _Legacy And ResultC Then
                Dim DsMail As New Data.DataSet
                Dim DsSingleMail As New Data.DataSet

                'Add Single Mail to Legacy Data:
                If Not System.IO.File.Exists(_LegacyFileName) Then
                    Dim LegacyWriter As Xml.XmlWriter = Xml.XmlWriter.Create(_LegacyFileName, WriterSettings())
                    LegacyWriter.WriteStartDocument(True)
                    LegacyWriter.WriteComment("MailToFile Mail Data - (C) " & Year(Now).ToString() & " Brarano Performance bv, Utrecht, The Netherlands")
                    LegacyWriter.WriteComment("---------------------------------------------------------------------------------")
                    LegacyWriter.WriteStartElement("MailItems")
                    LegacyWriter.WriteEndElement()
                    LegacyWriter.WriteEndDocument()
                    LegacyWriter.Flush()
                    LegacyWriter.Close()
                    LegacyWriter = Nothing
                End If

                ' The single mail's rows are merged into the legacy DataSet. The file is then
                ' deleted and rewritten by WriteXml, so comments from the skeleton are not carried
                ' over.
                DsMail.ReadXml(_LegacyFileName)
                DsSingleMail.ReadXml(_MailFileName)
                DsMail.Merge(DsSingleMail, True)
                System.IO.File.Delete(_LegacyFileName)
                DsMail.WriteXml(_LegacyFileName)
                DsSingleMail = Nothing
                DsMail = Nothing
            End If

            Return ResultC
        Catch ex As Exception
            _ErrorMsg = "SaveFile: " & ex.Message
            Return False
        Finally
            ' Guarantees no writer remains referenced whatever path the method took.
            _XmlWriter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A single WriteEndElement closes the one open root (MailItem, Subdirs or Folder). If nothing
    ''' is open it returns True, so repeated calls are harmless. With KeepErrorMsg True an existing
    ''' message is kept and no close failure is recorded.
    ''' </summary>
    Friend Function CloseXmlWriter(Optional KeepErrorMsg As Boolean = False) As Boolean
        Try
            If Not KeepErrorMsg Then ClearErrorMsg()
            If _XmlWriter Is Nothing Then Return True

            _XmlWriter.WriteEndElement()
            _XmlWriter.WriteEndDocument()
            _XmlWriter.Flush()
            _XmlWriter.Close()
            Return True

        Catch ex As System.Exception
            If Not KeepErrorMsg Then _ErrorMsg = "CloseXmlWriter: " & ex.Message
            Try
                ' Close can throw again after a failed write. That exception is swallowed so the
                ' False result stands.
                _XmlWriter.Close()
            Catch
            End Try
            Return False
        Finally
            ' The field is Nothing after every call, whether it succeeded or failed.
            _XmlWriter = Nothing
        End Try
    End Function

    Friend ReadOnly Property ErrorMsg As String
        Get
            Return _ErrorMsg
        End Get
    End Property

    Friend ReadOnly Property Directory As String
        Get
            Return _Directory
        End Get
    End Property

    Private Sub ClearErrorMsg()
        _ErrorMsg = ""
    End Sub

    ''' <summary>
    ''' Pairs an element name with the value given to the constructor; AddProperties reads only
    ''' XmlName.
    ''' </summary>
    Private Structure Values
        Public _XmlName As String
        Public _XmlValue As String

        Public Sub New(Name As String, Value As String)
            _XmlName = Name
            _XmlValue = Value
        End Sub

        Public Property XmlName As String
            Set(value As String)
                _XmlName = value
            End Set
            Get
                Return _XmlName
            End Get
        End Property

        Public Property XmlValue As String
            Set(value As String)
                _XmlValue = value
            End Set
            Get
                Return _XmlValue
            End Get
        End Property
    End Structure
End Class
