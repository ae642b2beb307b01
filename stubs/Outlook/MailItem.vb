' Stand-in for Outlook's items (Microsoft.Office.Interop.Outlook): MailItem, MeetingItem and
' ReportItem, held in memory and kept as .msg files in their folder's directory. Files are read
' with MsgReader (.msg and .eml) and written with MsgKit (.msg). Display shows the item in a plain
' read-only window through an Inspector. User properties live as long as the session.
Imports System.IO

''' <summary>
''' Keeps each item's fields in ItemBase, whose setters call Touch to mark it Dirty and not Saved.
''' Save, Move and Send call WriteFile, which writes a .msg with MsgKit into the folder's directory,
''' or only clears Dirty when the folder has no directory. Load picks LoadEml or LoadMsg by
''' extension, fills the private fields directly so that nothing is marked Dirty, and then binds the
''' item to its folder and file. MailItemClass maps the MailItem members onto the ItemBase ones.
''' MeetingItemClass and ReportItemClass only fix the item's class and message class.
''' </summary>
Public Enum OlBodyFormat
    olFormatUnspecified = 0
    olFormatPlain = 1
    olFormatHTML = 2
    olFormatRichText = 3
End Enum

Public Enum OlImportance
    olImportanceLow = 0
    olImportanceNormal = 1
    olImportanceHigh = 2
End Enum

Public Enum OlSaveAsType
    olTXT = 0
    olRTF = 1
    olMSG = 3
    olHTML = 5
    olMSGUnicode = 9
End Enum

' What Outlook's items have in common.
Public Interface ItemCommon
    ReadOnly Property Application As Application
    ReadOnly Property [Class] As OlObjectClass
    ReadOnly Property Attachments As Attachments
    Property Body As String
    ReadOnly Property ConversationIndex As String
    ReadOnly Property ConversationTopic As String
    ReadOnly Property CreationTime As Date
    ReadOnly Property EntryID As String
    Property Importance As OlImportance
    ReadOnly Property ItemProperties As ItemProperties
    ReadOnly Property Parent As Object
    ReadOnly Property PropertyAccessor As PropertyAccessor
    ReadOnly Property Saved As Boolean
    ReadOnly Property Size As Integer
    Property Subject As String
    Property UnRead As Boolean
    ReadOnly Property UserProperties As UserProperties
    Property DeleteAfterSubmit As Boolean
    ReadOnly Property ReceivedTime As Date
    ReadOnly Property Recipients As Recipients
    Property SaveSentMessageFolder As MAPIFolder
    ReadOnly Property SenderEmailAddress As String
    ReadOnly Property SenderName As String
    ReadOnly Property Sent As Boolean
    ReadOnly Property SentOn As Date
    Function Move(DestFldr As MAPIFolder) As Object
    Sub Delete()
    Sub Save()
    Sub SaveAs(Path As String, Optional Type As Object = Nothing)
    Sub Display(Optional Modal As Object = Nothing)
    Sub Close(SaveMode As OlInspectorClose)
    Sub PrintOut()
    Function GetInspector() As Inspector
End Interface

Public Interface MailItem
    Inherits ItemCommon
    Property [To] As String
    Property CC As String
    Property BCC As String
    Property BodyFormat As OlBodyFormat
    Property HTMLBody As String
    ReadOnly Property ConversationID As String
    ReadOnly Property ReceivedByName As String
    Property SendUsingAccount As Account
    ReadOnly Property Sender As AddressEntry
    Property SentOnBehalfOfName As String
    Sub Send()
End Interface

Public Interface MeetingItem
    Inherits ItemCommon
End Interface

Public Interface ReportItem
    Inherits ItemCommon
End Interface

