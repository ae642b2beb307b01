' Stand-in for DSOFile (Microsoft's Dsofile.dll, Interop.DSOFile): reads and writes the summary
' properties (Title, Subject, Author, Comments) and the custom properties of a compound file such as
' a .msg. They are kept inside the file itself, in the standard OLE property set streams
' "\005SummaryInformation" and "\005DocumentSummaryInformation" (through OpenMcdf), so they travel
' when the file is moved or copied. Only the members FileOpenXL and MailToFile365 call.
Imports System.Collections
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports OpenMcdf

Public Enum dsoFileOpenOptions
    dsoOptionDefault = 0
    dsoOptionDontAutoCreate = 1
    dsoOptionUseMBCStringsForNewSets = 2
    dsoOptionOpenReadOnlyIfNoWriteAccess = 4
End Enum

Public Class OleDocumentProperties
    Friend Const SummaryStream As String = ChrW(5) & "SummaryInformation"
    Friend Const DocSummaryStream As String = ChrW(5) & "DocumentSummaryInformation"
    Friend Shared ReadOnly FmtSummary As New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9")
    Friend Shared ReadOnly FmtDocSummary As New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE")
    Friend Shared ReadOnly FmtUserDefined As New Guid("D5CDD505-2E9C-101B-9397-08002B2CF9AE")

    Private m_FileName As String
    Private m_ReadOnly As Boolean
    Private m_Summary As SummaryProperties
    Private m_Custom As CustomProperties
    Private m_DocSummary As PropertySection
    Friend m_Dirty As Boolean

    ''' <summary>Opens the file and reads its property sets; a file that is no compound file throws.</summary>
    Public Sub Open(sfilename As String, Optional [ReadOnly] As Boolean = False, Optional Options As dsoFileOpenOptions = dsoFileOpenOptions.dsoOptionDefault)
        Close()
        Dim full As String = Path.GetFullPath(sfilename)
        If Not File.Exists(full) Then Throw New FileNotFoundException("File not found", full)
        Dim summ As PropertySection = Nothing, doc As PropertySection = Nothing, user As PropertySection = Nothing
        ' The file is read and let go before Open returns, and Save opens it again. DSOFile
        ' instead keeps the file open until Close, so here another process can change the file in
        ' between.
        Using root As RootStorage = RootStorage.OpenRead(full, StorageModeFlags.None)
            Dim s As CfbStream = Nothing
            If root.TryOpenStream(SummaryStream, s) Then
                Using s
                    summ = PropertySection.ReadSets(s)(0)
                End Using
            End If
            If root.TryOpenStream(DocSummaryStream, s) Then
                Using s
                    Dim sets As List(Of PropertySection) = PropertySection.ReadSets(s)
                    doc = sets(0)
                    If sets.Count > 1 Then user = sets(1)
                End Using
            End If
        End Using
        m_FileName = full
        ' For dsoOptionOpenReadOnlyIfNoWriteAccess, only the read-only attribute is checked, not
        ' the user's access rights. Without that option, a write-protected file still opens for
        ' writing and fails only at Save. DSOFile asks for write access when it opens the file.
        m_ReadOnly = [ReadOnly] OrElse (Options And dsoFileOpenOptions.dsoOptionOpenReadOnlyIfNoWriteAccess) <> 0 AndAlso (File.GetAttributes(full) And FileAttributes.ReadOnly) <> 0
        ' Here, property sets that are missing from the file always get empty sections, and Save
        ' writes them into the file. dsoOptionDontAutoCreate and dsoOptionUseMBCStringsForNewSets
        ' are ignored, though DSOFile heeds them.
        m_Summary = New SummaryProperties(Me, If(summ, New PropertySection(FmtSummary)))
        m_DocSummary = If(doc, New PropertySection(FmtDocSummary))
        m_Custom = New CustomProperties(Me, If(user, New PropertySection(FmtUserDefined)))
        m_Dirty = False
    End Sub

    ''' <summary>Closes the file; with SaveBeforeClose the changes are written first.</summary>
    Public Sub Close(Optional SaveBeforeClose As Boolean = False)
        If SaveBeforeClose AndAlso m_Dirty AndAlso m_FileName IsNot Nothing Then Save()
        m_FileName = Nothing
        m_Summary = Nothing
        m_Custom = Nothing
        m_DocSummary = Nothing
        m_Dirty = False
    End Sub

    ''' <summary>Writes both property set streams back into the file.</summary>
    Public Sub Save()
        If m_FileName Is Nothing Then Throw New InvalidOperationException("No file is open.")
        If m_ReadOnly Then Throw New UnauthorizedAccessException("The file was opened read-only: " & m_FileName)
        Using root As RootStorage = RootStorage.Open(m_FileName, FileMode.Open, FileAccess.ReadWrite, StorageModeFlags.None)
            WriteStream(root, SummaryStream, m_Summary.Section)
            WriteStream(root, DocSummaryStream, m_DocSummary, m_Custom.Section)
        End Using
        m_Dirty = False
    End Sub

    Private Shared Sub WriteStream(root As RootStorage, name As String, ParamArray sections As PropertySection())
        If root.ContainsEntry(name) Then root.Delete(name)
        Dim data As Byte() = PropertySection.WriteSets(sections)
        Using s As CfbStream = root.CreateStream(name)
            s.Write(data, 0, data.Length)
        End Using
    End Sub

    Public ReadOnly Property IsDirty As Boolean
        Get
            Return m_Dirty
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            Return m_ReadOnly
        End Get
    End Property

    Public ReadOnly Property FullName As String
        Get
            Return m_FileName
        End Get
    End Property

    Public ReadOnly Property SummaryProperties As SummaryProperties
        Get
            Return m_Summary
        End Get
    End Property

    Public ReadOnly Property CustomProperties As CustomProperties
        Get
            Return m_Custom
        End Get
    End Property
End Class

Public Class SummaryProperties
    Private ReadOnly m_Owner As OleDocumentProperties
    Friend ReadOnly Section As PropertySection

    Friend Sub New(owner As OleDocumentProperties, section As PropertySection)
        m_Owner = owner
        Me.Section = section
    End Sub

    Private Property Text(pid As Integer) As String
        Get
            Dim v As Object = Section.GetValue(pid)
            Return If(v Is Nothing, "", v.ToString)
        End Get
        Set(value As String)
            Section.SetValue(pid, value)
            m_Owner.m_Dirty = True
        End Set
    End Property

    Public Property Title As String
        Get
            Return Text(2)
        End Get
        Set(value As String)
            Text(2) = value
        End Set
    End Property

    Public Property Subject As String
        Get
            Return Text(3)
        End Get
        Set(value As String)
            Text(3) = value
        End Set
    End Property

    Public Property Author As String
        Get
            Return Text(4)
        End Get
        Set(value As String)
            Text(4) = value
        End Set
    End Property

    Public Property Comments As String
        Get
            Return Text(6)
        End Get
        Set(value As String)
            Text(6) = value
        End Set
    End Property
End Class

Public Class CustomProperties
    Implements IEnumerable

    Private ReadOnly m_Owner As OleDocumentProperties
    Friend ReadOnly Section As PropertySection

    Friend Sub New(owner As OleDocumentProperties, section As PropertySection)
        m_Owner = owner
        Me.Section = section
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Section.Names.Count
        End Get
    End Property

    ''' <summary>By name, or by position counted from 0. A missing one throws.</summary>
    Default Public ReadOnly Property Item(Index As Object) As CustomProperty
        Get
            If TypeOf Index Is String Then
                For Each kv As KeyValuePair(Of Integer, String) In Section.Names
                    If String.Equals(kv.Value, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return New CustomProperty(Me, kv.Key)
                Next
                Throw New ArgumentException("Custom property not found: " & CStr(Index))
            End If
            Dim i As Integer = CInt(Index)
            If i < 0 OrElse i >= Section.Names.Count Then Throw New ArgumentOutOfRangeException(NameOf(Index))
            Return New CustomProperty(Me, Section.Names.Keys(i))
        End Get
    End Property

    Public Function Add(sPropName As String, ByRef Value As Object) As CustomProperty
        For Each kv As KeyValuePair(Of Integer, String) In Section.Names
            If String.Equals(kv.Value, sPropName, StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Custom property already exists: " & sPropName)
        Next
        Dim pid As Integer = 2
        For Each k As Integer In Section.Names.Keys
            pid = Math.Max(pid, k + 1)
        Next
        Section.Names.Add(pid, sPropName)
        Section.SetValue(pid, Value)
        Changed()
        Return New CustomProperty(Me, pid)
    End Function

    Friend Sub Changed()
        m_Owner.m_Dirty = True
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Dim items As New List(Of CustomProperty)
        For Each k As Integer In Section.Names.Keys
            items.Add(New CustomProperty(Me, k))
        Next
        Return items.GetEnumerator
    End Function
End Class

Public Class CustomProperty
    Private ReadOnly m_Parent As CustomProperties
    Private ReadOnly m_Pid As Integer

    Friend Sub New(parent As CustomProperties, pid As Integer)
        m_Parent = parent
        m_Pid = pid
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return m_Parent.Section.Names(m_Pid)
        End Get
    End Property

    Public Property Value As Object
        Get
            Return m_Parent.Section.GetValue(m_Pid)
        End Get
        Set(v As Object)
            m_Parent.Section.SetValue(m_Pid, v)
            m_Parent.Changed()
        End Set
    End Property

    Public Sub Remove()
        m_Parent.Section.Names.Remove(m_Pid)
        m_Parent.Section.Values.Remove(m_Pid)
        m_Parent.Changed()
    End Sub
End Class
