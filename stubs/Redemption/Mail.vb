' Stand-in for Redemption's messages (Redemption namespace): RDOMail is the RDO view of an
' Outlook stand-in item (the same object underneath), or of a .msg file opened through
' GetMessageFromMsgFile. SaveAs(path, olMSGUnicode) writes a real .msg (MsgKit, through the
' Outlook stand-in); RDOAttachment.SaveAsFile writes the attachment's bytes.
Imports System.IO
Imports OL = Microsoft.Office.Interop.Outlook

Public Class RDOMail
    Friend ReadOnly Session As RDOSessionClass
    Friend ReadOnly Item As OL.ItemBase
    ' The .msg file the message was opened from, if any.
    Friend MsgFile As String

    Friend Sub New(Session As RDOSessionClass, Item As OL.ItemBase)
        Me.Session = Session
        Me.Item = Item
    End Sub

    Public ReadOnly Property [Class] As Integer
        Get
            Return Item.Class
        End Get
    End Property

    ' The account the message is sent with: the one of its store (or the first).
    Public ReadOnly Property Account As RDOAccount
        Get
            Dim Accounts = Session.Accounts
            For Each Acc As RDOAccount In Accounts
                If Item.ParentFolder IsNot Nothing AndAlso Acc.OLStore Is Item.ParentFolder.StoreObject Then Return Acc
            Next
            Return If(Accounts.Count > 0, Accounts.Item(1), Nothing)
        End Get
    End Property

    Public ReadOnly Property Attachments As RDOAttachments
        Get
            Return New RDOAttachments(Me)
        End Get
    End Property

    Public Property [To] As String
        Get
            Return Item.To
        End Get
        Set(value As String)
            Item.To = value
        End Set
    End Property

    Public Property CC As String
        Get
            Return Item.CC
        End Get
        Set(value As String)
            Item.CC = value
        End Set
    End Property

    Public Property BCC As String
        Get
            Return Item.BCC
        End Get
        Set(value As String)
            Item.BCC = value
        End Set
    End Property

    Public Property Body As String
        Get
            Return Item.Body
        End Get
        Set(value As String)
            Item.Body = value
        End Set
    End Property

    Public Property HTMLBody As String
        Get
            Return Item.HTMLBody
        End Get
        Set(value As String)
            Item.HTMLBody = value
        End Set
    End Property

    Public Property BodyFormat As Integer
        Get
            Return Item.BodyFormat
        End Get
        Set(value As Integer)
            Item.BodyFormat = CType(value, OL.OlBodyFormat)
        End Set
    End Property

    Public Property Subject As String
        Get
            Return Item.Subject
        End Get
        Set(value As String)
            Item.Subject = value
        End Set
    End Property

    Public Property Importance As Integer
        Get
            Return Item.Importance
        End Get
        Set(value As Integer)
            Item.Importance = CType(value, OL.OlImportance)
        End Set
    End Property

    Public Property UnRead As Boolean
        Get
            Return Item.UnRead
        End Get
        Set(value As Boolean)
            Item.UnRead = value
        End Set
    End Property

    Public ReadOnly Property ConversationIndex As String
        Get
            Return Item.ConversationIndex
        End Get
    End Property

    Public ReadOnly Property ConversationTopic As String
        Get
            Return Item.ConversationTopic
        End Get
    End Property

    Public Property DeleteAfterSubmit As Boolean
        Get
            Return Item.DeleteAfterSubmit
        End Get
        Set(value As Boolean)
            Item.DeleteAfterSubmit = value
        End Set
    End Property

    Public ReadOnly Property EntryID As String
        Get
            Return Item.EntryID
        End Get
    End Property

    ' The folder that holds the message; Nothing for a .msg file.
    Public ReadOnly Property Parent As RDOFolder
        Get
            Return Session.Wrap(Item.ParentFolder)
        End Get
    End Property

    Public ReadOnly Property Store As RDOStore
        Get
            If Item.ParentFolder Is Nothing Then Return Nothing
            Return New RDOStore(Session, Item.ParentFolder.StoreObject)
        End Get
    End Property

    Public ReadOnly Property ReceivedByName As String
        Get
            Return Item.ReceivedByName
        End Get
    End Property

    Public ReadOnly Property ReceivedTime As Date
        Get
            Return Item.ReceivedTime
        End Get
    End Property

    Public ReadOnly Property Recipients As RDORecipients
        Get
            Return New RDORecipients(Session, Item.RecipientList)
        End Get
    End Property

    ' The reply-to addresses; none are kept, so replies go to the sender.
    Public ReadOnly Property ReplyRecipients As RDORecipients
        Get
            Return New RDORecipients(Session, Nothing)
        End Get
    End Property

    ' Takes an RDOFolder or an Outlook folder.
    Public Property SaveSentMessageFolder As Object
        Get
            Return Session.Wrap(Item.SaveSentMessageFolder)
        End Get
        Set(value As Object)
            Item.SaveSentMessageFolder = If(TypeOf value Is RDOFolder, CType(value, RDOFolder).Folder, CType(value, OL.MAPIFolder))
        End Set
    End Property

    Public ReadOnly Property Sender As AddressEntry
        Get
            If Item.SenderName = "" AndAlso Item.SenderEmailAddress = "" Then Return Nothing
            Return New AddressEntry(Item.SenderName, Item.SenderEmailAddress)
        End Get
    End Property

    Public ReadOnly Property SenderEmailAddress As String
        Get
            Return Item.SenderEmailAddress
        End Get
    End Property

    Public ReadOnly Property SenderName As String
        Get
            Return Item.SenderName
        End Get
    End Property

    Public ReadOnly Property Sent As Boolean
        Get
            Return Item.Sent
        End Get
    End Property

    Public ReadOnly Property SentOn As Date
        Get
            Return Item.SentOn
        End Get
    End Property

    Public ReadOnly Property SentOnBehalfOfName As String
        Get
            Return Item.SentOnBehalfOfName
        End Get
    End Property

    Public ReadOnly Property Size As Integer
        Get
            Return Item.Size
        End Get
    End Property

    ' A report's text: its body.
    Public ReadOnly Property ReportText As String
        Get
            Return Item.Body
        End Get
    End Property

    ' MAPI properties by tag.
    Public ReadOnly Property Fields(PropTag As Object) As Object
        Get
            Return PropTags.OfItem(Item, CInt(PropTag))
        End Get
    End Property

    Public Sub Delete(Optional DeleteFlags As Object = Nothing)
        ' DeleteFlags is ignored, although Redemption reads it to choose a soft delete, a hard
        ' delete or a move to Deleted Items; here a message opened from a .msg file only loses
        ' that file, and any other message is passed to the item's own Delete.
        If MsgFile IsNot Nothing Then
            If File.Exists(MsgFile) Then File.Delete(MsgFile)
            Return
        End If
        Item.Delete()
    End Sub

    ' Moves the message into an RDOFolder or an Outlook folder.
    Public Function Move(DestFolder As Object) As RDOMail
        Dim Target As OL.MAPIFolder = If(TypeOf DestFolder Is RDOFolder, CType(DestFolder, RDOFolder).Folder, CType(DestFolder, OL.MAPIFolder))
        Item.Move(Target)
        If MsgFile IsNot Nothing AndAlso File.Exists(MsgFile) Then File.Delete(MsgFile)
        MsgFile = Nothing
        Return Me
    End Function

    ' Saves the message: into its .msg file, else in its folder.
    Public Sub Save()
        If MsgFile IsNot Nothing Then
            Item.WriteMsg(MsgFile)
            Item.Dirty = False
            Item.Saved = True
        Else
            Item.Save()
        End If
    End Sub

    Public Sub SaveAs(Path As String, Optional Type As Object = Nothing)
        Item.SaveAs(Path, If(Type Is Nothing, OL.OlSaveAsType.olMSG, CType(CInt(Type), OL.OlSaveAsType)))
    End Sub

    Public Sub PrintOut()
        Item.PrintOut()
    End Sub

    Public Sub Send()
        Item.Send()
    End Sub

    Public Sub Display(Optional Modal As Object = Nothing)
        Item.Display(Modal)
    End Sub
