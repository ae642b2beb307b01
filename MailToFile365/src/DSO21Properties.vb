' Reads and writes the OLE document properties of stored mail files through the DSOFile library,
' using one shared OleDocumentProperties reader kept in this module. PropertiesToUpdateFrom turns
' a mail into a PropertiesToUpdate record. UpdateProperties writes that record to the file, trying
' Update2 up to five times and then falling back to Update1 on a numbered copy. GetAllProps reads
' a record back, and CompareProps, DSOPropLevel, FixSubjectTitle and EFSetProps work on such
' records. GetAllProps, Update1 and Update2 close the shared reader before opening a file, and a
' close saves only when asked to. Long bodies are stored as consecutive Body0, Body1, … custom
' properties and joined again when read.
Imports System.IO
Imports DSOFile

Module DSO21Properties
    Public Const PropertySeparator As String = "#%&$*"
    ''' <summary>
    ''' Shared reader, created lazily by PropReader. PropReaderSetNothing or PropReaderClose(, True)
    ''' set it back to Nothing, and the next PropReader call then builds a fresh instance.
    ''' </summary>
    Private m_PropReader As OleDocumentProperties
    ''' <summary>
    ''' Original path remembered by MakeTemp. RestoreTemp copies the temporary file back to this
    ''' path, so MakeTemp must run before RestoreTemp.
    ''' </summary>
    Private m_TempFile As String = ""
    ''' <summary>
    ''' Starts True and goes to False only when the user answers Cancel in an error box from Update1
    ''' or Update2. After that, those boxes are no longer shown.
    ''' </summary>
    Private m_ViewMessage As Boolean = True
    ''' <summary>
    ''' Result of DSOPropLevel. NoProps means no file name or the file was not found, NormalProps
    ''' means the file exists, and MailToFileProps means the record also has a non-empty MailID.
    ''' </summary>
    Enum PropLevel
        NoProps
        NormalProps
        MailToFileProps
    End Enum
    ''' <summary>
    ''' Property record moved between mails and files. DP_ fields map to the document summary
    ''' properties and CP_ fields to named custom properties. GP_M2FName, when not empty, is the
    ''' file written in preference to GP_FullName. Writers take Author from CP_From, not DP_Author,
    ''' and Comments from the joined body. CP_HTMLBody and CP_Database are never written to a file
    ''' here.
    ''' </summary>
    Friend Structure PropertiesToUpdate
        Dim GP_FullName As String
        Dim GP_M2FName As String
        Dim GP_DestinationName As String
        Dim DP_Title As String
        Dim DP_Subject As String
        Dim DP_Author As String
        Dim DP_Comments As String
        Dim CP_To As String
        Dim CP_CC As String
        Dim CP_BCC As String
        Dim CP_From As String
        Dim CP_MailID As String
        Dim CP_Status As String
        Dim CP_FullBody As String
        Dim CP_Attachments As String
        Dim CP_DBRef As String
        Dim CP_Database As String
        Dim CP_InOut As String
        Dim CP_Conversation As String
        Dim CP_MailToFile As String
        Dim CP_OutlookVersion As String
        Dim CP_WindowsVersion As String
        Dim CP_HTMLBody As String
    End Structure
    ''' <summary>
    ''' Returns the shared reader and creates it on first use. If construction throws (for example,
    ''' when the DSOFile component is not registered), the error is logged and Nothing is returned,
    ''' so a later .Open on the result throws in the caller.
    ''' </summary>
    Friend Function PropReader() As OleDocumentProperties
        Try
            If m_PropReader Is Nothing Then
                m_PropReader = New OleDocumentProperties
            End If
            PropReader = m_PropReader
        Catch ex As Exception
            PublicValues.LogError(ex, "PropReader")
            PropReader = Nothing
        End Try

    End Function
    Friend Sub PropReaderSetNothing()
        Try
            If m_PropReader IsNot Nothing Then
                ' Close comes before dropping the reference, so an open file is released without
                ' saving pending changes.
                m_PropReader.Close()
                m_PropReader = Nothing
            End If
        Catch Ex As Exception
            PublicValues.LogError(Ex, "PropReaderSetNothing")
        End Try
    End Sub
    ''' <summary>
    ''' Closes the shared reader, optionally saving first. It returns False only when the save or
    ''' the close throws. With nothing open it returns True, and SetNothing still clears the
    ''' reference.
    ''' </summary>
    Friend Function PropReaderClose(Optional ByVal SaveFirst As Boolean = False, Optional ByVal SetNothing As Boolean = False) As Boolean
        Try

            Dim Accepted As Boolean = True
            If m_PropReader IsNot Nothing Then
                If SaveFirst Then
                    ' Saves only when something changed, so a read-only session or an unchanged
                    ' file is never written.
                    If m_PropReader.IsDirty Then
                        Try
                            m_PropReader.Save()
                        Catch Ex2 As Exception
                            PublicValues.LogError(Ex2, "m_PropReader.Save")
                            Accepted = False
                        End Try
                    End If
                End If
                ' Close runs even after a failed save; the unsaved changes are then lost, and the
                ' False result is the caller's only signal.
                m_PropReader.Close()
            End If
            If SetNothing Then
                m_PropReader = Nothing
            End If

            Return Accepted
        Catch Ex As Exception
            PublicValues.LogError(Ex, "PropReaderClose")

            Return False
        End Try
    End Function
    Public Sub PropReaderDestroy()
        PropReaderSetNothing()
    End Sub
    ''' <summary>
    ''' Builds the record to write from a mail. The To, CC, BCC, From, MailID, status, body and
    ''' attachment strings come from the Get…Format helpers. Version stamps come from PublicValues
    ''' and the language resources.
    ''' </summary>
    Public Function PropertiesToUpdateFrom(ByVal EMail As M2F_Mail) As PropertiesToUpdate
        Try
            Dim Props As PropertiesToUpdate = New PropertiesToUpdate
            ' For a Nothing mail, the record keeps every field as Nothing; the writers treat these
            ' as empty strings.
            If Not EMail Is Nothing Then
                With Props
                    .DP_Subject = EMail.MySubject
                    .DP_Title = EMail.FileTitle
                    .CP_To = GetToFormat(EMail).ToString()
                    .CP_CC = GetCCFormat(EMail)
                    .CP_BCC = GetBCCFormat(EMail)
                    .CP_From = GetFromFormat(EMail).ToString()
                    ' Like "" matches only an empty string, so NewName is prefixed only when set.
                    ' For example, NewName "Sales" on an outgoing mail turns CP_To "a@b" into
                    ' "Sales a@b"; on an incoming mail the prefix goes on CP_From instead.
                    If Not (EMail.NewName Like "") Then
                        If EMail.MailStatus = M2F_Mail.M2F_MailStatus.Outgoing Then
                            .CP_To = EMail.NewName & " " & .CP_To
                        Else
                            .CP_From = EMail.NewName & " " & .CP_From
                        End If
                    End If
                    .CP_MailID = GetMailIDFormat(EMail)
                    .CP_Status = GetStatusFormat(EMail)
                    .CP_FullBody = GetFullBody(EMail)
                    .CP_HTMLBody = GetHTMLBody(EMail)
                    .CP_Attachments = GetAttachmentsFormat(EMail)
                    If EMail.MailStatus = M2F_Mail.M2F_MailStatus.Outgoing Then
                        .CP_InOut = "Out"
                    Else
                        .CP_InOut = "In"
                    End If
                    .CP_Conversation = EMail.ConversationIndex
                    ' Resource string 10 of the constants table followed by the running
                    ' application version; stored as the MailToFile custom property.
                    .CP_MailToFile = LanReg.LAN.ResString(10, ILang.ResStringType.RSConstants, Nothing) & " " & PublicValues.CurrentAppVersion
                    .CP_OutlookVersion = PublicValues.OutlookVersion(True)
                    .CP_WindowsVersion = PublicValues.WindowsVersion()
                End With
            End If
            Return Props
        Catch Ex As Exception
            PublicValues.LogError(Ex, "PropertiesToUpdateFrom")

            ' Returning Nothing from a Structure function yields a default record whose fields are
            ' all Nothing, not a null reference.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the summary and custom properties of one file into a record. Missing values become
    ''' empty strings, and the reader is always closed and discarded on the way out. On any
    ''' exception the error is logged and a default record is returned.
    ''' </summary>
    Friend Function GetAllProps(ByVal FullName As String) As PropertiesToUpdate
        Dim DocProps As SummaryProperties = Nothing
        Dim CustProps As CustomProperties = Nothing
        ' Breadcrumb of letters appended after each step; the error log shows how far the method
        ' got before failing.
        Dim Teller As String = "a"
        Try
            ' Closes any file left open by an earlier call, without saving, because the shared
            ' reader must be closed before it can open another file.
            PropReaderClose()
            Teller += "b"
            Dim PropToFill As PropertiesToUpdate = New PropertiesToUpdate
            Dim Accepted As Boolean = True
            Dim SubTeller As Integer = 0
            Dim CustPart As String = ""
            Dim CustValue As String = ""
            ' Second argument False asks for write access; the option falls back to read-only when
            ' the file cannot be written, so reading works on write-protected files too.
            PropReader.Open(FullName, False, dsoFileOpenOptions.dsoOptionOpenReadOnlyIfNoWriteAccess)
            Teller += "c"
            ' Each property set is fetched in its own Try, so a file lacking one set still yields
            ' the other; the missing one stays Nothing and its fields are skipped.
            Try
                DocProps = PropReader.SummaryProperties
            Catch exLid As Exception
            End Try
            Teller += "d"
            Try
                CustProps = PropReader.CustomProperties
            Catch exLid2 As Exception
            End Try
            Teller += "e"
            With PropToFill
                .GP_FullName = FullName
                If Not DocProps Is Nothing Then
                    Teller += "f"
                    With DocProps
                        ' Summary values come back as Nothing when absent; they are normalised to
                        ' "" so string comparisons in CompareProps behave alike for absent and
                        ' empty.
                        If .Subject Is Nothing Then
                            PropToFill.DP_Subject = ""
                        Else
                            PropToFill.DP_Subject = .Subject
                        End If

                        If .Title Is Nothing Then
                            PropToFill.DP_Title = ""
                        Else
                            PropToFill.DP_Title = .Title
                        End If

                        If .Author Is Nothing Then
                            PropToFill.DP_Author = ""
                        Else
                            PropToFill.DP_Author = .Author
                        End If

                        If .Comments Is Nothing Then
                            PropToFill.DP_Comments = ""
                        Else
                            PropToFill.DP_Comments = .Comments
                        End If
                    End With
                End If
                ' Custom values are read through GetCustProp, which returns "" for any missing
                ' name.
                If CustProps IsNot Nothing Then
                    Teller += "g"
                    PropToFill.CP_MailID = GetCustProp(CustProps, "MailID")
                    PropToFill.CP_To = GetCustProp(CustProps, "To")
                    PropToFill.CP_CC = GetCustProp(CustProps, "CC")
                    PropToFill.CP_BCC = GetCustProp(CustProps, "BCC")
                    PropToFill.CP_From = GetCustProp(CustProps, "From")
                    PropToFill.CP_Attachments = GetCustProp(CustProps, "Attachments")
                    PropToFill.CP_MailToFile = GetCustProp(CustProps, "MailToFile")
                    PropToFill.CP_Status = GetCustProp(CustProps, "Status")
                    PropToFill.CP_InOut = GetCustProp(CustProps, "In/Out")
                    PropToFill.CP_DBRef = GetCustProp(CustProps, "Ref")
                    ' Body parts are read in index order until one is missing. For example, with
                    ' Body0 "abc", Body1 "def" and no Body2, CP_FullBody becomes "abcdef". If
                    ' Body0 is absent, the body is "". Accepted must start True because
                    ' GetCustProp only ever sets it to False.
                    CustPart = GetCustProp(CustProps, "Body" + SubTeller.ToString(), Accepted)
                    Teller += "h"
                    While Accepted
                        CustValue += CustPart
                        SubTeller += 1
                        CustPart = GetCustProp(CustProps, "Body" + SubTeller.ToString(), Accepted)
                    End While
                    Teller += "i"
                    .CP_FullBody = CustValue
                    .CP_OutlookVersion = GetCustProp(CustProps, "Outlook Version")
                    .CP_WindowsVersion = GetCustProp(CustProps, "Windows Version")
                    .CP_Conversation = GetCustProp(CustProps, "InternalID")
                    Teller += "j"
                    ' The database name is not stored in the file, so it is always returned empty.
                    .CP_Database = ""
                End If
            End With
            Teller += "k"
            Return PropToFill
        Catch Ex As Exception
            PublicValues.LogError(Ex, "GetAllProps (" + Teller + ")")

            Return Nothing
        Finally
            CustProps = Nothing
            DocProps = Nothing
            ' Closes without saving and drops the reader, so the next caller starts with a fresh
            ' instance.
            PropReaderClose(, True)
        End Try
    End Function

    ''' <summary>
    ''' Compares the fields that the writers store, field by field; the first difference returns
    ''' False. Author, Comments, the version stamps and MailToFile are not compared. Any exception
    ''' also returns False.
    ''' </summary>
    Friend Function CompareProps(ByVal Props1 As PropertiesToUpdate, ByVal Props2 As PropertiesToUpdate) As Boolean
        Try
            If Props1.DP_Title <> Props2.DP_Title Then
                Return False
            End If

            If Props1.DP_Subject <> Props2.DP_Subject Then
                Return False
            End If

            If Props1.CP_To <> Props2.CP_To Then
                Return False
            End If

            If Props1.CP_CC <> Props2.CP_CC Then
                Return False
            End If

            If Props1.CP_BCC <> Props2.CP_BCC Then
                Return False
            End If

            If Props1.CP_From <> Props2.CP_From Then
                Return False
            End If

            ' Compares MailIDs while ignoring the two characters at zero-based positions 17 and
            ' 18. For example, "AAAAAAAAAAAAAAAAA12rest" and "AAAAAAAAAAAAAAAAA99rest" count as
            ' equal. A MailID shorter than 19 characters, or Nothing, makes Substring throw, and
            ' the catch returns False.
            If Props1.CP_MailID.Substring(0, 17) + Props1.CP_MailID.Substring(19) <> Props2.CP_MailID.Substring(0, 17) + Props2.CP_MailID.Substring(19) Then
                Return False
            End If

            If Props1.CP_Status <> Props2.CP_Status Then
                Return False
            End If

            If Props1.CP_FullBody <> Props2.CP_FullBody Then
                Return False
            End If

            If Props1.CP_Attachments <> Props2.CP_Attachments Then
                Return False
            End If

            If Props1.CP_DBRef <> Props2.CP_DBRef Then
                Return False
            End If

            If Props1.CP_Database <> Props2.CP_Database Then
                Return False
            End If

            If Props1.CP_InOut <> Props2.CP_InOut Then
                Return False
            End If

            If Props1.CP_Conversation <> Props2.CP_Conversation Then
                Return False
            End If

            Return True
        Catch Ex As Exception
            PublicValues.LogError(Ex, "CompareProps")

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes a record to its file. GP_M2FName is used, or GP_FullName when that is empty. Up to
    ''' five attempts are made through Update2. If all fail, the record is written to a numbered
    ''' copy through Update1. CopyPart and NieuwNaam are set only when that copy was updated;
    ''' otherwise they keep the caller's values.
    ''' </summary>
    Public Sub UpdateProperties(ByRef EMailProps As PropertiesToUpdate, Optional ByRef CopyPart As String = "", Optional ByRef NieuwNaam As String = "")
        Dim Teller As String = "a"
        Try
            Dim Trials As Integer = 0
            Dim Success As Boolean = False
            Dim Addition As String = ""
            Dim FullName As String = EMailProps.GP_M2FName
            PublicValues.LogMethodTrace("UpdateProperties")
            If FullName = "" Then FullName = EMailProps.GP_FullName
            ' A read-only file is logged and skipped without any attempt, so neither the retries
            ' nor the copy fallback run.
            If FileSystemManipulation.isReadOnly(FullName) Then
                LogLog("Geen Property-update. Bestand '" & FullName & "' is readonly")
                Exit Sub
            End If
            Teller += "b"
            Do
                Trials += 1
                Teller += "2"
                LogLog("Poging " & Trials.ToString())
                ' Attempts two to five pass the record through RefillProps before retrying, so
                ' EMailProps, being ByRef, is replaced in the caller too.
                If Trials > 1 Then
                    Teller += "3"
                    Dim dummy As PropertiesToUpdate = EMailProps
                    Teller += "4"
                    EMailProps = RefillProps(dummy)
                End If
                Teller += "5"
                Success = Update2(EMailProps)
                Teller += "6"
                Teller += "c"
            Loop Until (Success Or Trials >= 5)
            If Not Success Then
                LogLog("Niet gelukt. Nu kopieren")
                Teller += "d"
                ' The copy fallback only applies to names ending in .msg or .m2f, compared without
                ' regard to case; other files are left unchanged after five failures.
                If LCase(Right(FullName, 4)) Like ".msg" Or LCase(Right(FullName, 4)) Like ".m2f" Then
                    Teller += "e"
                    Dim NewName As String = Copy1(FullName, Addition)
                    If NewName Like "" Then
                        LogLog("Kopieren NIET gelukt!")
                    Else
                        LogLog("Kopieren WEL gelukt!")
                        LogValue("Gekopieerd bestand", NewName)

                        Teller += "f"
                        ' Update1 writes to the copy, not the original; on success the caller
                        ' receives the suffix, for example "_1", and the copy's full path.
                        If Update1(EMailProps, NewName) Then
                            LogLog("UpdateProps TOCH WEL gelukt!")
                            CopyPart = Addition
                            Teller += "g"
                            NieuwNaam = NewName
                        Else
                            LogLog("UpdateProps WEER NIET gelukt!")
                            Teller += "h"
                        End If
                    End If
                End If
            End If
            Exit Sub
        Catch ex As Exception
            PublicValues.LogError(ex, "[Flow=" + Teller + "]")

        Finally
            PublicValues.LogMethodTrace("UpdateProperties", False)
        End Try
    End Sub
    ''' <summary>
    ''' Writes a record into FullName and escalates when the summary properties will not take the
    ''' values. First it reopens and retries. If that also fails, it writes into a numbered copy and
    ''' afterwards copies that copy back over FullName. Returns False when every route failed or the
    ''' final save failed.
    ''' </summary>
    Private Function Update1(ByVal EMailProps As PropertiesToUpdate, ByVal FullName As String) As Boolean
        Dim DocProps As SummaryProperties = Nothing
        Dim CustProps As CustomProperties = Nothing
        Dim Body As String = ""
        Dim NewName As String = ""
        Dim tmpNewName As String
        Dim Accepted As Boolean
        Dim CopyBack As Boolean = False
        Dim Teller As String = "a"
        Try
            PublicValues.LogMethodTrace("Update1")
            PublicValues.LogValue("FullName", FullName)
            Try
                Teller += "1"
                ' Drops the shared reader entirely, rather than just closing it, so the open uses
                ' a fresh instance.
                PropReaderSetNothing()
                Teller += "2"
                PropReader.Open(FullName, False, dsoFileOpenOptions.dsoOptionOpenReadOnlyIfNoWriteAccess)
                Teller += "3"
                DocProps = PropReader.SummaryProperties
            Catch Ex As Exception
                Teller += "4"
                PublicValues.LogError(Ex, "Update1 > 'DocProps = PropReader.SummaryProperties'")
            End Try
            Teller += "d"
            Accepted = True
            If Not DocProps Is Nothing Then
                ' The second UpdateSummaryProps runs on a freshly created reader; only if that
                ' fails too is a copy made with Copy1.
                If Not UpdateSummaryProps(DocProps, EMailProps) Then
                    PropReaderSetNothing()
                    PropReader.Open(FullName, False, dsoFileOpenOptions.dsoOptionOpenReadOnlyIfNoWriteAccess)
                    If Not PropReader Is Nothing Then
                        DocProps = PropReader.SummaryProperties
                        If Not UpdateSummaryProps(DocProps, EMailProps) Then
                            tmpNewName = Copy1(FullName, NewName)
                            If Not tmpNewName Like "" Then
                                PropReaderSetNothing()
                                PropReader.Open(tmpNewName, False, dsoFileOpenOptions.dsoOptionOpenReadOnlyIfNoWriteAccess)
                                If Not PropReader Is Nothing Then
                                    DocProps = PropReader.SummaryProperties
                                    LogValue("NewName", tmpNewName)
                                    If Not UpdateSummaryProps(DocProps, EMailProps) Then
                                        PublicValues.LogError("weer niet gelukt!", -221)
                                        Accepted = False
                                    Else
                                        LogLog("Gelukt! Nu kopieren")
                                        ' Remembers that the properties now live in the copy,
                                        ' which must be copied back over the original after
                                        ' saving.
                                        CopyBack = True
                                    End If
                                Else
                                    PublicValues.LogError("PropReader Is Nothing", -222)
                                    Accepted = False
                                End If
                            Else
                                PublicValues.LogError("NewName is empty", -223)
                                Accepted = False
                            End If
                        End If
                    Else
                        PublicValues.LogError("PropReader Is Nothing", -224)
                        Accepted = False
                    End If
                End If
                ' Custom properties come from whichever file the reader has open at this point,
                ' which is the copy when CopyBack is set.
                CustProps = PropReader.CustomProperties
                Teller += "e"
                UpdateCustomProperty(CustProps, "To", EMailProps.CP_To)
                Teller += "f"
                UpdateCustomProperty(CustProps, "CC", EMailProps.CP_CC)
                UpdateCustomProperty(CustProps, "BCC", EMailProps.CP_BCC)
                UpdateCustomProperty(CustProps, "From", EMailProps.CP_From)
                UpdateCustomProperty(CustProps, "Attachments", EMailProps.CP_Attachments)
                UpdateCustomProperty(CustProps, "MailToFile", EMailProps.CP_MailToFile)
                UpdateCustomProperty(CustProps, "MailID", EMailProps.CP_MailID)
                UpdateCustomProperty(CustProps, "Status", EMailProps.CP_Status)
                UpdateCustomProperty(CustProps, "In/Out", EMailProps.CP_InOut)
                If Not EMailProps.CP_DBRef Like "" Then
                    UpdateCustomProperty(CustProps, "Ref", EMailProps.CP_DBRef)
                End If
                ' The body is cut by LenSplit using 255 and the MaxBodyLines setting. Each piece
                ' is stored as Body0, Body1, …, the names GetAllProps walks through in order.
                Dim ExplodedPart() As String = LenSplit(EMailProps.CP_FullBody, 255, LanReg.REG.MaxBodyLines)
                Dim i As Integer
                For i = LBound(ExplodedPart) To UBound(ExplodedPart)
                    ' False stops UpdateCustomProperty from writing the body text into its error
                    ' log entry.
                    UpdateCustomProperty(CustProps, "Body" & CStr(i), ExplodedPart(i), False)
                    Body += ExplodedPart(i)
                Next i
                UpdateCustomProperty(CustProps, "Outlook Version", EMailProps.CP_OutlookVersion)
                UpdateCustomProperty(CustProps, "Windows Version", EMailProps.CP_WindowsVersion)
                UpdateCustomProperty(CustProps, "InternalID", EMailProps.CP_Conversation)
                Teller += "g"
                ' Comments receives the joined pieces, so it reflects any cut made by LenSplit
                ' rather than the full original body.
                If Not DocProps.Comments = Body Then
                    DocProps.Comments = Body
                End If
                Teller += "h"
                ' Reads MailID back to confirm the write; a mismatch is only logged and does not
                ' change the result.
                If Not CustomPropertyHasValue(CustProps, "MailID", EMailProps.CP_MailID) Then
                    PublicValues.LogError(FullName & " has not had its properties updated.", 0)
                End If
                If CopyBack Then
                    ' Saves the copy and discards the reader before File.Copy, so the copy is
                    ' closed before it overwrites the original. If the save fails, the original is
                    ' left unchanged and False is returned.
                    If PropReaderClose(True, True) Then
                        File.Copy(tmpNewName, FullName, True)
                        LogLog("Gekopieerd naar: " + FullName)
                    Else
                        Accepted = False
                    End If
                End If
            Else
                PublicValues.LogError("Document properties not initialized", 0)
            End If
            Return Accepted
        Catch ex As Exception
            ' The message box is skipped when LegacyBezig is set and the ContinueLegacy setting
            ' evaluates true; the error is logged in every case.
            If Not LegacyBezig OrElse Not GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "ContinueLegacy", "") Then
                ' ViewMessage(False) only reads the flag. Cancel calls ViewMessage(True), which
                ' turns off these boxes for the rest of the run.
                If ViewMessage(False) AndAlso MsgBox(ex.Message, MsgBoxStyle.OkCancel + MsgBoxStyle.Critical, "MailToFile") = MsgBoxResult.Cancel Then
                    ViewMessage(True)
                End If
            End If
            PublicValues.LogError(ex, "(Flow=" & Teller & ") ")
            Update1 = False
        Finally
            If Not CustProps Is Nothing Then
                CustProps = Nothing
            End If
            If Not DocProps Is Nothing Then
                DocProps = Nothing
            End If
            ' Saves pending changes, if any, and closes on every exit path, including after an
            ' exception.
            PropReaderClose(True)
            PublicValues.LogMethodTrace("Update1", False)
        End Try
    End Function
    ''' <summary>
    ''' Main write path used by UpdateProperties. It opens the target once, sets the summary and
    ''' custom properties, and saves. It returns True only when the save succeeded and the custom
    ''' properties could be obtained; any exception returns False so that the caller retries.
    ''' </summary>
    Private Function Update2(ByVal EMailProps As PropertiesToUpdate) As Boolean
        Dim DocProps As SummaryProperties = Nothing
        Dim CustProps As CustomProperties = Nothing
        Dim Teller As String = "a"
        Dim Result As Boolean = True
        Try
            PublicValues.LogMethodTrace("Update2")
            Dim FullName As String = EMailProps.GP_M2FName
            Dim Body As String = ""
            If FullName = "" Then FullName = EMailProps.GP_FullName
            PublicValues.LogValue("FullName", FullName)
            Try
                Teller += "1"
                ' Closes without saving anything left open before opening the target.
                PropReaderClose()
                Teller += "2"
                PropReader.Open(FullName, False, dsoFileOpenOptions.dsoOptionOpenReadOnlyIfNoWriteAccess)
                Teller += "3"
                DocProps = PropReader.SummaryProperties
            Catch Ex As Exception
                Teller += "4"
                PublicValues.LogError(Ex, "Update1 > 'DocProps = PropReader.SummaryProperties'")
            End Try
            ' Fetched separately from the summary properties so that a failure there does not
            ' prevent the custom properties being written.
            Try
                Teller += "5"
                CustProps = PropReader.CustomProperties
                Teller += "6"
            Catch Ex As Exception
                Teller += "7"
                PublicValues.LogError(Ex, "Update2 > 'CustProps = PropReader.CustomProperties'")
            End Try
            If Not DocProps Is Nothing Then
                With DocProps
                    Teller += "b"
                    If Not .Title = EMailProps.DP_Title.ToString Then .Title = EMailProps.DP_Title.ToString
                    If Not .Subject = EMailProps.DP_Subject.ToString Then .Subject = EMailProps.DP_Subject.ToString
                    ' Author is set from CP_From, not from DP_Author.
                    If Not .Author = EMailProps.CP_From.ToString Then .Author = EMailProps.CP_From.ToString
                End With
            End If
            If Not CustProps Is Nothing Then
                Teller += "c"
                UpdateCustomProperty(CustProps, "To", EMailProps.CP_To)
                UpdateCustomProperty(CustProps, "CC", EMailProps.CP_CC)
                UpdateCustomProperty(CustProps, "BCC", EMailProps.CP_BCC)
                UpdateCustomProperty(CustProps, "From", EMailProps.CP_From)
                UpdateCustomProperty(CustProps, "Attachments", EMailProps.CP_Attachments)
                UpdateCustomProperty(CustProps, "MailToFile", EMailProps.CP_MailToFile)
                UpdateCustomProperty(CustProps, "MailID", EMailProps.CP_MailID)
                Teller += "d"
                UpdateCustomProperty(CustProps, "Status", EMailProps.CP_Status)
                UpdateCustomProperty(CustProps, "In/Out", EMailProps.CP_InOut)
                UpdateCustomProperty(CustProps, "Ref", EMailProps.CP_DBRef)
                Teller += "e"
                ' Unlike Update1, this path runs the body through ConvertToUnicode before
                ' splitting it into Body0, Body1, … parts.
                Dim tmp As String = ConvertToUnicode(EMailProps.CP_FullBody)
                Dim ExplodedPart() As String = LenSplit(tmp, 255, LanReg.REG.MaxBodyLines)
                Dim i As Integer
                Teller += "f"
                For i = LBound(ExplodedPart) To UBound(ExplodedPart)
                    Teller += "g"
                    UpdateCustomProperty(CustProps, "Body" & CStr(i), ExplodedPart(i), False)
                    Body += ExplodedPart(i)
                Next i
                Teller += "h"
                UpdateCustomProperty(CustProps, "Outlook Version", EMailProps.CP_OutlookVersion)
                UpdateCustomProperty(CustProps, "Windows Version", EMailProps.CP_WindowsVersion)
                UpdateCustomProperty(CustProps, "InternalID", EMailProps.CP_Conversation)
                Teller += "i"
                If DocProps IsNot Nothing Then
                    ' Comments is cleared before being set to the joined body.
                    DocProps.Comments = ""
                    DocProps.Comments = Body
                End If
                Teller += "j"
                If Not CustomPropertyHasValue(CustProps, "MailID", EMailProps.CP_MailID) Then
                    Teller += "k"
                    PublicValues.LogError(FullName & " has not had its properties updated.", 0)
                End If
            End If
            ' Saves only if something changed. The reader stays alive but closed, ready for the
            ' next attempt.
            Result = PropReaderClose(True)
            ' Without custom properties nothing but the summary was written, which counts as a
            ' failure so that UpdateProperties tries again.
            If CustProps Is Nothing Then
                Result = False
            End If
            Return Result
        Catch ex As Exception
            If Not LegacyBezig OrElse Not GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "ContinueLegacy", "") Then
                If ViewMessage(False) AndAlso MsgBox(ex.Message, MsgBoxStyle.OkCancel + MsgBoxStyle.Critical, "MailToFile") = MsgBoxResult.Cancel Then
                    ViewMessage(True)
                End If
            End If
            PublicValues.LogError(ex, "(Flow=" & Teller & ") ")
            ' Closes without saving, so a half-written state from the failed attempt is dropped
            ' before the next retry.
            PropReaderClose()

            Update2 = False
        Finally
            If Not CustProps Is Nothing Then
                CustProps = Nothing
            End If
            If Not DocProps Is Nothing Then
                DocProps = Nothing
            End If
            PublicValues.LogMethodTrace("Update2", False)
        End Try

    End Function
    ''' <summary>
    ''' Returns a field-by-field copy of the record. The first whole-record assignment already
    ''' carries every field, including GP_M2FName, which the list below does not name. On an
    ''' exception, the input is returned unchanged.
    ''' </summary>
    Private Function RefillProps(ByVal Props As PropertiesToUpdate) As PropertiesToUpdate
        Try
            RefillProps = Props
            With Props
                RefillProps.GP_FullName = Props.GP_FullName
                RefillProps.GP_DestinationName = Props.GP_DestinationName
                RefillProps.DP_Title = Props.DP_Title
                RefillProps.DP_Subject = Props.DP_Subject
                RefillProps.DP_Author = Props.DP_Author
                RefillProps.DP_Comments = Props.DP_Comments
                RefillProps.CP_To = Props.CP_To
                RefillProps.CP_CC = Props.CP_CC
                RefillProps.CP_BCC = Props.CP_BCC
                RefillProps.CP_From = Props.CP_From
                RefillProps.CP_MailID = Props.CP_MailID
                RefillProps.CP_MailID = Props.CP_MailID
                RefillProps.CP_Status = Props.CP_Status
                RefillProps.CP_FullBody = Props.CP_FullBody
                RefillProps.CP_Attachments = Props.CP_Attachments
                RefillProps.CP_DBRef = Props.CP_DBRef
                RefillProps.CP_Database = Props.CP_Database
                RefillProps.CP_InOut = Props.CP_InOut
                RefillProps.CP_Conversation = Props.CP_Conversation
                RefillProps.CP_MailToFile = Props.CP_MailToFile
                RefillProps.CP_OutlookVersion = Props.CP_OutlookVersion
                RefillProps.CP_WindowsVersion = Props.CP_WindowsVersion
                RefillProps.CP_HTMLBody = Props.CP_HTMLBody
            End With

        Catch ex As Exception
            PublicValues.LogError(ex, "RefillProps")
            Return Props
        End Try
    End Function
    ''' <summary>
    ''' Copies a .msg or .m2f file to the first free numbered name and returns the new path;
    ''' Addition receives the suffix. It returns "" for other extensions or on any error, including
    ''' a failed copy.
    ''' </summary>
    Private Function Copy1(ByRef FullName As String, ByRef Addition As String) As String
        Dim Teller As Short

        On Error GoTo L0
        If Not (LCase(Right(FullName, 4)) Like ".msg" Or LCase(Right(FullName, 4)) Like ".m2f") Then
            Copy1 = ""
            Exit Function
        End If
        Dim NewName As String
        ' Counts up from 1 until the name is not taken. For example, "C:\M\Mail.m2f" with
        ' "C:\M\Mail_1.msg" present gives "C:\M\Mail_2.msg" and Addition "_2".
        Do
            Teller += 1
            NewName = Left(FullName, Len(FullName) - 4) & "_" & Teller & ".msg"
        Loop Until Not File.Exists(NewName)

        RenameVariableToM2F(NewName)
        ' The third argument True lets the copy overwrite a file already at NewName.
        File.Copy(FullName, NewName, True)
        Addition = "_" + CStr(Teller)
        Return NewName
L0:
        Return ""
    End Function
    ''' <summary>
    ''' True only when the property exists and its text equals Value under StrComp's default
    ''' comparison; a missing property gives False.
    ''' </summary>
    Private Function CustomPropertyHasValue(ByRef CustProps As DSOFile.CustomProperties, ByRef Field As String, ByRef Value As String) As Boolean
        Try
            If CustomPropertyFieldExists(CustProps, Field) Then
                Return (StrComp(CStr(CustProps.Item(Field).Value), Value) = 0)
            Else
                Return False
            End If
        Catch Ex As Exception
            PublicValues.LogError(Ex, "CustomPropertyHasValue")

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets Title, Subject and Author from the record only where they differ, so unchanged values
    ''' cause no write. Any exception returns False, which makes Update1 reopen the file and, if
    ''' needed, fall back to a copy.
    ''' </summary>
    Private Function UpdateSummaryProps(ByRef SummProps As SummaryProperties, ByRef EMailProps As PropertiesToUpdate) As Boolean
        Try
            With SummProps
                If Not .Title = EMailProps.DP_Title Then
                    .Title = EMailProps.DP_Title.ToString
                End If
                If Not .Subject = EMailProps.DP_Subject Then
                    .Subject = EMailProps.DP_Subject.ToString
                End If
                If Not .Author = EMailProps.CP_From Then
                    .Author = EMailProps.CP_From.ToString
                End If
            End With
            Return True
        Catch Ex As Exception
            PublicValues.LogError(Ex, "UpdateSummaryProps")

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Replaces one custom property by removing it and adding it again. An empty or Nothing value
    ''' therefore deletes the property, and an empty field name does nothing. Errors are logged and
    ''' not rethrown.
    ''' </summary>
    Private Sub UpdateCustomProperty(ByRef CustProps As CustomProperties, ByRef Field As String, ByRef Value As String, Optional ByRef InhoudLoggen As Boolean = True)
        Try
            If Field = "" Then
                Exit Sub
            End If
            Dim Waarde As String = ""
            If Value IsNot Nothing Then
                Waarde = Value.ToString()
            End If
            If CustomPropertyFieldExists(CustProps, Field) Then
                CustProps.Item(Field).Remove()
            End If
            If Waarde <> "" Then
                CustProps.Add(Field, Waarde)
            End If
        Catch ex As Exception
            PublicValues.LogError(ex, "UpdateCustomProperty (" & Field & "=" & Value.ToString() & ")")
        End Try
    End Sub
    ''' <summary>
    ''' DSOFile's Item throws for an unknown name, so the exception is what reports a missing
    ''' property here.
    ''' </summary>
    Private Function CustomPropertyFieldExists(ByRef CustProps As CustomProperties, ByRef Field As String) As Boolean
        Try
            Return (CustProps.Item(Field) IsNot Nothing)
        Catch Ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads one custom property straight from a file. Marker strings in angle brackets report a
    ''' missing file or missing property sets, "" means the property is absent, and the reader is
    ''' closed and discarded afterwards.
    ''' </summary>
    Public Function GetCustomPropertyFromFile(ByRef FullName As String, ByRef CustomFileProperty As String) As String
        Dim DocProps As SummaryProperties = Nothing
        Dim CustProps As CustomProperties = Nothing
        Try
            If Not File.Exists(FullName) Then
                Return "<File not found>"
            End If
            ' Second argument True opens the file read-only, since only reading takes place here.
            PropReader.Open(FullName, True, dsoFileOpenOptions.dsoOptionOpenReadOnlyIfNoWriteAccess)
            DocProps = PropReader.SummaryProperties
            If DocProps Is Nothing Then
                Return "<DocProps Is Nothing>"
            End If
            CustProps = PropReader.CustomProperties
            If CustProps Is Nothing Then
                Return "<CustProps Is Nothing>"
            End If
            If CustomPropertyFieldExists(CustProps, CustomFileProperty) Then
                Return CStr(CustProps.Item(CustomFileProperty).Value)
            Else
                Return ""
            End If
        Catch Ex As Exception
            PublicValues.LogError(Ex, "GetCustomPropertyFromFile")

            Return ""
        Finally
            If Not CustProps Is Nothing Then
                CustProps = Nothing
            End If
            If Not DocProps Is Nothing Then
                DocProps = Nothing
            End If
            PropReaderClose(, True)
        End Try

    End Function
    ''' <summary>
    ''' Works out the subject text to show for a stored mail, from its title, subject and file name.
    ''' It may also rewrite Props.DP_Title, and it fills RefVoorloop and NaamZonderExt for the
    ''' caller. For a non-.msg or missing file, the result is simply the file name without folder.
    ''' On error the file name is returned.
    ''' </summary>
    Public Function FixSubjectTitle(ByRef Props As PropertiesToUpdate, ByRef RefVoorloop As String, ByRef NaamZonderExt As String, Optional ByRef ErrMsg As String = "") As String
        Try
            Dim Tmp As String = ""
            Dim tmpTitle As String
            Dim tmpSubject As String
            Dim tmpSubject2 As String
            Dim Pos1 As Short
            Dim FullName As String = Props.GP_FullName
            ' Takes the text after the last backslash; only a lower-case ".msg" ending is removed
            ' here.
            NaamZonderExt = FullName.Substring(FullName.LastIndexOf("\") + 1)
            If NaamZonderExt.EndsWith(".msg") Then NaamZonderExt = NaamZonderExt.Substring(0, NaamZonderExt.Length - 4)
            If IsMsgFile(FullName) Then
                tmpTitle = Props.DP_Title
                tmpSubject = Props.DP_Subject
                tmpSubject2 = NaamZonderExt
                ' A title of two ChrW(1) characters is treated as no title.
                If tmpTitle = ChrW(1) & ChrW(1) Then
                    tmpTitle = ""
                End If
                If Not tmpTitle = "" Then
                    If tmpTitle.Contains(" >]") Then
                        tmpTitle = RemoveFromNew(tmpTitle, " >]")
                    End If
                End If
                If StrComp(Props.DP_Title, tmpTitle, CompareMethod.Text) <> 0 Then ' gevaarlijk (te ruime intepretatie)?
                    Props.DP_Title = tmpTitle
                End If
                ' With DateFirst set, the leading part of the file name as long as today's date
                ' text is skipped. For example, if that text is 10 characters, the subject starts
                ' at character 11 and ends before the first SignOpen.
                If LanReg.REG.DateFirst Then
                    Pos1 = Conversions.M2FDateFormat(Now(), False).Length
                    If Pos1 > 0 Then
                        tmpSubject2 = LTrim(Mid(tmpSubject2, Pos1 + 1))
                        Pos1 = InStr(tmpSubject2, PublicValues.SignOpen())
                        If Pos1 > 0 Then
                            tmpSubject2 = Trim(Left(tmpSubject2, Pos1 - 1))
                        End If
                    End If
                Else
                    ' Without an opening sign and with a title present, the title is taken as is;
                    ' otherwise a leading date prefix and everything from SignOpen onward are
                    ' stripped from the file name.
                    If PublicValues.SignOpen = "" And Not Props.DP_Title = "" Then
                        tmpSubject2 = Props.DP_Title
                    Else
                        If LanReg.REG.UsePrefix Then
                            If StartsWithPrefix(tmpSubject2) Then
                                tmpSubject2 = tmpSubject2.Substring(LanReg.REG.PrefixDate.Length).Trim
                            End If
                        End If
                        Pos1 = InStr(tmpSubject2, PublicValues.SignOpen)
                        If Pos1 > 0 Then
                            tmpSubject2 = tmpSubject2.Substring(0, Pos1 - 1).TrimEnd
                        ElseIf tmpSubject2 = "" Then
                            tmpSubject2 = Props.DP_Title
                        End If
                    End If
                End If
                ' Priority of the returned text: title, then subject, then the subject derived
                ' from the file name when both are empty.
                If tmpTitle = "" And tmpSubject = "" Then
                    Tmp = tmpSubject2
                Else
                    If tmpTitle = "" Then
                        Tmp = tmpSubject
                    Else
                        Tmp = tmpTitle
                    End If
                    ' Takes the reference part of the subject. For "Hello Ref 123 - x" with
                    ' separator "-", S1 is 6 and S2 is 15. Mid(…, 7, 9) gives "Ref 123 -", and
                    ' RefVoorloop becomes " Ref 123 -", including the separator.
                    Dim S1 As Short = InStr(tmpSubject, " Ref ")
                    If S1 > 0 Then
                        Dim S2 As Short = InStr(S1, tmpSubject, LanReg.REG.BBVoorloopSeparator)
                        If S2 > 0 And S2 > S1 Then
                            RefVoorloop = " " + Trim(Mid(tmpSubject, S1 + 1, S2 - S1))
                        End If
                    End If
                End If
                ' check NaamZonderExt van Title (gevaarlijk?)
                If StrComp(Trim(FilterFileASCII(FixTitle(Props.DP_Title))), tmpSubject2, CompareMethod.Text) <> 0 Then
                    ' The title is replaced by the subject from the file name when its cleaned
                    ' form differs from it, compared without regard to case.
                    Props.DP_Title = tmpSubject2
                End If
                ' As a last resort, the file name is cut before the first marker found, checking "
                ' VERZ_AAN", " SENT_TO", " ONTV_VAN" and " RCVD_FR" in that order.
                If Tmp = "" Then
                    Pos1 = InStr(NaamZonderExt, " VERZ_AAN")
                    If Pos1 > 0 Then
                        Tmp = Left(NaamZonderExt, Pos1 - 1)
                    Else
                        Pos1 = InStr(NaamZonderExt, " SENT_TO")
                        If Pos1 > 0 Then
                            Tmp = Left(NaamZonderExt, Pos1 - 1)
                        Else
                            Pos1 = InStr(NaamZonderExt, " ONTV_VAN")
                            If Pos1 > 0 Then
                                Tmp = Left(NaamZonderExt, Pos1 - 1)
                            Else
                                Pos1 = InStr(NaamZonderExt, " RCVD_FR")
                                If Pos1 > 0 Then
                                    Tmp = Left(NaamZonderExt, Pos1 - 1)
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                Tmp = NaamZonderExt
            End If
            ' The markers are removed from the result wherever they still occur, whichever branch
            ' produced it.
            Tmp = Tmp.Trim
            Tmp = Tmp.Replace(" VERZ_AAN", "")
            Tmp = Tmp.Replace(" SENT_TO", "")
            Tmp = Tmp.Replace(" ONTV_VAN", "")
            Tmp = Tmp.Replace(" RCVD_FR", "")
            FixSubjectTitle = Tmp
            Exit Function
        Catch ex As Exception
            PublicValues.LogError(ex, "FixSubjectTitle (vh SubjectIn)")
            FixSubjectTitle = NaamZonderExt
        End Try
    End Function
    ''' <summary>
    ''' Checks whether strInput starts with the shape of the configured date prefix. Prefix
    ''' positions holding a character from OnlyDateTimeChars must be digits in the input, and all
    ''' other positions must match exactly. An empty input or prefix gives True, because the loop
    ''' does not run.
    ''' </summary>
    Private Function StartsWithPrefix(ByVal strInput As String, Optional ByVal MaxCheck As Integer = -1) As Boolean
        Try
            Dim CharString As String = ""
            Dim CharPrefix As String = ""
            Dim Prefix As String = LanReg.REG.PrefixDate
            ' Only the shorter of the two lengths is checked. A positive MaxCheck raises the upper
            ' index through max, and an index past either string makes Substring throw, which
            ' returns False.
            Dim MaxTeller As Integer = min(strInput.Length, Prefix.Length) - 1
            Dim Teller As Integer
            If MaxCheck > 0 Then
                MaxTeller = max(MaxTeller, MaxCheck)
            End If
            For Teller = 0 To MaxTeller
                CharString = strInput.Substring(Teller, 1)
                CharPrefix = Prefix.Substring(Teller, 1)
                If OnlyDateTimeChars().Contains(CharPrefix) Then
                    If CharString >= "0" And CharString <= "9" Then
                        'prima
                    Else
                        Return False
                    End If
                ElseIf CharString <> CharPrefix Then
                    Return False
                End If
            Next
            Return True
        Catch Ex As Exception
            PublicValues.LogError(Ex, "StartsWithPrefix")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' True only when FileFound accepts the name and its extension after the last dot is ".msg",
    ''' compared without regard to case.
    ''' </summary>
    Private Function IsMsgFile(ByRef FullName As String) As Boolean
        Dim Dummy As String
        Dummy = FullName
        Dim CheckFound As String = ""
        If FileFound(Dummy, CheckFound) Then
            Return (StrComp(GetFromWhereRev(FullName, ".", True), ".msg", CompareMethod.Text) = 0)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Classifies a record by what it holds and returns the found MailID through M2FID. Being
    ''' called with an empty name or a missing file leaves the result at NoProps, and an exception
    ''' leaves it at whatever level was already reached.
    ''' </summary>
    Public Function DSOPropLevel(ByRef Props As PropertiesToUpdate, Optional ByRef M2FID As String = "") As PropLevel
        Dim Author As String
        DSOPropLevel = PropLevel.NoProps
        Try
            PublicValues.LogMethodTrace("DSOPropLevel")
            If Props.GP_FullName = "" Then
                LogLog("Not even filename found in AllProps")
                Exit Function
            Else
                Dim FullName As String = Props.GP_FullName
                Dim NewName As String = ""
                If Not FileFound(FullName, NewName) Then
                    LogLog("(file not found)")
                    Exit Function
                End If
            End If
            Author = Props.DP_Author
            DSOPropLevel = PropLevel.NormalProps
            PublicValues.LogValue("Author", Author)
            Dim E_M2FID As String = Props.CP_MailID
            PublicValues.LogValue("M2FID", E_M2FID)
            M2FID = E_M2FID
            ' A non-empty MailID is what marks the file as written by this program.
            If Not E_M2FID = "" Then
                DSOPropLevel = PropLevel.MailToFileProps
            End If
            PublicValues.LogValue("DSOPropLevel", DSOPropLevel.ToString)
        Catch ex As Exception
            PublicValues.LogError(ex, "")
        Finally
            PublicValues.LogMethodTrace("DSOPropLevel", False)
        End Try

    End Function
    ''' <summary>
    ''' Returns a custom property's text, or "" when it is missing. Found is only ever set to False
    ''' and never back to True, so callers looping on it must start it at True.
    ''' </summary>
    Private Function GetCustProp(ByVal CustProps As DSOFile.CustomProperties, ByVal PropName As String, Optional ByRef Found As Boolean = True) As String
        Try
            If CustomPropertyFieldExists(CustProps, PropName) Then
                Return CustProps.Item(PropName).Value.ToString
            Else
                Found = False
                Return ""
            End If
        Catch
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Copies the record into the shared PublicValues.EF object. Control characters in MailID and
    ''' the address fields are replaced with "_", and the database name is always cleared. Returns
    ''' False only if an assignment throws.
    ''' </summary>
    Public Function EFSetProps(ByVal FullName As String, ByRef Props As PropertiesToUpdate) As Boolean
        Try
            PublicValues.EF.pMsgFile = RenameVariableToMsg(FullName)
            PublicValues.EF.pMailID = RemoveControlChars(Props.CP_MailID, "_")
            PublicValues.EF.pTitle = Props.DP_Title
            PublicValues.EF.pSubject = Props.DP_Subject
            PublicValues.EF.pFrom = RemoveControlChars(Props.CP_From, "_")
            PublicValues.EF.pTo = RemoveControlChars(Props.CP_To, "_")
            PublicValues.EF.pCC = RemoveControlChars(Props.CP_CC, "_")
            PublicValues.EF.pBCC = RemoveControlChars(Props.CP_BCC, "_")
            PublicValues.EF.pMailToFile = Props.CP_MailToFile
            PublicValues.EF.pInOut = Props.CP_InOut
            PublicValues.EF.pOutlookVersion = Props.CP_OutlookVersion
            PublicValues.EF.pWindowsVersion = Props.CP_WindowsVersion
            PublicValues.EF.pAttachments = Props.CP_Attachments
            PublicValues.EF.pDBRef = Props.CP_DBRef
            PublicValues.EF.pDatabase = ""
            PublicValues.EF.pBody = Props.CP_FullBody
            PublicValues.EF.pConversation = Props.CP_Conversation
            EFSetProps = True
        Catch Ex As Exception
            PublicValues.LogError(Ex, "EFSetProps")

            EFSetProps = False
        End Try
    End Function
    ''' <summary>
    ''' Copies MsgFile to M2F.tmp in the user's program folder, replacing an older copy. It keeps
    ''' the original path in m_TempFile and points the caller's variable at the copy. On failure,
    ''' MsgFile is left unchanged.
    ''' </summary>
    Private Sub MakeTemp(ByRef MsgFile As String)
        Try
            Dim TempFile As String
            TempFile = UserM2FPath(False, False, "") + "M2F.tmp"
            m_TempFile = MsgFile
            If File.Exists(TempFile) Then
                File.Delete(TempFile)
            End If
            File.Copy(MsgFile, TempFile)

            MsgFile = TempFile
            Exit Sub
        Catch Ex As Exception
            PublicValues.LogError(Ex, "MakeTemp")
        End Try

    End Sub
    ''' <summary>
    ''' Undoes MakeTemp. The original is deleted and replaced by the temporary copy, the temporary
    ''' file is deleted, and the caller's variable points at the original path again.
    ''' </summary>
    Private Sub RestoreTemp(ByRef MsgFile As String)
        Try
            If File.Exists(m_TempFile) Then
                File.Delete(m_TempFile)
            End If
            File.Copy(MsgFile, m_TempFile)
            File.Delete(MsgFile)

            MsgFile = m_TempFile
        Catch Ex As Exception
            PublicValues.LogError(Ex, "RestoreTemp")
        End Try
    End Sub
    ''' <summary>
    ''' Reads or clears the message-box flag. Despite its name, True clears the flag and returns
    ''' False, while False only returns the current value.
    ''' </summary>
    Private Function ViewMessage(Optional ByVal Set2False As Boolean = False) As Boolean
        Try
            If Set2False Then
                m_ViewMessage = False
                Return False
            Else
                Return m_ViewMessage
            End If
        Catch Ex As Exception
            PublicValues.LogError(Ex, "ViewMessage")

            Return False
        End Try
    End Function
End Module
