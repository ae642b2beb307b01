' Stand-in for Word's object model (Microsoft.Office.Interop.Word): Documents.Open reads a .docx
' file (DocumentFormat.OpenXml) and offers its tables, rows and cells; a cell's Range.Text ends
' with Word's end-of-cell marker (Chr(13) & Chr(7)) as in Word.
Imports System.Runtime.InteropServices
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports DocumentFormat.OpenXml.Packaging

Public Interface _Application
    ReadOnly Property Documents As Documents
    Sub Quit(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
End Interface

<ComImport, Guid("00020970-0000-0000-C000-000000000046"), CoClass(GetType(ApplicationClass))>
Public Interface Application
    Inherits _Application
End Interface

<ProgId("Word.Application")>
Public Class ApplicationClass
    Implements Application

    Private ReadOnly MyDocuments As New Documents()

    Public ReadOnly Property Documents As Documents Implements _Application.Documents
        Get
            Return MyDocuments
        End Get
    End Property

    ' Closes every open document.
    Public Sub Quit(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing) Implements _Application.Quit
        For Each Doc In MyDocuments.List.ToList()
            Doc.Close()
        Next
    End Sub
End Class

Public Class Documents
    Implements IEnumerable

    Friend ReadOnly List As New List(Of Document)

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As Document
        Get
            Return List(CInt(Index) - 1)
        End Get
    End Property

    ' Reads the document's tables (read-only: nothing is written back).
    Public Function Open(FileName As Object, Optional ConfirmConversions As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional AddToRecentFiles As Object = Nothing, Optional PasswordDocument As Object = Nothing, Optional PasswordTemplate As Object = Nothing, Optional Revert As Object = Nothing, Optional WritePasswordDocument As Object = Nothing, Optional WritePasswordTemplate As Object = Nothing, Optional Format As Object = Nothing) As Document
        Dim Doc As New Document(Me, CStr(FileName))
        List.Add(Doc)
        Return Doc
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.ToList().GetEnumerator()
    End Function
End Class

Public Class Document
    Private ReadOnly Owner As Documents
    Private ReadOnly MyTables As New Tables()

    Friend Sub New(Owner As Documents, FileName As String)
        Me.Owner = Owner
        Me.FullName = FileName
        Using Package = WordprocessingDocument.Open(FileName, False)
            For Each T In Package.MainDocumentPart.Document.Body.Descendants(Of W.Table)()
                If T.Ancestors(Of W.Table)().Any() Then Continue For
                MyTables.List.Add(New Table(T))
            Next
        End Using
    End Sub

    Public ReadOnly Property FullName As String

    Public ReadOnly Property Tables As Tables
        Get
            Return MyTables
        End Get
    End Property

    Public Sub Close(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
        Owner.List.Remove(Me)
    End Sub
End Class

Public Class Tables
    Implements IEnumerable

    Friend ReadOnly List As New List(Of Table)

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As Table
        Get
            Return List(Index - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class

Public Class Table
    Private ReadOnly MyRows As New Rows()

    Friend Sub New(Source As W.Table)
        For Each R In Source.Elements(Of W.TableRow)()
            MyRows.List.Add(New Row(R))
        Next
    End Sub

    Public ReadOnly Property Rows As Rows
        Get
            Return MyRows
        End Get
    End Property
End Class

Public Class Rows
    Implements IEnumerable

    Friend ReadOnly List As New List(Of Row)

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As Row
        Get
            Return List(Index - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class

Public Class Row
    Private ReadOnly MyCells As New Cells()

    Friend Sub New(Source As W.TableRow)
        For Each C In Source.Elements(Of W.TableCell)()
            MyCells.List.Add(New Cell(C))
        Next
    End Sub

    Public ReadOnly Property Cells As Cells
        Get
            Return MyCells
        End Get
    End Property
End Class

Public Class Cells
    Implements IEnumerable

    Friend ReadOnly List As New List(Of Cell)

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As Cell
        Get
            Return List(Index - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
End Class

Public Class Cell
    ' The cell's paragraphs, each ended by Chr(13), then the end-of-cell mark Chr(7).
    Friend Sub New(Source As W.TableCell)
        Dim Paragraphs = Source.Elements(Of W.Paragraph)().Select(Function(P) String.Concat(P.Descendants(Of W.Text)().Select(Function(T) T.Text)))
        Range = New Range(String.Join(vbCr, Paragraphs) & vbCr & Chr(7))
    End Sub

    Public ReadOnly Property Range As Range
End Class

Public Class Range
    Friend Sub New(Text As String)
        Me.Text = Text
    End Sub

    Public ReadOnly Property Text As String
End Class
