' Stand-in for the parts of Outlook's items (Microsoft.Office.Interop.Outlook): attachments,
' recipients, address entries, user properties, item properties and the property accessor.
Imports System.IO

Public Enum OlAttachmentType
    olByValue = 1
    olByReference = 4
    olEmbeddeditem = 5
    olOLE = 6
End Enum

Public Enum OlMailRecipientType
    olOriginator = 0
    olTo = 1
    olCC = 2
    olBCC = 3
End Enum

Public Enum OlUserPropertyType
    olText = 1
    olNumber = 3
    olDateTime = 5
    olYesNo = 6
End Enum

Public Interface Attachment
    ReadOnly Property DisplayName As String
    ReadOnly Property FileName As String
    ReadOnly Property PathName As String
    ReadOnly Property Index As Integer
    ReadOnly Property Position As Integer
    ReadOnly Property Size As Integer
    ReadOnly Property Type As OlAttachmentType
    ReadOnly Property Parent As Object
    Sub SaveAsFile(Path As String)
    Sub Delete()
End Interface

Public Class AttachmentClass
    Implements Attachment

    Private ReadOnly Owner As ItemBase

    Friend Sub New(Owner As ItemBase, FileName As String, Data As Byte(), Type As OlAttachmentType, ContentId As String, Hidden As Boolean)
        Me.Owner = Owner
        Me.FileName = FileName
        DisplayName = FileName
        Me.Data = If(Data, New Byte() {})
        Me.Type = Type
        Me.ContentId = ContentId
        Me.Hidden = Hidden
    End Sub

    ' The attachment's content.
    Public ReadOnly Property Data As Byte()
    Public ReadOnly Property ContentId As String
    Public ReadOnly Property Hidden As Boolean
    Public Property DisplayName As String Implements Attachment.DisplayName
    Public ReadOnly Property FileName As String Implements Attachment.FileName

    Public ReadOnly Property PathName As String Implements Attachment.PathName
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Index As Integer Implements Attachment.Index
        Get
            Return Owner.AttachmentList.List.IndexOf(Me) + 1
        End Get
    End Property

    ''' <summary>
    ''' Gives the 1-based place in the attachment list, the same as Index, and cannot be set. In
    ''' Outlook, Position is the attachment's place within the item's body and can be set.
    ''' </summary>
    Public ReadOnly Property Position As Integer Implements Attachment.Position
        Get
            Return Index
        End Get
    End Property

    Public ReadOnly Property Size As Integer Implements Attachment.Size
        Get
            Return Data.Length
        End Get
    End Property

    Public ReadOnly Property Type As OlAttachmentType Implements Attachment.Type

    Public ReadOnly Property Parent As Object Implements Attachment.Parent
        Get
            Return Owner
        End Get
    End Property

    Public Sub SaveAsFile(Path As String) Implements Attachment.SaveAsFile
        File.WriteAllBytes(Path, Data)
    End Sub

    Public Sub Delete() Implements Attachment.Delete
        Owner.AttachmentList.List.Remove(Me)
        Owner.Touch()
    End Sub
End Class

Public Interface Attachments
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As Attachment
    Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment
    Sub Remove(Index As Integer)
End Interface

Public Class AttachmentsClass
    Implements Attachments

    Private ReadOnly Owner As ItemBase
    Friend ReadOnly List As New List(Of AttachmentClass)

    Friend Sub New(Owner As ItemBase)
        Me.Owner = Owner
    End Sub

    Public ReadOnly Property Count As Integer Implements Attachments.Count
        Get
            Return List.Count
        End Get
    End Property

    ' By 1-based number or by file name.
    Default Public ReadOnly Property Item(Index As Object) As Attachment Implements Attachments.Item
        Get
            If TypeOf Index Is String Then Return List.First(Function(A) A.FileName = CStr(Index))
            Return List(CInt(Index) - 1)
        End Get
    End Property

    ' Source is a file path or another item (attached as a .msg).
    Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment Implements Attachments.Add
        ' The Type argument is ignored in this stub. A path is always stored by value and an item
        ' always as an embedded item, whereas Outlook attaches with the type passed, such as a
        ' link for olByReference.
        Dim Added As AttachmentClass
        If TypeOf Source Is ItemBase Then
            Dim Temp = Path.GetTempFileName()
            Try
                CType(Source, ItemBase).WriteMsg(Temp)
                Added = New AttachmentClass(Owner, CType(Source, ItemBase).Subject & ".msg", File.ReadAllBytes(Temp), OlAttachmentType.olEmbeddeditem, "", False)
            Finally
                File.Delete(Temp)
            End Try
        Else
            Added = New AttachmentClass(Owner, Path.GetFileName(CStr(Source)), File.ReadAllBytes(CStr(Source)), OlAttachmentType.olByValue, "", False)
        End If
        If DisplayName IsNot Nothing Then Added.DisplayName = CStr(DisplayName)
        If Position IsNot Nothing AndAlso CInt(Position) >= 1 AndAlso CInt(Position) <= List.Count Then List.Insert(CInt(Position) - 1, Added) Else List.Add(Added)
        Owner.Touch()
        Return Added
    End Function

    Public Sub Remove(Index As Integer) Implements Attachments.Remove
        List.RemoveAt(Index - 1)
        Owner.Touch()
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.Cast(Of Attachment)().ToList().GetEnumerator()
    End Function
