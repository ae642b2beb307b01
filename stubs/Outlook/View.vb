' Stand-in for Outlook's table views and folder fields (Microsoft.Office.Interop.Outlook): each
' folder has one table view whose columns (ViewFields) show item properties, built-in or
' user-defined (UserDefinedProperties of the folder). View.Save keeps the columns and the folder's
' fields in the file ".view" of the folder's directory.
Imports System.IO

''' <summary>
''' A table view starts with four built-in columns, which the folder's saved file replaces when one
''' exists; loading that file also appends its fields straight to the folder's list, while Add
''' rejects a field name already present in any letter case.
''' </summary>
Public Class UserDefinedPropertyClass
    Friend Sub New(Name As String, Type As OlUserPropertyType)
        Me.Name = Name
        Me.Type = Type
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property Type As OlUserPropertyType
End Class

' The fields a folder defines for its items.
Public Class UserDefinedPropertiesClass
    Implements IEnumerable

    Friend ReadOnly List As New List(Of UserDefinedPropertyClass)

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As UserDefinedPropertyClass
        Get
            If TypeOf Index Is String Then Return Find(CStr(Index))
            Return List(CInt(Index) - 1)
        End Get
    End Property

    ''' <summary>
    ''' DisplayFormat and Formula are ignored in this stub, unlike Outlook, which applies them to
    ''' the new field.
    ''' </summary>
    Public Function Add(Name As String, Type As OlUserPropertyType, Optional DisplayFormat As Object = Nothing, Optional Formula As Object = Nothing) As UserDefinedPropertyClass
        If Find(Name) IsNot Nothing Then Throw New ArgumentException("A field named " & Name & " already exists.")
        Dim Added As New UserDefinedPropertyClass(Name, Type)
        List.Add(Added)
        Return Added
    End Function

    ' Nothing when the folder has no field of that name.
    Public Function Find(Name As String) As UserDefinedPropertyClass
        Return List.FirstOrDefault(Function(P) String.Equals(P.Name, Name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Sub Remove(Index As Integer)
        List.RemoveAt(Index - 1)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.ToList().GetEnumerator()
    End Function
End Class

Public Class ColumnFormatClass
    Friend Sub New(Label As String)
        Me.Label = Label
    End Sub

    Public Property Label As String
End Class

' A column: its heading and the item property it shows.
Public Class ViewFieldClass
    Friend Sub New(Label As String, PropertyName As String)
        ColumnFormat = New ColumnFormatClass(Label)
        ViewXMLSchemaName = PropertyName
    End Sub

    Public ReadOnly Property ColumnFormat As ColumnFormatClass
    Friend ReadOnly Property ViewXMLSchemaName As String
End Class

Public Class ViewFieldsClass
    Implements IEnumerable

    Private ReadOnly View As TableViewClass
    Friend ReadOnly List As New List(Of ViewFieldClass)

    Friend Sub New(View As TableViewClass)
        Me.View = View
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As ViewFieldClass
        Get
            If TypeOf Index Is String Then Return List.First(Function(F) String.Equals(F.ColumnFormat.Label, CStr(Index), StringComparison.OrdinalIgnoreCase))
            Return List(CInt(Index) - 1)
        End Get
    End Property

    ' A column for a built-in item property or a field of the folder.
    Public Function Add(PropertyName As String) As ViewFieldClass
        Dim BuiltIn = GetType(ItemBase).GetProperty(PropertyName, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.IgnoreCase)
        If BuiltIn Is Nothing AndAlso View.Folder.UserDefinedProperties.Find(PropertyName) Is Nothing Then
            Throw NotFound("The property """ & PropertyName & """ is unknown in folder " & View.Folder.Name & ".")
        End If
        Dim Existing = List.FirstOrDefault(Function(F) String.Equals(F.ViewXMLSchemaName, PropertyName, StringComparison.OrdinalIgnoreCase))
        If Existing IsNot Nothing Then Return Existing
        Dim Added As New ViewFieldClass(PropertyName, PropertyName)
        List.Add(Added)
        Return Added
    End Function

    Public Sub Remove(Index As Object)
        Dim Field = If(TypeOf Index Is String, List.FirstOrDefault(Function(F) String.Equals(F.ViewXMLSchemaName, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse String.Equals(F.ColumnFormat.Label, CStr(Index), StringComparison.OrdinalIgnoreCase)), List(CInt(Index) - 1))
        If Field Is Nothing Then Throw NotFound("The view has no column " & CStr(Index) & ".")
        List.Remove(Field)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.ToList().GetEnumerator()
    End Function
End Class

' A folder's table view.
Public Class TableViewClass
    Friend ReadOnly Folder As FolderClass

    Friend Sub New(Folder As FolderClass)
        Me.Folder = Folder
        ViewFields = New ViewFieldsClass(Me)
        For Each Pair In {({"From", "SenderName"}), ({"Subject", "Subject"}), ({"Received", "ReceivedTime"}), ({"Size", "Size"})}
            ViewFields.List.Add(New ViewFieldClass(Pair(0), Pair(1)))
        Next
        Dim Saved = ViewFile()
        If Saved Is Nothing OrElse Not File.Exists(Saved) Then Return
        ViewFields.List.Clear()
        For Each Line In File.ReadAllLines(Saved)
            Dim Parts = Line.Split(ControlChars.Tab)
            If Parts(0) = "column" AndAlso Parts.Length = 3 Then ViewFields.List.Add(New ViewFieldClass(Parts(1), Parts(2)))
            If Parts(0) = "field" AndAlso Parts.Length = 3 Then Folder.UserDefinedProperties.List.Add(New UserDefinedPropertyClass(Parts(1), CType(CInt(Parts(2)), OlUserPropertyType)))
        Next
    End Sub

    Public ReadOnly Property Name As String
        Get
            ' Always "Compact" in this stub, whereas Outlook returns the name of the view itself.
            Return "Compact"
        End Get
    End Property

    Public ReadOnly Property ViewFields As ViewFieldsClass

    Private Function ViewFile() As String
        If Folder.Dir Is Nothing Then Return Nothing
        Return Path.Combine(Folder.Dir, ".view")
    End Function

    ' Keeps the columns and the folder's fields.
    Public Sub Save()
        Dim Target = ViewFile()
        If Target Is Nothing Then Return
        Dim Lines = ViewFields.List.Select(Function(F) "column" & ControlChars.Tab & F.ColumnFormat.Label & ControlChars.Tab & F.ViewXMLSchemaName).
            Concat(Folder.UserDefinedProperties.List.Select(Function(P) "field" & ControlChars.Tab & P.Name & ControlChars.Tab & CInt(P.Type)))
        File.WriteAllLines(Target, Lines)
    End Sub

    ' Shows the view again; the host's list has columns of its own, so there is nothing to redraw.
    Public Sub Apply()
    End Sub
End Class