' The data and work of every item; MailItemClass, MeetingItemClass and ReportItemClass give it
' its type.
Public MustInherit Class ItemBase
    Implements ItemCommon

    ' Outlook's value for "no date".
    Public Shared ReadOnly NoDate As New Date(4501, 1, 1)

    Friend App As ApplicationClass
    Friend ParentFolder As FolderClass
    Friend FilePath As String
    Private MemoryKey As String
    ' True when the item differs from its file.
    Friend Dirty As Boolean
    Private ReadOnly MyClass_ As OlObjectClass
    Private MySubject As String = ""
    Private MyBody As String = ""
    Private MyHTMLBody As String = ""
    Private MyImportance As OlImportance = OlImportance.olImportanceNormal
    Private MyUnRead As Boolean
    Private ReadOnly MyRecipients As RecipientsClass
    Private ReadOnly MyAttachments As AttachmentsClass
    Private ReadOnly MyUserProperties As New UserPropertiesClass()
    Friend TransportHeaders As String = ""

    Protected Sub New(App As ApplicationClass, ObjectClass As OlObjectClass, MessageClass As String)
        Me.App = App
        MyClass_ = ObjectClass
        Me.MessageClass = MessageClass
        MyRecipients = New RecipientsClass(Me)
        MyAttachments = New AttachmentsClass(Me)
        CreationTime = Date.Now
    End Sub

    Friend Sub Touch()
        Dirty = True
        Saved = False
    End Sub

    Public ReadOnly Property Application As Application Implements ItemCommon.Application
        Get
            Return App
        End Get
    End Property

    Public ReadOnly Property [Class] As OlObjectClass Implements ItemCommon.Class
        Get
            Return MyClass_
        End Get
    End Property

    ' The item's kind as MAPI names it (PR_MESSAGE_CLASS).
    Friend ReadOnly Property MessageClass As String

    Public ReadOnly Property Attachments As Attachments Implements ItemCommon.Attachments
        Get
            Return MyAttachments
        End Get
    End Property

    Friend ReadOnly Property AttachmentList As AttachmentsClass
        Get
            Return MyAttachments
        End Get
    End Property

    Public Property Body As String Implements ItemCommon.Body
        Get
            Return MyBody
        End Get
        Set(value As String)
            If MyBody = If(value, "") Then Return
            MyBody = If(value, "")
            Touch()
        End Set
    End Property

    Public Property HTMLBody As String
        Get
            Return MyHTMLBody
        End Get
        Set(value As String)
            ' Setting HTMLBody here leaves Body as it was; Outlook also refreshes Body with the
            ' plain text of the new HTML.
            If MyHTMLBody = If(value, "") Then Return
            MyHTMLBody = If(value, "")
            If MyHTMLBody <> "" Then BodyFormat = OlBodyFormat.olFormatHTML
            Touch()
        End Set
    End Property

    Public Property BodyFormat As OlBodyFormat = OlBodyFormat.olFormatPlain

    Public Property ConversationIndex As String = "" Implements ItemCommon.ConversationIndex
    Public Property ConversationTopic As String = "" Implements ItemCommon.ConversationTopic
    Public Property ConversationID As String = ""
    Public Property CreationTime As Date Implements ItemCommon.CreationTime

    ' "" until the item is saved in a folder; drawn from its file's place in the store.
    Public ReadOnly Property EntryID As String Implements ItemCommon.EntryID
        Get
            If ParentFolder Is Nothing Then Return ""
            Dim Store = ParentFolder.StoreObject
            Dim Key As String
            If FilePath IsNot Nothing AndAlso Store.FilePath IsNot Nothing Then
                Key = FilePath.Substring(Store.FilePath.Length)
            Else
                If MemoryKey Is Nothing Then MemoryKey = Guid.NewGuid().ToString()
                Key = MemoryKey
            End If
            Return StoreClass.HexId(Store.StoreID & "|item|" & Key)
        End Get
    End Property

    Public Property Importance As OlImportance Implements ItemCommon.Importance
        Get
            Return MyImportance
        End Get
        Set(value As OlImportance)
            If MyImportance = value Then Return
            MyImportance = value
            Touch()
        End Set
    End Property

    Public ReadOnly Property ItemProperties As ItemProperties Implements ItemCommon.ItemProperties
        Get
            Return New ItemPropertiesClass(Me)
        End Get
    End Property

    ' The folder that holds the item.
    Public ReadOnly Property Parent As Object Implements ItemCommon.Parent
        Get
            Return ParentFolder
        End Get
    End Property

    Public ReadOnly Property PropertyAccessor As PropertyAccessor Implements ItemCommon.PropertyAccessor
        Get
            Return New PropertyAccessorClass(Me)
        End Get
    End Property

    Public Property Saved As Boolean Implements ItemCommon.Saved

    Public ReadOnly Property Size As Integer Implements ItemCommon.Size
        Get
            If FilePath IsNot Nothing AndAlso File.Exists(FilePath) Then Return CInt(New FileInfo(FilePath).Length)
            Return MyBody.Length + MyHTMLBody.Length + MyAttachments.List.Sum(Function(A) A.Data.Length)
        End Get
    End Property

    Public Property Subject As String Implements ItemCommon.Subject
        Get
            Return MySubject
        End Get
        Set(value As String)
            If MySubject = If(value, "") Then Return
            MySubject = If(value, "")
            If ConversationTopic = "" OrElse Not Sent Then ConversationTopic = MySubject
            Touch()
        End Set
    End Property

    ' Marking an item read or unread raises ItemChange in its folder.
    Public Property UnRead As Boolean Implements ItemCommon.UnRead
        Get
            Return MyUnRead
        End Get
        Set(value As Boolean)
            Dim Was = MyUnRead
            MyUnRead = value
            If Was <> value AndAlso ParentFolder IsNot Nothing Then ParentFolder.Changed(Me)
        End Set
    End Property

    Public ReadOnly Property UserProperties As UserProperties Implements ItemCommon.UserProperties
        Get
            Return MyUserProperties
        End Get
    End Property

    Public Property DeleteAfterSubmit As Boolean Implements ItemCommon.DeleteAfterSubmit
    Public Property ReceivedTime As Date = NoDate Implements ItemCommon.ReceivedTime

    Public ReadOnly Property Recipients As Recipients Implements ItemCommon.Recipients
        Get
            Return MyRecipients
        End Get
    End Property

    Friend ReadOnly Property RecipientList As RecipientsClass
        Get
            Return MyRecipients
        End Get
    End Property

    ' Where the item goes once sent (Sent Items when Nothing).
    Public Property SaveSentMessageFolder As MAPIFolder Implements ItemCommon.SaveSentMessageFolder
    Public Property SenderEmailAddress As String = "" Implements ItemCommon.SenderEmailAddress
    Public Property SenderName As String = "" Implements ItemCommon.SenderName
    Public Property Sent As Boolean Implements ItemCommon.Sent
    Public Property SentOn As Date = NoDate Implements ItemCommon.SentOn
    Public Property SentOnBehalfOfName As String = ""
    Public Property ReceivedByName As String = ""
    Public Property SendUsingAccount As Account

    Public Property [To] As String
        Get
            Return MyRecipients.Line(OlMailRecipientType.olTo)
        End Get
        Set(value As String)
            If MyRecipients.Line(OlMailRecipientType.olTo) = If(value, "") Then Return
            MyRecipients.SetLine(OlMailRecipientType.olTo, value)
            Touch()
        End Set
    End Property

    Public Property CC As String
        Get
            Return MyRecipients.Line(OlMailRecipientType.olCC)
        End Get
        Set(value As String)
            If MyRecipients.Line(OlMailRecipientType.olCC) = If(value, "") Then Return
            MyRecipients.SetLine(OlMailRecipientType.olCC, value)
            Touch()
        End Set
    End Property

    Public Property BCC As String
        Get
            Return MyRecipients.Line(OlMailRecipientType.olBCC)
        End Get
        Set(value As String)
            If MyRecipients.Line(OlMailRecipientType.olBCC) = If(value, "") Then Return
            MyRecipients.SetLine(OlMailRecipientType.olBCC, value)
            Touch()
        End Set
    End Property

    Public ReadOnly Property Sender As AddressEntry
        Get
            If SenderEmailAddress = "" AndAlso SenderName = "" Then Return Nothing
            Return New AddressEntryClass(SenderName, SenderEmailAddress)
        End Get
    End Property

    ' A property by its Outlook name: a built-in one, else a user property; Nothing when neither.
    Friend Function PropertyValue(Name As String) As Object
        Dim Prop = Me.GetType().GetProperty(Name, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.IgnoreCase)
        If Prop IsNot Nothing AndAlso Prop.GetIndexParameters().Length = 0 Then Return Prop.GetValue(Me)
        Dim User = MyUserProperties.Find(Name)
        Return If(User Is Nothing, Nothing, User.Value)
    End Function

    ' Moves the item (and its file) to another folder, raising ItemRemove and ItemAdd there.
    Public Function Move(DestFldr As MAPIFolder) As Object Implements ItemCommon.Move
        Dim Target = CType(DestFldr, FolderClass)
        If ParentFolder Is Nothing Then
            ParentFolder = Target
            WriteFile()
            Target.Attach(Me)
            Return Me
        End If
        If FilePath IsNot Nothing AndAlso Target.Dir IsNot Nothing Then
            Dim NewPath = Target.FreeFileName(Path.GetFileName(FilePath))
            File.Move(FilePath, NewPath)
            FilePath = NewPath
        End If
        ParentFolder.Detach(Me)
        Target.Attach(Me)
        If Dirty Then WriteFile()
        Return Me
    End Function

    ' Moves the item to Deleted Items; from Deleted Items (or unsaved) it is gone for good.
    Public Sub Delete() Implements ItemCommon.Delete
        If ParentFolder Is Nothing Then Return
        Dim Bin = CType(ParentFolder.StoreObject.GetDefaultFolder(OlDefaultFolders.olFolderDeletedItems), FolderClass)
        If ParentFolder Is Bin Then
            Remove()
        Else
            Move(Bin)
        End If
    End Sub

    Friend Sub Remove()
        If FilePath IsNot Nothing AndAlso File.Exists(FilePath) Then
            File.SetAttributes(FilePath, FileAttributes.Normal)
            File.Delete(FilePath)
        End If
        FilePath = Nothing
        If ParentFolder IsNot Nothing Then ParentFolder.Detach(Me)
        ParentFolder = Nothing
    End Sub

    ' Saves the item in its folder (a new item in Drafts), raising ItemAdd or ItemChange.
    Public Sub Save() Implements ItemCommon.Save
        Dim IsNew = ParentFolder Is Nothing
        If IsNew Then ParentFolder = CType(CType(App.Session, NameSpaceClass).GetDefaultFolder(OlDefaultFolders.olFolderDrafts), FolderClass)
        If Dirty OrElse FilePath Is Nothing Then WriteFile()
        Saved = True
        If IsNew Then ParentFolder.Attach(Me) Else ParentFolder.Changed(Me)
    End Sub

    ' Writes the item's file in its folder's directory (none for a store in memory).
    Private Sub WriteFile()
        If ParentFolder.Dir Is Nothing Then
            Dirty = False
            Return
        End If
        Dim OldPath = FilePath
        If OldPath Is Nothing OrElse Not String.Equals(Path.GetExtension(OldPath), ".msg", StringComparison.OrdinalIgnoreCase) Then
            FilePath = ParentFolder.FreeFileName(If(MySubject = "", "Untitled", MySubject) & ".msg")
        End If
        If File.Exists(FilePath) Then File.SetAttributes(FilePath, FileAttributes.Normal)
        WriteMsg(FilePath)
        If OldPath IsNot Nothing AndAlso OldPath <> FilePath AndAlso File.Exists(OldPath) Then File.Delete(OldPath)
        Dirty = False
    End Sub

    ' Writes the item as a .msg file through MsgKit.
    Friend Sub WriteMsg(Target As String)
        Dim From As New MsgKit.Sender(SenderEmailAddress, SenderName)
        Using Mail As New MsgKit.Email(From, MySubject, Not Sent)
            For Each Recip As RecipientClass In MyRecipients.List
                Select Case Recip.Type
                    Case OlMailRecipientType.olCC : Mail.Recipients.AddCc(Recip.Address, Recip.Name)
                    Case OlMailRecipientType.olBCC : Mail.Recipients.AddBcc(Recip.Address, Recip.Name)
                    Case Else : Mail.Recipients.AddTo(Recip.Address, Recip.Name)
                End Select
            Next
            Mail.BodyText = MyBody
            If MyHTMLBody <> "" Then Mail.BodyHtml = MyHTMLBody
            Mail.Importance = CType(MyImportance, MsgKit.Enums.MessageImportance)
            If SentOn <> NoDate Then Mail.SentOn = SentOn.ToUniversalTime()
            If ReceivedTime <> NoDate Then Mail.ReceivedOn = ReceivedTime.ToUniversalTime()
            If ReceivedByName <> "" Then Mail.Receiving = New MsgKit.Receiving(ReceivedByName, ReceivedByName)
            If TransportHeaders <> "" Then Mail.TransportMessageHeadersText = TransportHeaders
            For Each Att In MyAttachments.List
                Mail.Attachments.Add(New MemoryStream(Att.Data), Att.FileName, -1, Att.ContentId <> "", Att.ContentId)
            Next
            Mail.Save(Target)
        End Using
    End Sub

    ' .msg (olMSG, olMSGUnicode): the item's own file when unchanged, else written anew; olTXT:
    ' the headers and plain body; olHTML: the HTML body.
    Public Sub SaveAs(Path As String, Optional Type As Object = Nothing) Implements ItemCommon.SaveAs
        Dim As_ = If(Type Is Nothing, OlSaveAsType.olMSG, CType(Type, OlSaveAsType))
        Select Case As_
            Case OlSaveAsType.olTXT
                File.WriteAllText(Path, TextView())
            Case OlSaveAsType.olHTML
                File.WriteAllText(Path, If(MyHTMLBody <> "", MyHTMLBody, "<pre>" & Net.WebUtility.HtmlEncode(TextView()) & "</pre>"))
            ' Both types are written by the same MsgKit code here. In Outlook, olMSG gives an ANSI
            ' .msg and olMSGUnicode a Unicode one.
            Case OlSaveAsType.olMSG, OlSaveAsType.olMSGUnicode
                If File.Exists(Path) Then File.SetAttributes(Path, FileAttributes.Normal)
                If Not Dirty AndAlso FilePath IsNot Nothing AndAlso String.Equals(System.IO.Path.GetExtension(FilePath), ".msg", StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(FilePath) Then
                    File.Copy(FilePath, Path, True)
                Else
                    WriteMsg(Path)
                End If
            ' olRTF and any other type throw here, while Outlook can save a mail item as RTF.
            Case Else
                Throw New NotSupportedException("Saving as " & As_.ToString() & " is not supported.")
        End Select
    End Sub

    ' The item as text: its header lines and plain body.
    Friend Function TextView() As String
        Dim Lines As New Text.StringBuilder()
        If SenderName <> "" OrElse SenderEmailAddress <> "" Then Lines.AppendLine("From: " & SenderName & If(SenderEmailAddress <> "", " <" & SenderEmailAddress & ">", ""))
        If SentOn <> NoDate Then Lines.AppendLine("Sent: " & SentOn.ToString())
        Lines.AppendLine("To: " & [To])
        If CC <> "" Then Lines.AppendLine("Cc: " & CC)
        Lines.AppendLine("Subject: " & MySubject)
        If MyAttachments.List.Count > 0 Then Lines.AppendLine("Attachments: " & String.Join("; ", MyAttachments.List.Select(Function(A) A.FileName)))
        Lines.AppendLine()
        Lines.Append(MyBody)
        Return Lines.ToString()
    End Function

    ' Opens the item in an inspector: a plain read-only window.
    Public Sub Display(Optional Modal As Object = Nothing) Implements ItemCommon.Display
        CType(GetInspector(), InspectorClass).Display(Modal)
    End Sub

    ' The inspector showing the item, made (raising NewInspector) when there is none.
    Public Function GetInspector() As Inspector Implements ItemCommon.GetInspector
        Dim Open = CType(App.Inspectors, InspectorsClass).ForItem(Me)
        If Open IsNot Nothing Then Return Open
        Return App.Inspectors.Add(Me)
    End Function

    Public Sub Close(SaveMode As OlInspectorClose) Implements ItemCommon.Close
        Dim Open = CType(App.Inspectors, InspectorsClass).ForItem(Me)
        If Open IsNot Nothing Then
            CType(Open, _Inspector).Close(SaveMode)
        ElseIf SaveMode = OlInspectorClose.olSave Then
            Save()
        End If
    End Sub

    ' Prints the item's text on the default printer.
    Public Sub PrintOut() Implements ItemCommon.PrintOut
        ' Prints only the TextView text in Arial 10, page by page, and ignores any HTML body and
        ' the attachments. Outlook prints the formatted item.
        Dim Remaining = TextView()
        Using Doc As New Drawing.Printing.PrintDocument()
            Doc.DocumentName = MySubject
            AddHandler Doc.PrintPage, Sub(sender, e)
                                          Using Font As New Drawing.Font("Arial", 10)
                                              Dim Chars, Lines As Integer
                                              e.Graphics.MeasureString(Remaining, Font, e.MarginBounds.Size, Drawing.StringFormat.GenericTypographic, Chars, Lines)
                                              e.Graphics.DrawString(Remaining.Substring(0, Chars), Font, Drawing.Brushes.Black, e.MarginBounds, Drawing.StringFormat.GenericTypographic)
                                              Remaining = Remaining.Substring(Chars)
                                              e.HasMorePages = Remaining.Length > 0
                                          End Using
                                      End Sub
            Doc.Print()
        End Using
    End Sub

    ' Sends the item: ItemSend first (a handler may cancel), then the item is sent and moved to
    ' SaveSentMessageFolder or Sent Items (raising ItemAdd there), or dropped with
    ' DeleteAfterSubmit.
    Public Sub Send()
        ' Sending happens at once in this stub: no Outbox step and no transport. The item is
        ' marked sent and moved straight to the target folder.
        If App.OnItemSend(Me) Then Return
        Dim Account = If(SendUsingAccount, CType(App.Session, NameSpaceClass).Accounts.Item(1))
        ' The sender name comes from the Windows user name rather than from the account's display
        ' name, as Outlook would use.
        SenderName = Environment.UserName
        SenderEmailAddress = Account.SmtpAddress
        Sent = True
        SentOn = Date.Now
        ReceivedTime = SentOn
        MyUnRead = False
        Touch()
        Dim Open = CType(App.Inspectors, InspectorsClass).ForItem(Me)
        If Open IsNot Nothing Then CType(Open, _Inspector).Close(OlInspectorClose.olDiscard)
        If DeleteAfterSubmit Then
            Remove()
            Return
        End If
        Dim Target = If(SaveSentMessageFolder, CType(Account.DeliveryStore, StoreClass).GetDefaultFolder(OlDefaultFolders.olFolderSentMail))
        Move(Target)
        Saved = True
    End Sub

    Friend Shared Function IsItemFile(File As String) As Boolean
        Dim Ext = Path.GetExtension(File).ToLowerInvariant()
        Return Ext = ".msg" OrElse Ext = ".eml"
    End Function

    ' Reads a .msg or .eml file into an item of the matching type.
    Friend Shared Function Load(App As ApplicationClass, Folder As FolderClass, MailFile As String) As ItemBase
        Dim Item As ItemBase
        If String.Equals(Path.GetExtension(MailFile), ".eml", StringComparison.OrdinalIgnoreCase) Then
            Item = LoadEml(App, MailFile)
            ' Mail as it came in, received by the store's account; not so in (or below) the folders
            ' of the account's own mail.
            If Folder IsNot Nothing AndAlso Not {"Sent Items", "Outbox", "Drafts"}.Contains(Folder.RelativePath.Split("\"c)(0)) Then Item.ReceivedByName = CType(Folder.Store, StoreClass).SmtpAddress
        Else
            Item = LoadMsg(App, MailFile)
        End If
        Item.ParentFolder = Folder
        Item.FilePath = MailFile
        Item.CreationTime = File.GetCreationTime(MailFile)
        Item.Dirty = False
        Item.Saved = True
        Return Item
    End Function

    Private Shared Function LoadMsg(App As ApplicationClass, MailFile As String) As ItemBase
        Using Msg As New MsgReader.Outlook.Storage.Message(MailFile, FileAccess.Read)
            Dim Kind = Msg.Type.ToString()
            Dim Item As ItemBase
            If Kind.Contains("Report") OrElse Kind.Contains("Receipt") OrElse Kind.Contains("NonDelivery") Then
                Item = New ReportItemClass(App)
            ElseIf Kind.StartsWith("AppointmentRequest") OrElse Kind.StartsWith("AppointmentResponse") OrElse Kind = "AppointmentNotification" Then
                Item = New MeetingItemClass(App)
            Else
                Item = New MailItemClass(App)
            End If
            Item.MySubject = If(Msg.Subject, "")
            Item.MyBody = If(Msg.BodyText, "")
            Try
                Item.MyHTMLBody = If(Msg.BodyHtml, "")
            Catch ex As Exception
                ' An RTF body that does not convert to HTML leaves the plain body only.
                Item.MyHTMLBody = ""
            End Try
            Item.BodyFormat = If(Item.MyHTMLBody <> "", OlBodyFormat.olFormatHTML, If(String.IsNullOrEmpty(Msg.BodyRtf), OlBodyFormat.olFormatPlain, OlBodyFormat.olFormatRichText))
            If Msg.Sender IsNot Nothing Then
                Item.SenderName = If(Msg.Sender.DisplayName, "")
                Item.SenderEmailAddress = If(Msg.Sender.Email, "")
            End If
            If Msg.SenderRepresenting IsNot Nothing Then Item.SentOnBehalfOfName = If(Msg.SenderRepresenting.DisplayName, "")
            If Msg.ReceivedBy IsNot Nothing Then Item.ReceivedByName = If(String.IsNullOrEmpty(Msg.ReceivedBy.DisplayName), If(Msg.ReceivedBy.Email, ""), Msg.ReceivedBy.DisplayName)
            If Msg.SentOn.HasValue Then
                Item.SentOn = Msg.SentOn.Value.LocalDateTime
                Item.Sent = True
            End If
            If Msg.ReceivedOn.HasValue Then Item.ReceivedTime = Msg.ReceivedOn.Value.LocalDateTime
            If Msg.Importance.HasValue Then Item.MyImportance = CType(CInt(Msg.Importance.Value), OlImportance)
            Item.ConversationIndex = If(Msg.ConversationIndex, "")
            Item.ConversationTopic = If(Msg.ConversationTopic, Item.MySubject)
            Item.ConversationID = If(Msg.ConversationId, "")
            Item.TransportHeaders = If(Msg.TransportMessageHeaders, "")
            For Each Recip In Msg.Recipients
                Dim Type = OlMailRecipientType.olTo
                If Recip.Type.HasValue AndAlso Recip.Type.Value = MsgReader.Outlook.RecipientType.Cc Then Type = OlMailRecipientType.olCC
                If Recip.Type.HasValue AndAlso Recip.Type.Value = MsgReader.Outlook.RecipientType.Bcc Then Type = OlMailRecipientType.olBCC
                Item.MyRecipients.List.Add(New RecipientClass(If(Recip.DisplayName, Recip.Email), If(Recip.Email, ""), Type))
            Next
            For Each Att In Msg.Attachments
                If TypeOf Att Is MsgReader.Outlook.Storage.Attachment Then
                    Dim A = CType(Att, MsgReader.Outlook.Storage.Attachment)
                    Item.MyAttachments.List.Add(New AttachmentClass(Item, If(A.FileName, "attachment"), A.Data, OlAttachmentType.olByValue, If(A.ContentId, ""), A.Hidden))
                ElseIf TypeOf Att Is MsgReader.Outlook.Storage.Message Then
                    Dim Embedded = CType(Att, MsgReader.Outlook.Storage.Message)
                    Using Bytes As New MemoryStream()
                        Embedded.Save(Bytes)
                        Item.MyAttachments.List.Add(New AttachmentClass(Item, If(Embedded.Subject, "message") & ".msg", Bytes.ToArray(), OlAttachmentType.olEmbeddeditem, "", False))
                    End Using
                End If
            Next
            Return Item
        End Using
    End Function

    Private Shared Function LoadEml(App As ApplicationClass, MailFile As String) As ItemBase
        Dim Msg = MsgReader.Mime.Message.Load(New FileInfo(MailFile))
        Dim Item As New MailItemClass(App)
        Dim Head = Msg.Headers
        Item.MySubject = If(Head.Subject, "")
        Item.ConversationTopic = Item.MySubject
        If Msg.TextBody IsNot Nothing Then Item.MyBody = Msg.TextBody.GetBodyAsText()
        If Msg.HtmlBody IsNot Nothing Then
            Item.MyHTMLBody = Msg.HtmlBody.GetBodyAsText()
            Item.BodyFormat = OlBodyFormat.olFormatHTML
        End If
        If Head.From IsNot Nothing Then
            Item.SenderName = If(Head.From.DisplayName <> "", Head.From.DisplayName, Head.From.Address)
            Item.SenderEmailAddress = If(Head.From.Address, "")
        End If
        Item.Sent = True
        Item.SentOn = Head.DateSent.LocalDateTime
        Item.ReceivedTime = Item.SentOn
        Item.MyImportance = If(Head.Importance = Net.Mail.MailPriority.High, OlImportance.olImportanceHigh, If(Head.Importance = Net.Mail.MailPriority.Low, OlImportance.olImportanceLow, OlImportance.olImportanceNormal))
        For Each Pair In {Tuple.Create(Head.To, OlMailRecipientType.olTo), Tuple.Create(Head.Cc, OlMailRecipientType.olCC), Tuple.Create(Head.Bcc, OlMailRecipientType.olBCC)}
            If Pair.Item1 Is Nothing Then Continue For
            For Each Address In Pair.Item1
                Item.MyRecipients.List.Add(New RecipientClass(If(Address.DisplayName <> "", Address.DisplayName, Address.Address), If(Address.Address, ""), Pair.Item2))
            Next
        Next
        For Each Part In Msg.Attachments
            Item.MyAttachments.List.Add(New AttachmentClass(Item, If(Part.FileName, "attachment"), Part.Body, OlAttachmentType.olByValue, If(Part.ContentId, ""), False))
        Next
        Return Item
    End Function
End Class

Public Class MailItemClass
    Inherits ItemBase
    Implements MailItem

    Public Sub New(App As ApplicationClass)
        MyBase.New(App, OlObjectClass.olMail, "IPM.Note")
        UnRead = False
    End Sub

    ' An item made outside any Outlook (no application to show or send it).
    Public Sub New()
        Me.New(Nothing)
    End Sub

    Private Property MailTo As String Implements MailItem.To
        Get
            Return [To]
        End Get
        Set(value As String)
            [To] = value
        End Set
    End Property

    Private Property MailCC As String Implements MailItem.CC
        Get
            Return CC
        End Get
        Set(value As String)
            CC = value
        End Set
    End Property

    Private Property MailBCC As String Implements MailItem.BCC
        Get
            Return BCC
        End Get
        Set(value As String)
            BCC = value
        End Set
    End Property

    Private Property MailBodyFormat As OlBodyFormat Implements MailItem.BodyFormat
        Get
            Return BodyFormat
        End Get
        Set(value As OlBodyFormat)
            BodyFormat = value
        End Set
    End Property

    Private Property MailHTMLBody As String Implements MailItem.HTMLBody
        Get
            Return HTMLBody
        End Get
        Set(value As String)
            HTMLBody = value
        End Set
    End Property

    Private ReadOnly Property MailConversationID As String Implements MailItem.ConversationID
        Get
            Return ConversationID
        End Get
    End Property

    Private ReadOnly Property MailReceivedByName As String Implements MailItem.ReceivedByName
        Get
            Return ReceivedByName
        End Get
    End Property

    Private Property MailSendUsingAccount As Account Implements MailItem.SendUsingAccount
        Get
            Return SendUsingAccount
        End Get
        Set(value As Account)
            SendUsingAccount = value
        End Set
    End Property

    Private ReadOnly Property MailSender As AddressEntry Implements MailItem.Sender
        Get
            Return Sender
        End Get
    End Property

    Private Property MailSentOnBehalfOfName As String Implements MailItem.SentOnBehalfOfName
        Get
            Return SentOnBehalfOfName
        End Get
        Set(value As String)
            SentOnBehalfOfName = value
        End Set
    End Property

    Private Sub MailSend() Implements MailItem.Send
        Send()
    End Sub
End Class

Public Class MeetingItemClass
    Inherits ItemBase
    Implements MeetingItem

    Friend Sub New(App As ApplicationClass)
        ' Every meeting item gets the request class and message class, including the responses and
        ' notifications that LoadMsg maps here. Outlook gives responses their own classes, such as
        ' olMeetingResponsePositive.
        MyBase.New(App, OlObjectClass.olMeetingRequest, "IPM.Schedule.Meeting.Request")
    End Sub
End Class

Public Class ReportItemClass
    Inherits ItemBase
    Implements ReportItem

    Friend Sub New(App As ApplicationClass)
        ' Every report, read receipts included, gets the non-delivery message class here. Outlook
        ' gives each kind of report its own message class, for example REPORT.IPM.Note.IPNRN for a
        ' read receipt.
        MyBase.New(App, OlObjectClass.olReport, "REPORT.IPM.Note.NDR")
    End Sub
End Class