End Class

Public Interface AddressEntry
    ReadOnly Property Name As String
    ReadOnly Property Address As String
    ReadOnly Property Type As String
End Interface

' An SMTP address book entry.
Public Class AddressEntryClass
    Implements AddressEntry

    Friend Sub New(Name As String, Address As String)
        Me.Name = Name
        Me.Address = Address
    End Sub

    Public ReadOnly Property Name As String Implements AddressEntry.Name
    Public ReadOnly Property Address As String Implements AddressEntry.Address

    Public ReadOnly Property Type As String Implements AddressEntry.Type
        Get
            Return "SMTP"
        End Get
    End Property
End Class

Public Interface Recipient
    ReadOnly Property Name As String
    ReadOnly Property Address As String
    ReadOnly Property AddressEntry As AddressEntry
    Property Type As Integer
    ReadOnly Property Resolved As Boolean
    Function Resolve() As Boolean
End Interface

Public Class RecipientClass
    Implements Recipient

    ' "Name <address>", a bare address, or a bare name.
    Friend Sub New(Text As String)
        Dim M = System.Text.RegularExpressions.Regex.Match(Text, "^\s*""?(?<name>[^""<]*?)""?\s*<(?<addr>[^>]+)>\s*$")
        If M.Success Then
            Name = If(M.Groups("name").Value <> "", M.Groups("name").Value, M.Groups("addr").Value)
            Address = M.Groups("addr").Value
        Else
            Name = Text.Trim()
            Address = If(Name.Contains("@"), Name, "")
        End If
        Type = OlMailRecipientType.olTo
    End Sub

    Friend Sub New(Name As String, Address As String, Type As OlMailRecipientType)
        Me.Name = If(Name, "")
        Me.Address = If(Address, "")
        Me.Type = Type
    End Sub

    Public ReadOnly Property Name As String Implements Recipient.Name
    Public Property Address As String Implements Recipient.Address

    ''' <summary>
    ''' Each read builds a new entry whose Type is always SMTP, whereas Outlook gives other types,
    ''' such as EX for Exchange users.
    ''' </summary>
    Public ReadOnly Property AddressEntry As AddressEntry Implements Recipient.AddressEntry
        Get
            Return New AddressEntryClass(Name, Address)
        End Get
    End Property

    Public Property Type As Integer Implements Recipient.Type

    ' Resolved when the recipient has an e-mail address.
    Public ReadOnly Property Resolved As Boolean Implements Recipient.Resolved
        Get
            Return Address.Contains("@")
        End Get
    End Property

    ''' <summary>
    ''' Resolving here looks nothing up. A recipient with no address takes its name as its address
    ''' only when the name contains @, whereas Outlook resolves names against its address books.
    ''' </summary>
    Public Function Resolve() As Boolean Implements Recipient.Resolve
        If Address = "" AndAlso Name.Contains("@") Then Address = Name
        Return Resolved
    End Function
End Class

Public Interface Recipients
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As Recipient
    Function Add(Name As String) As Recipient
    Sub Remove(Index As Integer)
    Function ResolveAll() As Boolean
End Interface

