' Finds and creates Outlook folders and resolves default folders and stores for an Outlook add-in,
' using both the Outlook object model and a Redemption RDO session. A child folder is looked up by
' name under a parent folder and can be added if it is missing. A default folder comes either from
' the Outlook MAPI namespace or, for a given store, from RDO, and is then fetched again as an
' Outlook folder by its entry IDs. A single RDO session is kept in a module field: RDO_S creates
' it on first use and binds it to Outlook's MAPI object, and DestroyRDO_S clears it. Most failures
' are logged through PublicValues and returned as Nothing or False.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Module FolderManipulation
    ''' <summary>
    ''' Shared RDO session. It stays Nothing until RDO_S or ReportDateTime creates it, and
    ''' DestroyRDO_S sets it back to Nothing.
    ''' </summary>
    Private m_RDOSess As Redemption.RDOSession
    Private oSession As Object '  Outlook.NameSpace
    ''' <summary>
    ''' Once set, it stays set, even after DestroyRDO_S, so the success message is written at most
    ''' once.
    ''' </summary>
    Private sessionLogged As Boolean
    ''' <summary>
    ''' A lookup that throws, including one on a missing name, is caught and treated as not found.
    ''' Only when canCreate is True is a missing folder added, so with canCreate False a missing
    ''' name gives Nothing and nothing is logged. A failed Add is logged and also gives Nothing.
    ''' </summary>
    Public Function allocFolder(ByRef Name As String, ByRef ParentFolder As Outlook.MAPIFolder, ByRef canCreate As Boolean) As Outlook.MAPIFolder
        Try
            Dim tmp As Outlook.MAPIFolder = Nothing
            Try
                tmp = ParentFolder.Folders(Name)
            Catch ex As Exception
                tmp = Nothing
            End Try
            If tmp Is Nothing And canCreate Then
                tmp = ParentFolder.Folders.Add(Name) 'optional: add type. Default is olFolderInbox
            End If
            If tmp IsNot Nothing Then
                Return tmp
            Else
                Return Nothing
            End If

        Catch ex As Exception
            PublicValues.LogError(ex, "allocFolder")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works like allocFolder with creation always on: a name that isn't found is added under
    ''' ParentFolder.
    ''' </summary>
    Public Function AllocFolder2(ByRef fldrName As String, ByRef ParentFolder As Outlook.MAPIFolder) As Outlook.MAPIFolder
        Try
            Dim tmp As Outlook.MAPIFolder = Nothing
            Try
                tmp = ParentFolder.Folders(fldrName)
            Catch ex As Exception
                tmp = Nothing
            End Try
            If tmp Is Nothing Then
                tmp = ParentFolder.Folders.Add(fldrName) 'optional: add type. Default is olFolderInbox
            End If
            Return tmp
        Catch ex As Exception
            PublicValues.LogError(ex, "AllocFolder2")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' On failure this sets ErrorRaised to True, but it never sets it back to False. A caller
    ''' should pass False to learn whether this call failed.
    ''' </summary>
    Friend Function GetMAPIDefaultFolder(fStore As Outlook.Store, ByRef FolderID As Outlook.OlDefaultFolders, Optional ByRef ErrorRaised As Boolean = False) As Outlook.MAPIFolder
        Try

            Return fStore.GetDefaultFolder(FolderID)
        Catch ex As Exception
            PublicValues.LogError(ex, "GetMAPIDefaultFolder")
            ErrorRaised = True
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' With no StoreID, the folder comes from the current MAPI namespace. Otherwise the store's RDO
    ''' default folder is found, and its entry ID plus its store's entry ID are used to fetch the
    ''' same folder as an Outlook MAPIFolder. The RDO folder kind is cast straight from the Outlook
    ''' enum value.
    ''' </summary>
    Friend Function GetMAPIDefaultFolder(FolderID As Outlook.OlDefaultFolders, Optional ByVal StoreID As String = "", Optional ByVal EnableLogging As Boolean = True) As Outlook.MAPIFolder
        Dim fStore As Redemption.RDOStore = Nothing
        Dim defFldr As Redemption.RDOFolder = Nothing
        ' The Finally block clears SkipLog again on every exit, including the early Return
        ' Nothing, so the suppression lasts for this call only.
        If EnableLogging = False Then PublicValues.SkipLog = True
        Try
            If StoreID = "" Then
                Return getMAPI().GetDefaultFolder(FolderID)
            Else
                fStore = M2FMain.GetStore(StoreID)
                If fStore Is Nothing Then
                    PublicValues.LogError("GetMAPIDefaultFolder > Store Is Nothing ondanks StoreID", -346)
                    Return Nothing
                End If
                defFldr = fStore.GetDefaultFolder(CType(FolderID, Redemption.rdoDefaultFolders))
                Return getMAPI().GetFolderFromID(defFldr.EntryID, defFldr.Store.EntryID)
            End If


        Catch ex As Exception
            PublicValues.LogError(ex, "GetMAPIDefaultFolder<default fldr not found>")
            Return Nothing
        Finally
            defFldr = Nothing
            fStore = Nothing
            PublicValues.SkipLog = False
        End Try


    End Function
    ''' <summary>
    ''' Asks the add-in's Outlook instance for the MAPI namespace on each call; if that fails, the
    ''' result is Nothing.
    ''' </summary>
    Friend Function getMAPI() As Outlook.NameSpace
        Try
            Return PublicValues.MainAddIn.OLInstance.GetNamespace("MAPI")
        Catch ex As Exception
            PublicValues.LogError(ex, "GetMAPI")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' An empty Store_ID returns False without any lookup. Otherwise the result is True only when
    ''' GetMAPIDefaultFolder resolves a folder in that store.
    ''' </summary>
    Friend Function MAPIDefaultFolderExists(Store_ID As String, FolderID As Outlook.OlDefaultFolders) As Boolean
        Try
            PublicValues.Logger.MethodTrace("MAPIDefaultFolderExists", True)
            PublicValues.LogStoreID(Store_ID, "StoreID", False)
            If Store_ID = "" Then
                Return False
            Else
                Dim tmp As Boolean = (GetMAPIDefaultFolder(FolderID, Store_ID) IsNot Nothing)
                PublicValues.LogValue("Return value", tmp)
                Return tmp
            End If

        Catch ex As Exception
            PublicValues.LogError(ex, "MAPIDefaultFolderExists")
            Return False
        Finally
            PublicValues.Logger.MethodTrace("MAPIDefaultFolderExists", False)
        End Try
    End Function
    ''' <summary>
    ''' The first pass accepts only an exact, non-empty StoreID match, so an exact match always wins
    ''' over the default-store fallback in the second pass.
    ''' </summary>
    Friend Function GetRDOFolderFromStore(FolderType As Redemption.rdoDefaultFolders, Store_ID As String) As Redemption.RDOFolder
        Try
            For Each activeStore In M2FMain.MyStores
                If activeStore.StoreID <> "" AndAlso activeStore.StoreID = Store_ID Then
                    Return RDO_S.Stores(activeStore.StoreName).GetDefaultFolder(FolderType)
                End If
            Next
            For Each activeStore In M2FMain.MyStores
                ' A listed store with an empty StoreID that is the default store matches any
                ' Store_ID that no listed store carries. The first match in MyStores wins, and it is looked up in the RDO
                ' session by its name.
                If (activeStore.StoreID = "" AndAlso activeStore.IsDefaultStore) Or activeStore.StoreID = Store_ID Then
                    Return RDO_S.Stores(activeStore.StoreName).GetDefaultFolder(FolderType)
                End If
            Next
            Return Nothing
        Catch ex As Exception
            PublicValues.LogError(ex, "GetRDOFolderFromStore")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Creates the shared session by ProgID on first use and gives it Outlook's MAPIOBJECT, so RDO
    ''' works on Outlook's existing MAPI session. Later calls return the same object.
    ''' </summary>
    Public Function RDO_S() As Redemption.RDOSession
        Try
            If m_RDOSess Is Nothing Then
                '# Slow when called first time (2014-04-22)
                m_RDOSess = CreateObject("m2f_Rdm.RDOSession")
                If m_RDOSess IsNot Nothing Then m_RDOSess.MAPIOBJECT = getMAPI.MAPIOBJECT
            End If
            If sessionLogged = False Then
                ' Logging needs a logger. If none exists yet, sessionLogged stays False and the
                ' message is tried again on a later call.
                If PublicValues.Logger Is Nothing = False Then PublicValues.LogLog("RDOSession succeeded!") : sessionLogged = True
            End If
            Return m_RDOSess
        Catch ex As Exception
            PublicValues.LogError(ex, "RDOSession")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The field is cleared in Finally even if Logoff throws, so the next RDO_S call builds a new
    ''' session.
    ''' </summary>
    Public Sub DestroyRDO_S()
        Try
            If m_RDOSess IsNot Nothing Then
                m_RDOSess.Logoff()
            End If
        Catch ex As Exception
            PublicValues.LogError(ex, "DestroyRDO_S")
        Finally
            m_RDOSess = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' An empty StoreID gives the default store. Otherwise stores are matched by entry ID, counting
    ''' from 1. An ID with no match falls back to the default store when at least one store exists,
    ''' and gives Nothing when there are none.
    ''' </summary>
    Public Function OutlookStores(StoreID As String) As Redemption.RDOStore
        Try
            If StoreID = "" Then
                Return M2FMain.GetDefaultStore()
            Else
                For counter = 1 To RDO_S.Stores.Count
                    If RDO_S.Stores.Item(counter).EntryID = StoreID Then
                        Return RDO_S.Stores.Item(counter)
                    End If
                Next
                If RDO_S.Stores.Count > 0 Then
                    Return M2FMain.GetDefaultStore()
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            PublicValues.LogError(ex, "RDO>OutlookStores")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Logs on with the shared session, filters the Inbox's MAPI table by a content restriction,
    ''' and reads one column from each matching row.
    ''' </summary>
    Public Function ReportDateTime() As Date
