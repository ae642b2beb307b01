' Wraps one mail-like item behind a single object that archiving and save code can query and
' change; the item may be an Outlook mail, report or meeting item, or a .msg file read from disk.
' A Make overload loads the item. Each overload gets a Redemption RDOMail and caches sender,
' recipients, date and subject from it through FillProps; the object overload also keeps an
' Outlook interop item of the matching kind, re-fetched by entry ID or cast from the input. Most
' getters read the interop item chosen by m_CurrentObjectType and fall back to the RDOMail,
' logging failures with a short trace string of letters. Many other properties only carry settings
' between callers. Dispose releases the COM references, and Clone makes a shallow copy that shares
' them.
Imports M2FRoutines.EntryIDFuncs
Public Class M2F_Mail
    Implements IDisposable, ICloneable
#Region "Members"
    ''' <summary>
    ''' Redemption view of the item, set by both Make overloads. Nearly every getter falls back to
    ''' it, and it is the only object SaveAs writes to disk, so SaveAs saves nothing while it is
    ''' Nothing.
    ''' </summary>
    Private m_RDOMail As Redemption.RDOMail = Nothing
    ''' <summary>
    ''' The three interop references are filled by Make according to the item's kind. The
    ''' M2F_ObjectType setter can later cast the mail item into the report or meeting slot. Any of
    ''' them can stay Nothing when a lookup or cast fails, which is why most readers test them
    ''' first.
    ''' </summary>
    Private olOutlookMailItem As Microsoft.Office.Interop.Outlook.MailItem
    Private olOutlookReportItem As Microsoft.Office.Interop.Outlook.ReportItem
    Private olOutlookMeetingItem As Microsoft.Office.Interop.Outlook.MeetingItem
    Private m_ErrorMsg As String = ""
    ''' <summary>
    ''' Cached mail direction. MailStatus computes it once and then returns this value until
    ''' Redetermine is passed. SetMailStatus and MySenderAddress with IsOutgoing both overwrite it,
    ''' and PrintOLMail refuses to print while it is still Unknown.
    ''' </summary>
    Private m_M2F_MailStatus As M2F_MailStatus = M2F_MailStatus.Unknown
    ''' <summary>
    ''' Selects which interop field the getters consult. While it is Unknown, SaveAs, MakeArchiveID,
    ''' Reference and SavedArchiveID all bail out without touching the item.
    ''' </summary>
    Private m_CurrentObjectType As ObjectType = ObjectType.Unknown
    Private m_NewMail As Boolean = False
    Private m_ItemSending As Boolean = False
    Private m_FormTitle As String = ""
    Private m_OneMail As Boolean = False
    Private m_UseSimpleSave As Boolean = False
    Private m_UseEasy As Boolean = False
    Private m_UseFSDlg As Boolean = False
    Private m_TitleDeleteSubdir As String
    Private m_TitleDeleteText As String
    Private m_TitleDeleteMinLen As Integer = 0
    Private m_UseDirectory1, m_UseDirectory2, m_UseDirectory3 As Boolean
    Private m_InitRadio As Integer = 0
    Private m_DefaultDirectory1, m_DefaultDirectory2, m_DefaultDirectory3 As String
    Private m_RootDirectory1, m_RootDirectory2, m_RootDirectory3 As String
    Private m_MidDirectory1, m_MidDirectory2 As String
    Private m_Sub1Directory1, m_Sub1Directory2 As String
    Private m_Sub2Directory1, m_Sub2Directory2 As String
    Private m_DefaultFavDirectory As String
    Private m_FavoritesDirectory As String
    Private m_RootPrevious As String
    Private m_FileRef As String
    Private m_CentralDBRef As String
    Private m_CentralDB As String
    Private m_ProjectDir As String
    Private m_DirProject As Boolean = False
    Private m_FilePath As String = ""
    Private m_FileTitle As String = ""
    Private m_ChangeName As Boolean = False
    Private m_MySender As String = ""
    Private m_MySenderName As String = ""
    Private m_MySenderAddress As String = ""
    ''' <summary>
    ''' FillProps appends RDO recipient addresses here, so the MyRecipients getter normally finds
    ''' the list non-empty and returns it without reading the item again. AddRecipients appends to
    ''' it, and the getter clears it for reports.
    ''' </summary>
    Private m_MyRecipients As New List(Of String)
    Private m_MyDateTime As DateTime
    ''' <summary>
    ''' FillAttachments appends to this list and never clears it, so calling it twice lists each
    ''' attachment twice. The setter replaces Nothing with an empty list.
    ''' </summary>
    Private m_MyAttachments As New List(Of M2F_Attachment)
    Private m_SaveMailAtts As Boolean
    Private m_AttMailPath As String = ""
    Private m_AttParentPath As String = ""
    ''' <summary>
    ''' Rewritten on every read of EntryID, so it only keeps the last value that getter saw.
    ''' </summary>
    Private m_EntryID As String = "" 'OL
    Private m_FolderID As String = "" 'OL
    Private m_MailStoreID As String = "" 'OL
    Private m_DeleteAfterSubmit As Boolean = False 'OL
    Private m_DefaultSaveSentMessageFolder As Microsoft.Office.Interop.Outlook.MAPIFolder = Nothing 'OL
    Private m_NewName As String = ""
    Private m_AllowedName As String = ""
    Private m_AttsDiffPath As Boolean = False
    Private m_AttsDiffSaveMail As Boolean = False
    Private m_AttsDiffSaveParent As Boolean = False
    Private m_AttsDiffPathMail As String = ""
    Private m_AttsDiffPathParent As String = ""
    Private m_NamesChange As Boolean = False
    Private m_NameMailChange As Boolean = False
    Private m_NameParentChange As Boolean = False
    Private m_NameMailNew As String = ""
    Private m_NameParentNew As String = ""
    Private m_RemoveFromOL As Boolean = False
    Private m_SaveAsMsgMail As Boolean = True
    Private m_SaveAsMsgParent As Boolean = True
    Private m_PrintMail As Boolean = False
    ''' <summary>
    ''' Like the other flags in this block, this is only stored and returned here; its default of
    ''' True holds until a caller sets it.
    ''' </summary>
    Private m_IsDemo As Boolean = True
    Private m_IsEasy As Boolean = True
    Private m_SaveAttsMail As Boolean = False
    Private m_SaveAttsParent As Boolean = False
    Private m_ShowReFw As Boolean = False
    Private m_ShowAtts As Boolean = False
    Private m_MySubject As String = ""
    Private m_SaveAsXml As Boolean = False
    '
    Private m_IsMsgFile As Boolean = False
    '
    Private m_Settings As SaveInfo_Settings
    ''' <summary>
    ''' Assigning Nothing to a structure gives its default value, so every part of the file name
    ''' starts as Nothing rather than an empty string.
    ''' </summary>
    Private m_FileName As FileName_Data = Nothing
    '
    Private m_OriginalBody As String = ""
    Private m_LatestBody As String = ""
    Private m_HTMLBody As String = ""
    Private m_Body As String = ""
    '
    Private m_AccountType As AccountType = AccountType.Unknown
    Private m_CurrentAccount As String = ""
    '
    Private m_OriginalConversationIndex As String = ""
    Private m_OriginalConversationTopic As String = ""
    '
    Private m_SaveAsType As Redemption.rdoSaveAsType = -1
    '
    Private m_OLMI_EntryID As String = ""
    Private m_OLItem_StoreID As String = ""
#End Region

#Region "Make"
    ''' <summary>
    ''' Opens a .msg file from disk. It checks the extension, which is case-sensitive so "x.MSG" is
    ''' rejected, and then checks that the file exists. It loads the file through Redemption,
    ''' retrying with CreateNew set when the first attempt throws, then caches properties and marks
    ''' the object as a msg file of kind OutlookEmail. No interop item is stored, so every getter
    ''' uses the RDOMail. It returns False with ErrorMsg set on any failure.
    ''' </summary>
    Friend Function Make(FullName As String) As Boolean
        'Maak nieuwe M2F_Mail van MsgFile
        m_ErrorReset()
        Try
            'Wss de beste plaats, er van uitgaand dat een Mail op disk niet verandert, en dus snel als
            'message-type kan worden afgehandeld...
            If Not FullName.EndsWith(".msg") Then m_ErrorMsg = "File is not valid ('" & FullName & "')" : Return False
            If Not FileIO.FileSystem.FileExists(FullName) Then m_ErrorMsg = "File not found ('" & FullName & "')" : Return False
            Dim NoMail = False
            Try
                ' The first attempt opens the file as it stands. Any exception only sets NoMail,
                ' and the retry below decides the result.
                m_RDOMail = RDO_S.GetMessageFromMsgFile(FullName, False)
            Catch ex As Exception
                NoMail = True
            End Try
            If NoMail Then
                'Opnieuw doen met 'CreateNew'
                Try
                    LogLog("Make with CreateNew argument set to True")
                    ' The second attempt passes CreateNew True. If it also throws, its message
                    ' becomes ErrorMsg and Make returns False without caching anything.
                    m_RDOMail = RDO_S.GetMessageFromMsgFile(FullName, CreateNew:=True)
                Catch ex As Exception
                    m_ErrorMsg = ex.Message
                    LogError(ex, "Make (FullName) [2nd time]")
                    Return False
                End Try
            End If
            '
            FillProps()
            '
            m_AccountType = Nothing 'Niet van toepassing? Nee
            m_IsMsgFile = True
            ' The folder part comes from everything before the last backslash; for example,
            ' "C:\Mail\a.msg" gives "C:\Mail". A name with no backslash makes LastIndexOf return
            ' -1, Substring then throws, and the outer catch returns False.
            m_FilePath = FullName.Substring(0, FullName.LastIndexOf("\"))
            m_CurrentObjectType = ObjectType.OutlookEmail
            '
            Return True
        Catch ex As Exception
            m_ErrorMsg = ex.Message
            LogError(ex, "Make (FullName)")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Wraps a live Outlook object. Unless DontSave is set, it saves the object first, ignoring
    ''' errors, so that a new item has an entry ID to look up. It then builds the RDOMail through
    ''' the RDO_S session, caches properties, and picks mail, report or meeting handling through
    ''' ControleModule. For each kind it prefers fetching the interop item by ID over casting
    ''' olObject. It returns False only when an exception reaches the outer catch.
    ''' </summary>
    Friend Function Make(olObject As Object, Optional DontSave As Boolean = False) As Boolean
        Dim EntryIDNothing As Boolean

        m_ErrorReset()
        Try
            LogMethodTrace("Make(Object)")
            If DontSave Then
            Else
                Try 'olObject.Save
                    LogLog("> Saving Object")
                    olObject.Save()
                Catch ex As Exception
                End Try
            End If
            EntryIDNothing = False
            Try
                ' EntryIDNothing becomes True only when reading EntryID succeeds and gives "". If
                ' reading throws it stays False, so a lookup by ID is still attempted whenever
                ' FillProps found an ID.
                EntryIDNothing = (olObject.EntryID.ToString = "")
            Catch ex As Exception

            End Try
            m_RDOMail = RDO_S.GetRDOObjectFromOutlookObject(olObject)
            FillProps()
            m_AccountType = AccountType.Unknown 'Unknown/NonCached/Other


            If ControleModule.IsEmail(olObject) Then
                'Beslissing omtrent het AccountType
                m_CurrentObjectType = ObjectType.OutlookEmail
                'Beslissing omtrent het MailType
                If m_RDOMail.EntryID = "" And m_RDOMail.Sent Then
                    m_IsMsgFile = True
                End If
                ' Lookup by ID first; if it throws or returns Nothing, the passed object itself is
                ' cast. Either way the field can still end up Nothing, and the check after the
                ' branch only logs that.
                If m_OLMI_EntryID <> "" And Not EntryIDNothing Then
                    Try
                        olOutlookMailItem = getMAPI.GetItemFromID(m_OLMI_EntryID, m_OLItem_StoreID)
                    Catch ex As Exception

                    End Try
                    If olOutlookMailItem Is Nothing Then
                        LogLog("TRYCAST! (Email object)")
                        olOutlookMailItem = TryCast(olObject, Microsoft.Office.Interop.Outlook.MailItem)
                    End If
                Else
                    LogLog("TRYCAST! (Email object)")
                    olOutlookMailItem = TryCast(olObject, Microsoft.Office.Interop.Outlook.MailItem)
                End If
            ElseIf ControleModule.IsReport(olObject) Then
                'Beslissing omtrent het MailType
                m_CurrentObjectType = ObjectType.OutlookReport
                ' Unlike the mail branch, this lookup has no local Try and no cast fallback, so a
                ' failing GetItemFromID ends Make with False and ErrorMsg set. The meeting branch
                ' below behaves the same way.
                If m_OLMI_EntryID <> "" And Not EntryIDNothing Then
                    'Deze EntryID werkt, maar dit wil niet zeggen dat de juiste items eruit gehaald worden
                    olOutlookReportItem = getMAPI.GetItemFromID(m_OLMI_EntryID, m_OLItem_StoreID)
                Else
                    LogLog("TRYCAST! (Report object)")
                    olOutlookReportItem = TryCast(olObject, Microsoft.Office.Interop.Outlook.ReportItem)
                End If
            ElseIf ControleModule.IsMeetingItem(olObject) Then
                'Beslissing omtrent het MailType
                m_CurrentObjectType = ObjectType.OutlookMeeting
                If m_OLMI_EntryID <> "" And Not EntryIDNothing Then
                    olOutlookMeetingItem = getMAPI.GetItemFromID(m_OLMI_EntryID, m_OLItem_StoreID)
                Else
                    LogLog("TRYCAST! (Meeting object)")
                    olOutlookMeetingItem = TryCast(olObject, Microsoft.Office.Interop.Outlook.MeetingItem)
                End If
            End If
            Try
                If olOutlookMailItem IsNot Nothing Then LogValue("EmailDate initial", olOutlookMailItem.SentOn.ToString)
            Catch ex As Exception

            End Try
            If olOutlookMailItem IsNot Nothing Then
            Else
                LogLog("!! Outlook Mailitem Is Nothing !!")
            End If
            ' Only this path hands the caller's object to KillObject, here with True;
            ' KillAllObjects calls the same helper with False on this class's own fields.
            If m_IsMsgFile Then
                'Hier wordt al het mogelijke gedaan om een database-handle te krijgen op het afgesloten bestand
                KillObject(olObject, True)
            End If
            Return True
        Catch ex As Exception
            m_ErrorMsg = ex.Message
            LogError(ex)
            Return False
        Finally : LogMethodTrace("Make(Object)", False)
        End Try

    End Function
