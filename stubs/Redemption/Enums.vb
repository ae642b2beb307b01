' Stand-in for Redemption's constants (Redemption namespace).

Public Enum rdoDefaultFolders
    ''' <summary>
    ''' Only these five folders are declared here; Redemption's rdoDefaultFolders has more, such as
    ''' the calendar and contacts folders.
    ''' </summary>
    olFolderDeletedItems = 3
    olFolderOutbox = 4
    olFolderSentMail = 5
    olFolderInbox = 6
    olFolderDrafts = 16
End Enum

Public Enum rdoSaveAsType
    olTXT = 0
    olRTF = 1
    olMSG = 3
    olHTML = 5
    olMSGUnicode = 9
End Enum

Public Enum rdoBodyFormat
    olFormatUnspecified = 0
    olFormatPlain = 1
    olFormatHTML = 2
    olFormatRichText = 3
End Enum

Public Enum rdoRecipientType
    olOriginator = 0
    olTo = 1
    olCC = 2
    olBCC = 3
End Enum

Public Enum rdoAttachmentType
    olByValue = 1
    olByReference = 4
    olEmbeddedItem = 5
    olOLE = 6
End Enum

Public Enum rdoAccountType
    atMAPI = 0
    atPOP3 = 1
    atIMAP = 2
    atHTTP = 3
    atExchange = 4
    atLDAP = 5
    atPST = 6
    atEAS = 7
    atOther = 8
End Enum

Public Enum rdoAccountCategory
    acStore = 1
    acMail = 2
    acAddressBook = 3
End Enum

Public Enum TxStoreKind
    skUnknown = 0
    skPstAnsi = 1
    skPstUnicode = 2
    skPrimaryExchangeMailbox = 3
    skDelegateExchangeMailbox = 4
    skPublicFolders = 5
    skIMAP4 = 6
    skHotmail = 7
    skEAS = 8
End Enum

' MAPI property tags.
Public Enum MAPITags
    PR_ATTACH_METHOD = &H37050003
    PR_ATTACH_CONTENT_ID = &H3712001F
End Enum

Public Enum RestrictionKind
    RES_AND = 0
    RES_OR = 1
    RES_NOT = 2
    RES_CONTENT = 3
    RES_PROPERTY = 4
End Enum

Public Enum ContentFuzzyLevel
    FL_FULLSTRING = 0
    FL_SUBSTRING = 1
    FL_PREFIX = 2
    FL_IGNORECASE = &H10000
End Enum