#Region "This code is used to get the robot log back to check when the last session was initiated"
        Dim objStore As Object
        Dim Message As Object = Nothing
        Dim EntryID As String
        Dim R As Object
        Dim objFolder As Redemption.MAPITable
        Dim objUtils As Object
        If m_RDOSess Is Nothing Then
            m_RDOSess = CreateObject("m2f_Rdm.RDOSession")
        End If
        Dim criteria As Redemption.TableFilter

        m_RDOSess.Logon()
        objStore = m_RDOSess.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderInbox)
        objFolder = objStore.Items.MAPITable
        objUtils = CreateObject("Redemption.MAPIUtils")


        criteria = objFolder.Filter
        criteria.Clear()

        Dim res As Redemption.RestrictionContent = criteria.SetKind(Redemption.RestrictionKind.RES_CONTENT)
        ' The two flags combine so a value matches when it begins with the given text, in any
        ' letter case.
        res.ulFuzzyLevel = Redemption.ContentFuzzyLevel.FL_PREFIX Or Redemption.ContentFuzzyLevel.FL_IGNORECASE
        res.ulPropTag = 1703966
        res.lpProp = "REPORT.IPM"

        criteria.Restrict()

        Dim pv(0) As Object
        pv(0) = 268370178
        ' The table gets a single column, so R(0) in each row is the binary value that is turned
        ' into an entry ID below.
        objFolder.Columns = pv

        objFolder.GoToFirst()

        ' Each matching report is shown in a message box. After the loop, Message holds the last
        ' row read, so the returned date is that message's SentOn; with no report it is Date's
        ' default.
        Do
            ' After the last row, GetRow gives Nothing, which ends the loop.
            R = objFolder.GetRow()

            If IsNothing(R) = False Then
                ' HrArrayToString turns the binary value into the string form that
                ' GetMessageFromID accepts.
                EntryID = CStr(objUtils.HrArrayToString(R(0)))

                Message = m_RDOSess.GetMessageFromID(EntryID)
                MsgBox(Message.ReportText)
            End If
        Loop While IsNothing(R) = False

        If Message IsNot Nothing Then ReportDateTime = Message.SentOn

#End Region


    End Function
End Module
