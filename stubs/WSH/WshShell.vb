' Stand-in for the Windows Script Host shell object (IWshRuntimeLibrary, ProgId "WScript.Shell"):
' CreateShortcut loads or starts a shortcut (.lnk, Shell Link format MS-SHLLINK); TargetPath is read
' from the file's LinkInfo and Save writes a minimal shortcut with that target.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

<ProgId("WScript.Shell")>
Public Class WshShell
    ''' <summary>
    ''' Every path gives a shortcut object here. The real WScript.Shell returns a URL shortcut
    ''' object for a name ending in .url.
    ''' </summary>
    Public Function CreateShortcut(PathLink As String) As Object
        Return New IWshShortcut(PathLink)
    End Function
End Class

Public Class IWshShortcut
    Private Const HasLinkTargetIDList As Integer = 1, HasLinkInfo As Integer = 2
    Private Shared ReadOnly LinkClsid As New Guid("00021401-0000-0000-C000-000000000046")
    Private ReadOnly m_FullName As String

    Friend Sub New(pathLink As String)
        m_FullName = pathLink
        If File.Exists(pathLink) Then TargetPath = ReadTarget(File.ReadAllBytes(pathLink))
    End Sub

    Public Property TargetPath As String = ""

    Public ReadOnly Property FullName As String
        Get
            Return m_FullName
        End Get
    End Property

    Private Shared Function ReadTarget(b As Byte()) As String
        Dim flags As Integer = BitConverter.ToInt32(b, 20)
        Dim o As Integer = BitConverter.ToInt32(b, 0)
        If (flags And HasLinkTargetIDList) <> 0 Then o += 2 + BitConverter.ToUInt16(b, o)
        ' A link with no LinkInfo gives an empty target here. The real shortcut object can still
        ' resolve the target from the link's item ID list.
        If (flags And HasLinkInfo) = 0 Then Return ""
        Dim infoFlags As Integer = BitConverter.ToInt32(b, o + 8)
        Dim suffix As String = ReadAnsi(b, o + BitConverter.ToInt32(b, o + 24))
        If (infoFlags And 1) <> 0 Then Return ReadAnsi(b, o + BitConverter.ToInt32(b, o + 16)) & suffix
        If (infoFlags And 2) <> 0 Then
            Dim net As Integer = o + BitConverter.ToInt32(b, o + 20)
            Return ReadAnsi(b, net + BitConverter.ToInt32(b, net + 8)) & "\" & suffix
        End If
        Return ""
    End Function

    Private Shared Function ReadAnsi(b As Byte(), start As Integer) As String
        Dim e As Integer = Array.IndexOf(b, CByte(0), start)
        Return Encoding.Default.GetString(b, start, e - start)
    End Function

    ''' <summary>Writes the shortcut: header, then LinkInfo with a VolumeID and LocalBasePath.</summary>
    Public Sub Save()
        Dim target As Byte() = Encoding.Default.GetBytes(TargetPath & ChrW(0))
        Using w As New BinaryWriter(File.Create(m_FullName))
            w.Write(&H4C) : w.Write(LinkClsid.ToByteArray) : w.Write(HasLinkInfo)
            w.Write(0) : w.Write(0L) : w.Write(0L) : w.Write(0L) : w.Write(0) : w.Write(0) : w.Write(1)
            w.Write(CShort(0)) : w.Write(CShort(0)) : w.Write(0) : w.Write(0)
            Dim volume As Integer = 17
            w.Write(28 + volume + target.Length + 1) : w.Write(28) : w.Write(1)
            w.Write(28) : w.Write(28 + volume) : w.Write(0) : w.Write(28 + volume + target.Length)
            w.Write(volume) : w.Write(3) : w.Write(0) : w.Write(16) : w.Write(CByte(0))
            w.Write(target) : w.Write(CByte(0))
            w.Write(0)
        End Using
    End Sub
End Class