Public Class RecipientsClass
    Implements Recipients

    Private ReadOnly Owner As ItemBase
    Friend ReadOnly List As New List(Of RecipientClass)

    Friend Sub New(Owner As ItemBase)
        Me.Owner = Owner
    End Sub

    Public ReadOnly Property Count As Integer Implements Recipients.Count
        Get
            Return List.Count
        End Get
    End Property

    ' By 1-based number or by name.
    Default Public ReadOnly Property Item(Index As Object) As Recipient Implements Recipients.Item
        Get
            If TypeOf Index Is String Then
                Dim Found = List.FirstOrDefault(Function(R) String.Equals(R.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse String.Equals(R.Address, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If Found Is Nothing Then Throw NotFound("No recipient " & CStr(Index))
                Return Found
            End If
            Return List(CInt(Index) - 1)
        End Get
    End Property

    Public Function Add(Name As String) As Recipient Implements Recipients.Add
        Dim Added As New RecipientClass(Name)
        List.Add(Added)
        Owner.Touch()
        Return Added
    End Function

    Public Sub Remove(Index As Integer) Implements Recipients.Remove
        List.RemoveAt(Index - 1)
        Owner.Touch()
    End Sub

    Public Function ResolveAll() As Boolean Implements Recipients.ResolveAll
        Return List.Select(Function(R) R.Resolve()).ToList().All(Function(Ok) Ok)
    End Function

    ' The names of one type of recipient, as Outlook's To/CC/BCC show them.
    Friend Function Line(Type As OlMailRecipientType) As String
        Return String.Join("; ", List.Where(Function(R) R.Type = Type).Select(Function(R) If(R.Name <> "", R.Name, R.Address)))
    End Function

    Friend Sub SetLine(Type As OlMailRecipientType, Value As String)
        List.RemoveAll(Function(R) R.Type = Type)
        For Each Part In If(Value, "").Split(";"c, ","c).Where(Function(P) P.Trim() <> "")
            List.Add(New RecipientClass(Part) With {.Type = Type})
        Next
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.Cast(Of Recipient)().ToList().GetEnumerator()
    End Function
End Class

Public Interface UserProperty
    ReadOnly Property Name As String
    ReadOnly Property Type As OlUserPropertyType
    Property Value As Object
    Sub Delete()
End Interface

Public Class UserPropertyClass
    Implements UserProperty

    Private ReadOnly Owner As UserPropertiesClass
    Private MyValue As Object

    Friend Sub New(Owner As UserPropertiesClass, Name As String, Type As OlUserPropertyType)
        Me.Owner = Owner
        Me.Name = Name
        Me.Type = Type
        Select Case Type
            Case OlUserPropertyType.olNumber : MyValue = 0.0
            Case OlUserPropertyType.olDateTime : MyValue = ItemBase.NoDate
            Case OlUserPropertyType.olYesNo : MyValue = False
            Case Else : MyValue = ""
        End Select
    End Sub

    Public ReadOnly Property Name As String Implements UserProperty.Name
    Public ReadOnly Property Type As OlUserPropertyType Implements UserProperty.Type

    ' Stored as the property's type: a number, a date, yes/no or text.
    Public Property Value As Object Implements UserProperty.Value
        Get
            Return MyValue
        End Get
        Set(value As Object)
            Select Case Type
                Case OlUserPropertyType.olNumber : MyValue = CDbl(value)
                Case OlUserPropertyType.olDateTime : MyValue = CDate(value)
                Case OlUserPropertyType.olYesNo : MyValue = CBool(value)
                Case Else : MyValue = CStr(value)
            End Select
        End Set
    End Property

    ' The value as invariant text, as the store keeps it on disk.
    Friend Property Text As String
        Get
            Select Case Type
                Case OlUserPropertyType.olNumber : Return CDbl(MyValue).ToString("R", Globalization.CultureInfo.InvariantCulture)
                Case OlUserPropertyType.olDateTime : Return CDate(MyValue).ToString("o", Globalization.CultureInfo.InvariantCulture)
                Case Else : Return MyValue.ToString()
            End Select
        End Get
        Set(value As String)
            Select Case Type
                Case OlUserPropertyType.olNumber : MyValue = Double.Parse(value, Globalization.CultureInfo.InvariantCulture)
                Case OlUserPropertyType.olDateTime : MyValue = Date.Parse(value, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind)
                Case OlUserPropertyType.olYesNo : MyValue = Boolean.Parse(value)
                Case Else : MyValue = value
            End Select
        End Set
    End Property

    Public Sub Delete() Implements UserProperty.Delete
        Owner.List.Remove(Me)
    End Sub
End Class

Public Interface UserProperties
    Inherits IEnumerable
    ReadOnly Property Count As Integer
    Default ReadOnly Property Item(Index As Object) As UserProperty
    Function Add(Name As String, Type As OlUserPropertyType, Optional AddToFolderFields As Object = Nothing, Optional DisplayFormat As Object = Nothing) As UserProperty
    Function Find(Name As String, Optional Custom As Object = Nothing) As UserProperty
    Sub Remove(Index As Integer)
End Interface

Public Class UserPropertiesClass
    Implements UserProperties

    Friend ReadOnly List As New List(Of UserPropertyClass)

    Public ReadOnly Property Count As Integer Implements UserProperties.Count
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As UserProperty Implements UserProperties.Item
        Get
            If TypeOf Index Is String Then Return Find(CStr(Index))
            Return List(CInt(Index) - 1)
        End Get
    End Property

    ' A new property; the one already there when the name is taken.
    Public Function Add(Name As String, Type As OlUserPropertyType, Optional AddToFolderFields As Object = Nothing, Optional DisplayFormat As Object = Nothing) As UserProperty Implements UserProperties.Add
        Dim Existing = Find(Name)
        If Existing IsNot Nothing Then Return Existing
        Dim Added As New UserPropertyClass(Me, Name, Type)
        List.Add(Added)
        Return Added
    End Function

    ' Nothing when the item has no property of that name.
    Public Function Find(Name As String, Optional Custom As Object = Nothing) As UserProperty Implements UserProperties.Find
        Return List.FirstOrDefault(Function(P) String.Equals(P.Name, Name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Sub Remove(Index As Integer) Implements UserProperties.Remove
        List.RemoveAt(Index - 1)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.Cast(Of UserProperty)().ToList().GetEnumerator()
    End Function
End Class

Public Interface ItemProperty
    ReadOnly Property Name As String
    Property Value As Object
End Interface

Public Interface ItemProperties
    Default ReadOnly Property Item(Index As Object) As ItemProperty
End Interface

' An item's properties by name: the built-in ones and its user properties.
Public Class ItemPropertiesClass
    Implements ItemProperties

    Private ReadOnly Owner As ItemBase

    Friend Sub New(Owner As ItemBase)
        Me.Owner = Owner
    End Sub

    Default Public ReadOnly Property Item(Index As Object) As ItemProperty Implements ItemProperties.Item
        Get
            Return New ItemPropertyClass(Owner, CStr(Index))
        End Get
    End Property
End Class

Public Class ItemPropertyClass
    Implements ItemProperty

    Private ReadOnly Owner As ItemBase

    Friend Sub New(Owner As ItemBase, Name As String)
        Me.Owner = Owner
        Me.Name = Name
    End Sub

    Public ReadOnly Property Name As String Implements ItemProperty.Name

    Public Property Value As Object Implements ItemProperty.Value
        Get
            Return Owner.PropertyValue(Name)
        End Get
        Set(value As Object)
            Dim Prop = Owner.GetType().GetProperty(Name, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.IgnoreCase)
            If Prop IsNot Nothing AndAlso Prop.CanWrite Then
                Prop.SetValue(Owner, value)
            Else
                Owner.UserProperties.Find(Name).Value = value
            End If
        End Set
    End Property
End Class

Public Interface PropertyAccessor
    Function GetProperty(SchemaName As String) As Object
End Interface

' MAPI properties by their proptag schema name (http://schemas.microsoft.com/mapi/proptag/0xTTTTtttt).
Public Class PropertyAccessorClass
    Implements PropertyAccessor

    Private ReadOnly Owner As ItemBase

    Friend Sub New(Owner As ItemBase)
        Me.Owner = Owner
    End Sub

    ''' <summary>
    ''' Only the tags listed are answered, and every other schema name throws the not-found error.
    ''' Tags are matched on their first six characters, so the type half of the tag is not compared.
    ''' Outlook reads any property the item holds and also accepts other schema forms, such as named
    ''' properties.
    ''' </summary>
    Public Function GetProperty(SchemaName As String) As Object Implements PropertyAccessor.GetProperty
        Dim Tag = SchemaName.Substring(SchemaName.LastIndexOf("/"c) + 1).ToUpperInvariant()
        Select Case Tag.Substring(0, Math.Min(6, Tag.Length))
            Case "0X007D" : Return Owner.TransportHeaders
            Case "0X0037" : Return Owner.Subject
            Case "0X1000" : Return Owner.Body
            Case "0X0C1A" : Return Owner.SenderName
            Case "0X0C1F", "0X5D01", "0X39FE" : Return Owner.SenderEmailAddress
            Case "0X0E1D" : Return Owner.ConversationTopic
            Case "0X001A" : Return Owner.MessageClass
        End Select
        Throw NotFound("The property " & SchemaName & " is unknown or cannot be found.")
    End Function
End Class