End Class

' MAPI property tags read from the stand-in's items and attachments.
Friend Module PropTags
    Friend Function OfItem(Item As OL.ItemBase, Tag As Integer) As Object
        ' Only the property id in the tag's high word is matched, so the type in the low word is
        ' ignored, and any id not listed below gives Nothing, whereas Redemption reads whatever
        ' property the message holds.
        Select Case (Tag >> 16) And &HFFFF
            Case &H1A : Return Item.MessageClass
            Case &H37 : Return Item.Subject
            Case &H39 : Return Item.SentOn
            Case &H7D : Return Item.TransportHeaders
            Case &HC1A : Return Item.SenderName
            Case &HC1F, &H5D01 : Return Item.SenderEmailAddress
            Case &HE06 : Return Item.ReceivedTime
            Case &HE1D : Return Item.ConversationTopic
            Case &HFFF : Return HexToBytes(Item.EntryID)
            Case &H1000 : Return Item.Body
        End Select
        Return Nothing
    End Function

    Friend Function HexToBytes(Hex As String) As Byte()
        Return Enumerable.Range(0, Hex.Length \ 2).Select(Function(I) Convert.ToByte(Hex.Substring(I * 2, 2), 16)).ToArray()
    End Function
End Module

Public Class RDOAttachments
    Implements IEnumerable

    Private ReadOnly Owner As RDOMail

    Friend Sub New(Owner As RDOMail)
        Me.Owner = Owner
    End Sub

    Private ReadOnly Property List As OL.Attachments
        Get
            Return Owner.Item.Attachments
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As RDOAttachment
        Get
            Return New RDOAttachment(Owner, CType(List.Item(Index), OL.AttachmentClass))
        End Get
    End Property

    ' Attaches a file (or an item).
    Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As RDOAttachment
        If TypeOf Source Is RDOMail Then Source = CType(Source, RDOMail).Item
        Return New RDOAttachment(Owner, CType(List.Add(Source, Type, Position, DisplayName), OL.AttachmentClass))
    End Function

    Public Sub Remove(Index As Integer)
        List.Remove(Index)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.Cast(Of OL.AttachmentClass)().Select(Function(A) New RDOAttachment(Owner, A)).ToList().GetEnumerator()
    End Function
