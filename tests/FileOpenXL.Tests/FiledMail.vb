Imports System.IO.Compression
Imports Microsoft.Win32
Imports OpenMcdf

' Filed mail made for a test: a temporary folder tree with .msg files (compound files carrying
' MailToFile's document properties) or a mailtofileindex.xml.gz index, and the settings that
' point FileOpenXL at it. Dispose removes the folder and the settings it wrote.
Public Class FiledMail
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "foxl-" & Guid.NewGuid.ToString("N").Substring(0, 8))
    ' FileOpenXL's own key is the test's; of MailToFile's settings (shared with the add-in) only
    ' the values FileOpenXL reads are set and removed.
    Private Const FileOpenKey As String = "Software\FileOpen"
    Private Shared ReadOnly MailToFileValues As String() = {"SETTINGS\DefaultDirectory1", "SETTINGS\DefaultDirectory2", "SETTINGS\DefaultDirectory3",
        "SETTINGS\Klantenfolder", "SETTINGS\Correspondentiefolder", "SETTINGS\Anderefolder", "SETTINGS\ShortcutFolder", "SETTINGS\SaveXml", "USER_SETTINGS\MRUFolderList"}

    Public Sub New()
        Directory.CreateDirectory(Root)
        ClearSettings()
        UserSetting("StartupScreen", "0")
    End Sub

    Private Shared Sub ClearSettings()
        Registry.CurrentUser.DeleteSubKeyTree(FileOpenKey, False)
        For Each v In MailToFileValues
            Using k = Registry.CurrentUser.OpenSubKey("Software\MailToFile\" & v.Split("\"c)(0), True)
                If k IsNot Nothing Then k.DeleteValue(v.Split("\"c)(1), False)
            End Using
        Next
        For Each Name In {"Software\MailToFile\SETTINGS", "Software\MailToFile\USER_SETTINGS", "Software\MailToFile"}
            Dim Empty As Boolean
            Using k = Registry.CurrentUser.OpenSubKey(Name)
                Empty = k IsNot Nothing AndAlso k.ValueCount = 0 AndAlso k.SubKeyCount = 0
            End Using
            If Empty Then Registry.CurrentUser.DeleteSubKey(Name, False)
        Next
    End Sub

    Public Sub UserSetting(Name As String, Value As String)
        Registry.CurrentUser.CreateSubKey("Software\FileOpen\USER_SETTINGS").SetValue(Name, Value)
    End Sub

    Public Sub MailToFileSetting(Name As String, Value As String, Optional Section As String = "SETTINGS")
        Registry.CurrentUser.CreateSubKey("Software\MailToFile\" & Section).SetValue(Name, Value)
    End Sub

    Public Function Folder(Name As String) As String
        Dim p = Path.Combine(Root, Name)
        Directory.CreateDirectory(p)
        Return p
    End Function

    ''' <summary>A .msg (compound file) with the summary and custom properties MailToFile writes.</summary>
    Public Function Msg(Dir As String, Name As String, Title As String, From As String, Body As String, Optional MailID As String = "2026-12-01 10-00-00 0001", Optional Attachments As String = "") As String
        Dim FullName = Path.Combine(Dir, Name)
        Using r = RootStorage.Create(FullName, OpenMcdf.Version.V3, StorageModeFlags.None)
            Using s = r.CreateStream("__substg1.0_0037001F")
                Dim b = Text.Encoding.Unicode.GetBytes(Title)
                s.Write(b, 0, b.Length)
            End Using
        End Using
        Dim p As New DSOFile.OleDocumentProperties
        p.Open(FullName)
        p.SummaryProperties.Title = Title
        p.SummaryProperties.Subject = Title
        With p.CustomProperties
            .Add("From", From)
            .Add("To", "me@example.org")
            .Add("MailID", MailID)
            .Add("In/Out", "In")
            .Add("MailToFile", "365")
            If Attachments <> "" Then .Add("Attachments", Attachments)
            .Add("Body1", Body)
        End With
        p.Close(True)
        Return FullName
    End Function

    ''' <summary>
    ''' A gzip'ed mailtofileindex.xml.gz listing the given files as MailItem rows, their paths written
    ''' with backslashes as MailToFile writes them (MONO_IOMAP reads them).
    ''' </summary>
    Public Sub Index(Dir As String, ParamArray Rows As String()())
        Dim Cols = {"mi_MsgFile", "mi_MailID", "mi_Title", "mi_Subject", "mi_From", "mi_To", "mi_CC", "mi_BCC", "mi_MailToFile", "mi_InOut", "mi_OutlookVersion", "mi_WindowsVersion", "mi_Attachments", "mi_DBRef", "mi_Database", "mi_Body", "mi_Conversation"}
        Dim Doc As New XElement("DirectoryInfo",
            From r In Rows Select New XElement("MailItem", Cols.Select(Function(c, i) New XElement(c, If(i = 0, r(i).Replace("/", "\"), If(i < r.Length, r(i), ""))))))
        Using f = File.Create(Path.Combine(Dir, "mailtofileindex.xml.gz")), z As New GZipStream(f, CompressionMode.Compress)
            Doc.Save(z)
        End Using
    End Sub

    Public Function ReadIndex(Dir As String) As String
        Using f = File.OpenRead(Path.Combine(Dir, "mailtofileindex.xml.gz")), z As New GZipStream(f, CompressionMode.Decompress), r As New StreamReader(z)
            Return r.ReadToEnd
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ClearSettings()
        Try
            Directory.Delete(Root, True)
        Catch
        End Try
    End Sub
End Class