#End Region

#Region "Classes"
    ''' <summary>
    ''' Per-attachment record of a save operation: its MailSaveIO status, the names involved, a
    ''' date, a zip rename, the inline check result and a duplicate flag. SaveInformation carries an
    ''' array of these.
    ''' </summary>
    Friend Structure AttIO
        Dim Status As MailSaveIO
        Dim filename As String
        Dim FullName As String
        Dim OriginalName As String
        Dim DateTime As Date
        Dim RenameToZip As String
        Dim InlineStatus As M2F_Attachment.InLineResult
        Dim DoubleOccurrence As Boolean
    End Structure
    ''' <summary>
    ''' The separate parts from which a saved file name is built. This class only stores and returns
    ''' the structure through the FileName property.
    ''' </summary>
    Friend Structure FileName_Data
        Dim MsgSubjectPart As String
        Dim DateTimePart As String
        Dim SndRecPart As String
        Dim Extra As String
        Dim Extension As String
        Dim Prefix As String
    End Structure
    ''' <summary>
    ''' Snapshot of one item's save choices (title, paths, sender, receivers, IDs) as a value type.
    ''' Copying it copies every field, but the Receivers array is still shared.
    ''' </summary>
    Friend Structure SaveInfo_Data
        Dim FileTitle As String
        Dim RemoveFromOL As Boolean
        Dim PrintIt As Boolean
        Dim SI_DateTime As Date
        Dim Sender As String
        Dim ChangeName As Boolean
        Dim NewName As String
        Dim Receivers() As String
        Dim FileRef As String
        Dim FilePath As String
        Dim SI_AttMailPath As String
        Dim SI_AttParentPath As String
        Dim filename As FileName_Data
        Dim AllowedName As String
        Dim Outgoing As Boolean
        Dim FolderID As String
        Dim MailStoreID As String
    End Structure
    ''' <summary>
    ''' Naming options: whether the date goes into file names, whether attachments are renamed, and
    ''' four marker strings. The Settings property stores and returns a copy of it.
    ''' </summary>
    Friend Structure SaveInfo_Settings
        Dim DateInFileName As Boolean
        Dim RenameAttachments As Boolean
        Dim SignFrom As String
        Dim SignTo As String
        Dim SignOpen As String
        Dim SignClose As String
    End Structure
    ''' <summary>
    ''' Bundles settings, data, per-option and per-attachment IO states, and related file paths for
    ''' one save run. Arrays inside it are shared when the structure is copied.
    ''' </summary>
    Friend Structure SaveInformation
        Dim ItemSending As Boolean
        Dim NewMail As Boolean
        Dim Settings As SaveInfo_Settings
        Dim Data As SaveInfo_Data
        Dim SaveAsOptions() As MailSaveIO
        Dim AttachmentIO() As AttIO
        Dim ProjectFolder As String
        Dim ProblemMail As Boolean
        Dim EWTxtFile As String
        Dim EWHtmFile As String
        Dim EWRtfFile As String
        Dim SaveMailAtts As Boolean
    End Structure
#End Region

#Region "Enums"
    Friend Enum MailType
        Unknown = 0
        OutlookMail = 1
        MsgFile = 2
    End Enum
    ''' <summary>
    ''' Unknown is 0. MailStatus relies on this when it compares the cached value with Nothing,
    ''' because that comparison means a test against 0.
    ''' </summary>
    Friend Enum M2F_MailStatus
        Unknown = 0
        Incoming = 1
        Outgoing = 2
        Internal = 3
    End Enum
    ''' <summary>
    ''' Only ExchangeNoncached is tested in this class, and only to choose the log message in Save
    ''' when saving is skipped.
    ''' </summary>
    Friend Enum AccountType 'Inmiddels ouderwets?
        Unknown = 0
        ExchangeNoncached = 1
        Other = 2
    End Enum
    Friend Enum ObjectType
        Unknown = 0
        OutlookEmail = 1
        OutlookReport = 2
        OutlookMeeting = 3
    End Enum
    Public Enum MailSaveIO
        IODont = 0
        IOWant = 1
        IOSaved = 2
        IOError = 3
    End Enum
#End Region

#Region "Properties"
    '
    Friend ReadOnly Property oRDOMail As Redemption.RDOMail
        Get
            Return m_RDOMail
        End Get
    End Property
    Friend ReadOnly Property ErrorMsg As String
        Get
            Return m_ErrorMsg
        End Get
    End Property
    ''' <summary>
    ''' Lets a caller override the item's kind. When an interop mail item is present and the new
    ''' kind is Report or Meeting, the mail item is cast into that slot; if the cast gives Nothing,
    ''' the kind falls back to OutlookEmail. For example, setting OutlookMeeting on a plain MailItem
    ''' usually stores OutlookEmail again. Without a mail item the value is stored unchecked.
    ''' </summary>
    Friend Property M2F_ObjectType As ObjectType
        Get
            Return m_CurrentObjectType
        End Get
        Set(value As ObjectType)
            m_CurrentObjectType = value
            If olOutlookMailItem IsNot Nothing Then
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookReport
                        If olOutlookReportItem Is Nothing Then
                            LogLog("TRYCAST! (Report object in M2F_ObjectType)")
                            olOutlookReportItem = TryCast(olOutlookMailItem, Microsoft.Office.Interop.Outlook.ReportItem)
                        End If
                        If olOutlookReportItem Is Nothing Then m_CurrentObjectType = ObjectType.OutlookEmail
                    Case ObjectType.OutlookMeeting
                        If olOutlookMeetingItem Is Nothing Then
                            LogLog("TRYCAST! (Meeting object in M2F_ObjectType)")
                            olOutlookMeetingItem = TryCast(olOutlookMailItem, Microsoft.Office.Interop.Outlook.MeetingItem)
                        End If
                        If olOutlookMeetingItem Is Nothing Then m_CurrentObjectType = ObjectType.OutlookEmail
                End Select
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns the interop user-property collection for the current kind. For mail, a missing item
    ''' is first cast from the RDOMail and the result is remembered in olOutlookMailItem. For
    ''' reports and meetings the field is used without a check, so Nothing raises an exception that
    ''' is logged and returns Nothing. The cf trace shows the path: "abd" means an existing mail
    ''' item, "abc" means the cast failed.
    ''' </summary>
    Friend ReadOnly Property UserProperties As Microsoft.Office.Interop.Outlook.UserProperties
        Get
            Dim cf = ""
            Try
                cf &= "a"
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail
                        cf &= "b"
                        If olOutlookMailItem Is Nothing Then
                            cf &= "c"
                            LogLog("TRYCAST! (Mail object in UserProperties)")
                            olOutlookMailItem = TryCast(m_RDOMail, Microsoft.Office.Interop.Outlook.MailItem)
                        End If
                        If olOutlookMailItem IsNot Nothing Then
                            cf &= "d"
                            Return olOutlookMailItem.UserProperties
                        End If
                    Case ObjectType.OutlookReport
                        cf &= "e"
                        Return olOutlookReportItem.UserProperties
                    Case ObjectType.OutlookMeeting
                        cf &= "f"
                        Return olOutlookMeetingItem.UserProperties
                    Case Else
                        cf &= "g"
                End Select
                Return Nothing
            Catch ex As Exception
                LogError(ex, "M2F_Item > UserProperties [GET] (" & cf & ")")
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Adds the named user property if Find does not return it, then sets its value. Only mail and
    ''' meeting items are handled; for reports and unknown kinds the call does nothing. The change
    ''' is made on the interop object only and needs a later Save to persist.
    ''' </summary>
    Friend Sub AddUserProperty(PropName As String, PropType As Microsoft.Office.Interop.Outlook.OlUserPropertyType, PropValue As Object)
        Try
            Select Case m_CurrentObjectType
                Case ObjectType.OutlookEmail
                    If olOutlookMailItem Is Nothing Then
                        LogLog("TRYCAST! (Mail object in AddUserProperty)")
                        olOutlookMailItem = TryCast(m_RDOMail, Microsoft.Office.Interop.Outlook.MailItem)
                    End If
                    If olOutlookMailItem IsNot Nothing Then
                        If olOutlookMailItem.UserProperties.Find(PropName) Is Nothing Then olOutlookMailItem.UserProperties.Add(PropName, PropType)
                        olOutlookMailItem.UserProperties.Item(PropName).Value = PropValue
                    End If
                Case ObjectType.OutlookMeeting
                    If olOutlookMeetingItem Is Nothing Then
                        LogLog("TRYCAST! (Meeting object in AddUserProperty)")
                        olOutlookMeetingItem = TryCast(m_RDOMail, Microsoft.Office.Interop.Outlook.MeetingItem)
                    End If
                    If olOutlookMeetingItem IsNot Nothing Then
                        If olOutlookMeetingItem.UserProperties.Find(PropName) Is Nothing Then olOutlookMeetingItem.UserProperties.Add(PropName, PropType)
                        olOutlookMeetingItem.UserProperties.Item(PropName).Value = PropValue
                    End If
            End Select
        Catch ex As Exception
            LogLog("Userprop '" & PropName & "' (value=" & PropValue.ToString & ") not added to Outlook item")
            LogError(ex, "AddUserProperty")
        End Try
    End Sub
    ''' <summary>
    ''' This property has no Try and does not test for Nothing. It requires Make to have stored an
    ''' interop item of the current kind, otherwise the exception reaches the caller; only Unknown
    ''' returns Normal.
    ''' </summary>
    Public ReadOnly Property Importance As Microsoft.Office.Interop.Outlook.OlImportance
        Get

            Select Case m_CurrentObjectType
                Case ObjectType.OutlookEmail
                    Return olOutlookMailItem.Importance
                Case ObjectType.OutlookReport
                    Return olOutlookReportItem.Importance
                Case ObjectType.OutlookMeeting
                    Return olOutlookMeetingItem.Importance
                Case Else
                    Return Microsoft.Office.Interop.Outlook.OlImportance.olImportanceNormal
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Uses the interop mail or meeting item for live items, and the RDOMail for msg files or when
    ''' neither interop item exists. Any exception makes it return True, so an unreadable item
    ''' counts as sent.
    ''' </summary>
    Friend ReadOnly Property Sent As Boolean
        Get
            Try
                If Not m_IsMsgFile Then
                    If olOutlookMailItem IsNot Nothing Then Return olOutlookMailItem.Sent
                    If olOutlookMeetingItem IsNot Nothing Then Return olOutlookMeetingItem.Sent
                End If
                If m_RDOMail IsNot Nothing Then
                    Return m_RDOMail.Sent
                End If
                Return False
            Catch ex As Exception
                LogError(ex, "M2F_Mail > Sent")
                Return True
            End Try
        End Get
    End Property
    ''' <summary>
    ''' From here to TitleDeleteMinLen the properties only store and return fields, with no checks
    ''' and no effect on the Outlook item.
    ''' </summary>
    Friend Property NewMail As Boolean
        Get
            Return m_NewMail
        End Get
        Set(value As Boolean)
            m_NewMail = value
        End Set
    End Property
    Friend Property ItemSending As Boolean
        Get
            Return m_ItemSending
        End Get
        Set(value As Boolean)
            m_ItemSending = value
        End Set
    End Property
    Friend Property FormTitle As String
        Get
            Return m_FormTitle
        End Get
        Set(value As String)
            m_FormTitle = value
        End Set
    End Property
    Friend Property OneMail As Boolean
        Get
            Return m_OneMail
        End Get
        Set(value As Boolean)
            m_OneMail = value
        End Set
    End Property
    Friend Property UseSimpleSave As Boolean
        Get
            Return m_UseSimpleSave
        End Get
        Set(value As Boolean)
            m_UseSimpleSave = value
        End Set
    End Property
    Friend Property UseEasy As Boolean
        Get
            Return m_UseEasy
        End Get
        Set(value As Boolean)
            m_UseEasy = value
        End Set
    End Property
    Friend Property UseFSDlg As Boolean
        Get
            Return m_UseFSDlg
        End Get
        Set(value As Boolean)
            m_UseFSDlg = value
        End Set
    End Property
    Friend Property TitleDeleteSubdir As String
        Get
            Return m_TitleDeleteSubdir
        End Get
        Set(value As String)
            m_TitleDeleteSubdir = value
        End Set
    End Property
    Friend Property TitleDeleteText As String
        Get
            Return m_TitleDeleteText
        End Get
        Set(value As String)
            m_TitleDeleteText = value
        End Set
    End Property
    Friend Property TitleDeleteMinLen As Integer
        Get
            Return m_TitleDeleteMinLen
        End Get
        Set(value As Integer)
            m_TitleDeleteMinLen = value
        End Set
    End Property
    ''' <summary>
    ''' Computes the mail direction once and caches it. Msg files are decided by GetMailStatus;
    ''' since that returns Unknown only after an exception, a msg file usually returns at this step.
    ''' Live items are classified by folder: under the Inbox is Incoming, under Sent Items is
    ''' Outgoing. Otherwise the ReceivedByName rule applies. For example, an item in Drafts with no
    ''' receiver name becomes Outgoing.
    ''' </summary>
    Friend ReadOnly Property MailStatus(Optional ByVal Redetermine As Boolean = False) As M2F_MailStatus 'Verwerken
        Get
            Try
                If m_M2F_MailStatus <> M2F_MailStatus.Unknown And Not Redetermine Then Return m_M2F_MailStatus
                m_M2F_MailStatus = M2F_MailStatus.Unknown 'Reset
                If m_IsMsgFile Then
                    'Afhandelen van msg-file is 'intern afhandelen'! (zou later zowiezo naar SendStatus moeten wanneer die extra optie is toegevoegd)
                    If m_RDOMail IsNot Nothing Then
                        m_M2F_MailStatus = GetMailStatus(m_RDOMail)
                    ElseIf olOutlookMailItem IsNot Nothing Then
                        'Dit kan natuurlijk nooit gebeuren (Outlook dat een mail opent vanaf disk)
                        m_M2F_MailStatus = GetMailStatus(olOutlookMailItem)
                    End If
                    If m_M2F_MailStatus <> M2F_MailStatus.Unknown Then Return m_M2F_MailStatus
                End If
                '
                If m_RDOMail IsNot Nothing Then
                    ' The RDO branch tests the Inbox first, while the interop branch below tests
                    ' Sent Items first. An item whose folder qualifies for both therefore gets
                    ' different answers on the two paths.
                    If IsSubfolderOfDefaultFolder(m_RDOMail.Parent, Redemption.rdoDefaultFolders.olFolderInbox, m_RDOMail.Parent.StoreID) Then
                        m_M2F_MailStatus = M2F_MailStatus.Incoming
                    ElseIf IsSubfolderOfDefaultFolder(m_RDOMail.Parent, Redemption.rdoDefaultFolders.olFolderSentMail, m_RDOMail.Parent.StoreID) Then
                        m_M2F_MailStatus = M2F_MailStatus.Outgoing
                    End If
                    ' Comparing the enum with Nothing means comparing with 0, that is, "still
                    ' Unknown after the folder tests".
                    If m_M2F_MailStatus = Nothing Then m_M2F_MailStatus = GetMailStatus(m_RDOMail)
                    ' These two fallbacks matter only when GetMailStatus threw and returned
                    ' Unknown. An unsent item then becomes Outgoing, and one with a receiver name
                    ' becomes Incoming.
                    If m_M2F_MailStatus = M2F_MailStatus.Unknown And Not m_RDOMail.Sent Then m_M2F_MailStatus = M2F_MailStatus.Outgoing
                    If m_M2F_MailStatus = M2F_MailStatus.Unknown And m_RDOMail.ReceivedByName <> "" Then m_M2F_MailStatus = M2F_MailStatus.Incoming
                ElseIf olOutlookMailItem IsNot Nothing Then
                    If IsSubfolderOfDefaultFolder(olOutlookMailItem.Parent, Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail, olOutlookMailItem.Parent.StoreID) Then
                        m_M2F_MailStatus = M2F_MailStatus.Outgoing
                    ElseIf IsSubfolderOfDefaultFolder(olOutlookMailItem.Parent, Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox, olOutlookMailItem.Parent.StoreID) Then
                        m_M2F_MailStatus = M2F_MailStatus.Incoming
                    End If
                    If m_M2F_MailStatus = Nothing Then m_M2F_MailStatus = GetMailStatus(olOutlookMailItem)
                    If m_M2F_MailStatus = M2F_MailStatus.Unknown And Not olOutlookMailItem.Sent Then m_M2F_MailStatus = M2F_MailStatus.Outgoing
                    If m_M2F_MailStatus = M2F_MailStatus.Unknown And olOutlookMailItem.ReceivedByName <> "" Then m_M2F_MailStatus = M2F_MailStatus.Incoming
                End If
                Return m_M2F_MailStatus
            Catch ex As Exception
                LogError(ex, "GetMailStatus")
                m_M2F_MailStatus = M2F_MailStatus.Unknown
                Return m_M2F_MailStatus
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Applies the receiver-name rule: an item with no ReceivedByName was not received into a
    ''' mailbox, so it counts as Outgoing, and any non-empty name makes it Incoming. The method
    ''' returns Unknown only when reading the property throws. The overload below applies the same
    ''' rule to interop mail items.
    ''' </summary>
    Private Function GetMailStatus(ByVal RDOItem As Redemption.RDOMail) As M2F_MailStatus
        Try
            Dim rbn As String = ""
            If RDOItem.ReceivedByName IsNot Nothing Then
                rbn = RDOItem.ReceivedByName.ToString
            End If
            LogValue("RDOItem.ReceivedByName", rbn)
            If rbn = "" Then
                Return M2F_MailStatus.Outgoing
            Else
                Return M2F_MailStatus.Incoming
            End If
        Catch ex As Exception
            LogError(ex, "GetMailStatus [RDO]")
            Return M2F_MailStatus.Unknown
        End Try
    End Function
    Private Function GetMailStatus(ByVal OLMItem As Microsoft.Office.Interop.Outlook.MailItem) As M2F_MailStatus
        Try
            Dim rbn As String = ""
            If OLMItem.ReceivedByName IsNot Nothing Then
                rbn = OLMItem.ReceivedByName.ToString
            End If
            LogValue("OutlookMailItem.ReceivedByName", rbn)
            If rbn = "" Then
                Return M2F_MailStatus.Outgoing
            Else
                Return M2F_MailStatus.Incoming
            End If
        Catch ex As Exception
            LogError(ex, "GetMailStatus [OL]")
            Return M2F_MailStatus.Unknown
        End Try
    End Function
    ''' <summary>
    ''' Reads the interop item's property named PR_SMTP_ADDRESS and returns "" when that property
    ''' reads as empty. It returns OrigValue unchanged when there is no interop item or when reading
    ''' the property fails for any reason.
    ''' </summary>
    Private Function Recheck(ByVal OrigValue As String) As String
        'When someone changes the EntryID, then OlMailItem is no longer accessible...
        Try
            If olOutlookMailItem Is Nothing Then Return OrigValue
            Dim PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x007D001E"
            If CStr(olOutlookMailItem.PropertyAccessor.GetProperty(PR_SMTP_ADDRESS)) = "" Then Return ""
            Return OrigValue
        Catch ex As Exception
            Return OrigValue
        End Try
    End Function
    ''' <summary>
    ''' Fixes the direction from outside. Any value other than Unknown is then returned by
    ''' MailStatus unchanged until Redetermine is passed.
    ''' </summary>
    Friend WriteOnly Property SetMailStatus As M2F_MailStatus
        Set(value As M2F_MailStatus)
            m_M2F_MailStatus = value
        End Set
    End Property
    Friend Property IsMsgFile As Boolean
        Get
            Return m_IsMsgFile
        End Get
        Set(value As Boolean)
            m_IsMsgFile = value
        End Set
    End Property
    '
    Friend Property Settings As SaveInfo_Settings
        Get
            Return m_Settings
        End Get
        Set(value As SaveInfo_Settings)
            m_Settings = value
        End Set
    End Property
    Friend Property FileName As FileName_Data
        Get
            Return m_FileName
        End Get
        Set(value As FileName_Data)
            m_FileName = value
        End Set
    End Property
    '
#End Region

#Region "Stuff from Project Info"
    ''' <summary>
    ''' Everything in this region, apart from the computed members noted individually, is plain
    ''' storage that callers fill and read back. Setting these values changes nothing on the Outlook
    ''' item.
    ''' </summary>
    Friend Property UseDirectory1 As Boolean
        Get
            Return m_UseDirectory1
        End Get
        Set(value As Boolean)
            m_UseDirectory1 = value
        End Set
    End Property
    Friend Property UseDirectory2 As Boolean
        Get
            Return m_UseDirectory2
        End Get
        Set(value As Boolean)
            m_UseDirectory2 = value
        End Set
    End Property
    Friend Property UseDirectory3 As Boolean
        Get
            Return m_UseDirectory3
        End Get
        Set(value As Boolean)
            m_UseDirectory3 = value
        End Set
    End Property
    Friend Property InitRadio As Integer
        Get
            Return m_InitRadio
        End Get
        Set(value As Integer)
            m_InitRadio = value
        End Set
    End Property
    Friend Property DefaultDirectory1 As String
        Get
            Return m_DefaultDirectory1
        End Get
        Set(value As String)
            m_DefaultDirectory1 = value
        End Set
    End Property
    Friend Property DefaultDirectory2 As String
        Get
            Return m_DefaultDirectory2
        End Get
        Set(value As String)
            m_DefaultDirectory2 = value
        End Set
    End Property
    Friend Property DefaultDirectory3 As String
        Get
            Return m_DefaultDirectory3
        End Get
        Set(value As String)
            m_DefaultDirectory3 = value
        End Set
    End Property
    Friend Property RootDirectory1 As String
        Get
            Return m_RootDirectory1
        End Get
        Set(value As String)
            m_RootDirectory1 = value
        End Set
    End Property
    Friend Property RootDirectory2 As String
        Get
            Return m_RootDirectory2
        End Get
        Set(value As String)
            m_RootDirectory2 = value
        End Set
    End Property
    Friend Property RootDirectory3 As String
        Get
            Return m_RootDirectory3
        End Get
        Set(value As String)
            m_RootDirectory3 = value
        End Set
    End Property
    Friend Property MidDirectory1 As String
        Get
            Return m_MidDirectory1
        End Get
        Set(value As String)
            m_MidDirectory1 = value
        End Set
    End Property
    Friend Property MidDirectory2 As String
        Get
            Return m_MidDirectory2
        End Get
        Set(value As String)
            m_MidDirectory2 = value
        End Set
    End Property
    Friend Property Sub1Directory1 As String
        Get
            Return m_Sub1Directory1
        End Get
        Set(value As String)
            m_Sub1Directory1 = value
        End Set
    End Property
    Friend Property Sub1Directory2 As String
        Get
            Return m_Sub1Directory2
        End Get
        Set(value As String)
            m_Sub1Directory2 = value
        End Set
    End Property
    Friend Property Sub2Directory1 As String
        Get
            Return m_Sub2Directory1
        End Get
        Set(value As String)
            m_Sub2Directory1 = value
        End Set
    End Property
    Friend Property Sub2Directory2 As String
        Get
            Return m_Sub2Directory2
        End Get
        Set(value As String)
            m_Sub2Directory2 = value
        End Set
    End Property
    Friend Property DefaultFavDirectory As String
        Get
            Return m_DefaultFavDirectory
        End Get
        Set(value As String)
            m_DefaultFavDirectory = value
        End Set
    End Property
    Friend Property FavoritesDirectory As String
        Get
            Return m_FavoritesDirectory
        End Get
        Set(value As String)
            m_FavoritesDirectory = value
        End Set
    End Property
    Friend Property RootPrevious As String
        Get
            Return m_RootPrevious
        End Get
        Set(value As String)
            m_RootPrevious = value
        End Set
    End Property
    Friend Property FileRef As String
        Get
            Return m_FileRef
        End Get
        Set(value As String)
            m_FileRef = value
        End Set
    End Property
    Friend Property CentralDBRef As String
        Get
            Return m_CentralDBRef
        End Get
        Set(value As String)
            m_CentralDBRef = value
        End Set
    End Property
    Friend Property CentralDB As String
        Get
            Return m_CentralDB
        End Get
        Set(value As String)
            m_CentralDB = value
        End Set
    End Property
    Friend Property ProjectDir As String
        Get
            Return m_ProjectDir
        End Get
        Set(value As String)
            m_ProjectDir = value
        End Set
    End Property
    Friend Property DirProject As Boolean
        Get
            Return m_DirProject
        End Get
        Set(value As Boolean)
            m_DirProject = value
        End Set
    End Property
    Friend Property FilePath As String
        Get
            Return m_FilePath
        End Get
        Set(value As String)
            m_FilePath = value
        End Set
    End Property
    Friend Property FileTitle As String
        Get
            Return m_FileTitle
        End Get
        Set(value As String)
            m_FileTitle = value
        End Set
    End Property
    Friend Property ChangeName As Boolean
        Get
            Return m_ChangeName
        End Get
        Set(value As Boolean)
            m_ChangeName = value
        End Set
    End Property
    Friend Property MySender As String
        Get
            Return m_MySender
        End Get
        Set(value As String)
            m_MySender = value
        End Set
    End Property
    ''' <summary>
    ''' Recomputed on every call. It tries the interop SenderName, then the interop Sender's Name,
    ''' then the same two values on the RDOMail. The first non-empty one wins. Reports skip the
    ''' interop step, and any exception gives "".
    ''' </summary>
    Friend ReadOnly Property MySenderName As String
        Get
            Try
                m_MySenderName = ""
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail
                        If olOutlookMailItem IsNot Nothing Then
                            m_MySenderName = olOutlookMailItem.SenderName
                            If m_MySenderName = "" Then
                                If olOutlookMailItem.Sender IsNot Nothing Then
                                    m_MySenderName = olOutlookMailItem.Sender.Name
                                End If
                            End If
                        End If
                    Case ObjectType.OutlookMeeting
                        If olOutlookMeetingItem IsNot Nothing Then m_MySenderName = olOutlookMeetingItem.SenderName
                End Select
                If m_MySenderName = "" Then
                    If m_RDOMail IsNot Nothing Then
                        m_MySenderName = m_RDOMail.SenderName
                        If m_MySenderName = "" Then
                            If m_RDOMail.Sender IsNot Nothing Then
                                m_MySenderName = m_RDOMail.Sender.Name
                            End If
                        End If
                    End If
                End If
                Return m_MySenderName
            Catch ex As Exception
                LogError(ex, "MySenderName")
                m_MySenderName = ""
                Return m_MySenderName
            End Try

        End Get
    End Property
    ''' <summary>
    ''' Resolves a sender SMTP address and caches it until Redetermine is passed. Each candidate
    ''' must pass IsValidEmailFormat; if it fails, PossibleExchange may map an Exchange-style name
    ''' to an account address, and otherwise the candidate becomes "". Candidates are tried in
    ''' order: the interop item, the RDO sender address, the store user's address for outgoing mail,
    ''' and the RDO Sender object. The flow trace, for example "abl", shows which step answered.
    ''' </summary>
    Friend ReadOnly Property MySenderAddress(Optional ByVal Redetermine As Boolean = False, Optional ByVal IsOutgoing As Boolean = False) As String
        Get
            Dim flow = "a"
            Try
                LogMethodTrace("MySenderAddress")
                If Redetermine Then m_MySenderAddress = ""
                If m_MySenderAddress <> "" Then Return m_MySenderAddress
                '
                'Uitgaand bericht: andersom bepalen (Outlook meestal slimmer)
                '
                If olOutlookMailItem IsNot Nothing Then
                    Try
                        flow &= "b"
                        ' IsOutgoing overwrites the cached mail status itself, so later MailStatus
                        ' calls return Outgoing too, until Redetermine recomputes it.
                        If IsOutgoing Then m_M2F_MailStatus = M2F_MailStatus.Outgoing
                        ' For outgoing mail the sending account's address is used instead of the
                        ' sender field, because the sender may hold a display name rather than an
                        ' address.
                        If m_M2F_MailStatus = M2F_MailStatus.Outgoing Then
                            'Voor mensen die eigen email-adressen dragen als namen (eigen bedrijf)
                            m_MySenderAddress = olOutlookMailItem.SendUsingAccount.SmtpAddress
                        Else 'IncomingMail (maar ook moeilijk die in een 'mapmodus' te krijgen)
                            m_MySenderAddress = olOutlookMailItem.SenderEmailAddress
                        End If
                        LogValue("m_MySenderAddress (1)", m_MySenderAddress)
                        If Not IsValidEmailFormat(m_MySenderAddress) Then
                            m_MySenderAddress = PossibleExchange(m_MySenderAddress)
                            If Not IsValidEmailFormat(m_MySenderAddress) Then
                                m_MySenderAddress = ""
                            End If
                        End If
                    Catch ex As Exception
                        m_MySenderAddress = ""
                    End Try
                End If
                If m_MySenderAddress = "" Then
                    If m_RDOMail IsNot Nothing Then
                        flow &= "c"
                        m_MySenderAddress = m_RDOMail.SenderEmailAddress
                        LogValue("m_MySenderAddress (2)", m_MySenderAddress)
                        If Not IsValidEmailFormat(m_MySenderAddress) Then
                            m_MySenderAddress = PossibleExchange(m_MySenderAddress)
                            If Not IsValidEmailFormat(m_MySenderAddress) Then
                                m_MySenderAddress = ""
                            End If
                        End If
                        ' The store owner's address is consulted only for outgoing mail, where the
                        ' owner is the sender. For incoming mail it would wrongly name the
                        ' recipient.
                        If m_MySenderAddress = "" Then
                            If m_M2F_MailStatus = M2F_MailStatus.Outgoing Then
                                flow &= "d"
                                Try
                                    If m_RDOMail.Store IsNot Nothing Then
                                        If m_RDOMail.Store.StoreAccount IsNot Nothing Then
                                            If m_RDOMail.Store.StoreAccount.CurrentUser IsNot Nothing Then
                                                flow &= "e"
                                                m_MySenderAddress = m_RDOMail.Store.StoreAccount.CurrentUser.SMTPAddress
                                                LogValue("m_MySenderAddress (3)", m_MySenderAddress)
                                                If Not IsValidEmailFormat(m_MySenderAddress) Then
                                                    m_MySenderAddress = PossibleExchange(m_MySenderAddress)
                                                    If Not IsValidEmailFormat(m_MySenderAddress) Then
                                                        m_MySenderAddress = ""
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    flow &= "1"
                                End Try
                            End If
                        End If
                        If m_MySenderAddress = "" Then
                            flow &= "f"
                            Try
                                If m_RDOMail.Sender IsNot Nothing Then
                                    flow &= "g"
                                    m_MySenderAddress = m_RDOMail.Sender.SMTPAddress
                                    LogValue("m_MySenderAddress (4)", m_MySenderAddress)
                                    If Not IsValidEmailFormat(m_MySenderAddress) Then
                                        m_MySenderAddress = PossibleExchange(m_MySenderAddress)
                                        If Not IsValidEmailFormat(m_MySenderAddress) Then
                                            m_MySenderAddress = ""
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                flow &= "2"
                            End Try
                        End If

                    End If
                End If
                ' A non-empty value here has already passed the format check, so it is returned
                ' and cached.
                If m_MySenderAddress <> "" Then
                    flow &= "l"
                    Return m_MySenderAddress
                End If
                '
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail
                        flow &= "m"
                        If olOutlookMailItem IsNot Nothing Then 'Outlook.MailItem
                            flow &= "n"
                            If m_M2F_MailStatus = M2F_MailStatus.Outgoing Then
                                Try
                                    flow &= "o"
                                    m_MySenderAddress = olOutlookMailItem.SendUsingAccount.SmtpAddress
                                Catch ex As Exception
                                End Try
                            Else 'IncomingMail (maar ook moeilijk die in een 'mapmodus' te krijgen)
                                m_MySenderAddress = olOutlookMailItem.SenderEmailAddress
                            End If
                            LogValue("m_MySenderAddress (6)", m_MySenderAddress)
                            If Not IsValidEmailFormat(m_MySenderAddress) Then
                                m_MySenderAddress = PossibleExchange(m_MySenderAddress)
                                If Not IsValidEmailFormat(m_MySenderAddress) Then
                                    m_MySenderAddress = ""
                                End If
                            End If
                        End If
                    Case ObjectType.OutlookMeeting
                        flow &= "r"
                        If olOutlookMeetingItem IsNot Nothing Then 'Outlook.MeetingItem
                            flow &= "s"
                            m_MySenderAddress = olOutlookMeetingItem.SenderEmailAddress
                        End If
                End Select
                flow &= "t"
                Return m_MySenderAddress
            Catch ex As Exception
                LogError(ex)
                m_MySenderAddress = ""
                Return m_MySenderAddress
            Finally
                LogValue("m_MySenderAddress", m_MySenderAddress)
                LogMethodTrace("MySenderAddress (" & flow & ")", False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' When an RDOMail exists, its value replaces the interop one. The interop value is therefore
    ''' used only when there is no RDOMail; reports and meetings rely on the RDOMail alone.
    ''' </summary>
    Friend ReadOnly Property SentOnBehalfOfName As String
        Get
            Try
                Dim myString As String = ""
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail
                        If olOutlookMailItem IsNot Nothing Then
                            myString = olOutlookMailItem.SentOnBehalfOfName
                        End If
                    Case ObjectType.OutlookReport
                    Case ObjectType.OutlookMeeting
                End Select
                If m_RDOMail IsNot Nothing Then myString = m_RDOMail.SentOnBehalfOfName
                Return myString
            Catch ex As Exception
                LogError(ex, "[M2F_Mail].SentOnBehalfOfName")
                Return ""
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Falls back to the RDOMail for reports, meetings and mail without an interop item. With
    ''' neither object it returns Nothing, which is the enum value 0.
    ''' </summary>
    Friend ReadOnly Property BodyFormat As Microsoft.Office.Interop.Outlook.OlBodyFormat
        Get
            Try
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail
                        If olOutlookMailItem IsNot Nothing Then
                            Return olOutlookMailItem.BodyFormat
                        End If
                    Case ObjectType.OutlookReport
                    Case ObjectType.OutlookMeeting
                End Select
                If m_RDOMail IsNot Nothing Then
                    Return m_RDOMail.BodyFormat
                End If
                Return Nothing
            Catch ex As Exception
                LogError(ex, "[M2F_Mail].BodyFormat")
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Returns the cached recipient list, filling it only when it is empty: first from RDO
    ''' recipients through GetRecipient, then from the interop item. FillProps usually fills the
    ''' list first with every recipient type, so OnlyTo then has no effect. For example, a mail with
    ''' one To and one CC returns both even with OnlyTo True. The meeting fallback also ignores
    ''' OnlyTo. Callers get the live list itself, and an exception returns Nothing.
    ''' </summary>
    Friend Property MyRecipients(Optional ByVal OnlyTo As Boolean = False) As List(Of String)
        Get
            Dim flow = "a"
            Try
                LogMethodTrace("MyRecipients [GET]")
                Dim myString As String = ""

                ' Reports and unknown kinds have no recipient list, so the cache is emptied and
                ' the same now-empty list is returned.
                If Not (m_CurrentObjectType = ObjectType.OutlookEmail Or m_CurrentObjectType = ObjectType.OutlookMeeting) Then
                    flow &= "b"
                    m_MyRecipients.Clear()
                    Return m_MyRecipients
                End If
                If m_MyRecipients Is Nothing Then
                    flow &= "XXX"
                    m_MyRecipients = New List(Of String)
                End If
                If m_MyRecipients.Count = 0 Then 'Even de keuze tussen Mail en Rdm (vooral Rdm eerst?)
                    flow &= "c"
                    If m_RDOMail IsNot Nothing Then
                        flow &= "d"
                        For Each olRep As Redemption.RDORecipient In m_RDOMail.Recipients
                            flow &= "e"
                            If OnlyTo Then
                                flow &= "f"
                                If olRep.Type <> Microsoft.Office.Interop.Outlook.OlMailRecipientType.olTo Then Continue For
                            End If
                            myString = GetRecipient(olRep)
                            flow &= "g"
                            If myString <> "" Then
                                flow &= "h"
                                m_MyRecipients.Add(myString)
                            End If
                        Next
                    End If
                End If
                flow &= "i"
                If m_MyRecipients.Count = 0 Then
                    flow &= "j"
                    Select Case m_CurrentObjectType
                        Case ObjectType.OutlookEmail
                            flow &= "k"
                            If olOutlookMailItem IsNot Nothing Then 'as Microsoft.Office.Interop.Outlook.MailItem
                                flow &= "l"
                                For Each olRep As Microsoft.Office.Interop.Outlook.Recipient In olOutlookMailItem.Recipients
                                    flow &= "m"
                                    If OnlyTo Then
                                        flow &= "n"
                                        If olRep.Type <> Microsoft.Office.Interop.Outlook.OlMailRecipientType.olTo Then Continue For
                                    End If
                                    myString = GetRecipient(olRep)
                                    flow &= "o"
                                    If myString <> "" Then
                                        flow &= "p"
                                        m_MyRecipients.Add(myString)
                                    End If
                                Next
                            End If
                        Case ObjectType.OutlookMeeting
                            If olOutlookMeetingItem IsNot Nothing Then 'as Microsoft.Office.Interop.Outlook.MeetingItem
                                flow &= "q"
                                For Each olRep As Microsoft.Office.Interop.Outlook.Recipient In olOutlookMeetingItem.Recipients
                                    flow &= "r"
                                    myString = GetRecipient(olRep)
                                    If myString <> "" Then
                                        flow &= "s"
                                        m_MyRecipients.Add(myString)
                                    End If
                                Next
                            End If
                    End Select
                End If
                flow &= "u"
                Return m_MyRecipients
            Catch ex As Exception
                LogError(ex)
                Return Nothing
            Finally : LogMethodTrace("MyRecipients [GET] (" & flow & ")", False)
            End Try
        End Get
        Set(value As List(Of String))
            If value Is Nothing Then
                m_MyRecipients = New List(Of String)
            Else
                m_MyRecipients = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Appends without checking format or duplicates, unlike the getter, which only adds addresses
    ''' that pass IsValidEmailFormat.
    ''' </summary>
    Friend Sub AddRecipients(ByVal Recip As String)
        Try
            If m_MyRecipients Is Nothing Then m_MyRecipients = New List(Of String)
            m_MyRecipients.Add(Recip)
        Catch ex As Exception
            LogError(ex, "AddRecipients")
        End Try
    End Sub
    ''' <summary>
    ''' Prefers the address-entry address and falls back to the recipient's own Address. A value
    ''' that fails the format check becomes "", and the getter then skips it.
    ''' </summary>
    Private Function GetRecipient(ByVal Recip As Microsoft.Office.Interop.Outlook.Recipient) As String
        Dim myString As String = ""
        Try
            Try
                myString = Recip.AddressEntry.Address
            Catch ex As Exception
            End Try
            If IsValidEmailFormat(myString) Then Return myString
            Try
                myString = Recip.Address 'deze(?) meestal het foutief zijnde adres
            Catch ex As Exception
            End Try
            If Not IsValidEmailFormat(myString) Then myString = ""
            Return myString
        Catch ex As Exception
            LogError(ex, "Recipient (OL)")
            myString = ""
            Return myString
        Finally
            LogValue("Recipient (OL)", myString)
        End Try
    End Function
    ''' <summary>
    ''' Tries three RDO sources in turn (the address entry's SMTP address, the recipient's SMTP
    ''' address, then its raw Address) and returns the first that passes the format check, otherwise
    ''' "". Exceptions from the individual reads are ignored so the next source is still tried.
    ''' </summary>
    Private Function GetRecipient(ByVal Recip As Redemption.RDORecipient) As String
        Dim myString As String = ""
        Try
            Try
                myString = Recip.AddressEntry.SMTPAddress
            Catch ex As Exception
            End Try
            If IsValidEmailFormat(myString) Then Return myString
            Try
                myString = Recip.SMTPAddress 'deze(?) meestal het foutief zijnde adres
            Catch ex As Exception
            End Try
            If IsValidEmailFormat(myString) Then Return myString
            Try
                myString = Recip.Address
            Catch ex As Exception
            End Try
            If Not IsValidEmailFormat(myString) Then myString = ""
            Return myString
        Catch ex As Exception
            LogError(ex, "Recipient (Rdm)")
            myString = ""
            Return myString
        Finally
            LogValue("Recipient (Rdm)", myString)
        End Try
    End Function
    Friend Property MyDateTime As DateTime
        Get
            Return m_MyDateTime
        End Get
        Set(value As DateTime)
            m_MyDateTime = value
        End Set
    End Property
    ''' <summary>
    ''' Replaces the cached list only. The item's own attachments are not changed by assigning here.
    ''' </summary>
    Friend Property MyAttachments As List(Of M2F_Attachment)
        Get
            Return m_MyAttachments
        End Get
        Set(value As List(Of M2F_Attachment))
            'Hier is het terugschrijven mogelijk!
            '
            'Bron: http://msdn.microsoft.com/en-us/library/microsoft.office.interop.outlook.attachments.item(v=office.11).aspx
            'vraag: is wijzigen van een object ook wijzigen van het 'verbonden' item? (veel even defensief programmeren)
            'Moeten de nieuwe warden teruggeschreven? (De Item-property is nl niet aanpasbaar!! 03-10-2013, werkt dus niet..)
            '
            m_MyAttachments = value
            If m_MyAttachments Is Nothing Then m_MyAttachments = New List(Of M2F_Attachment)
        End Set
    End Property
    ''' <summary>
    ''' For mail it goes through OLItem, which may fetch or cast the interop item on first use, and
    ''' falls back to casting the RDO collection to the interop type. Meetings use OLMeeting without
    ''' a Nothing check, so a missing item raises an exception that is logged and returns Nothing.
    ''' The flow trace, for example "abd", records the branch taken.
    ''' </summary>
    Friend ReadOnly Property Attachments As Microsoft.Office.Interop.Outlook.Attachments
        'Both Mailitem and MeetingItem have Attachments...
        Get
            Dim flow As String = "a"
            Try
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail 'MailItem
                        flow &= "b"
                        If OLItem Is Nothing Then
                            flow &= "c"
                            LogLog("TRYCAST! (Mail object in Attachments)")
                            Return TryCast(m_RDOMail.Attachments, Microsoft.Office.Interop.Outlook.Attachments)
                        Else
                            flow &= "d"
                            Return OLItem.Attachments
                        End If
                    Case ObjectType.OutlookMeeting
                        flow &= "e"
                        Return OLMeeting.Attachments
                    Case ObjectType.OutlookReport
                        flow &= "f"
                        If OLReport Is Nothing Then
                            flow &= "g"
                            LogLog("TRYCAST! (Report object in Attachments)")
                            Return TryCast(m_RDOMail.Attachments, Microsoft.Office.Interop.Outlook.Attachments)
                        Else
                            flow &= "h"
                            Return OLReport.Attachments
                        End If
                    Case Else
                        flow &= "i"
                        Return Nothing
                End Select
            Catch ex As Exception
                LogError(ex, "Attachments (" & flow & ")")
                Return Nothing
            End Try
        End Get
    End Property
    Friend Property SaveMailAtts As Boolean
        Get
            Return m_SaveMailAtts
        End Get
        Set(value As Boolean)
            m_SaveMailAtts = value
        End Set
    End Property
    Friend Property AttMailPath As String
        Get
            Return m_AttMailPath
        End Get
        Set(value As String)
            m_AttMailPath = value
        End Set
    End Property
    Friend Property AttParentPath As String
        Get
            Return m_AttParentPath
        End Get
        Set(value As String)
            m_AttParentPath = value
        End Set
    End Property
    ''' <summary>
    ''' The interop mail item wins when present. With neither object it returns the last value it
    ''' read, initially "". Report and meeting items are only read through the RDOMail.
    ''' </summary>
    Friend ReadOnly Property EntryID As String
        Get
            'Als Saved óók altijd voor rdomail?
            If olOutlookMailItem Is Nothing Then
                If m_RDOMail IsNot Nothing Then
                    m_EntryID = m_RDOMail.EntryID 'Kan RDO sneller zijn dan OL?
                End If
            Else
                m_EntryID = olOutlookMailItem.EntryID
            End If
            Return m_EntryID
        End Get
    End Property
    Friend Property FolderID As String
        Get
            Return m_FolderID
        End Get
        Set(value As String)
            m_FolderID = value
        End Set
    End Property
    Friend Property MailStoreID As String
        Get
            Return m_MailStoreID
        End Get
        Set(value As String)
            m_MailStoreID = value
        End Set
    End Property
    ''' <summary>
    ''' The getter has no Try. For mail or meeting without an interop item it reads the RDOMail, and
    ''' it throws if that is Nothing too. The setter writes the value to the interop item of the
    ''' current kind and also to the RDOMail, logging any failure.
    ''' </summary>
    Friend Property DeleteAfterSubmit As Boolean
        Get
            Select Case m_CurrentObjectType
                Case ObjectType.OutlookEmail
                    If olOutlookMailItem Is Nothing Then
                        m_DeleteAfterSubmit = m_RDOMail.DeleteAfterSubmit
                    Else
                        m_DeleteAfterSubmit = olOutlookMailItem.DeleteAfterSubmit
                    End If
                Case ObjectType.OutlookMeeting
                    If olOutlookMeetingItem Is Nothing Then
                        m_DeleteAfterSubmit = m_RDOMail.DeleteAfterSubmit
                    Else
                        m_DeleteAfterSubmit = olOutlookMeetingItem.DeleteAfterSubmit
                    End If
                Case Else
                    m_DeleteAfterSubmit = False
            End Select
            Return m_DeleteAfterSubmit
        End Get
        Set(value As Boolean)
            Try
                m_DeleteAfterSubmit = value
                '
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail
                        If olOutlookMailItem IsNot Nothing Then olOutlookMailItem.DeleteAfterSubmit = m_DeleteAfterSubmit
                    Case ObjectType.OutlookMeeting
                        If olOutlookMeetingItem IsNot Nothing Then olOutlookMeetingItem.DeleteAfterSubmit = m_DeleteAfterSubmit
                End Select
                If m_RDOMail IsNot Nothing Then
                    m_RDOMail.DeleteAfterSubmit = m_DeleteAfterSubmit
                End If
            Catch ex As Exception
                LogError(ex, "DeleteAfterSubmit")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Returns the interop item's value for mail and meetings, otherwise the RDOMail's. With
    ''' neither object, or after an error, Nothing gives Date.MinValue, which callers have to
    ''' recognise as "no date". ReceivedOn below follows the same pattern.
    ''' </summary>
    Friend ReadOnly Property SentOn As Date
        Get
            Try
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail
                        If olOutlookMailItem IsNot Nothing Then
                            Return olOutlookMailItem.SentOn
                        End If
                        'Nee! di.SubmitTime is fout als een Mail via Datums wordt gestuurd, het
                        'resultaat is dan de tijd van versturen van het addin-programma...
                    Case ObjectType.OutlookMeeting
                        If olOutlookMeetingItem IsNot Nothing Then
                            Return olOutlookMeetingItem.SentOn
                        End If
                End Select
                If m_RDOMail IsNot Nothing Then
                    Return m_RDOMail.SentOn
                End If
                Return Nothing
            Catch ex As Exception
                LogError(ex, "SentOn")
                Return Nothing
            End Try
        End Get
    End Property
    Friend ReadOnly Property ReceivedOn As Date
        Get
            Try
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail
                        If olOutlookMailItem IsNot Nothing Then
                            Return olOutlookMailItem.ReceivedTime
                        End If
                        'Nee! di.SubmitTime is fout als een Mail via Datums wordt gestuurd, het
                        'resultaat is dan de tijd van versturen van het addin-programma...
                    Case ObjectType.OutlookMeeting
                        If olOutlookMeetingItem IsNot Nothing Then
                            Return olOutlookMeetingItem.ReceivedTime
                        End If
                End Select
                If m_RDOMail IsNot Nothing Then
                    Return m_RDOMail.ReceivedTime
                End If
                Return Nothing
            Catch ex As Exception
                LogError(ex, "ReceivedOn")
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Looks for a destination folder in this order: the interop mail or meeting item, then the
    ''' RDOMail, then the default Sent Mail folder from GetMAPIDefaultFolder. Each read failure is
    ''' swallowed so the next source is tried, which means a folder is normally returned even for an
    ''' Unknown kind.
    ''' </summary>
    Friend Property SaveSentMessageFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
        Get
            Dim tmpDefSSMF As Microsoft.Office.Interop.Outlook.MAPIFolder = Nothing
            '
            Try
                If m_CurrentObjectType <> 0 Then
                    If olOutlookMailItem IsNot Nothing Then
                        Try
                            tmpDefSSMF = olOutlookMailItem.SaveSentMessageFolder
                        Catch ex As Exception
                        End Try
                    ElseIf olOutlookMeetingItem IsNot Nothing Then
                        Try
                            tmpDefSSMF = olOutlookMeetingItem.SaveSentMessageFolder
                        Catch ex As Exception
                        End Try
                    End If
                End If
                If tmpDefSSMF Is Nothing AndAlso m_RDOMail IsNot Nothing Then
                    'olFolderMyOutbox? Niet OutBox...
                    Try
                        tmpDefSSMF = m_RDOMail.SaveSentMessageFolder
                    Catch ex As Exception
                    End Try
                End If
                If tmpDefSSMF Is Nothing Then tmpDefSSMF = GetMAPIDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail, "", True)
                '
                Return tmpDefSSMF
            Catch ex As Exception
                LogError(ex, "SaveSentMessageFolder Get")
                Return tmpDefSSMF
            End Try
            '
        End Get
        Set(value As Microsoft.Office.Interop.Outlook.MAPIFolder)
            'Aanpassen SaveSentMessageFolder werkt (olOutlookMailItem.SaveSentMessageFolder is aanpasbaar) met:
            '   RDO    = m_RDOMail.SaveSentMessageFolder = <value>  100%
            '   OL     = olOutlookMailItem.SaveSentMessageFolder = <value> ??% (Dit is aanpasbaar in het Mailitem-object, opslaan lukt niet...)
            '   Gedoe? 
            '   "You have changed the SaveSentMessageFolder property. Do you wish to save your changes?"
            'Dit wordt op alle plaatsen geraadpleegd, zodat van alles geprobeerd wordt.
            Dim cFlow = "a"
            ' Writes to exactly one object: the RDOMail when there is no interop mail item,
            ' otherwise the interop mail item. Errors are swallowed, and upper-case letters in
            ' cFlow mark the step that failed; for example, "abjkmn" is a clean interop write and
            ' "abcdeFgh" means only the "before" log failed. Nothing happens when the kind is
            ' Unknown.
            Try
                If m_CurrentObjectType <> 0 Then
                    cFlow &= "b"
                    If olOutlookMailItem Is Nothing Then
                        cFlow &= "c"
                        If m_RDOMail IsNot Nothing Then
                            cFlow &= "d"
                            Try
                                cFlow &= "e"
                                LogValue("RDOMail.SaveSentMessageFolder (before)", m_RDOMail.SaveSentMessageFolder.FolderPath)
                            Catch ex As Exception
                                cFlow &= "F"
                                LogError(ex, "SaveSentMessageFolder Set RDOMail 1")
                            End Try
                            Try
                                cFlow &= "g"
                                m_RDOMail.SaveSentMessageFolder = value
                                cFlow &= "h"
                                LogValue("RDOMail.SaveSentMessageFolder (after)", m_RDOMail.SaveSentMessageFolder.FolderPath)
                            Catch ex As Exception
                                cFlow &= "I"
                                LogError(ex, "SaveSentMessageFolder Set RDOMail 2")
                            End Try
                        End If
                    Else
                        cFlow &= "j"
                        Try
                            cFlow &= "k"
                            LogValue("OLMailItem.SaveSentMessageFolder (before)", olOutlookMailItem.SaveSentMessageFolder.FolderPath)
                        Catch ex As Exception
                            cFlow &= "L"
                        End Try
                        Try
                            cFlow &= "m"
                            olOutlookMailItem.SaveSentMessageFolder = value
                            cFlow &= "n"
                            LogValue("OLMailItem.SaveSentMessageFolder (after)", olOutlookMailItem.SaveSentMessageFolder.FolderPath)
                        Catch ex As Exception
                            cFlow &= "O"
                        End Try
                    End If
                End If
            Catch ex As Exception
                LogError(ex, "SaveSentMessageFolder Set (" & cFlow & ")")
            End Try
        End Set
    End Property
    Friend Property DefaultSaveSentMessageFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
        Get
            Return m_DefaultSaveSentMessageFolder
        End Get
        Set(value As Microsoft.Office.Interop.Outlook.MAPIFolder)
            ' Logging errors are caught before the assignment, so a folder whose path cannot be
            ' read is still stored.
            Try
                If value Is Nothing Then
                    LogValue("DefaultSaveSentMessageFolder [SET]", "Nothing")
                Else
                    LogValue("DefaultSaveSentMessageFolder [SET]", value.FolderPath)
                End If
            Catch ex As Exception
                LogError(ex, "DefaultSaveSentMessageFolder [SET]")
            End Try
            m_DefaultSaveSentMessageFolder = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the interop item's To text if it exists. With OnlyOLMailItem set, a missing interop
    ''' item gives "" instead of the RDOMail value. MyCC and MyBCC follow the same pattern.
    ''' </summary>
    Friend ReadOnly Property MyTo(Optional ByVal OnlyOLMailItem As Boolean = False) As String
        Get
            'Hier is er joleiderloei van alles (met de CC-om) geprobeerd, maar veelal ook tevergeefs (alleen display-name)
            'Vervelende meuk, er is geen reden 'om het dan maar op te geven'. Het moet een 'EmailAddress' kunnen worden.
            'Het omwisselen van mail met meetingitem bracht geen uitkomst
            'Het gebruiken van EWS is ook geen succes waarschijnlijk (moet schijnbaar wel) 
            'Aug.2013: Gebruik van 'Set-grootboeknaam' ('OutlookShared') maakt ook het toevoegen van opties tegen dit 'modulebezit'
            '         makkelijker(?)
            '         Zo wordt de Altmode toegevoegd....
            Try
                If olOutlookMailItem IsNot Nothing Then
                    Return olOutlookMailItem.To
                Else
                    If OnlyOLMailItem Then Return ""
                End If
                If m_RDOMail IsNot Nothing Then
                    Return m_RDOMail.To
                End If
                Return ""
            Catch ex As Exception
                LogError(ex, "MyTo")
                Return ""
            End Try
        End Get
    End Property
    Friend ReadOnly Property MyCC(Optional ByVal OnlyOLMailItem As Boolean = False) As String
        Get
            'Hier is er joleiderloei van alles (met de CC-om) geprobeerd, maar veelal ook tevergeefs (alleen display-name)
            'Vervelende meuk, er is geen reden 'om het dan maar op te geven'. Het moet een 'EmailAddress' kunnen worden.
            'Het omwisselen van mail met meetingitem bracht geen uitkomst
            'Het gebruiken van EWS is ook geen succes waarschijnlijk (moet schijnbaar wel) 
            'Aug.2013: Gebruik van 'Set-grootboeknaam' ('OutlookShared') maakt ook het toevoegen van opties tegen dit 'modulebezit'
            '         makkelijker(?)
            '         Zo wordt de Altmode toegevoegd....
            Try
                If olOutlookMailItem IsNot Nothing Then
                    Return olOutlookMailItem.CC
                Else
                    If OnlyOLMailItem Then Return ""
                End If
                If m_RDOMail IsNot Nothing Then
                    Return m_RDOMail.CC
                End If
                Return ""
            Catch ex As Exception
                LogError(ex, "MyCC")
                Return ""
            End Try
        End Get
    End Property
    Friend ReadOnly Property MyBCC(Optional ByVal OnlyOLMailItem As Boolean = False) As String
        Get
            'Hier is er joleiderloei van alles (met de CC-om) geprobeerd, maar veelal ook tevergeefs (alleen display-name)
            'Vervelende meuk, er is geen reden 'om het dan maar op te geven'. Het moet een 'EmailAddress' kunnen worden.
            'Het omwisselen van mail met meetingitem bracht geen uitkomst
            'Het gebruiken van EWS is ook geen succes waarschijnlijk (moet schijnbaar wel) 
            'Aug.2013: Gebruik van 'Set-grootboeknaam' ('OutlookShared') maakt ook het toevoegen van opties tegen dit 'modulebezit'
            '         makkelijker(?)
            '         Zo wordt de Altmode toegevoegd....
            Try
                If olOutlookMailItem IsNot Nothing Then
                    Return olOutlookMailItem.BCC
                Else
                    If OnlyOLMailItem Then Return ""
                End If
                If m_RDOMail IsNot Nothing Then
                    Return m_RDOMail.BCC
                End If
                Return ""
            Catch ex As Exception
                LogError(ex, "MyBCC")
                Return ""
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Takes the first non-Nothing object in a fixed order (mail, meeting, report, RDOMail)
    ''' regardless of m_CurrentObjectType. There is no Try, so read errors reach the caller;
    ''' ConversationTopic below works the same way.
    ''' </summary>
    Friend ReadOnly Property ConversationIndex As String
        Get
            If olOutlookMailItem IsNot Nothing Then
                Return olOutlookMailItem.ConversationIndex
            ElseIf olOutlookMeetingItem IsNot Nothing Then
                Return olOutlookMeetingItem.ConversationIndex
            ElseIf olOutlookReportItem IsNot Nothing Then
                Return olOutlookReportItem.ConversationIndex
            ElseIf m_RDOMail IsNot Nothing Then
                Return m_RDOMail.ConversationIndex
            Else
                Return ""
            End If
        End Get
    End Property
    Friend ReadOnly Property ConversationTopic As String
        Get
            If olOutlookMailItem IsNot Nothing Then
                Return olOutlookMailItem.ConversationTopic
            ElseIf olOutlookMeetingItem IsNot Nothing Then
                Return olOutlookMeetingItem.ConversationTopic
            ElseIf olOutlookReportItem IsNot Nothing Then
                Return olOutlookReportItem.ConversationTopic
            ElseIf m_RDOMail IsNot Nothing Then
                Return m_RDOMail.ConversationTopic
            Else
                Return ""
            End If
        End Get
    End Property
    Friend Property NewName As String
        Get
            Return m_NewName
        End Get
        Set(value As String)
            m_NewName = value
        End Set
    End Property
    Friend Property AllowedName As String
        Get
            Return m_AllowedName
        End Get
        Set(value As String)
            m_AllowedName = value
        End Set
    End Property
    Friend Property AttsDiffPath As Boolean
        Get
            Return m_AttsDiffPath
        End Get
        Set(value As Boolean)
            m_AttsDiffPath = value
        End Set
    End Property
    Friend Property AttsDiffSaveMail As Boolean
        Get
            Return m_AttsDiffSaveMail
        End Get
        Set(value As Boolean)
            m_AttsDiffSaveMail = value
        End Set
    End Property
    Friend Property AttsDiffSaveParent As Boolean
        Get
            Return m_AttsDiffSaveParent
        End Get
        Set(value As Boolean)
            m_AttsDiffSaveParent = value
        End Set
    End Property
    Friend Property AttsDiffPathMail As String
        Get
            Return m_AttsDiffPathMail
        End Get
        Set(value As String)
            m_AttsDiffPathMail = value
        End Set
    End Property
    Friend Property AttsDiffPathParent As String
        Get
            Return m_AttsDiffPathParent
        End Get
        Set(value As String)
            m_AttsDiffPathParent = value
        End Set
    End Property
    Friend Property NamesChange As Boolean
        Get
            Return m_NamesChange
        End Get
        Set(value As Boolean)
            m_NamesChange = value
        End Set
    End Property
    Friend Property NameMailChange As Boolean
        Get
            Return m_NameMailChange
        End Get
        Set(value As Boolean)
            m_NameMailChange = value
        End Set
    End Property
    Friend Property NameParentChange As Boolean
        Get
            Return m_NameParentChange
        End Get
        Set(value As Boolean)
            m_NameParentChange = value
        End Set
    End Property
    Friend Property NameMailNew As String
        Get
            Return m_NameMailNew
        End Get
        Set(value As String)
            m_NameMailNew = value
        End Set
    End Property
    Friend Property NameParentNew As String
        Get
            Return m_NameParentNew
        End Get
        Set(value As String)
            m_NameParentNew = value
        End Set
    End Property
    Friend Property RemoveFromOL As Boolean
        Get
            Return m_RemoveFromOL
        End Get
        Set(value As Boolean)
            m_RemoveFromOL = value
        End Set
    End Property
    Friend Property SaveAsMsgMail As Boolean
        Get
            Return m_SaveAsMsgMail
        End Get
        Set(value As Boolean)
            m_SaveAsMsgMail = value
        End Set
    End Property
    Friend Property SaveAsMsgParent As Boolean
        Get
            Return m_SaveAsMsgParent
        End Get
        Set(value As Boolean)
            m_SaveAsMsgParent = value
        End Set
    End Property
    Friend Property PrintMail As Boolean
        Get
            Return m_PrintMail
        End Get
        Set(value As Boolean)
            m_PrintMail = value
        End Set
    End Property
    ''' <summary>
    ''' Reads the status field directly instead of through MailStatus, so it prints only after
    ''' MailStatus or SetMailStatus has set a direction. It prints through the interop mail item
    ''' when available, else through the RDOMail.
    ''' </summary>
    Friend Function PrintOLMail() As Boolean
        'Actie nog even zo ondzaaglijk (hiervoor) in de module...
        Try
            'Veelal komt dit voor bij DataSets
            If m_M2F_MailStatus = M2F_MailStatus.Unknown Then Return False
            If olOutlookMailItem IsNot Nothing Then
                olOutlookMailItem.PrintOut()
                Return True
            ElseIf m_RDOMail IsNot Nothing Then
                m_RDOMail.PrintOut()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            LogError(ex, "PrintOLMail")
            Return False
        End Try
    End Function
    Friend Property IsDemo As Boolean
        Get
            Return m_IsDemo
        End Get
        Set(value As Boolean)
            m_IsDemo = value
        End Set
    End Property
    Friend Property IsEasy As Boolean
        Get
            Return m_IsEasy
        End Get
        Set(value As Boolean)
            m_IsEasy = value
        End Set
    End Property
    Friend Property SaveAttsMail As Boolean
        Get
            Return m_SaveAttsMail
        End Get
        Set(value As Boolean)
            m_SaveAttsMail = value
        End Set
    End Property
    Friend Property SaveAttsParent As Boolean
        Get
            Return m_SaveAttsParent
        End Get
        Set(value As Boolean)
            m_SaveAttsParent = value
        End Set
    End Property
    Friend Property ShowReFw As Boolean
        Get
            Return m_ShowReFw
        End Get
        Set(value As Boolean)
            m_ShowReFw = value
        End Set
    End Property
    Friend Property ShowAtts As Boolean
        Get
            Return m_ShowAtts
        End Get
        Set(value As Boolean)
            m_ShowAtts = value
        End Set
    End Property
    ''' <summary>
    ''' Filled from the item by FillProps. SaveAs writes this value back into the RDO subject before
    ''' saving any item that is not a msg file, so setting it changes the subject of the saved file.
    ''' </summary>
    Friend Property MySubject(Optional ByVal GetCached As Boolean = False) As String
        Get
            Return m_MySubject
        End Get
        Set(value As String)
            m_MySubject = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike MySubject, this reads the live subject each time: from OLItem for mail, otherwise
    ''' from the RDOMail.
    ''' </summary>
    Friend ReadOnly Property OutlookSubject As String
        Get
            Try
                If OLItem IsNot Nothing Then
                    Return OLItem.Subject
                End If
                If m_RDOMail IsNot Nothing Then
                    Return m_RDOMail.Subject
                End If
                Return ""
            Catch ex As Exception
                LogError(ex, "M2F_Mail.OutlookSubject")
                Return ""
            End Try
        End Get
    End Property
    Friend Property SaveAsXml As Boolean
        Get
            Return m_SaveAsXml
        End Get
        Set(value As Boolean)
            m_SaveAsXml = value
        End Set
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' Clears the unread flag on the interop item of the current kind only; the RDOMail is not
    ''' changed. It returns True even when no item was there to change, and False only on an
    ''' exception.
    ''' </summary>
    Public Function IsRead() As Boolean
        Try
            Select Case m_CurrentObjectType
                Case ObjectType.OutlookEmail
                    If olOutlookMailItem IsNot Nothing AndAlso olOutlookMailItem.UnRead Then olOutlookMailItem.UnRead = False 'Triggert al een 'Save'?
                Case ObjectType.OutlookReport
                    If olOutlookReportItem IsNot Nothing AndAlso olOutlookReportItem.UnRead Then olOutlookReportItem.UnRead = False
                Case ObjectType.OutlookMeeting
                    If olOutlookMeetingItem IsNot Nothing AndAlso olOutlookMeetingItem.UnRead Then olOutlookMeetingItem.UnRead = False
            End Select
            Return True
        Catch ex As Exception
            LogError(ex, "IsRead")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes the interop item and then the RDOMail. If the first delete throws, the RDO delete is
    ''' skipped and the error is logged; no exception reaches the caller.
    ''' </summary>
    Public Sub Delete()
        Try
            Select Case m_CurrentObjectType
                Case ObjectType.OutlookEmail
                    If olOutlookMailItem IsNot Nothing Then olOutlookMailItem.Delete()
                Case ObjectType.OutlookReport
                    If olOutlookReportItem IsNot Nothing Then olOutlookReportItem.Delete()
                Case ObjectType.OutlookMeeting
                    If olOutlookMeetingItem IsNot Nothing Then olOutlookMeetingItem.Delete()
            End Select
            If m_RDOMail IsNot Nothing Then m_RDOMail.Delete()
        Catch ex As Exception
            LogError(ex, "Delete")
        End Try
    End Sub
    Friend Sub ErrorReset()
        m_ErrorReset()
    End Sub
    Private Sub m_ErrorReset()
        m_ErrorMsg = ""
    End Sub
    ''' <summary>
    ''' Releases the four COM fields in a fixed order. The cf trace shows how far it got if one of
    ''' them throws.
    ''' </summary>
    Friend Sub KillAllObjects()
        Dim cf = "a"
        Try
            KillObject(olOutlookReportItem, False)
            cf &= "b"
            KillObject(olOutlookMeetingItem, False)
            cf &= "c"
            KillObject(olOutlookMailItem, False)
            cf &= "d"
            KillObject(m_RDOMail, False)
            cf &= "e"
        Catch ex As Exception
            LogError(ex, "M2F_Mail.KillAllObjects, flow=" & cf)
        End Try
    End Sub
    ''' <summary>
    ''' Lazily provides the interop mail item, only for kind OutlookEmail. It fetches by stored IDs
    ''' when available, otherwise casts the RDOMail, and keeps the result in the field. OLReport and
    ''' OLMeeting below follow the same steps but do not check m_CurrentObjectType.
    ''' </summary>
    Friend ReadOnly Property OLItem As Microsoft.Office.Interop.Outlook.MailItem
        Get
            Try
                'Area van CachedMode
                If m_CurrentObjectType <> ObjectType.OutlookEmail Then Return Nothing
                If olOutlookMailItem IsNot Nothing Then Return olOutlookMailItem
                If m_OLMI_EntryID <> "" Then
                    olOutlookMailItem = getMAPI.GetItemFromID(m_OLMI_EntryID, m_OLItem_StoreID)
                Else
                    LogLog("TRYCAST! (Mail object in OLItem)")
                    olOutlookMailItem = TryCast(m_RDOMail, Microsoft.Office.Interop.Outlook.MailItem)
                End If
                Return olOutlookMailItem
            Catch ex As Exception
                LogError(ex, "Property M2F_Mail>OLItem")
                Return Nothing
            End Try
        End Get
    End Property
    Friend ReadOnly Property OLReport As Microsoft.Office.Interop.Outlook.ReportItem
        Get
            Try
                'Area van CachedMode
                If olOutlookReportItem IsNot Nothing Then Return olOutlookReportItem
                If m_OLMI_EntryID <> "" Then
                    olOutlookReportItem = getMAPI.GetItemFromID(m_OLMI_EntryID, m_OLItem_StoreID)
                Else
                    LogLog("TRYCAST! (Report object in OLReport)")
                    olOutlookReportItem = TryCast(m_RDOMail, Microsoft.Office.Interop.Outlook.ReportItem)
                End If
                Return olOutlookReportItem
            Catch ex As Exception
                LogError(ex, "Property M2F_Mail>OLReport")
                Return Nothing
            End Try
        End Get
    End Property
    Friend ReadOnly Property OLMeeting As Microsoft.Office.Interop.Outlook.MeetingItem
        Get
            Try
                'Area van CachedMode
                If olOutlookMeetingItem IsNot Nothing Then Return olOutlookMeetingItem
                If m_OLMI_EntryID <> "" Then
                    olOutlookMeetingItem = getMAPI.GetItemFromID(m_OLMI_EntryID, m_OLItem_StoreID)
                Else
                    LogLog("TRYCAST! (Meeting object in OLMeeting)")
                    olOutlookMeetingItem = TryCast(m_RDOMail, Microsoft.Office.Interop.Outlook.MeetingItem)
                End If
                Return olOutlookMeetingItem
            Catch ex As Exception
                LogError(ex, "Property M2F_Mail>OLMeeting")
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Returns the interop item's folder for the current kind. Otherwise it casts the RDO parent to
    ''' the interop folder type, which gives Nothing whenever that cast does not succeed.
    ''' </summary>
    Friend ReadOnly Property ParentMAPIFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
        Get
            Try
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail
                        If olOutlookMailItem IsNot Nothing Then Return olOutlookMailItem.Parent
                    Case ObjectType.OutlookReport
                        If olOutlookReportItem IsNot Nothing Then Return olOutlookReportItem.Parent
                    Case ObjectType.OutlookMeeting
                        If olOutlookMeetingItem IsNot Nothing Then Return olOutlookMeetingItem.Parent
                End Select
                If m_RDOMail IsNot Nothing Then
                    LogLog("TRYCAST! (RDOMail.Parent object in ParentMAPIFolder)")
                    Return TryCast(m_RDOMail.Parent, Microsoft.Office.Interop.Outlook.MAPIFolder)
                End If
                Return Nothing
            Catch ex As Exception
                LogError(ex, "ParentMAPIFolder [M2F_Mail]")
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Looks up an archive ID for this item with existsID and getID. For unknown kinds or items
    ''' without a stored ID it returns NoID.
    ''' </summary>
    Friend ReadOnly Property SavedArchiveID As Integer
        Get
            If m_CurrentObjectType = ObjectType.Unknown Then Return NoID
            If existsID(Me) Then
                Return getID(Me)
            Else
                Return NoID
            End If
        End Get
    End Property
    ''' <summary>
    ''' Callers compare with NoID instead of a literal, because the value depends on
    ''' PublicValues.LegacyBezig: -2 while it is set, otherwise -1.
    ''' </summary>
    Friend ReadOnly Property NoID As Integer
        Get
            If PublicValues.LegacyBezig Then Return -2 Else Return -1
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Checks the sender's domain against the semicolon-separated list from
    ''' M2FLib.GetBedrijfsExtensie. The domain is what GetFromWhereRev returns for the RDO sender's
    ''' Address and "@". An empty list, a missing RDOMail or any exception gives False.
    ''' </summary>
    Friend Function SenderDomainKnown() As Boolean
        'First idea: keep program inside senders domains this way...
        Try
            LogMethodTrace("SenderDomainKnown")
            Dim SenderAddress As String = If(m_RDOMail.Sender IsNot Nothing, m_RDOMail.Sender.Address, "")
            LogValue("SenderAddress", SenderAddress)
            Dim AddressDomain As String = GetFromWhereRev(SenderAddress, "@", True)
            LogValue("AddressDomain", AddressDomain)
            LogValue("GetBedrijfsExtensie", M2FLib.GetBedrijfsExtensie)

            'zonder msgbox is echter beter. (dus zoeken naar een goed verhaal)
            If M2FLib.GetBedrijfsExtensie = "" Then
                Return False
            Else
                Dim SDomains() As String = Split(M2FLib.GetBedrijfsExtensie, ";")
                LogLog("Na OwnDomains")
                Return InSArray(AddressDomain, SDomains)
            End If
        Catch ex As Exception
            LogError(ex)
            Return False
        Finally : LogMethodTrace("SenderDomainKnown", False)
        End Try
    End Function
    ''' <summary>
    ''' Matches SElement against the array entries, ignoring case, and skips entries that are blank
    ''' after trimming. The match uses the untrimmed entry, so a list "Example.COM;other.org"
    ''' matches "example.com", but " example.com" with a leading space does not. For a zero-based
    ''' array from Split, the loop runs from 0 to UBound, so every entry is checked.
    ''' </summary>
    Private Function InSArray(ByRef SElement As String, ByRef SArray() As String) As Boolean
        'SArray is een string-array
        'SElement is een te testen string, die in
        '   SArray staat (dus wordt gesearched, Trim gebruikt!)  (JA)  True
        '   SArray staat (geen Trim gebruikt)               (Nee) False
        Try
            Dim i As Int16
            Dim Output As Boolean
            Output = False
            For i = LBound(SArray) To UBound(SArray) - LBound(SArray)
                If Not Trim(SArray(i)) Like "" Then
                    If StrComp(SArray(i), SElement, CompareMethod.Text) = 0 Then Output = True
                End If
                If Output Then Exit For
            Next
            Return Output
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The three reference parts that Reference returns; EmptyReference sets all of them to "".
    ''' </summary>
    Friend Structure TypPostBoekInfo
        Dim Referentie As String
        Dim AchterRef As String
        Dim VoorloopRef As String
    End Structure
    ''' <summary>
    ''' Returns the item's reference, creating one when needed. It returns empty when the kind is
    ''' Unknown, when the database is off, or when a flexible central database is active but
    ''' m_CentralDB is empty. An existing reference is returned as-is, unless it is empty or
    ''' MakeNewRef is set; in that case it is deleted and re-added with NewRefString. The cf trace,
    ''' for example "abcdf" for a plain read, shows the path.
    ''' </summary>
    Friend ReadOnly Property Reference(Optional MakeNewRef As Boolean = False, Optional NewRefString As String = "") As TypPostBoekInfo
        Get
            Dim cf = "a"
            Try
                If m_CurrentObjectType = ObjectType.Unknown Then Return EmptyReference()
                cf &= "b"
                If Not LanReg.REG.UseDB Then Return EmptyReference()
                cf &= "c"
                If PublicValues.pFlexCentralDB AndAlso m_CentralDB = "" Then Return EmptyReference() 'Veroorzaakte probleem met multi-select uitvoeren...
                cf &= "d"
                'Nodig (i.pl.v. niets?) => nee juist hier hier niets meer toevoegen aan de mail, screws up things
                'saving a mail is impossible when the mail is const??
                'Actually: if not saved, outlook doesn't know if UserProperties is changed, then AddUserProperty won't do...
                'How is it done without Redemption?
                If existsReference(Me) Then
                    LogValue("existsReference", "True")
                    If IsEmptyReference(Me) Or MakeNewRef Then
                        cf &= "e"
                        DeleteReference(Me)
                        LogLog("Delete Ref en Add Ref")
                        Return addReference(Me, NewRefString)
                    Else
                        cf &= "f"
                        LogLog("Get Ref")
                        Return getReference(Me)
                    End If
                Else
                    LogValue("existsReference", "False")
                    LogLog("Add Ref")
                    Return addReference(Me, NewRefString)
                End If
            Catch ex As Exception
                LogError(ex, "Reference (" & cf & ")")
                Return EmptyReference()
            End Try
        End Get
    End Property
    Private Function EmptyReference() As TypPostBoekInfo
        Dim Output As New TypPostBoekInfo
        Output.AchterRef = ""
        Output.Referentie = ""
        Output.VoorloopRef = ""
        Return Output
    End Function
    ''' <summary>
    ''' Returns NoID for unknown kinds and for msg files. With Force it always adds a new ID, even
    ''' if one exists. Otherwise it returns the existing ID or adds one, so repeated calls without
    ''' Force give the same number.
    ''' </summary>
    Friend Function MakeArchiveID(Optional ByRef Force As Boolean = False) As Integer
        Try
            If m_CurrentObjectType = ObjectType.Unknown Then Return NoID
            If m_IsMsgFile Then Return NoID
            If Force Then
                'Notitie voor gebruik in extra module voor reparatie van ID's 
                'Dit zal met Outlook sowieso niet werken... (cachedmode)
                Return addID(Me, -1)
            Else
                If existsID(Me) Then
                    Return getID(Me)
                Else
                    Return addID(Me, -1)
                End If
            End If
        Catch ex As Exception
            LogError(ex, "MakeArchiveID [M2F_Mail]")
            Return NoID
        End Try
    End Function
    ''' <summary>
    ''' Moves the item and returns the moved object, or Nothing. With an RDO destination and an
    ''' RDOMail it moves through Redemption straight away. Otherwise the interop item of the current
    ''' kind is moved. A failed mail move falls through to the RDO move, while a failed report or
    ''' meeting move ends in the catch with Nothing. The flow string, for example "abcd2g1", records
    ''' the route.
    ''' </summary>
    Friend Function Move(ByRef DestFldr As Microsoft.Office.Interop.Outlook.MAPIFolder, Optional ByRef RDODestFldr As Redemption.RDOFolder = Nothing) As Object
        Dim flow As String = "a"
        Try
            LogMethodTrace("Move")
            flow &= "b"
            If m_RDOMail IsNot Nothing AndAlso RDODestFldr IsNot Nothing Then
                flow &= "g"
                Return m_RDOMail.Move(RDODestFldr)
            End If
            Select Case m_CurrentObjectType
                Case ObjectType.OutlookEmail
                    flow &= "c"
                    If olOutlookMailItem IsNot Nothing Then
                        flow &= "d"
                        Try
                            Dim MovedItem As Object = olOutlookMailItem.Move(DestFldr)
                            flow &= "1"
                            Return MovedItem
                        Catch ex As Exception
                            flow &= "2"
                        End Try
                    Else
                    End If
                Case ObjectType.OutlookReport
                    flow &= "e"
                    If olOutlookReportItem IsNot Nothing Then
                        Return olOutlookReportItem.Move(DestFldr)
                    Else
                    End If
                Case ObjectType.OutlookMeeting
                    flow &= "f"
                    If olOutlookMeetingItem IsNot Nothing Then
                        Return olOutlookMeetingItem.Move(DestFldr)
                    Else
                    End If
            End Select
            If m_RDOMail IsNot Nothing Then
                flow &= "g"
                If RDODestFldr Is Nothing Then
                    flow &= "1"
                    LogLog("TRYCAST! (DestFlr object in Move)")
                    ' When no RDO folder is given, the Outlook MAPIFolder is converted to an
                    ' RDOFolder through the RDO session.
                    Return m_RDOMail.Move(RDO_S.GetRDOObjectFromOutlookObject(DestFldr))
                Else
                    flow &= "2"
                    Return m_RDOMail.Move(RDODestFldr)
                End If
            Else
                flow &= "h"
                Return Nothing
            End If
        Catch ex As Exception
            LogError(ex)
            Return Nothing
        Finally : LogMethodTrace("Move (" & flow & ")", False)
        End Try
    End Function
    ''' <summary>
    ''' Writes the item to disk through the RDOMail. On the first call it loads the save format,
    ''' defaulting to Unicode MSG. It cleans the name (FullName is ByRef, so the caller sees the
    ''' cleaned name) and removes any existing file, clearing the read-only flag first. If the file
    ''' still exists it logs an error and saves nothing. An Unknown kind or a missing RDOMail also
    ''' saves nothing.
    ''' </summary>
    Friend Sub SaveAs(ByRef FullName As String)
        Dim cz = "a"
        Try
            LogMethodTrace("SaveAs")
            If m_CurrentObjectType = ObjectType.Unknown Then
                cz &= "b"
                LogLog("m_CurrentObjectType Unknown! ([err]?)")
            Else
                If m_SaveAsType = -1 Then
                    cz &= "c"
                    Dim LoadIt = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.[MailToFile_SETTINGS], "SaveAsType", "")
                    If LoadIt <> "" Then
                        cz &= "d"
                        ' A setting that is not numeric makes CInt throw. The catch logs it,
                        ' nothing is saved, and the format stays -1, so the next call reads the
                        ' setting again.
                        m_SaveAsType = CInt(LoadIt)
                    End If
                    If m_SaveAsType = -1 Then
                        cz &= "e"
                        m_SaveAsType = Redemption.rdoSaveAsType.olMSGUnicode 'Hopefully...
                    End If
                    LogLog("SaveAsType = " & m_SaveAsType.ToString & " (" & CInt(m_SaveAsType) * 1 & ")")
                End If
                '
                FullName = PublicValues.ApplyAllowedChars(FullName)
                cz &= "f"
                If System.IO.File.Exists(FullName) Then
                    cz &= "g"
                    Dim IsRO = FileSystemManipulation.isReadOnlyFSO(FullName)
                    LogValue("isReadOnlyFSO (1)", IsRO.ToString)
                    If IsRO Then
                        cz &= "h"
                        LogLog("ReadOnly attribute verwijderen...")
                        If Not FileSystemManipulation.ClearReadOnlyFSO(FullName) Then
                            cz &= "i"
                            LogLog("Niet gelukt met 'ClearReadOnlyFSO'")
                            If Not FileSystemManipulation.ClearReadOnly(FullName) Then
                                cz &= "j"
                                LogLog("Niet gelukt met 'ClearReadOnly'")
                            End If
                        End If
                        'Deze namen verraden niet welke van de twee functies een fout heeft teruggegeven...
                        IsRO = FileSystemManipulation.isReadOnlyFSO(FullName)
                        cz &= "k"
                        LogValue("isReadOnlyFSO (2)", IsRO.ToString)
                    End If
                    If Not IsRO Then
                        cz &= "l"
                        Microsoft.VisualBasic.Kill(FullName)
                        cz &= "m"
                    End If
                End If
                cz &= "n"
                ' Second delete attempt, reached when the first was skipped because the read-only
                ' flag could not be cleared. If Kill throws here, the catch logs it and no save
                ' happens.
                If System.IO.File.Exists(FullName) Then
                    cz &= "o"
                    Microsoft.VisualBasic.Kill(FullName)
                    cz &= "p"
                End If
                If System.IO.File.Exists(FullName) Then
                    cz &= "q"
                    LogError("File not removed (" & FullName & ")", ErrNr:=-8383)
                Else
                    If m_RDOMail IsNot Nothing Then
                        cz &= "r"
                        SaveProcedures.RenameVariableToM2F(FullName)
                        cz &= "s"
                        ' The subject of a live item is replaced with m_MySubject before saving;
                        ' msg files keep the subject they were read with.
                        If Not m_IsMsgFile Then m_RDOMail.Subject = m_MySubject
                        m_RDOMail.SaveAs(FullName, m_SaveAsType)
                        cz &= "t"
                    Else
                        cz &= "u"
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex)
        Finally : LogMethodTrace("SaveAs (" & cz & ")", False)
        End Try
    End Sub
    ''' <summary>
    ''' Only interop items are checked, so an item held only as an RDOMail, such as a msg file,
    ''' always reports False.
    ''' </summary>
    Friend ReadOnly Property Saved As Boolean
        Get
            Try
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail
                        If olOutlookMailItem IsNot Nothing Then Return olOutlookMailItem.Saved
                    Case ObjectType.OutlookReport
                        If olOutlookReportItem IsNot Nothing Then Return olOutlookReportItem.Saved
                    Case ObjectType.OutlookMeeting
                        If olOutlookMeetingItem IsNot Nothing Then Return olOutlookMeetingItem.Saved
                End Select
                Return False
            Catch ex As Exception
                LogError(ex, "Saved [M2F_Mail]")
                Return False
            End Try
        End Get
    End Property
    Friend WriteOnly Property OriginalBody As String
        Set(value As String)
            m_OriginalBody = value
        End Set
    End Property
    Friend WriteOnly Property LatestBody As String
        Set(value As String)
            m_LatestBody = value
        End Set
    End Property
    ''' <summary>
    ''' When an RDOMail exists its HTML replaces the interop value, so the interop body is returned
    ''' only without an RDOMail. The setter writes the new HTML to both objects.
    ''' </summary>
    Friend Property HTMLBody As String
        Get
            Try
                m_HTMLBody = ""
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail
                        If olOutlookMailItem IsNot Nothing Then
                            m_HTMLBody = olOutlookMailItem.HTMLBody
                        End If
                    Case ObjectType.OutlookReport
                    Case ObjectType.OutlookMeeting
                End Select
                If m_RDOMail IsNot Nothing Then
                    m_HTMLBody = m_RDOMail.HTMLBody
                End If
                Return m_HTMLBody
            Catch ex As Exception
                LogError(ex, "HTMLBody [GET]")
                Return ""
            End Try
        End Get
        Set(value As String)
            Try
                m_HTMLBody = value
                If m_CurrentObjectType = ObjectType.OutlookEmail AndAlso olOutlookMailItem IsNot Nothing Then
                    olOutlookMailItem.HTMLBody = m_HTMLBody
                End If
                If m_RDOMail IsNot Nothing Then m_RDOMail.HTMLBody = m_HTMLBody
            Catch ex As Exception
                LogError(ex, "HTMLBody [SET]")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Reads the interop body of the current kind, then replaces it with the RDO body whenever that
    ''' is not Nothing. The RDO text therefore wins even when the two differ.
    ''' </summary>
    Friend ReadOnly Property Body As String
        Get
            Try
                m_Body = ""
                Select Case m_CurrentObjectType
                    Case ObjectType.OutlookEmail
                        If olOutlookMailItem IsNot Nothing Then
                            m_Body = olOutlookMailItem.Body
                        End If
                    Case ObjectType.OutlookReport
                        If olOutlookReportItem IsNot Nothing Then
                            m_Body = olOutlookReportItem.Body
                        End If
                    Case ObjectType.OutlookMeeting
                        If olOutlookMeetingItem IsNot Nothing Then
                            m_Body = olOutlookMeetingItem.Body
                        End If
                End Select
                If m_RDOMail IsNot Nothing Then
                    If m_RDOMail.Body IsNot Nothing Then
                        If m_Body <> m_RDOMail.Body Then m_Body = m_RDOMail.Body
                    End If
                End If
                Return m_Body

            Catch ex As Exception
                LogError(ex, "Body [GET]")
                m_Body = ""
                Return m_Body
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Decided only from the interop mail item's sending account through IsExchangeAccount. A
    ''' missing item or any exception gives False.
    ''' </summary>
    Friend ReadOnly Property IsExchange As Boolean
        Get
            'Actueel: vbNullString of "" als OnlineMode
            If olOutlookMailItem IsNot Nothing Then
                Try
                    If IsExchangeAccount(olOutlookMailItem.SendUsingAccount.SmtpAddress) Then Return True
                Catch ex As Exception
                End Try
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' With DontSaveMail it only logs the reason and returns True. Otherwise it saves the interop
    ''' item of the current kind when that item is unsaved or ForceSave is set. Mail goes through
    ''' EMailSave and returns its result; reports and meetings go through their helpers. All other
    ''' cases, including items held only as an RDOMail, return True without saving anything.
    ''' </summary>
    Friend Function Save(Optional ByVal DontSaveMail As Boolean = False, Optional ByVal ForceSave As Boolean = False) As Boolean
        Try
            If DontSaveMail Then
                If m_AccountType = AccountType.ExchangeNoncached Then
                    LogLog(">>Exchange > [IsEXMail or IsMsgFile, not saved!]")
                ElseIf m_IsMsgFile Then
                    LogLog("[IsMsgFile, not saved!]")
                Else
                    LogLog("[not saved!]")
                End If
                Return True
            End If
            Select Case m_CurrentObjectType
                Case ObjectType.OutlookEmail
                    'O.k.?: TEST nog even! (Probleem met savedopstarten) Uitgezet, Dit verklaard misschien één van de
                    'uitgevallen "Transport Wrapper"- bufferproblemen?!
                    If olOutlookMailItem IsNot Nothing AndAlso (Not olOutlookMailItem.Saved Or ForceSave) Then
                        Return EMailSave(Me, ForceSave)
                    End If
                Case ObjectType.OutlookReport
                    If olOutlookReportItem IsNot Nothing AndAlso (Not olOutlookReportItem.Saved Or ForceSave) Then SaveReportItem(olOutlookReportItem, "x")
                Case ObjectType.OutlookMeeting
                    If olOutlookMeetingItem IsNot Nothing AndAlso (Not olOutlookMeetingItem.Saved Or ForceSave) Then SaveMeetingItem(olOutlookMeetingItem, "x")
            End Select
            Return True
        Catch ex As Exception
            LogError(ex, "SaveMail [M2F_Mail]")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Copies the core data out of the RDOMail: the IDs used for later lookups, a sender address,
    ''' recipients, the received time and the subject. The sender falls back from SenderEmailAddress
    ''' to the Sender object and then to the account's current user, and each candidate must pass
    ''' the format check. Recipients are appended without clearing, so a second call on the same
    ''' instance adds them again. The flow trace marks each step.
    ''' </summary>
    Private Sub FillProps()
        'Initialize main properties (not by closing a running object)
        Dim flow = "a"
        Try
            If m_RDOMail Is Nothing Then Exit Sub 'Parent is valid, which factually means that there must be some Store
            With m_RDOMail
                Try
                    'Waarom weer al deze lolleritis hier?
                    'Duidelijk die ene was te snel... Vreemd maar waar
                    m_OLMI_EntryID = .EntryID
                    If .Store IsNot Nothing Then
                        m_OLItem_StoreID = .Store.EntryID
                    End If
                Catch ex As Exception

                End Try
                Try
                    flow &= "b"
                    m_MySender = .SenderEmailAddress
                    If Not IsValidEmailFormat(m_MySender) Then m_MySender = ""
                    flow &= "x"
                Catch ex As Exception
                    flow &= "X"
                End Try
                If m_MySender = "" Then
                    Try
                        flow &= "c"
                        m_MySender = m_RDOMail.Sender.SMTPAddress
                        If Not IsValidEmailFormat(m_MySender) Then m_MySender = ""
                        flow &= "d"
                    Catch ex As Exception
                        flow &= "E"
                    End Try
                End If
                If m_MySender = "" Then
                    Try
                        flow &= "c"
                        m_MySender = m_RDOMail.Account.CurrentUser.SMTPAddress
                        If Not IsValidEmailFormat(m_MySender) Then m_MySender = ""
                        flow &= "d"
                    Catch ex As Exception
                        flow &= "E"
                    End Try
                End If
                ' Each recipient contributes its SMTPAddress whenever that is not Nothing, even if
                ' it is "". The address entry's address and then the raw Address are used only
                ' when the earlier values are Nothing, and none of these is format-checked.
                For Each olRep As Redemption.RDORecipient In .Recipients
                    flow &= "f"
                    If olRep.SMTPAddress IsNot Nothing Then
                        flow &= "1"
                        m_MyRecipients.Add(olRep.SMTPAddress)
                    ElseIf olRep.AddressEntry IsNot Nothing Then
                        flow &= "3"
                        m_MyRecipients.Add(olRep.AddressEntry.SMTPAddress)
                    Else
                        flow &= "2"
                        If olRep.Address IsNot Nothing Then
                            flow &= "3"
                            m_MyRecipients.Add(olRep.Address)
                        End If
                    End If
                Next
                flow &= "g"
                ' The date always comes from ReceivedTime, also for sent items; SentOn and
                ' ReceivedOn read the live values instead.
                m_MyDateTime = .ReceivedTime
                flow &= "j"
                If .Subject IsNot Nothing Then m_MySubject = .Subject
                flow &= "k"
            End With
        Catch ex As Exception
            LogError(ex, "FillProps (" & "Flow=" & flow & ")")
        End Try
    End Sub
    ''' <summary>
    ''' Appends attachments to MyAttachments. With AttSpecial it takes every attachment by 1-based
    ''' index, hidden ones included. Otherwise it skips hidden ones, and because And binds tighter
    ''' than Or, the test keeps by-value attachments plus embedded items whose file name ends in
    ''' ".msg".
    ''' </summary>
    Friend Sub FillAttachments(Optional ByVal AttSpecial As Boolean = False)
        Dim RAtt As M2F_Attachment
        Try
            If m_RDOMail Is Nothing Then Exit Sub
            With m_RDOMail
                RAtt = Nothing
                If AttSpecial Then
                    For cc As Int32 = 1 To .Attachments.Count
                        RAtt = New M2F_Attachment(.Attachments(cc).FileName, .Attachments(cc).DisplayName)
                        RAtt.AttObject = .Attachments.Item(cc)
                        m_MyAttachments.Add(RAtt)
                        RAtt = Nothing
                    Next
                Else
                    For Each msgAtt As Redemption.RDOAttachment In .Attachments
                        If Not msgAtt.Hidden Then
                            If msgAtt.Type = Redemption.rdoAttachmentType.olByValue Or msgAtt.Type = Redemption.rdoAttachmentType.olEmbeddedItem And msgAtt.FileName.ToLower.EndsWith(".msg") Then
                                RAtt = New M2F_Attachment(msgAtt.FileName, msgAtt.DisplayName)
                                RAtt.AttObject = msgAtt
                                m_MyAttachments.Add(RAtt)
                                RAtt = Nothing
                            End If
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            LogError(ex, "FillAttachments")
        End Try
    End Sub
    'Problematiek omtrent de conversation index en topic
    Friend Property OriginalConversationIndex As String
        Get
            Return m_OriginalConversationIndex
        End Get
        Set(value As String)
            m_OriginalConversationIndex = value
        End Set
    End Property
    Friend Property OriginalConversationTopic As String
        Get
            Return m_OriginalConversationTopic
        End Get
        Set(value As String)
            m_OriginalConversationTopic = value
        End Set
    End Property
    '
    Friend Function SameBody() As Boolean
        Try
            Dim origstr = m_OriginalBody
            Dim laststr = m_LatestBody
            If origstr = laststr Then Return True
            If origstr.EndsWith(vbCrLf) Or origstr.EndsWith(vbCr) Then
                origstr = origstr.Substring(0, origstr.Length - 1)
                origstr = origstr.Replace(vbCrLf & vbCrLf, vbCrLf)
                If origstr.EndsWith(vbCr) Then origstr = origstr.Substring(0, origstr.Length - 1)
            End If
            If laststr.EndsWith(vbCrLf) Or laststr.EndsWith(vbCr) Then
                laststr = laststr.Substring(0, laststr.Length - 1)
                laststr = laststr.Replace(vbCrLf & vbCrLf, vbCrLf)
                If laststr.EndsWith(vbCr) Then laststr = laststr.Substring(0, laststr.Length - 1)
            End If
            Return origstr = laststr
        Catch ex As Exception
            LogError(ex, "SameBody")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Empty or very short inputs are returned unchanged. An address starting with "/o", in any
    ''' case, is compared with the Exchange name of each account in AllAccounts, and the first
    ''' match's SMTP address is returned. Anything else, including an unmatched "/o" name, comes
    ''' back unchanged.
    ''' </summary>
    Private Function PossibleExchange(AddressIn As String) As String
        'Moet ook voor MySenderAddress worden gebruikt
        Try
            If AddressIn = "" Then Return AddressIn
            If AddressIn.Length < 4 Then Return AddressIn
            If AddressIn.ToLower.StartsWith("/o") Then
                For cf As Int32 = 0 To AllAccounts.Count - 1
                    If AllAccounts(cf).IsExchange Then
                        If AllAccounts(cf).ExchangeName.ToLower = AddressIn.ToLower Then
                            Return AllAccounts(cf).SMTPAddress
                        End If
                    End If
                Next
            End If
            Return AddressIn
        Catch ex As Exception
            LogError(ex, "PossibleExchange")
            Return AddressIn
        End Try
    End Function
    '
