' Provides file helpers: existence checks with fallbacks, reading gzip-compressed XML into a
' DataSet, writing a small uncompressed mail record as XML, and turning mapped drive-letter paths
' into UNC paths through the current user's registry. FileFound calls three existence checks in
' turn and stops at the first that succeeds. The module keeps no state between calls apart from
' the constants.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Xml
Imports System.IO.Compression
Imports System.Text
Imports Microsoft.Win32


Module EFLibrary

    ''' <summary>
    ''' The .gz suffix fits the GZip-wrapped XML that LoadCompressedXml reads; these are bare file
    ''' names, not full paths.
    ''' </summary>
    Public Const M2F_IndexDirFile As String = "mailtofiledir.xml.gz"
    Public Const M2F_IndexFile As String = "mailtofileindex.xml.gz"


    ''' <summary>
    ''' Character counts for the fixed-size name buffers in WIN32_FIND_DATA: 14 for the short 8.3
    ''' name, MAX_PATH (260) for the full name.
    ''' </summary>
    Private Const ALTERNATE As Int32 = 14
    Private Const INVALID_HANDLE_VALUE As Int32 = -1
    Private Const MAX_PATH As Int32 = 260

    ''' <summary>
    ''' Pairs an XML element name with its text value.
    ''' </summary>
    Friend Structure Values
        Public XmlName As String
        Public XmlValue As String

        Public Sub New(ByVal Name As String, ByVal Value As String)
            XmlName = Name
            XmlValue = Value
        End Sub

    End Structure

    <Serializable()>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Private Structure WIN32_FIND_DATA
        Public dwFileAttributes As FileAttributes
        Public ftCreationTime As ComTypes.FILETIME
        Public ftLastAccessTime As ComTypes.FILETIME
        Public ftLastWriteTime As ComTypes.FILETIME
        ''' <summary>
        ''' The file size is split into two 32-bit halves: size = high * 2^32 + low, with low read
        ''' as unsigned, so high 1 and low 0 mean 4294967296 bytes.
        ''' </summary>
        Public nFileSizeHigh As Integer
        Public nFileSizeLow As Integer
        Public dwReserved0 As Integer
        Public dwReserved1 As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)>
        Public cFileName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=ALTERNATE)>
        Public cAlternate As String
    End Structure

    ''' <summary>
    ''' Flow receives a trace such as "FFExists NO;FFDir YES;". A caller that passes a non-empty
    ''' Flow suppresses LogError in the catch block.
    ''' </summary>
    Friend Function FileFound(ByVal FullName As String, Optional ByRef Flow As String = "") As Boolean
        Dim fileExists As Boolean
        Dim sFileFlow As String = ""
        Try
            LogMethodTrace("FileFound", True)
            Dim CheckFile As String = FullName
            'First sloppiest check for all cases

            fileExists = FileFoundExists(CheckFile)
            If fileExists = True Then
                sFileFlow &= "FFExists YES;"
                Return True
            Else
                sFileFlow &= "FFExists NO;"
            End If

            Dim newfile As Boolean = FileFoundDir(CheckFile)
            If newfile = True Then
                sFileFlow &= "FFDir YES;"
                Return True
            Else
                sFileFlow &= "FFDir NO;"
            End If

            fileExists = FileFoundVB(CheckFile)
            If fileExists = True Then
                sFileFlow &= "FFVB YES;"
                Return True
            Else
                sFileFlow &= "FFVB NO;"
            End If

            sFileFlow &= "NIET gevonden met 3 findfile functies;"
            Return False
        Catch ex As Exception
            sFileFlow &= "Error in FileFound: " & ex.Message & ";"
            If Flow = "" Then LogError(ex)
            Return False
        Finally
            ' Finally runs on every Return, so Flow is filled even when an early check returns
            ' True.
            Flow = sFileFlow
            LogMethodTrace("FileFound (" & sFileFlow & ")", False)
        End Try
    End Function   'Function FileFound

    Friend Function FileFoundExists(ByVal FullName As String) As Boolean
        Try
            Return File.Exists(FullName)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function FileFoundVB(ByVal FullName As String) As Boolean
        Try
            Return Microsoft.VisualBasic.FileIO.FileSystem.FileExists(FullName)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function FileFoundGetFiles(ByVal FullName As String) As Boolean
        Try
            ' The value is treated as a directory: the result is True only when it holds exactly
            ' one file. A path to a file throws, which gives False.
            Return (Directory.GetFiles(FullName).Length = 1)
        Catch ex As Exception
            Return False
        End Try
    End Function   'FileFoundGetFiles

    Friend Function FileFoundDir(ByVal FullName As String) As Boolean

        Try
            ' Dir returns the first matching name or "" when nothing matches, so a wildcard
            ' pattern counts as found if any file matches it.
            Return Dir(FullName) <> ""
        Catch ex As Exception
            Return False
        End Try
    End Function   'FileFoundDir

    Private Function RemoveNulls(ByRef OriginalString As String) As String
        Dim iPosition As Integer
        ' InStr is 1-based, so keeping position-1 characters cuts at the first null: "abc"
        ' followed by nulls becomes "abc".
        iPosition = InStr(OriginalString, vbNullChar)
        If iPosition > 0 Then
            RemoveNulls = Left$(OriginalString, iPosition - 1)
        Else
            RemoveNulls = OriginalString
        End If
    End Function  'RemoveNulls


#Region "Load and Write compressed XML files"

    Friend Function WriterSettings() As System.Xml.XmlWriterSettings
        Dim settings As New XmlWriterSettings()
        settings.Indent = True
        settings.IndentChars = "  "
        settings.Encoding = Encoding.UTF8
        ' With CloseOutput set, closing the writer also closes the file or stream it was created
        ' on.
        settings.CloseOutput = True 'automatically when the writer is closed
        settings.CheckCharacters = True 'default setting
        Return settings
    End Function

    ''' <summary>
    ''' Inflates the GZip stream and infers the schema from the XML itself. On any failure it
    ''' returns Nothing and puts the message in ErrMsg.
    ''' </summary>
    Friend Function LoadCompressedXml(ByVal XmlFile As String, Optional ByRef ErrMsg As String = "") As DataSet
        Dim XmlDS As DataSet
        Try
            Dim fInfo As New FileInfo(XmlFile)
            XmlDS = New DataSet()
            Using inFile As FileStream = fInfo.OpenRead()
                Using Decompress As New GZipStream(inFile, CompressionMode.Decompress)
                    XmlDS.ReadXml(Decompress, XmlReadMode.InferSchema)
                End Using
            End Using
            Return XmlDS
        Catch ex As Exception
            ErrMsg = ex.Message
            Return Nothing
        Finally
            ' Clearing the local here does not touch the reference that was already returned.
            XmlDS = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes plain, uncompressed XML straight to FullName, replacing any existing file. The root
    ''' is MailItemDB with five children, and mi_DBRef and mi_MsgFile are left empty.
    ''' </summary>
    Friend Function CreateDBXml(ByVal FullName As String, ByVal MailID As String, ByVal Title As String, ByVal InOut As String) As Boolean
        Dim Writer As System.Xml.XmlWriter = Nothing
        Try
            Writer = XmlWriter.Create(FullName, WriterSettings)
            Writer.WriteStartDocument(True) ' standalone="yes"
            Writer.WriteComment("MailToFile MailDB Data - (C) " & Year(Now).ToString & " Example Software bv, Sampletown")
            Writer.WriteComment("-----------------------------------------------------------------------------------")
            Writer.WriteStartElement("MailItemDB")
            Writer.WriteElementString("mi_MailID", MailID)
            Writer.WriteElementString("mi_Title", Title)
            Writer.WriteElementString("mi_InOut", InOut)
            Writer.WriteElementString("mi_DBRef", "")
            Writer.WriteElementString("mi_MsgFile", "")
            Writer.WriteEndElement()    'MailItemDB
            Writer.WriteEndDocument()  'Einde Bestand

            Writer.Flush()
            Writer.Close()
            Return True
        Catch ex As Exception
            If Writer IsNot Nothing Then
                Try
                    ' Closing after a failure releases the file handle. Errors from Close are
                    ' ignored so that False is still returned.
                    Writer.Close()
                Catch
                End Try
                Writer = Nothing
            End If
            Return False
        Finally
            Writer = Nothing
        End Try
    End Function

#End Region   'Load and Write compressed XML files


#Region "Netdrive functies"

    ''' <summary>
    ''' For example, "H:\docs\a.txt" with a RemotePath of "\\srv\share" for drive H becomes
    ''' "\\srv\share\docs\a.txt". Empty paths, paths of two or fewer characters, UNC paths and paths
    ''' without a drive letter followed by ":\" come back unchanged.
    ''' </summary>
    Friend Function GetUNC(ByVal strPath As String) As String
        Try
            If strPath = "" Then
                Return ""
            End If
            If strPath.Length > 2 Then
                If strPath.Substring(0, 2) = "\\" Then
                    Return strPath 'strPath already is an UNC path.
                End If
            Else
                Return strPath  'DosName path *can't* be translated.
            End If

            If strPath.Length > 2 Then  'Path must start with a drive letter and ':\'
                If strPath.Substring(1, 2) <> ":\" Then
                    Return strPath  'No drive letter path
                End If
            End If

            Dim DosD As String = strPath.Substring(0, 1).ToUpper
            ' The path itself is passed as the default, and a result equal to it is treated as no
            ' mapping for that drive.
            Dim Remote As String = GetRegistryValue(RegistryHive.CurrentUser, "Network\" & DosD, "RemotePath", strPath)
            If Remote = strPath Then
                Return strPath
            End If
            ' TrimEnd keeps a share stored with a trailing backslash from doubling it before the
            ' remainder, which begins with "\".
            Return Remote.TrimEnd("\"c) & strPath.Substring(2)

        Catch ex As Exception
            ' The error is logged together with the path, and the original path is returned so
            ' callers still get a usable value.
            LogError(ex, "GetUNC [strPath=" & strPath & "]")
            Return strPath
        End Try

    End Function   'GetUNC


#End Region

End Module
