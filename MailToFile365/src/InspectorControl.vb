' Locates and checks the parent mail of a reply or forward being composed, and classifies
' inspectors. GetM2FParent matches the window that was in the foreground before (as
' PreviousActiveOLWindow reports it) against Outlook explorers first, then the add-in's active
' IInsp list. It fills the parent type, window handle and EntryID through ByRef arguments. Outside
' preview it returns the saved parent wrapper after rejecting Outbox or Drafts items and items
' identical to the reply. The Compare* helpers decide conversation relationships by prefix
' matching of indices or topics, and most routines log a string of Flow letters so the route taken
' can be read from the log.
Imports MailToFile365.PublicValues
Imports Outlook = Microsoft.Office.Interop.Outlook

Module InspectorControl

#Region "Get M2F Parent/reply mail"
    ''' <summary>
    ''' There are two modes. With Preview, only ParentEntryID, PType and PHandle are filled, and
    ''' Nothing is always returned. Without it, the parent is built as an M2F_Mail, saved and
    ''' returned, or Nothing is returned. A non-empty ParentEntryID on entry is tried first;
    ''' otherwise the window at PreviousWindowHandle is searched among explorers, then inspectors.
    ''' Any exception yields Nothing.
    ''' </summary>
    Public Function GetM2FParent(ByRef Inspector_Curr_MyItem As M2F_Mail,
                                 PreviousWindowHandle As Integer, ByRef PType As IInsp.ParentTypes,
                                 ByRef PHandle As Integer, Optional ByVal DontSave As Boolean = False,
                                 Optional ByVal Preview As Boolean = False, Optional ByRef ParentEntryID As String = "") As M2F_Mail
        Dim returnvalue As M2F_Mail = Nothing
        ' A letter is appended at each branch, and Finally logs the whole string. For example, a
        ' preview of an item that is neither reply nor forward ends as "aby", or "abz" if
        ' ParentEntryID was non-empty on entry.
        Dim Flow As String = "a"
        Try
            LogMethodTrace("GetM2FParent", True)

            Dim parentFound As Boolean = False
            Dim ReplySubject As String = Inspector_Curr_MyItem.OutlookSubject
            Dim isExchange As Boolean = False
            Dim ParentFolderPath As String = ""

            LogValue("Subject (from Outlook)", ReplySubject)
            ' IsExchange is read only for logging; a failure is recorded as "B" and does not stop
            ' the search.
            Try
                isExchange = Inspector_Curr_MyItem.IsExchange
                LogValue("Inspector_Curr_MyItem.IsExchange", isExchange.ToString)
            Catch ex As Exception
                Flow &= "B"
            End Try

            ' HasReplyForwardInspector is true only for ReplyMailInspector (2) or
            ' ForwardMailInspector (4), because both share a bit with 6; Open (1) and New (0) give
            ' 0. So a preview of any other item returns at once with PHandle 0.
            If Preview AndAlso Not HasReplyForwardInspector(Inspector_Curr_MyItem) Then
                Flow &= "b"

                PHandle = 0 'explorer.
                LogValue("HasReplyForwardInspector", "False")
                Return Nothing
            End If
            Flow &= "c"

            Dim ExplHandle As Integer = 0
            ' A known EntryID is tried directly. If it can no longer be resolved, the ID is
            ' cleared and parentFound is set True only to skip the window search; returnvalue is
            ' Nothing, so the later recomputation of parentFound leads to a Nothing result.
            If (Not Preview) And ParentEntryID <> "" Then
                If returnvalue Is Nothing Then returnvalue = New M2F_Mail
                Try
                    parentFound = returnvalue.Make(FolderManipulation.getMAPI.GetItemFromID(ParentEntryID))
                Catch ex As Exception
                    LogLog("Make Parent via GetItemFromID not succesful, parent may be deleted or moved")
                    ParentEntryID = ""
                    returnvalue = Nothing
                    parentFound = True
                End Try
            End If
            ' When no parent came from the EntryID, the previous window is looked up. Only the
            ' first explorer whose handle equals PreviousWindowHandle is examined, because every
            ' branch inside leaves the loop. Handles of 0 or less, such as the -99 or 0 from
            ' PreviousActiveOLWindow, never match.
            If parentFound = False Then
                'ok, sometimes parent is active explorer (and find appt is therefore NOT active inspector)
                'so:

                For Each Expl As Outlook.Explorer In PublicValues.MainAddIn.GetOLExplorers()
                    ExplHandle = GetSafeExplorerHandle(Expl)
                    If ExplHandle > 0 And ExplHandle = PreviousWindowHandle Then

                        Flow &= "d"
                        'check if mailitem is not dirty
                        Try
                            ' Outside preview the selected item is saved before its data is read,
                            ' so pending edits are written first.
                            If Not Preview Then Expl.Selection(1).Save()
                        Catch ex As Exception
                            LogError(ex, "explorer item save")
                        End Try
                        ' In preview only the EntryID of the first selected item is captured. A
                        ' non-mail selection fails the cast and is logged, which leaves
                        ' ParentEntryID as it was while parentFound is still True.
                        If Preview Then
                            parentFound = True
                            Try
                                ParentEntryID = CType(Expl.Selection.Item(1), Outlook.MailItem).EntryID
                            Catch ex As Exception
                                LogError(ex, "CType(Expl.Selection.Item(1), Outlook.MailItem)")
                            End Try
                        Else
                            If returnvalue Is Nothing Then returnvalue = New M2F_Mail
                            Try
                                ' Outside preview the wrapper is built from the ParentEntryID
                                ' passed in. If resolving it throws, parentFound and returnvalue
                                ' are reset.
                                parentFound = returnvalue.Make(FolderManipulation.getMAPI.GetItemFromID(ParentEntryID))
                            Catch ex As Exception
                                LogError(ex, "Make Parent via GetItemFromID")
                                parentFound = False
                                returnvalue = Nothing
                            End Try
                        End If
                        If parentFound Then

                            Flow &= "e"
                            LogLog("Parent found in Explorers")
                            ' The parent's folder path is compared with the Outbox and Drafts
                            ' paths of the parent's own store, so an unsent item in either folder
                            ' is not treated as a parent.
                            ParentFolderPath = FolderManipulation.getMAPI.GetItemFromID(ParentEntryID).Parent.folderpath

                            If ParentFolderPath = GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox,
                                                                       FolderManipulation.getMAPI.GetItemFromID(ParentEntryID).Parent.StoreID).FolderPath _
                               Or ParentFolderPath = GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderDrafts,
                                                                          FolderManipulation.getMAPI.GetItemFromID(ParentEntryID).Parent.StoreID).FolderPath _
                                Then
                                LogLog("Parent mail folder is outbox or drafts so parent mail dismissed")
                                ' parentFound stays True here, which skips the inspector search
                                ' even though the parent was dismissed.
                                parentFound = True
                                returnvalue = Nothing
                                ParentEntryID = ""
                                Exit For
                            End If

                            ' PType and PHandle are set only for an accepted parent.
                            PType = IInsp.ParentTypes.ParentTypeExplorer
                            PHandle = ExplHandle
                            Exit For
                        End If
                        Exit For
                    End If
                Next

                ' This is reached only when the explorer pass neither supplied nor dismissed a
                ' parent.
                If parentFound = False Then
                    'if parent is IInspector
                    For i As Integer = 0 To PublicValues.MainAddIn.GetOLActiveIInspectors.Count - 1
                        Flow &= "c"
                        Dim MyInsp As IInsp = PublicValues.MainAddIn.GetOLActiveIInspectors()(i)
                        Flow &= "d"
                        If Not MyInsp Is Nothing Then
                            If MyInsp.CV_Item IsNot Nothing Then
                                ExplHandle = GetSafeInspectorHandle(MyInsp.InspectorObject)
                                If ExplHandle > 0 And ExplHandle = PreviousWindowHandle Then
                                    ' An inspector showing a .msg file is never used as the
                                    ' parent; its EntryID is cleared and the search ends.
                                    If MyInsp.CV_Item.IsMsgFile Then
                                        Flow &= "e"
                                        'bugfix 6.10 for open .msg reply issue
                                        ParentEntryID = ""
                                        Exit For
                                    End If
                                    Flow &= "f"
                                    Try
                                        ' Outside preview the inspector's current item is saved
                                        ' first, mirroring the explorer branch.
                                        If Not Preview Then MyInsp.InspectorObject.CurrentItem.save()
                                    Catch ex As Exception
                                        LogError(ex, "inpector currentitem save")
                                    End Try
                                    If Preview Then
                                        parentFound = True
                                        Try
                                            ParentEntryID = MyInsp.InspectorObject.CurrentItem.EntryID
                                        Catch ex As Exception
                                            LogError(ex, "Insp.CurrentItem.EntryID")
                                        End Try
                                    Else
                                        ' Outside preview the inspector's own CV_Item becomes the
                                        ' result, but parentFound stays False. The Outbox/Drafts
                                        ' check and the PType/PHandle assignment below therefore
                                        ' run here only in preview mode.
                                        returnvalue = MyInsp.CV_Item
                                    End If

                                    If parentFound Then
                                        Flow &= "g"
                                        LogLog("Parent found in IInspectors")

                                        ParentFolderPath = FolderManipulation.getMAPI.GetItemFromID(ParentEntryID).Parent.folderpath
                                        If ParentFolderPath = GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox,
                                                                       FolderManipulation.getMAPI.GetItemFromID(ParentEntryID).Parent.StoreID).FolderPath _
                           Or ParentFolderPath = GetMAPIDefaultFolder(Outlook.OlDefaultFolders.olFolderDrafts,
                                                                      FolderManipulation.getMAPI.GetItemFromID(ParentEntryID).Parent.StoreID).FolderPath _
                            Then
                                            LogLog("Parent mail folder is outbox or drafts so parent mail dismissed")
                                            ' Unlike the explorer branch, parentFound is reset to
                                            ' False here; the loop is left either way.
                                            parentFound = False
                                            returnvalue = Nothing
                                            ParentEntryID = ""
                                            Exit For
                                        End If

                                        PType = IInsp.ParentTypes.ParentTypeInspector
                                        PHandle = ExplHandle
                                        Exit For
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If

            End If

            ' Preview callers get their answer only through ParentEntryID, PType and PHandle.
            If Preview Then Return Nothing 'because inspector disposes parent

            ' From here the result depends only on whether a wrapper was built, not on which
            ' branch set parentFound. A dismissed or unresolved parent therefore ends in the Else
            ' below.
            parentFound = (Not returnvalue Is Nothing)

            If parentFound Then
                Flow &= "h"
                ' The second Save argument is always False. The first is True for a .msg parent or
                ' when the caller passed DontSave.
                Dim DoNotSaveReply As Boolean = returnvalue.IsMsgFile Or DontSave
                returnvalue.Save(DoNotSaveReply, False)
            Else
                Flow &= "i"
                LogLog("ParentItem not made")
                Return Nothing
            End If

            If parentFound Then
                Logger.Value("(potential!) ParentItem.MySubject", returnvalue.MySubject)
            End If

            Dim oReply_CI As String = ""
            Dim oParent_CI As String = ""
            Dim oReply_CT As String = ""
            Dim oParent_CT As String = ""
            Dim EntryID_Reply As String = ""
            Dim EntryID_Parent As String = ""

            If Not Inspector_Curr_MyItem Is Nothing Then
                Flow &= "j"
                oReply_CI = Inspector_Curr_MyItem.ConversationIndex
                oReply_CT = Inspector_Curr_MyItem.ConversationTopic
                EntryID_Reply = Inspector_Curr_MyItem.EntryID
            End If
            If Not returnvalue Is Nothing Then
                Flow &= "k"
                oParent_CI = returnvalue.ConversationIndex
                oParent_CT = returnvalue.ConversationTopic
                EntryID_Parent = returnvalue.EntryID
            End If
            LogValue("Reply Mail.ConversationIndex", oReply_CI)
            LogValue("ParentMail.ConversationIndex", oParent_CI)
            LogValue("Reply Mail.ConversationTopic", oReply_CT)
            LogValue("ParentMail.ConversationTopic", oParent_CT)
            LogValue("Reply Mail.EntryID", EntryID_Reply)
            LogValue("ParentMail.EntryID", EntryID_Parent)
            ' Index and topic matches are computed and logged only; neither feeds the decision
            ' that follows.
            Dim CIsMatch As Boolean = CompareConversationIndices(oReply_CI, oParent_CI)
            Dim CTsMatch As Boolean = CompareConversationTopics(oReply_CT, oParent_CT)
            LogValue("CompareConversationIndices", CIsMatch.ToString)
            LogValue("CompareConversationTopics (parent found)", CTsMatch.ToString)

            Flow &= "l"

            ' Conditions becomes 2 only when returnvalue is Nothing; otherwise the Case Else
            ' checks run.
            Dim Conditions As Integer = -1
            If returnvalue Is Nothing Then Conditions = 2

            Select Case Conditions
                Case 2
                    Flow &= "m"
                    Dim m As String = "ConversationIndex not the same. "
                    If Not returnvalue Is Nothing AndAlso returnvalue.MySubject <> "" Then
                        Flow &= "n"
                        m &= "Parent '" & returnvalue.MySubject & "' will be Nothing!"
                    Else
                        Flow &= "o"
                        m &= "Parent will be Nothing!"
                    End If
                    LogLog(m)
                    Return Nothing
                Case Else
                    ' Checks run in order, and the first hit discards the parent: no EntryID on a
                    ' non-.msg item, an Unknown object type, the very same object as the reply
                    ' item, or, when GetOLVersion() is 15 or more, an identical EntryID. Only the
                    ' last of these also clears ParentEntryID.
                    If Not returnvalue.IsMsgFile AndAlso returnvalue.EntryID = "" Then
                        Flow &= "t"
                        LogLog("EntryID is empty, so parent is set to nothing")
                        returnvalue = Nothing
                    ElseIf returnvalue.M2F_ObjectType = M2F_Mail.ObjectType.Unknown Then
                        Flow &= "u"
                        LogLog("Object Type is Unknown, so parent is set to nothing")
                        returnvalue = Nothing
                    ElseIf returnvalue Is Inspector_Curr_MyItem Then
                        Flow &= "v"
                        returnvalue = Nothing
                        LogLog("Same MyItem as inspector.Item, so parent is set to nothing")
                    ElseIf GetOLVersion() >= 15 AndAlso returnvalue.EntryID <> "" AndAlso returnvalue.EntryID = Inspector_Curr_MyItem.EntryID Then
                        Flow &= "w"
                        returnvalue = Nothing
                        ParentEntryID = ""
                        LogLog("Same EntryID as in inspector.Item, so parent is set to nothing")
                    End If
            End Select

            Flow &= "x"

            Return returnvalue
        Catch ex As Exception
            LogError(ex)
            Return Nothing
        Finally
            ' The closing log line reflects ParentEntryID, not the returned value. A non-preview
            ' result taken from an inspector with an empty incoming ID is logged as ">Parent Is
            ' Nothing<" while a wrapper is returned.
            If ParentEntryID = "" Then
                Flow &= "y"
                LogLog(">Parent Is Nothing<")
            Else
                Flow &= "z"
                LogLog(">Parent IsNOT Nothing<")
            End If
            LogMethodTrace("GetM2FParent (Flow=" & Flow & ")", False)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when both CI and CT are non-empty and the item's index and topic equal
    ''' them exactly; any failure reading the item gives False.
    ''' </summary>
    Private Function ItemsMatch(oItem As Outlook.MailItem, CI As String, CT As String) As Boolean
        Try
            If CI = "" Or CT = "" Then Return False
            If oItem.ConversationIndex = CI AndAlso oItem.ConversationTopic = CT Then Return True
            Return False
        Catch ex As Exception
            LogError(ex, "CIMatch")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the foreground window handle when it belongs to Outlook, -99 when it does not, and 0
    ''' if anything throws. Only positive values can match a window handle in GetM2FParent.
    ''' </summary>
    Friend Function PreviousActiveOLWindow() As Integer
        Try
            LogMethodTrace("PreviousActiveOLWindow", True)
            Dim PreviousWindow As Integer = APIs.GetForegroundWindow()
            ' A result of 0 or more from InHandles is taken as an already registered Outlook
            ' window.
            Dim OH As Integer = OLHandles.InHandles(PreviousWindow)
            Dim PreviousWindowCaption As String = GetWindowCaption(PreviousWindow) 'not via sendkeys (got foreground window)
            LogValue("PreviousWindow", PreviousWindow.ToString & " [" & PreviousWindowCaption & "]")
            If OH >= 0 Then
                LogLog("It IS an Outlook window")
                Return PreviousWindow
            End If
            Dim ExplCap As String = ""
            Dim InspCap As String = ""
            ' ActiveExplorer or ActiveInspector can be Nothing when no window of that kind is
            ' open. Each read is guarded separately, so a failing one just leaves its caption
            ' empty.
            Try
                ExplCap = MainAddIn.Application.ActiveExplorer.Caption
            Catch ex As Exception
            End Try
            Try
                InspCap = MainAddIn.Application.ActiveInspector.Caption
            Catch ex As Exception
            End Try
            ' Caption matching covers Outlook windows not yet registered. If both captions could
            ' not be read, they stay empty, so a foreground window with an empty caption also
            ' matches.
            If PreviousWindowCaption = ExplCap Or PreviousWindowCaption = InspCap Then
                LogLog("It an Outlook window, but not yet in OLhandles (will come later)")
                Return PreviousWindow
            End If

            LogLog("It's NOT an Outlook window")
            Return -99

        Catch ex As Exception
            LogError(ex)
            Return 0
        Finally
            LogMethodTrace("PreviousActiveOLWindow", False)
        End Try
    End Function
#End Region
#Region "Managing Inspector Modes"
    ''' <summary>
    ''' The values are tested as bit flags against ReplyForwardInspector (6 = 2 Or 4).
    ''' NewMailInspector is 0 and OpenMailInspector is 1, so neither shares a bit with 6.
    ''' </summary>
    Public Enum InspectorType
        NewMailInspector = 0 'read only
        OpenMailInspector = 1 'read only
        ReplyMailInspector = 2 'can always be sent/forwarded
        ForwardMailInspector = 4 'no forward allowed - need to check if to/cc/bcc has been changed to Recall it ??????
        ReplyForwardInspector = 6
    End Enum
    ''' <summary>
    ''' Returns for all inspectors where the Reply ketstroke is active, a reply or forward inspector
    ''' The inspector can have been switched to edit/forward mode through the GUI or the OL ribbon
    ''' </summary>
    ''' <param name="Curr_M2F_Item"></param>
    ''' <param name="ItemSubject"></param>
    ''' <returns></returns>
    Public Function GetInspectorType(ByRef Curr_M2F_Item As M2F_Mail, ItemSubject As String) As InspectorType
        Try
            Dim r As InspectorType = InspectorType.NewMailInspector
            Dim Sub1 As String = ItemSubject
            ' Rules are checked in order: a sent item is Open; an unsent one with a To value is
            ' Reply; one with no To but a subject is Forward; anything else is New. For example,
            ' an unsent item with an empty To and the subject "FW: Plan" gives
            ' ForwardMailInspector (4). Errors fall back to New.
            If Curr_M2F_Item.Sent Then
                r = InspectorType.OpenMailInspector
            ElseIf Curr_M2F_Item.MyTo <> "" Then
                r = InspectorType.ReplyMailInspector
            ElseIf Sub1 <> "" Then 'Then OR sub begins with (fw)*: 
                r = InspectorType.ForwardMailInspector
            Else
                r = InspectorType.NewMailInspector
            End If
            Logger.Value("GetInspectorType => GetInspectorType", InspType2String(r))
            Return r
        Catch ex As Exception
            LogError(ex, "GetInspectorType")
            Return InspectorType.NewMailInspector
        End Try
    End Function
    ''' <summary>
    ''' Same classification, but the subject comes from MySubject rather than a caller-supplied
    ''' string.
    ''' </summary>
    Public Function GetInspectorType(ByRef Curr_M2F_Item As M2F_Mail) As InspectorType
        Try
            Dim r As InspectorType = InspectorType.NewMailInspector
            Dim Sub1 As String = Curr_M2F_Item.MySubject
            If Curr_M2F_Item.Sent Then
                r = InspectorType.OpenMailInspector
            ElseIf Curr_M2F_Item.MyTo <> "" Then
                r = InspectorType.ReplyMailInspector
            ElseIf Sub1 <> "" Then 'Then OR sub begins with (fw)*: 
                r = InspectorType.ForwardMailInspector
            Else
                r = InspectorType.NewMailInspector
            End If
            Logger.Value("GetInspectorType => GetInspectorType", InspType2String(r))
            Return r
        Catch ex As Exception
            LogError(ex, "GetInspectorType")
            Return InspectorType.NewMailInspector
        End Try
    End Function
    Private Function HasReplyForwardInspector(ByRef Curr_M2F_Item As M2F_Mail, sSubject As String) _
        As Boolean
        ' For example, Forward (4) And 6 = 4, which is nonzero, so True; Open (1) And 6 = 0, so
        ' False.
        Return (GetInspectorType(Curr_M2F_Item, sSubject) And InspectorType.ReplyForwardInspector) <> 0
    End Function
    Private Function HasReplyForwardInspector(ByRef Curr_M2F_Item As M2F_Mail) _
        As Boolean
        ' Passes OutlookSubject, not MySubject, to the two-argument classification.
        Return (GetInspectorType(Curr_M2F_Item, Curr_M2F_Item.OutlookSubject) And InspectorType.ReplyForwardInspector) <> 0
    End Function
    ''' <summary>
    ''' Maps each enum value to its name for logging; undefined values give "&lt;Unknown&gt;".
    ''' </summary>
    Private Function InspType2String(InspType As InspectorType) As String
        Try
            Select Case InspType
                Case InspectorType.NewMailInspector : Return "NewMailInspector"
                Case InspectorType.OpenMailInspector : Return "OpenMailInspector"
                Case InspectorType.ReplyMailInspector : Return "ReplyMailInspector"
                Case InspectorType.ForwardMailInspector : Return "ForwardMailInspector"
                Case InspectorType.ReplyForwardInspector : Return "ReplyForwardInspector"
                Case Else : Return "<Unknown>"
            End Select
        Catch ex As Exception
            LogError(ex, "InspType2String")
            Return 0
        End Try
    End Function

#End Region

#Region "TempCI"

    ''' <summary>
    ''' Compares only the first n characters of both strings, where n is the shorter length. For
    ''' example, "ABCDEF" vs "ABCD" compares "ABCD" with "ABCD" and gives True. Nothing or empty on
    ''' either side gives False. This suits conversation indices, where a reply's index begins with
    ''' its parent's.
    ''' </summary>
    Friend Function CompareConversationIndices(ByVal CI1 As String, ByVal CI2 As String) As Boolean
        Try
            If CI1 Is Nothing Or CI2 Is Nothing Then Return False
            If CI1 = "" Or CI2 = "" Then Return False
            Dim wLength As Integer = CI1.Length
            If wLength > CI2.Length Then wLength = CI2.Length
            Return (CI1.Substring(0, wLength) = CI2.Substring(0, wLength))
        Catch ex As Exception
            LogError(ex, "CompareConversationIndices")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Compares the conversation index of the inspector's CV_Item with that of oMail using the same
    ''' prefix rule. An oMail that is not a MailItem, or whose index cannot be read, gives False.
    ''' The Flow letters are logged in Finally.
    ''' </summary>
    Friend Function CompareConversationIndices(MyInsp As IInsp, oMail As Object) As Boolean
        Dim Flow As String = "a"
        Try
            Dim CI1 As String = ""
            Dim CI2 As String = ""
            If MyInsp Is Nothing OrElse oMail Is Nothing Then Return False
            Flow &= "b"
            If MyInsp.CV_Item Is Nothing Then Return False
            Flow &= "c"
            CI1 = MyInsp.CV_Item.ConversationIndex
            Flow &= "d"
            Dim oMItem As Outlook.MailItem = TryCast(oMail, Outlook.MailItem)
            Flow &= "e"
            If oMItem Is Nothing Then Return False
            Flow &= "0"
            Try
                CI2 = oMItem.ConversationIndex
            Catch ex As Exception
                Flow &= "E"
                Return False
            End Try
            Flow &= "f"
            If CI1 Is Nothing Or CI2 Is Nothing Then Return False
            Flow &= "g"
            If CI1 = "" Or CI2 = "" Then Return False
            Flow &= "h"
            Dim wLength As Integer = CI1.Length
            If wLength > CI2.Length Then wLength = CI2.Length
            Flow &= "i"
            If wLength = 0 Then Return False
            Flow &= "j"
            Return (CI1.Substring(0, wLength) = CI2.Substring(0, wLength))
        Catch ex As Exception
            LogError(ex, "CompareConversationIndices")
            Return False
        Finally
            LogLog("CompareConversationIndices flow = " & Flow)
        End Try
    End Function
