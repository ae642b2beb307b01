Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("FileOpenXL.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to About.
        '''</summary>
        Friend ReadOnly Property About() As String
            Get
                Return ResourceManager.GetString("About", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to {0} with:.
        '''</summary>
        Friend ReadOnly Property ActionWith() As String
            Get
                Return ResourceManager.GetString("ActionWith", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to You have to change your permissions to overwrite this file.
        '''</summary>
        Friend ReadOnly Property AdequatePermissions() As String
            Get
                Return ResourceManager.GetString("AdequatePermissions", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Already exists.
        '''</summary>
        Friend ReadOnly Property AlreadyExists() As String
            Get
                Return ResourceManager.GetString("AlreadyExists", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Searching is stil going on. Please wait until it&apos;s ready..
        '''</summary>
        Friend ReadOnly Property AlreadySearching() As String
            Get
                Return ResourceManager.GetString("AlreadySearching", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Attachments.
        '''</summary>
        Friend ReadOnly Property Attachments() As String
            Get
                Return ResourceManager.GetString("Attachments", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to is being exported. Please wait for completion..
        '''</summary>
        Friend ReadOnly Property BusyExporting() As String
            Get
                Return ResourceManager.GetString("BusyExporting", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Friend ReadOnly Property CancelNoMsg() As String
            Get
                Return ResourceManager.GetString("CancelNoMsg", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot read in data..
        '''</summary>
        Friend ReadOnly Property CannotRead() As String
            Get
                Return ResourceManager.GetString("CannotRead", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Refresh - Overview of Outlook Emails.
        '''</summary>
        Friend ReadOnly Property CaptionRefresh() As String
            Get
                Return ResourceManager.GetString("CaptionRefresh", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Close and Reopen.
        '''</summary>
        Friend ReadOnly Property CloseReopen() As String
            Get
                Return ResourceManager.GetString("CloseReopen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Attachments.
        '''</summary>
        Friend ReadOnly Property ColAttachments() As String
            Get
                Return ResourceManager.GetString("ColAttachments", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to By.
        '''</summary>
        Friend ReadOnly Property ColBy() As String
            Get
                Return ResourceManager.GetString("ColBy", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Date/Time.
        '''</summary>
        Friend ReadOnly Property ColDate() As String
            Get
                Return ResourceManager.GetString("ColDate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to DB Ref.
        '''</summary>
        Friend ReadOnly Property ColDBRef() As String
            Get
                Return ResourceManager.GetString("ColDBRef", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to From/To.
        '''</summary>
        Friend ReadOnly Property ColFromTo() As String
            Get
                Return ResourceManager.GetString("ColFromTo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to In.
        '''</summary>
        Friend ReadOnly Property ColIn() As String
            Get
                Return ResourceManager.GetString("ColIn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to In/Out.
        '''</summary>
        Friend ReadOnly Property ColInOut() As String
            Get
                Return ResourceManager.GetString("ColInOut", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Out.
        '''</summary>
        Friend ReadOnly Property ColOut() As String
            Get
                Return ResourceManager.GetString("ColOut", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Subject.
        '''</summary>
        Friend ReadOnly Property ColSubject() As String
            Get
                Return ResourceManager.GetString("ColSubject", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Yes.
        '''</summary>
        Friend ReadOnly Property ColYes() As String
            Get
                Return ResourceManager.GetString("ColYes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Company.
        '''</summary>
        Friend ReadOnly Property Company() As String
            Get
                Return ResourceManager.GetString("Company", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Connection to Outlook failed..
        '''</summary>
        Friend ReadOnly Property ConnectionError() As String
            Get
                Return ResourceManager.GetString("ConnectionError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property copy_to_clipboard_icon_8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("copy_to_clipboard_icon_8", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Correcting folderpath.
        '''</summary>
        Friend ReadOnly Property CorrectingFolder() As String
            Get
                Return ResourceManager.GetString("CorrectingFolder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Country.
        '''</summary>
        Friend ReadOnly Property Country() As String
            Get
                Return ResourceManager.GetString("Country", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to You have selected .
        '''</summary>
        Friend ReadOnly Property DeleteFiles1() As String
            Get
                Return ResourceManager.GetString("DeleteFiles1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to  file(s). Are you sure that you want to send these to the &apos;Recycle Bin&apos;.
        '''</summary>
        Friend ReadOnly Property DeleteFiles2() As String
            Get
                Return ResourceManager.GetString("DeleteFiles2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Deleting.
        '''</summary>
        Friend ReadOnly Property Deleting() As String
            Get
                Return ResourceManager.GetString("Deleting", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Your system cannot find the directory.
        '''</summary>
        Friend ReadOnly Property DirNotFound() As String
            Get
                Return ResourceManager.GetString("DirNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Drive not found..
        '''</summary>
        Friend ReadOnly Property DriveNotFound() As String
            Get
                Return ResourceManager.GetString("DriveNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Copy.
        '''</summary>
        Friend ReadOnly Property EditCopy() As String
            Get
                Return ResourceManager.GetString("EditCopy", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Rename.
        '''</summary>
        Friend ReadOnly Property EditMove() As String
            Get
                Return ResourceManager.GetString("EditMove", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Email_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Email_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Enter Directory.
        '''</summary>
        Friend ReadOnly Property EnterDir() As String
            Get
                Return ResourceManager.GetString("EnterDir", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Enter some words to search for.
        '''</summary>
        Friend ReadOnly Property EnterWords() As String
            Get
                Return ResourceManager.GetString("EnterWords", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error.
        '''</summary>
        Friend ReadOnly Property ErrorMsg() As String
            Get
                Return ResourceManager.GetString("ErrorMsg", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error occurred during .
        '''</summary>
        Friend ReadOnly Property ErrorOccurred() As String
            Get
                Return ResourceManager.GetString("ErrorOccurred", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reading mail file failed. Take a look at the Event Log for more details..
        '''</summary>
        Friend ReadOnly Property ErrorReadingMsg() As String
            Get
                Return ResourceManager.GetString("ErrorReadingMsg", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Excel_2013() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Excel_2013", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Copy selected results to file ....
        '''</summary>
        Friend ReadOnly Property Export() As String
            Get
                Return ResourceManager.GetString("Export", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File not found.
        '''</summary>
        Friend ReadOnly Property FileNotFound() As String
            Get
                Return ResourceManager.GetString("FileNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Attention: the mailmessage (.msg) is in use. Take a look at the Windows Taskbar..
        '''</summary>
        Friend ReadOnly Property FileOpened() As String
            Get
                Return ResourceManager.GetString("FileOpened", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The mailmessage (.msg) is in use. Save the work in the message window and Click on (Re)Try..
        '''</summary>
        Friend ReadOnly Property FileOpenedRetry() As String
            Get
                Return ResourceManager.GetString("FileOpenedRetry", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File(s) copied:.
        '''</summary>
        Friend ReadOnly Property FilesCopied() As String
            Get
                Return ResourceManager.GetString("FilesCopied", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Copied selected file(s) to the Clipboard..
        '''</summary>
        Friend ReadOnly Property FilesCopiedToClipboard() As String
            Get
                Return ResourceManager.GetString("FilesCopiedToClipboard", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File(s) deleted.
        '''</summary>
        Friend ReadOnly Property FilesDeleted() As String
            Get
                Return ResourceManager.GetString("FilesDeleted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File(s) moved:.
        '''</summary>
        Friend ReadOnly Property FilesMoved() As String
            Get
                Return ResourceManager.GetString("FilesMoved", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File(s) not deleted.
        '''</summary>
        Friend ReadOnly Property FilesNotDeleted() As String
            Get
                Return ResourceManager.GetString("FilesNotDeleted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No results found.
        '''</summary>
        Friend ReadOnly Property FilesNotFound() As String
            Get
                Return ResourceManager.GetString("FilesNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File(s) printed to printer (Check Windows Taskbar):.
        '''</summary>
        Friend ReadOnly Property FilesPrinted() As String
            Get
                Return ResourceManager.GetString("FilesPrinted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Search.
        '''</summary>
        Friend ReadOnly Property Find() As String
            Get
                Return ResourceManager.GetString("Find", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Attachment(s).
        '''</summary>
        Friend ReadOnly Property FindAtt2() As String
            Get
                Return ResourceManager.GetString("FindAtt2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Without attachment(s).
        '''</summary>
        Friend ReadOnly Property FindAtt3() As String
            Get
                Return ResourceManager.GetString("FindAtt3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Search Emails.
        '''</summary>
        Friend ReadOnly Property FindCaption() As String
            Get
                Return ResourceManager.GetString("FindCaption", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to With that text ....
        '''</summary>
        Friend ReadOnly Property FindCond1() As String
            Get
                Return ResourceManager.GetString("FindCond1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Where on of the words is .
        '''</summary>
        Friend ReadOnly Property FindCond2() As String
            Get
                Return ResourceManager.GetString("FindCond2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Where all of the words are .
        '''</summary>
        Friend ReadOnly Property FindCond3() As String
            Get
                Return ResourceManager.GetString("FindCond3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Entire item.
        '''</summary>
        Friend ReadOnly Property FindIn0() As String
            Get
                Return ResourceManager.GetString("FindIn0", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Subject field only.
        '''</summary>
        Friend ReadOnly Property FindIn1() As String
            Get
                Return ResourceManager.GetString("FindIn1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Body field only.
        '''</summary>
        Friend ReadOnly Property FindIn2() As String
            Get
                Return ResourceManager.GetString("FindIn2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Subject and body fields.
        '''</summary>
        Friend ReadOnly Property FindIn3() As String
            Get
                Return ResourceManager.GetString("FindIn3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid Attachment-option..
        '''</summary>
        Friend ReadOnly Property FindInvalidAtt() As String
            Get
                Return ResourceManager.GetString("FindInvalidAtt", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid Search-location..
        '''</summary>
        Friend ReadOnly Property FindInvalidLoc() As String
            Get
                Return ResourceManager.GetString("FindInvalidLoc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid Sent/Received-option..
        '''</summary>
        Friend ReadOnly Property FindInvalidSentRcvd() As String
            Get
                Return ResourceManager.GetString("FindInvalidSentRcvd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sent and received.
        '''</summary>
        Friend ReadOnly Property FindSR1() As String
            Get
                Return ResourceManager.GetString("FindSR1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sent from the company.
        '''</summary>
        Friend ReadOnly Property FindSR2() As String
            Get
                Return ResourceManager.GetString("FindSR2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Received by the company.
        '''</summary>
        Friend ReadOnly Property FindSR3() As String
            Get
                Return ResourceManager.GetString("FindSR3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to  content was found in .
        '''</summary>
        Friend ReadOnly Property Found() As String
            Get
                Return ResourceManager.GetString("Found", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Helpdesk.
        '''</summary>
        Friend ReadOnly Property HelpDesk() As String
            Get
                Return ResourceManager.GetString("HelpDesk", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Install MailToFile October Version for Advanced Search and Overview Screen..
        '''</summary>
        Friend ReadOnly Property IBPrompt() As String
            Get
                Return ResourceManager.GetString("IBPrompt", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Please install the add-in.
        '''</summary>
        Friend ReadOnly Property IBTitle() As String
            Get
                Return ResourceManager.GetString("IBTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Please install Microsoft Excel to export to a spreadsheet..
        '''</summary>
        Friend ReadOnly Property InstallExcel() As String
            Get
                Return ResourceManager.GetString("InstallExcel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Operation interrupted by the user..
        '''</summary>
        Friend ReadOnly Property Interrupted() As String
            Get
                Return ResourceManager.GetString("Interrupted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Language.
        '''</summary>
        Friend ReadOnly Property Language() As String
            Get
                Return ResourceManager.GetString("Language", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to License.
        '''</summary>
        Friend ReadOnly Property License() As String
            Get
                Return ResourceManager.GetString("License", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Manually.
        '''</summary>
        Friend ReadOnly Property Manually() As String
            Get
                Return ResourceManager.GetString("Manually", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Mapping file  could not be found. The program will not run..
        '''</summary>
        Friend ReadOnly Property MappingNotFound() As String
            Get
                Return ResourceManager.GetString("MappingNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Moving.
        '''</summary>
        Friend ReadOnly Property Moving() As String
            Get
                Return ResourceManager.GetString("Moving", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to with Attachment(s).
        '''</summary>
        Friend ReadOnly Property MsgAttYes() As String
            Get
                Return ResourceManager.GetString("MsgAttYes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to From.
        '''</summary>
        Friend ReadOnly Property MsgFrom() As String
            Get
                Return ResourceManager.GetString("MsgFrom", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to In use.
        '''</summary>
        Friend ReadOnly Property MsgInUse() As String
            Get
                Return ResourceManager.GetString("MsgInUse", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Rcvd.
        '''</summary>
        Friend ReadOnly Property MsgRcvd() As String
            Get
                Return ResourceManager.GetString("MsgRcvd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sent.
        '''</summary>
        Friend ReadOnly Property MsgSent() As String
            Get
                Return ResourceManager.GetString("MsgSent", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to To.
        '''</summary>
        Friend ReadOnly Property MsgTo() As String
            Get
                Return ResourceManager.GetString("MsgTo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unknown.
        '''</summary>
        Friend ReadOnly Property MsgUnknown() As String
            Get
                Return ResourceManager.GetString("MsgUnknown", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Network connection has restored..
        '''</summary>
        Friend ReadOnly Property NetworkBack() As String
            Get
                Return ResourceManager.GetString("NetworkBack", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Network connection is down, so view may contain invalid links!.
        '''</summary>
        Friend ReadOnly Property NetworkGone() As String
            Get
                Return ResourceManager.GetString("NetworkGone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No printers found!.
        '''</summary>
        Friend ReadOnly Property NoPrinters() As String
            Get
                Return ResourceManager.GetString("NoPrinters", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No Subject.
        '''</summary>
        Friend ReadOnly Property NoSubject() As String
            Get
                Return ResourceManager.GetString("NoSubject", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to NOT exported after .
        '''</summary>
        Friend ReadOnly Property NotExported() As String
            Get
                Return ResourceManager.GetString("NotExported", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Nothing found.
        '''</summary>
        Friend ReadOnly Property NotFound() As String
            Get
                Return ResourceManager.GetString("NotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to was not successful..
        '''</summary>
        Friend ReadOnly Property NotSuccessful() As String
            Get
                Return ResourceManager.GetString("NotSuccessful", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to One moment please......
        '''</summary>
        Friend ReadOnly Property OneMoment() As String
            Get
                Return ResourceManager.GetString("OneMoment", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open.
        '''</summary>
        Friend ReadOnly Property Open() As String
            Get
                Return ResourceManager.GetString("Open", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open Containing Folder.
        '''</summary>
        Friend ReadOnly Property OpenContainingFolder() As String
            Get
                Return ResourceManager.GetString("OpenContainingFolder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open Containing Folders.
        '''</summary>
        Friend ReadOnly Property OpenContainingFolders() As String
            Get
                Return ResourceManager.GetString("OpenContainingFolders", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open Email Message File.
        '''</summary>
        Friend ReadOnly Property OpenMsgFile() As String
            Get
                Return ResourceManager.GetString("OpenMsgFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open Email Message Files.
        '''</summary>
        Friend ReadOnly Property OpenMsgFiles() As String
            Get
                Return ResourceManager.GetString("OpenMsgFiles", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Other Folder.
        '''</summary>
        Friend ReadOnly Property OtherFolder() As String
            Get
                Return ResourceManager.GetString("OtherFolder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Print.
        '''</summary>
        Friend ReadOnly Property Print() As String
            Get
                Return ResourceManager.GetString("Print", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property printer() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("printer", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reading.
        '''</summary>
        Friend ReadOnly Property Reading() As String
            Get
                Return ResourceManager.GetString("Reading", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reading folder headers....
        '''</summary>
        Friend ReadOnly Property ReadingFolder() As String
            Get
                Return ResourceManager.GetString("ReadingFolder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reading from local disk. Falling back to working offline..
        '''</summary>
        Friend ReadOnly Property ReadingFromDisk() As String
            Get
                Return ResourceManager.GetString("ReadingFromDisk", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Ready.
        '''</summary>
        Friend ReadOnly Property Ready() As String
            Get
                Return ResourceManager.GetString("Ready", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Refresh.
        '''</summary>
        Friend ReadOnly Property Refresh() As String
            Get
                Return ResourceManager.GetString("Refresh", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property refresh_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("refresh_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Refreshing.
        '''</summary>
        Friend ReadOnly Property Refreshing() As String
            Get
                Return ResourceManager.GetString("Refreshing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reload.
        '''</summary>
        Friend ReadOnly Property Reload() As String
            Get
                Return ResourceManager.GetString("Reload", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reload.
        '''</summary>
        Friend ReadOnly Property Reload2() As String
            Get
                Return ResourceManager.GetString("Reload2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Remove from list.
        '''</summary>
        Friend ReadOnly Property RemoveFromList() As String
            Get
                Return ResourceManager.GetString("RemoveFromList", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Supportdesk:.
        '''</summary>
        Friend ReadOnly Property Resources_de() As String
            Get
                Return ResourceManager.GetString("Resources_de", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Searching.
        '''</summary>
        Friend ReadOnly Property Searching() As String
            Get
                Return ResourceManager.GetString("Searching", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to {0} file(s) are found..
        '''</summary>
        Friend ReadOnly Property SearchResults() As String
            Get
                Return ResourceManager.GetString("SearchResults", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to See logfile &apos;{0}&apos;..
        '''</summary>
        Friend ReadOnly Property SeeLogfile() As String
            Get
                Return ResourceManager.GetString("SeeLogfile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Selected.
        '''</summary>
        Friend ReadOnly Property Selected() As String
            Get
                Return ResourceManager.GetString("Selected", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Selected Emails.
        '''</summary>
        Friend ReadOnly Property SelectedEmails() As String
            Get
                Return ResourceManager.GetString("SelectedEmails", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select a folder.
        '''</summary>
        Friend ReadOnly Property SelectFolder() As String
            Get
                Return ResourceManager.GetString("SelectFolder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Shortcut.
        '''</summary>
        Friend ReadOnly Property Shortcut() As String
            Get
                Return ResourceManager.GetString("Shortcut", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Show rows.
        '''</summary>
        Friend ReadOnly Property ShowRows() As String
            Get
                Return ResourceManager.GetString("ShowRows", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Subject has been renamed to filename.
        '''</summary>
        Friend ReadOnly Property SubjectRenamed() As String
            Get
                Return ResourceManager.GetString("SubjectRenamed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The requested text is not found..
        '''</summary>
        Friend ReadOnly Property TextNotFound() As String
            Get
                Return ResourceManager.GetString("TextNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Try refreshing..
        '''</summary>
        Friend ReadOnly Property TryRefresh() As String
            Get
                Return ResourceManager.GetString("TryRefresh", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Version.
        '''</summary>
        Friend ReadOnly Property Version() As String
            Get
                Return ResourceManager.GetString("Version", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This process may take a while..
        '''</summary>
        Friend ReadOnly Property WaitWithSearching() As String
            Get
                Return ResourceManager.GetString("WaitWithSearching", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to MailToFile used to be called ELROVEX Archiver..
        '''</summary>
        Friend ReadOnly Property WindowText() As String
            Get
                Return ResourceManager.GetString("WindowText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to XML Error in file &apos;{0}&apos;: {1} at line {2}, colon {3}.
        '''</summary>
        Friend ReadOnly Property XmlError() As String
            Get
                Return ResourceManager.GetString("XmlError", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