End Class

' What RDO and Safe attachments have in common.
Public MustInherit Class AttachmentBase
    Friend ReadOnly Att As OL.AttachmentClass

    Friend Sub New(Att As OL.AttachmentClass)
        Me.Att = Att
    End Sub

    ' The content as text (UTF-8, else the system code page).
    Public ReadOnly Property AsText As String
        Get
            Return Text.Encoding.UTF8.GetString(Att.Data)
        End Get
    End Property

    Public ReadOnly Property DisplayName As String
        Get
            Return Att.DisplayName
        End Get
    End Property

    Public ReadOnly Property FileName As String
        Get
            Return Att.FileName
        End Get
    End Property

    Public ReadOnly Property PathName As String
        Get
            Return Att.PathName
        End Get
    End Property

    Public ReadOnly Property Position As Integer
        Get
            Return Att.Position
        End Get
    End Property

    Public ReadOnly Property Index As Integer
        Get
            Return Att.Index
        End Get
    End Property

    Public ReadOnly Property Size As Integer
        Get
            Return Att.Size
        End Get
    End Property

    Public ReadOnly Property Type As rdoAttachmentType
        Get
            Return CType(Att.Type, rdoAttachmentType)
        End Get
    End Property

    Public ReadOnly Property Hidden As Boolean
        Get
            Return Att.Hidden
        End Get
    End Property

    Public ReadOnly Property [Class] As Integer
        Get
            Return 5
        End Get
    End Property

    ' MAPI properties by tag: attach method, file names, content id, flags, size, hidden.
    Public ReadOnly Property Fields(PropTag As Object) As Object
        Get
            ' As for messages, only the property id in the high word is matched, and an id not
            ' listed here gives Nothing instead of the stored property.
            Select Case (CInt(PropTag) >> 16) And &HFFFF
                Case &H3704, &H3707 : Return Att.FileName
                Case &H3705 : Return CInt(Att.Type)
                Case &H3712 : Return If(Att.ContentId = "", Nothing, Att.ContentId)
                ' PR_ATTACH_FLAGS is a fixed 0 here, whatever flags the attachment would carry in
                ' Redemption.
                Case &H3714 : Return 0
                Case &HE20 : Return Att.Size
                Case &H7FFE : Return Att.Hidden
                Case &H3701 : Return Att.Data
            End Select
            Return Nothing
        End Get
    End Property

    Public Sub SaveAsFile(Path As String)
        Att.SaveAsFile(Path)
    End Sub

    Public Sub Delete()
        Att.Delete()
    End Sub
End Class

Public Class RDOAttachment
    Inherits AttachmentBase

    Private ReadOnly Owner As RDOMail

    Friend Sub New(Owner As RDOMail, Att As OL.AttachmentClass)
        MyBase.New(Att)
        Me.Owner = Owner
    End Sub

    Public ReadOnly Property Parent As RDOMail
        Get
            Return Owner
        End Get
    End Property
End Class

' A Safe*Item attachment.
Public Class Attachment
    Inherits AttachmentBase

    Friend Sub New(Att As OL.AttachmentClass)
        MyBase.New(Att)
    End Sub
End Class

Public Class RDORecipients
    Implements IEnumerable

    Private ReadOnly List As OL.RecipientsClass

    Friend Sub New(Session As RDOSessionClass, List As OL.RecipientsClass)
        Me.Session = Session
        Me.List = List
    End Sub

    Public ReadOnly Property Session As RDOSession

    Public ReadOnly Property Count As Integer
        Get
            Return If(List Is Nothing, 0, List.Count)
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As RDORecipient
        Get
            Return New RDORecipient(CType(List.Item(Index), OL.RecipientClass))
        End Get
    End Property

    Public Function Add(Name As String) As RDORecipient
        Return New RDORecipient(CType(List.Add(Name), OL.RecipientClass))
    End Function

    Public Function ResolveAll(Optional ShowDialog As Object = Nothing, Optional ParentWndHandle As Object = Nothing) As Boolean
        ' ShowDialog and ParentWndHandle are ignored, so no resolve dialog ever appears; a
        ' recipient list of Nothing, as ReplyRecipients builds, counts as resolved.
        Return List Is Nothing OrElse List.ResolveAll()
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        If List Is Nothing Then Return New List(Of RDORecipient)().GetEnumerator()
        Return List.List.Select(Function(R) New RDORecipient(R)).ToList().GetEnumerator()
    End Function
