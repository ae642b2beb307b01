' Stand-in for Microsoft Excel's application object (ProgId "Excel.Application"), as FileOpenXL
' drives it late-bound: Workbooks.Add, Worksheets.Item(1), Range("A1").Cells(row, col).Value,
' Visible, UserControl. It keeps the cells; when made visible it saves each workbook as a .csv file
' (UTF-8, comma-separated) in the user's Documents folder, where the user can open it.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

<ProgId("Excel.Application")>
Public Class Application
    Private m_Visible As Boolean

    Public ReadOnly Property Workbooks As New Workbooks
    Public Property UserControl As Boolean

    Public Property Visible As Boolean
        Get
            Return m_Visible
        End Get
        Set(value As Boolean)
            m_Visible = value
            If value Then
                For Each wb As Workbook In Workbooks.Items
                    wb.Save()
                Next
            End If
        End Set
    End Property
End Class

Public Class Workbooks
    Friend ReadOnly Items As New List(Of Workbook)

    Public Function Add() As Workbook
        Dim wb As New Workbook
        Items.Add(wb)
        Return wb
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property
End Class

Public Class Workbook
    Public ReadOnly Property Worksheets As New Sheets
    ''' <summary>Where the workbook was last saved ("" until then).</summary>
    Public Property FullName As String = ""

    ''' <summary>Writes the first sheet as Documents\FileOpenXL Export yyyy-MM-dd HH-mm-ss.csv.</summary>
    Public Sub Save()
        If FullName = "" Then
            Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            Directory.CreateDirectory(folder)
            FullName = Path.Combine(folder, "FileOpenXL Export " & Now.ToString("yyyy-MM-dd HH-mm-ss") & ".csv")
        End If
        File.WriteAllText(FullName, Worksheets.Item(1).ToCsv, New UTF8Encoding(True))
    End Sub
End Class

Public Class Sheets
    Private ReadOnly m_Items As New List(Of Worksheet) From {New Worksheet}

    ''' <summary>Counted from 1, as in Excel.</summary>
    Public Function Item(Index As Integer) As Worksheet
        Return m_Items(Index - 1)
    End Function
End Class

Public Class Worksheet
    Friend ReadOnly Cells As New Dictionary(Of Tuple(Of Integer, Integer), Object)

    ''' <summary>A range from one cell address such as "A1".</summary>
    Public Function Range(Cell1 As String) As Range
        Dim letters As String = New String(Cell1.TakeWhile(Function(ch) Char.IsLetter(ch)).ToArray).ToUpper
        Dim col As Integer = 0
        For Each ch As Char In letters
            col = col * 26 + (AscW(ch) - AscW("A"c) + 1)
        Next
        Return New Range(Me, CInt(Cell1.Substring(letters.Length)), col)
    End Function

    Friend Function ToCsv() As String
        Dim sb As New StringBuilder
        If Cells.Count = 0 Then Return ""
        For r As Integer = 1 To Cells.Keys.Max(Function(k) k.Item1)
            Dim line As New List(Of String)
            For c As Integer = 1 To Cells.Keys.Max(Function(k) k.Item2)
                Dim v As Object = Nothing
                Cells.TryGetValue(Tuple.Create(r, c), v)
                Dim s As String = If(v Is Nothing, "", v.ToString)
                ' A leading apostrophe tells Excel to keep the text as it is; it is not part of the value.
                If s.StartsWith("'") Then s = s.Substring(1)
                line.Add("""" & s.Replace("""", """""") & """")
            Next
            sb.AppendLine(String.Join(",", line))
        Next
        Return sb.ToString
    End Function
End Class

Public Class Range
    Private ReadOnly m_Sheet As Worksheet
    Private ReadOnly m_Row As Integer, m_Col As Integer

    Friend Sub New(sheet As Worksheet, row As Integer, col As Integer)
        m_Sheet = sheet
        m_Row = row
        m_Col = col
    End Sub

    ''' <summary>The cell at row and column counted from this range's top-left cell (1, 1 is itself).</summary>
    Public Function Cells(RowIndex As Integer, ColumnIndex As Integer) As Range
        Return New Range(m_Sheet, m_Row + RowIndex - 1, m_Col + ColumnIndex - 1)
    End Function

    Public Property Value As Object
        Get
            Dim v As Object = Nothing
            m_Sheet.Cells.TryGetValue(Tuple.Create(m_Row, m_Col), v)
            Return v
        End Get
        Set(v As Object)
            m_Sheet.Cells(Tuple.Create(m_Row, m_Col)) = v
        End Set
    End Property
End Class