#End Region
#Region "TempCT"

    ''' <summary>
    ''' Topic counterpart of the IInsp index overload: it prefix-matches the inspector item's
    ''' ConversationTopic against oMail's. Any missing, empty or unreadable value gives False.
    ''' </summary>
    Friend Function CompareConversationTopics(MyInsp As IInsp, oMail As Object) As Boolean
        Dim Flow As String = "a"
        Try
            Dim CT1 As String = ""
            Dim CT2 As String = ""
            If MyInsp Is Nothing Or oMail Is Nothing Then Return False
            Flow &= "b"
            If MyInsp.CV_Item Is Nothing Then Return False
            Flow &= "c"
            CT1 = MyInsp.CV_Item.ConversationTopic
            Flow &= "d"
            Dim oMItem As Outlook.MailItem = TryCast(oMail, Outlook.MailItem)
            Flow &= "e"
            If oMItem Is Nothing Then Return False
            Flow &= "0"
            Try
                CT2 = oMItem.ConversationTopic
            Catch ex As Exception
                Flow &= "E"
                Return False
            End Try
            Flow &= "f"
            If CT1 Is Nothing Or CT2 Is Nothing Then Return False
            Flow &= "g"
            If CT1 = "" Or CT2 = "" Then Return False
            Flow &= "h"
            Dim wLength As Integer = CT1.Length
            If wLength > CT2.Length Then wLength = CT2.Length
            Flow &= "i"
            If wLength = 0 Then Return False
            Flow &= "j"
            Return (CT1.Substring(0, wLength) = CT2.Substring(0, wLength))
        Catch ex As Exception
            LogError(ex, "CompareConversationTopics")
            Return False
        Finally
            LogLog("CompareConversationTopics flow = " & Flow)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the index comparisons, two missing topics (both Nothing or both empty) count as a
    ''' match. Exactly one Nothing gives False, and one empty against a non-empty topic reaches
    ''' wLength 0 and gives False. Otherwise exact equality is tried, then the shorter-length prefix
    ''' rule, e.g. "Budget" vs "Budget review" is True.
    ''' </summary>
    Friend Function CompareConversationTopics(ByRef Item1 As M2F_Mail, ByRef Item2 As M2F_Mail) As Boolean
        Dim Flow As String = "a"
        Try
            LogMethodTrace("CompareConversationTopics (2)", True)

            Dim CT1 As String = ""
            Dim CT2 As String = ""
            If Item1 Is Nothing OrElse Item2 Is Nothing Then Return False
            Flow &= "b"
            If Item1.ConversationTopic Is Nothing And Item2.ConversationTopic Is Nothing Then Return True
            Flow &= "x"
            If Item1.ConversationTopic Is Nothing OrElse Item2.ConversationTopic Is Nothing Then Return False
            Flow &= "y"
            CT1 = Item1.ConversationTopic
            Flow &= "c"
            CT2 = Item2.ConversationTopic
            Flow &= "d"
            If CT1 Is Nothing And CT2 Is Nothing Then Return True
            Flow &= "e"
            If CT1 = "" And CT2 = "" Then Return True
            Flow &= "f"
            LogValue("CT1", CT1)
            LogValue("CT2", CT2)
            If CT1.Length = CT2.Length AndAlso CT1 = CT2 Then
                Return True
            End If
            Flow &= "g"
            Dim wLength As Integer = CT1.Length
            Flow &= "h"
            If wLength > CT2.Length Then wLength = CT2.Length
            Flow &= "i"
            If wLength = 0 Then Return False
            Flow &= "j"
            Return (CT1.Substring(0, wLength) = CT2.Substring(0, wLength))
        Catch ex As Exception
            LogError(ex)
            Return False
        Finally
            LogMethodTrace("CompareConversationTopics (" & Flow & ")", False)
        End Try
    End Function
    ''' <summary>
    ''' String overload used by GetM2FParent. VB's = treats Nothing as "", so two Nothing or empty
    ''' topics match. One empty against a non-empty topic gives False before Length is touched; the
    ''' rest follows the prefix rule.
    ''' </summary>
    Friend Function CompareConversationTopics(ByVal CT1 As String, ByVal CT2 As String) As Boolean

        Dim Flow As String = "a"
        Try
            LogMethodTrace("CompareConversationTopics (3)", True)

            If CT1 = "" And CT2 = "" Then Return True
            Flow &= "b"
            LogValue("CT1", CT1)
            Flow &= "c"
            LogValue("CT2", CT2)
            Flow &= "d"
            If CT1 = "" Or CT2 = "" Then Return False
            Flow &= "f"
            If CT1.Length = CT2.Length AndAlso CT1 = CT2 Then
                Return True
            End If
            Flow &= "g"
            Dim wLength As Integer = CT1.Length
            Flow &= "h"
            If wLength > CT2.Length Then wLength = CT2.Length
            Flow &= "i"
            If wLength = 0 Then Return False
            Flow &= "j"
            Return (CT1.Substring(0, wLength) = CT2.Substring(0, wLength))
        Catch ex As Exception
            LogError(ex)
            Return False
        Finally
            LogMethodTrace("CompareConversationTopics (" & Flow & ")", False)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Both the EntryID comparison through getMAPI.CompareEntryIDs and the conversation-index
    ''' prefix match must hold, and And evaluates both. A Nothing argument throws inside the Try and
    ''' yields False.
    ''' </summary>
    Friend Function IsSameM2F_Mail(ByRef m2f1 As M2F_Mail, ByRef m2f2 As M2F_Mail) As Boolean
        Try
            Return getMAPI.CompareEntryIDs(m2f1.EntryID, m2f2.EntryID) And
            CompareConversationIndices(m2f1.ConversationIndex, m2f2.ConversationIndex)
        Catch ex As Exception
            LogError(ex, "IsSameM2F_Mail")
            Return False
        End Try
    End Function
End Module
