Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Runtime.InteropServices
Imports Redemption

''' <summary>
''' Archives mail as it arrives in one watched Outlook folder. The folder is picked by
''' OLFolderHandle, an index into ArchiveCollection. InitObjects subscribes to that folder's Items,
''' and each added item goes through ProcessOLItem using the same entry's save directory and
''' subfolder.
''' </summary>
Public Class IOLFolder
    ''' <summary>
    ''' Holds one archive rule: the folder to watch, an optional subfolder that saved items are
    ''' moved into, and the directory they are saved to.
    ''' </summary>
    Public Class ArchiveType
        Friend AT_OLFolder As Outlook.MAPIFolder
        Friend AT_OLSubFolder As Outlook.MAPIFolder
        Friend AT_SaveDir As String
    End Class

    ''' <summary>
    ''' ItemAdd events arrive only while this holds the watched folder's Items collection;
    ''' InitObjects assigns it.
    ''' </summary>
    Private WithEvents OLFolderItems As Outlook.Items
    ''' <summary>
    ''' This index is not range-checked here. An out-of-range value raises an error inside the
    ''' error-handled methods, where it is logged.
    ''' </summary>
    Private m_OLFolderHandle As Integer

    Private m_ArchiveCollection As List(Of ArchiveType)

    ''' <summary>
    ''' Drops the Items reference and both folder references of every entry. With an empty
    ''' collection the loop runs from 0 to -1 and does nothing.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        OLFolderItems = Nothing
        For i As Int16 = 0 To CShort(m_ArchiveCollection.Count - 1)
            m_ArchiveCollection(i).AT_OLFolder = Nothing
            m_ArchiveCollection(i).AT_OLSubFolder = Nothing
        Next
    End Sub

    Public Property OLFolderHandle() As Integer
        Get
            OLFolderHandle = m_OLFolderHandle
        End Get
        Set(ByVal value As Integer)
            m_OLFolderHandle = value
        End Set
    End Property
    Public Property ArchiveCollection() As List(Of ArchiveType)
        Get
            ArchiveCollection = m_ArchiveCollection
        End Get
        Set(ByVal value As List(Of ArchiveType))
            m_ArchiveCollection = value
        End Set
    End Property


    ''' <summary>
    ''' ArchiveCollection and OLFolderHandle must be set first. Otherwise the lookup fails, the
    ''' error is logged, and no events are received.
    ''' </summary>
    Public Sub InitObjects()
        On Error GoTo ErrorHandler
        OLFolderItems = m_ArchiveCollection(m_OLFolderHandle).AT_OLFolder.Items

' Also reached by fall-through on success, when Err.Number is 0 and nothing is logged.
ErrorHandler:
        If Err.Number <> 0 Then
            Logger.ErrorR("IOLFolder.InitObjects: " & Err.Description, Err.Number)
        End If
    End Sub

    Private Sub OLFolderItems_ItemAdd(ByVal Item As Object) Handles OLFolderItems.ItemAdd
        If AutoArchiveItems = False Then
            Return
        End If
        ' AutoItemAddBezig is set while an item is being handled, so an ItemAdd raised during that
        ' work returns here instead of re-entering.
        If AutoItemAddBezig Then
            Return
        End If

        ' When AutoItemAddStop is set, the call is only logged and the busy flag cleared, with no
        ' processing.
        If AutoItemAddStop Then
            LogLog("OLFolderItems_ItemAdd wordt aangeroepen terwijl AutoItemAddStop = True !!")
            AutoItemAddBezig = False

        Else

            AutoItemAddBezig = True

            LogMethodTrace("OLFolderItems_ItemAdd", True)

            On Error GoTo ErrorHandler
            LogValue("Huidige Folder", m_ArchiveCollection(m_OLFolderHandle).AT_OLFolder.Name)

            ProcessOLItem(m_ArchiveCollection(m_OLFolderHandle).AT_SaveDir, m_ArchiveCollection(m_OLFolderHandle).AT_OLSubFolder, Item)

            ' After processing, AutoItemsWait makes the user see a message box before the handler
            ' finishes.
            If AutoItemsWait Then
                LogLog("Melding aan gebruiker NA AFLOOP VAN ITEMADD: " & LAN().ResString(75))
                MsgBox(LAN().ResString(75), MsgBoxStyle.Information, My.Application.Info.Title)
                LogValue("AutoArchiveItems (Knop geklikt (auto-arch. was WEL bezig)", AutoArchiveItems)
            End If

' Both the success path and the error handler end here. On Error Resume Next ensures the busy flag
' is always cleared, even if trace logging fails.
Exit_Proc_Item_Add:
            On Error Resume Next
            AutoItemAddBezig = False
            LogMethodTrace("OLFolderItems_ItemAdd", False)
            Exit Sub
ErrorHandler:
            Logger.ErrorR(Err.Description, Err.Number)
            Resume Exit_Proc_Item_Add
        End If
    End Sub

    ''' <summary>
    ''' Uses OLObject when given, wrapping it in a new M2F_Mail. Otherwise it uses M2FObject, and
    ''' with neither it returns without work.
    ''' </summary>
    Private Sub ProcessOLItem(ByRef SaveDir As String,
                              ByRef SubFolder As Outlook.MAPIFolder,
                              Optional ByRef OLObject As Object = Nothing,
                              Optional ByRef M2FObject As M2F_Mail = Nothing)

        Dim FSCommon As New mcInterface.FCMeta
        LogMethodTrace("ProcessOLItem", True)

        ' An empty save directory means nothing is saved.
        If SaveDir Like "" Then
            LogMethodTrace("ProcessOLItem (SaveDir Like vbEmptyString)", False)
            Return
        End If

        On Error GoTo ErrorHandler
        Dim tM2FMail As M2F_Mail

        If Not OLObject Is Nothing Then

            ' A failure while logging the object must not abort processing.
            On Error Resume Next
            LogValue("OLObject", OLObject)
            On Error GoTo ErrorHandler
            tM2FMail = New M2F_Mail
            tM2FMail.Make(OLObject, False)

        ElseIf Not M2FObject Is Nothing Then

            tM2FMail = M2FObject

        Else

            LogMethodTrace("ProcessOLItem (OLObject AND M2FObject NOTHING!)", False)
            Return

        End If

        ' Any item whose SavedArchiveID differs from NoID counts as already archived and is
        ' skipped, which prevents a second save.
        If tM2FMail.SavedArchiveID <> tM2FMail.NoID Then
            tM2FMail = Nothing
            LogMethodTrace("ProcessOLItem (Heeft al Archive ID!!)", False)
            Return

        End If

        ' Fills the metadata: not sending, the attachment setting from M2FMetaCollect, SaveDir as
        ' output path and the subject. Phase2 then performs the save.
        FSCommon.ItemSending = False
        FSCommon.FCCommon.SaveAtt = M2FMetaCollect.GetSaveAttValue
        FSCommon.FCCommon.SaveInOL = 1
        FSCommon.FCOutput.Path = SaveDir
        FSCommon.FCCommon.OndwMail = tM2FMail.MySubject(False)
        FCBewaar.Phase2(
            FSCommon, Nothing, tM2FMail, Nothing,
            False, True, False)

        ' The move happens only when a subfolder is configured and the item's parent is a
        ' different object.
        If Not SubFolder Is Nothing Then
            If tM2FMail.ParentMAPIFolder IsNot SubFolder Then
                LogLog("EMail.Move(SubFolder)")
                tM2FMail.Move(SubFolder)
            End If
        End If

        ' "PI1" tags the success path; "PI2" below tags the error path.
        AddInCode.LogMailItemSaved(tM2FMail, "PI1")
        tM2FMail = Nothing

ErrorHandler:
        If Err.Number <> 0 Then
            Logger.ErrorR("ProcessOLItem: " & Err.Description, Err.Number)
            Err.Clear()
            AddInCode.LogMailItemSaved(tM2FMail, "PI2")
            tM2FMail = Nothing
        End If
        LogMethodTrace("ProcessOLItem", False)
    End Sub

End Class
