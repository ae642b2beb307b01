' Part of the DSOFile stand-in: one section of an OLE property set stream (MS-OLEPS), read and
' written. Values it does not know are kept as raw bytes and written back unchanged.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Friend Class PropertySection
    Private Const VT_I2 As Integer = 2, VT_I4 As Integer = 3, VT_R8 As Integer = 5, VT_BOOL As Integer = 11
    Private Const VT_LPSTR As Integer = 30, VT_LPWSTR As Integer = 31, VT_FILETIME As Integer = 64
    Private Const CodePageUnicode As Integer = 1200

    Public ReadOnly FmtId As Guid
    ''' <summary>Property id → raw value (type word and data), in the order read or added.</summary>
    Public ReadOnly Values As New Dictionary(Of Integer, Byte())
    ''' <summary>The dictionary (property id 0): property id → name, for user-defined properties.</summary>
    Public ReadOnly Names As New SortedDictionary(Of Integer, String)
    Private m_CodePage As Integer = CodePageUnicode

    Public Sub New(fmtId As Guid)
        Me.FmtId = fmtId
    End Sub

    Private ReadOnly Property Enc As Encoding
        Get
            If m_CodePage = CodePageUnicode Then Return Encoding.Unicode
            Try
                Return Encoding.GetEncoding(m_CodePage)
            Catch
                Return Encoding.Default
            End Try
        End Get
    End Property

    Public Shared Function ReadSets(s As Stream) As List(Of PropertySection)
        Dim ms As New MemoryStream
        s.CopyTo(ms)
        Dim b As Byte() = ms.ToArray
        Dim result As New List(Of PropertySection)
        Dim count As Integer = BitConverter.ToInt32(b, 24)
        For i As Integer = 0 To count - 1
            Dim fmt As New Guid(b.Skip(28 + i * 20).Take(16).ToArray)
            result.Add(ReadSection(fmt, b, BitConverter.ToInt32(b, 28 + i * 20 + 16)))
        Next
        If result.Count = 0 Then Throw New InvalidDataException("Empty property set stream.")
        Return result
    End Function

    Private Shared Function ReadSection(fmt As Guid, b As Byte(), start As Integer) As PropertySection
        Dim sec As New PropertySection(fmt)
        Dim size As Integer = BitConverter.ToInt32(b, start)
        Dim n As Integer = BitConverter.ToInt32(b, start + 4)
        Dim offsets As New List(Of KeyValuePair(Of Integer, Integer))
        For i As Integer = 0 To n - 1
            offsets.Add(New KeyValuePair(Of Integer, Integer)(BitConverter.ToInt32(b, start + 8 + i * 8), BitConverter.ToInt32(b, start + 12 + i * 8)))
        Next
        Dim ends As List(Of Integer) = offsets.Select(Function(p) p.Value).Concat({size}).OrderBy(Function(x) x).ToList
        ' The code page first: the dictionary and 8-bit strings depend on it.
        For Each p In offsets
            If p.Key = 1 AndAlso BitConverter.ToUInt16(b, start + p.Value) = VT_I2 Then sec.m_CodePage = BitConverter.ToUInt16(b, start + p.Value + 4)
        Next
        For Each p In offsets
            Dim o As Integer = start + p.Value
            If p.Key = 0 Then
                Dim entries As Integer = BitConverter.ToInt32(b, o)
                o += 4
                For e As Integer = 1 To entries
                    Dim pid As Integer = BitConverter.ToInt32(b, o)
                    Dim len As Integer = BitConverter.ToInt32(b, o + 4)
                    o += 8
                    If sec.m_CodePage = CodePageUnicode Then
                        sec.Names(pid) = Encoding.Unicode.GetString(b, o, len * 2).TrimEnd(ChrW(0))
                        o += len * 2 + (4 - (len * 2) Mod 4) Mod 4
                    Else
                        sec.Names(pid) = sec.Enc.GetString(b, o, len).TrimEnd(ChrW(0))
                        o += len
                    End If
                Next
            ElseIf p.Key <> 1 Then
                Dim [end] As Integer = ends.First(Function(x) x > p.Value)
                sec.Values(p.Key) = b.Skip(o).Take(start + [end] - o).ToArray
            End If
        Next
        Return sec
    End Function

    Public Function GetValue(pid As Integer) As Object
        Dim raw As Byte() = Nothing
        If Not Values.TryGetValue(pid, raw) Then Return Nothing
        Select Case BitConverter.ToUInt16(raw, 0)
            Case VT_LPSTR
                Dim len As Integer = BitConverter.ToInt32(raw, 4)
                Return Enc.GetString(raw, 8, len).TrimEnd(ChrW(0))
            Case VT_LPWSTR
                Dim len As Integer = BitConverter.ToInt32(raw, 4)
                Return Encoding.Unicode.GetString(raw, 8, len * 2).TrimEnd(ChrW(0))
            Case VT_I2 : Return BitConverter.ToInt16(raw, 4)
            Case VT_I4 : Return BitConverter.ToInt32(raw, 4)
            Case VT_R8 : Return BitConverter.ToDouble(raw, 4)
            Case VT_BOOL : Return BitConverter.ToInt16(raw, 4) <> 0
            Case VT_FILETIME : Return DateTime.FromFileTime(BitConverter.ToInt64(raw, 4))
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>Strings are written as VT_LPWSTR; numbers, booleans and dates in their own types.</summary>
    Public Sub SetValue(pid As Integer, value As Object)
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms)
        Select Case True
            Case TypeOf value Is Integer OrElse TypeOf value Is Short
                w.Write(VT_I4) : w.Write(CInt(value))
            Case TypeOf value Is Double OrElse TypeOf value Is Single OrElse TypeOf value Is Decimal
                w.Write(VT_R8) : w.Write(CDbl(value))
            Case TypeOf value Is Boolean
                w.Write(VT_BOOL) : w.Write(CShort(If(CBool(value), -1, 0))) : w.Write(CShort(0))
            Case TypeOf value Is Date
                w.Write(VT_FILETIME) : w.Write(CDate(value).ToFileTime)
            Case Else
                Dim text As String = If(value Is Nothing, "", value.ToString) & ChrW(0)
                w.Write(VT_LPWSTR) : w.Write(text.Length) : w.Write(Encoding.Unicode.GetBytes(text))
                If text.Length Mod 2 = 1 Then w.Write(CShort(0))
        End Select
        Values(pid) = ms.ToArray
    End Sub

    Private Function ToBytes() As Byte()
        Dim props As New List(Of KeyValuePair(Of Integer, Byte()))
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms)
        w.Write(VT_I2) : w.Write(CShort(m_CodePage)) : w.Write(CShort(0))
        props.Add(New KeyValuePair(Of Integer, Byte())(1, ms.ToArray))
        If Names.Count > 0 Then
            ms = New MemoryStream : w = New BinaryWriter(ms)
            w.Write(Names.Count)
            For Each kv In Names
                Dim name As String = kv.Value & ChrW(0)
                w.Write(kv.Key)
                w.Write(If(m_CodePage = CodePageUnicode, name.Length, Enc.GetByteCount(name)))
                If m_CodePage = CodePageUnicode Then
                    w.Write(Encoding.Unicode.GetBytes(name))
                    If name.Length Mod 2 = 1 Then w.Write(CShort(0))
                Else
                    w.Write(Enc.GetBytes(name))
                End If
            Next
            While ms.Length Mod 4 <> 0 : w.Write(CByte(0)) : End While
            props.Add(New KeyValuePair(Of Integer, Byte())(0, ms.ToArray))
        End If
        For Each kv In Values
            props.Add(kv)
        Next
        Dim body As New MemoryStream
        Dim bw As New BinaryWriter(body)
        Dim offset As Integer = 8 + props.Count * 8
        Dim size As Integer = offset + props.Sum(Function(p) p.Value.Length)
        bw.Write(size) : bw.Write(props.Count)
        For Each p In props
            bw.Write(p.Key) : bw.Write(offset)
            offset += p.Value.Length
        Next
        For Each p In props
            bw.Write(p.Value)
        Next
        Return body.ToArray
    End Function

    Public Shared Function WriteSets(sections As PropertySection()) As Byte()
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms)
        w.Write(CUShort(&HFFFE)) : w.Write(CUShort(0)) : w.Write(&H20006) : w.Write(Guid.Empty.ToByteArray)
        w.Write(sections.Length)
        Dim bodies As List(Of Byte()) = sections.Select(Function(s) s.ToBytes).ToList
        Dim offset As Integer = 28 + sections.Length * 20
        For i As Integer = 0 To sections.Length - 1
            w.Write(sections(i).FmtId.ToByteArray) : w.Write(offset)
            offset += bodies(i).Length
        Next
        For Each body In bodies
            w.Write(body)
        Next
        Return ms.ToArray
    End Function
End Class
