' Stand-in for Word's object model (Microsoft.Office.Interop.Word): Documents.Open reads a .docx
' file (DocumentFormat.OpenXml) and offers its tables, rows and cells; a cell's Range.Text ends
' with Word's end-of-cell marker (Chr(13) & Chr(7)) as in Word. Each Application made stands for
' a started Word, listed in Running until Quit ends it.
Imports System.Runtime.InteropServices
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports DocumentFormat.OpenXml.Packaging

''' <summary>
''' Reads a .docx's tables only; the options of Open and the SaveChanges of Close and Quit are
''' ignored, where Word honours them.
''' </summary>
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

    Public Shared ReadOnly Running As New List(Of ApplicationClass)

    Public Sub New()
        Running.Add(Me)
    End Sub

    Public ReadOnly Property Documents As New Documents() Implements _Application.Documents

    Public Sub Quit(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing) Implements _Application.Quit
        Running.Remove(Me)
    End Sub
End Class

Public Class Documents
    Friend ReadOnly List As New List(Of Document)

    ' Reads the document's tables (read-only: nothing is written back).
    Public Function Open(FileName As Object, Optional ConfirmConversions As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional AddToRecentFiles As Object = Nothing, Optional PasswordDocument As Object = Nothing, Optional PasswordTemplate As Object = Nothing, Optional Revert As Object = Nothing, Optional WritePasswordDocument As Object = Nothing, Optional WritePasswordTemplate As Object = Nothing, Optional Format As Object = Nothing) As Document
        Dim Doc As New Document(Me, CStr(FileName))
        List.Add(Doc)
        Return Doc
    End Function
End Class

Public Class Document
    Private ReadOnly Owner As Documents

    Friend Sub New(Owner As Documents, FileName As String)
        Me.Owner = Owner
        ' Only Open XML packages open here, while Word also opens .doc, .rtf and other formats.
        Using Package = WordprocessingDocument.Open(FileName, False)
            For Each T In Package.MainDocumentPart.Document.Body.Descendants(Of W.Table)()
                If T.Ancestors(Of W.Table)().Any() Then Continue For
                Tables.List.Add(New Table(T))
            Next
        End Using
    End Sub

    Public ReadOnly Property Tables As New Tables()

    Public Sub Close(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
        Owner.List.Remove(Me)
    End Sub
End Class

' The document's tables, numbered from 1.
Public Class Tables
    Friend ReadOnly List As New List(Of Table)

    Default Public ReadOnly Property Item(Index As Integer) As Table
        Get
            Return List(Index - 1)
        End Get
    End Property
End Class

Public Class Table
    Friend Sub New(Source As W.Table)
        Rows = Source.Elements(Of W.TableRow)().Select(Function(R) New Row(R)).ToList()
    End Sub

    ''' <summary>
    ''' This is a zero-based List, unlike Word's Rows collection, which is indexed from 1.
    ''' </summary>
    Public ReadOnly Property Rows As List(Of Row)
End Class

Public Class Row
    Friend Sub New(Source As W.TableRow)
        Cells = Source.Elements(Of W.TableCell)().Select(Function(C) New Cell(C)).ToList()
    End Sub

    ''' <summary>
    ''' This is zero-based too, unlike Word's Cells, which is indexed from 1.
    ''' </summary>
    Public ReadOnly Property Cells As List(Of Cell)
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