End Class

Public Class RDORecipient
    Private ReadOnly Recip As OL.RecipientClass

    Friend Sub New(Recip As OL.RecipientClass)
        Me.Recip = Recip
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return Recip.Name
        End Get
    End Property

    Public ReadOnly Property Address As String
        Get
            Return Recip.Address
        End Get
    End Property

    Public ReadOnly Property SMTPAddress As String
        Get
            ' Gives Address unchanged, so no SMTP form is looked up for an Exchange-style address
            ' as Redemption does.
            Return Recip.Address
        End Get
    End Property

    Public ReadOnly Property Type As rdoRecipientType
        Get
            Return CType(Recip.Type, rdoRecipientType)
        End Get
    End Property

    Public ReadOnly Property AddressEntry As AddressEntry
        Get
            Return New AddressEntry(Recip.Name, Recip.Address)
        End Get
    End Property

    Public ReadOnly Property Resolved As Boolean
        Get
            Return Recip.Resolved
        End Get
    End Property
End Class

' A folder's contents table: Filter restricts its rows, Columns picks the properties (by tag)
' that GetRow returns.
Public Class MAPITable
    Private ReadOnly Folder As OL.FolderClass
    Private Position As Integer

    Friend Sub New(Session As RDOSessionClass, Folder As OL.FolderClass)
        Me.Folder = Folder
        Filter = New TableFilter()
    End Sub

    Public ReadOnly Property Filter As TableFilter
    Public Property Columns As Object

    Private Function Rows() As List(Of OL.ItemBase)
        Return Folder.ItemList.Where(Function(I) Filter.Passes(I)).ToList()
    End Function

    Public Sub GoToFirst()
        Position = 0
    End Sub

    Public ReadOnly Property RowCount As Integer
        Get
            Return Rows().Count
        End Get
    End Property

    ' The next row's column values; Nothing after the last row.
    Public ReadOnly Property GetRow As Object
        Get
            Dim All = Rows()
            If Position >= All.Count Then Return Nothing
            Dim Row = All(Position)
            Position += 1
            Dim Tags = CType(Columns, Object())
            Return Tags.Select(Function(T) PropTags.OfItem(Row, CInt(T))).ToArray()
        End Get
    End Property
End Class

Public Class TableFilter
    Private Restriction As RestrictionContent
    Private Active As Boolean

    Public Sub Clear()
        Restriction = Nothing
        Active = False
    End Sub

    Public Function SetKind(Kind As RestrictionKind) As RestrictionContent
        ' Only RES_CONTENT is accepted here; Redemption's table filters also take AND, OR, NOT,
        ' property and other restriction kinds.
        If Kind <> RestrictionKind.RES_CONTENT Then Throw New NotSupportedException("Only content restrictions are supported.")
        Restriction = New RestrictionContent()
        Return Restriction
    End Function

    ' Applies the restriction to the table.
    Public Sub Restrict()
        Active = Restriction IsNot Nothing
    End Sub

    Friend Function Passes(Item As OL.ItemBase) As Boolean
        If Not Active Then Return True
        Return Restriction.Passes(CStr(PropTags.OfItem(Item, Restriction.ulPropTag)))
    End Function
End Class

' A content restriction: the property ulPropTag holds lpProp (whole, as a part or as the start;
' FL_IGNORECASE ignores case).
Public Class RestrictionContent
    Public Property ulPropTag As Integer
    Public Property ulFuzzyLevel As Integer
    Public Property lpProp As Object

    Friend Function Passes(Value As String) As Boolean
        If Value Is Nothing Then Return False
        Dim Comparison = If((ulFuzzyLevel And ContentFuzzyLevel.FL_IGNORECASE) <> 0, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
        Dim Wanted = CStr(lpProp)
        Select Case ulFuzzyLevel And &HFFFF
            Case ContentFuzzyLevel.FL_PREFIX : Return Value.StartsWith(Wanted, Comparison)
            Case ContentFuzzyLevel.FL_SUBSTRING : Return Value.IndexOf(Wanted, Comparison) >= 0
            Case Else : Return String.Equals(Value, Wanted, Comparison)
        End Select
    End Function
End Class