#Region "IDisposable Support"
    Private disposedValue As Boolean
    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                'Actions in method
                If m_RDOMail IsNot Nothing Then
                    Try
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_RDOMail)
                    Catch ex As Exception
                    Finally
                        m_RDOMail = Nothing
                    End Try
                End If
                If olOutlookMailItem IsNot Nothing Then
                    Try
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(olOutlookMailItem)
                    Catch ex As Exception
                    Finally
                        olOutlookMailItem = Nothing
                    End Try
                End If
                If olOutlookReportItem IsNot Nothing Then
                    Try
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(olOutlookReportItem)
                    Catch ex As Exception
                    Finally
                        olOutlookReportItem = Nothing
                    End Try
                End If
                If olOutlookMeetingItem IsNot Nothing Then
                    Try
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(olOutlookMeetingItem)
                    Catch ex As Exception
                    Finally
                        olOutlookMeetingItem = Nothing
                    End Try
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Verander deze code niet. Plaats opruimcode in Dispose(disposing As Boolean) hierboven.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    ''' <summary>
    ''' Splits the named item property, for example the To line, on semicolons, trims each name and
    ''' resolves it through the interop recipients. For instance, "A; B" resolves "A" and "B". It
    ''' requires the interop mail item; without it the exception is only logged.
    ''' </summary>
    Private Sub CheckNames(ByVal cName As String)
        'Hulpfunctie om recipients bij versturen van een Outlook-mail/MeetingItem op te lossen
        Try
            Dim strName As String = olOutlookMailItem.ItemProperties.Item(cName).Value
            If strName <> "" Then
                LogValue(cName & " recipient", strName)
                LogLog("Resolve before")
                Dim astrNames() As String = strName.Split(";")
                For Each sName As String In astrNames
                    sName = sName.Trim
                    olOutlookMailItem.Recipients.Item(sName).Resolve()
                Next
                LogLog("Resolve after")
            End If
        Catch ex As Exception
            LogError(ex, "Resolving " & cName & " recipient")
        End Try
    End Sub

#Region "ICloneable Support"

    ''' <summary>
    ''' Shallow copy: value fields and structures are copied, but the recipient and attachment lists
    ''' and all COM references are shared with the original.
    ''' </summary>
    Friend Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

#End Region

End Class
