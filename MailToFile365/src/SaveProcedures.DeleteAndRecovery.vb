Partial Module SaveProcedures

    ''' <summary>
    ''' Decides whether an existing message file may be replaced and deletes the matching one when
    ''' needed. True lets the caller go on. False comes only from an exception or from a delete that
    ''' left the file in place.
    ''' </summary>
    Private Function SafeDeleteFile(ByRef EMail As M2F_Mail, FullNameMailID As String, FullNameConvNdx As String, Optional ByRef NewConvID As Boolean = False) As Boolean

        Try
            LogMethodTrace("SafeDeleteFile", True)

            Dim FilePath As String = EMail.FilePath
            Dim MailID As String
            Dim ConvIndex As String
            ' FullName starts as the expected target name, built from the mail's path and
            ' GetFileName. It is reused for each candidate file in the loop below.
            Dim FullName As String = FilePath & GetFileName(EMail, "")
            Dim PathName As String
            Dim BaseName As String
            Dim FName As String
            Dim EmailOK As Boolean

            LogLog("Voor 'If Not file.exists(FullName) Then'", CLogger.LogCommandType.StandardLog_Command)
            ' With no file under that name there is nothing to delete, so the method succeeds at
            ' once.
            If Not System.IO.File.Exists(FullName) Then
                ' Nieuw Bericht
                LogValue("If Not file.exists(FullName), dus: file bestaat NIET", "True")
                Return True
            Else
                LogValue("If Not file.exists(FullName), dus: file bestaat WEL", "False")
            End If

            ' Both IDs are read from custom properties stored in the existing file and compared
            ' below with the values the caller passed.
            MailID = DSO21Properties.GetCustomPropertyFromFile(FullName, "MailID")

            ConvIndex = DSO21Properties.GetCustomPropertyFromFile(FullName, "InternalID")

            LogValue("MailID", MailID)
            LogValue("ConvIndex (from Msg file)", ConvIndex)
            LogValue("FullNameConvNdx (OL Mail)", FullNameConvNdx)

            ' The only way to escape from this situation is to increase ClassMessages().Version to 21.2 or 21.3
            ' I define this question as beeing a basic (esoteric) question, not to be answered with a very
            ' time-consuming approach where all comparissons will be stalled until after the decision versionnumber is installed.
            ' I count on the general meaning of the question: if it should be saved or not. This decision exactly is 
            ' what MailToFile is meant for.
            NewConvID = (StrComp(ConvIndex, FullNameConvNdx, CompareMethod.Binary) <> 0)
            ' This overrides the comparison above, so NewConvID is False from here on and the
            ' check below depends on MailID alone.
            NewConvID = False ' No extra backups in any case. As from V.6 7-4-;2022

            LogValue("NewConvID", NewConvID)

            ' The same MailID means the existing file already holds this message: nothing is
            ' deleted and True is returned.
            If StrComp(MailID, FullNameMailID, CompareMethod.Binary) = 0 And Not NewConvID Then
                LogValue("StrComp(MailID, FullNameMailID)", "0")
                ' Mail met MailID ontdekt; Uitzondering is ZOMERTIJD (jaar 1-x-0001 19:00)
                ' if file exists and with same messageid exists then the file and return TRUE.
                Return True
            End If

            PathName = EMail.FilePath
            ' BaseName is a wildcard pattern made of the path, the subject part, "*" and the
            ' extension. For example, subject part "Offer" and extension ".msg" give
            ' "<path>Offer*.msg", which matches both "Offer.msg" and "Offer (2).msg".
            With EMail.FileName
                BaseName = PathName & .MsgSubjectPart & "*" & .Extension
            End With
            LogValue("BaseName", BaseName)

            EmailOK = False
            ' Dir with a pattern starts a search, and each later Dir() with no arguments returns
            ' the next match, or an empty string when none are left. Any other Dir call inside
            ' this loop would restart that shared search.
            FName = Dir(BaseName, FileAttribute.Normal)
            Do While StrComp(FName, "", CompareMethod.Binary) <> 0
                LogValue("FName", FName)
                FullName = PathName & FName
                MailID = DSO21Properties.GetCustomPropertyFromFile(FullName, "MailID")
                ConvIndex = DSO21Properties.GetCustomPropertyFromFile(FullName, "InternalID")

                ' When the file's MailID is empty or starts with "0001", only the conversation
                ' index has to match. Otherwise both MailID and conversation index must match.
                If MailID = "" OrElse MailID.StartsWith("0001") Then ' Mail was already deleted (this prefix is forced by procedure GetCustomPropertyFromFile 
                    EmailOK = (StrComp(ConvIndex, FullNameConvNdx, CompareMethod.Binary) = 0)
                Else
                    EmailOK = (StrComp(MailID, FullNameMailID, CompareMethod.Binary) = 0) _
                              And (StrComp(ConvIndex, FullNameConvNdx, CompareMethod.Binary) = 0)
                End If

                ' Only the first matching file is deleted, and the result reports whether it is
                ' really gone afterwards.
                If EmailOK Then
                    If System.IO.File.Exists(PathName & FName) Then
                        LogLog("Vlak voor 'File.Delete(PathName & FName, True)'", CLogger.LogCommandType.StandardLog_Command)
                        System.IO.File.Delete(PathName & FName)
                    End If
                    SafeDeleteFile = Not System.IO.File.Exists(PathName & FName)
                    LogMethodTrace("SafeDeleteFile", False)
                    Exit Function
                Else
                    FName = Dir()
                End If
            Loop
            ' No matching file means nothing had to be removed, which counts as success.
            Return True
        Catch ex As Exception
            LogError(ex, "")
            ' Any exception, including a failing property read, makes the method return False.
            Return False
        Finally
            LogMethodTrace("SafeDeleteFile", False)
        End Try
    End Function

    ''' <summary>
    ''' Shortens display text toward MaxLen characters. For incoming mail it returns the sender. For
    ''' outgoing mail it returns the receivers joined with ";", shrunk in stages.
    ''' </summary>
    Private Function ShrinkIt(Sender As String, Receivers As List(Of String),
                              ByRef Outgoing As Boolean, Optional ByRef MaxLen As Int16 = 10) As String

        ' v. 19-3-2022 verplaatst van EmailBewerkingen.vb, toevoeging: Shrink addresses, shrink to ten ipv. "More Adresses"
        Dim Edit_Receivers() As String
        Dim Edit_ReceiversLength As Int16 ' from 0
        Dim MoreAddresses As Boolean
        Dim i As Int32
        Dim StringLength As Int16
        Dim FirstLimiter As Int16
        Dim SingleLength As Int16
        Dim MRV As Int32
        Dim Shrink As EmailBewerkingen.Shrink
        Dim ReceiversCount As Int16
        ' FLOW_DESCRIPTION gains one letter per stage reached and is logged by the catch block. A
        ' log reading "abcde" means the failure came after stage e.
        Dim FLOW_DESCRIPTION As String = "a"

        LogMethodTrace("ShrinkIt", True)

        Try

            If Not Outgoing Then
                ' INComing messages show only 1 sender; no Find n Replace; just lenght.
                While Len(Sender) > MaxLen
                    FirstLimiter = CType(InStr(Sender, "(", CompareMethod.Binary), Short)
                    If FirstLimiter > 0 Then
                        Sender = Sender.Substring(0, FirstLimiter - 1).Trim
                    Else
                        ' It can also be a realname but without brackets: realname / goedname <goedname@bedrijf.example>
                        FirstLimiter = CType(InStr(Sender, "/", CompareMethod.Binary), Short)
                        If FirstLimiter > 0 Then
                            Sender = Sender.Substring(0, FirstLimiter - 1).Trim
                        Else
                            Sender = Trim(Left(Sender, MaxLen)).Trim
                        End If
                    End If
                End While
                Return Sender
            End If

            FLOW_DESCRIPTION += "b"
            If Receivers Is Nothing OrElse Receivers.Count = 0 Then
                ' There are no receivers to shrink, return the (shrinked) sender which at least might exist.
                If Len(Sender) > MaxLen Then Sender = Left(Sender, MaxLen)
                Return Sender
            End If

            FLOW_DESCRIPTION += "c"
            ReceiversCount = CType(Receivers.Count, Short)

            FLOW_DESCRIPTION += "d"
            ' Array Edit_Receivers() has as many elements as Receivers.count
            If Val(CStr(REG.MaxReceivers)) = 0 Then
                MRV = CType(REG.MaxReceiversValueDefault, Integer)
            Else
                MRV = REG.MaxReceivers
            End If
            FLOW_DESCRIPTION += "e"
            ' Example: 12 receivers with MRV 10 set MoreAddresses and give Edit_ReceiversLength 9.
            ' The array then holds indexes 0 to 9, one for each of the first ten receivers.
            MoreAddresses = ReceiversCount > MRV
            Edit_ReceiversLength = min(ReceiversCount, MRV)
            If Edit_ReceiversLength > 0 Then Edit_ReceiversLength -= 1
            ReDim Edit_Receivers(Edit_ReceiversLength)
            FLOW_DESCRIPTION += "f"
            LogValue("Edit_ReceiversLength", Edit_ReceiversLength.ToString)
            LogValue("LBound(Edit_Receivers)", LBound(Edit_Receivers).ToString)
            LogValue("UBound(Edit_Receivers)", UBound(Edit_Receivers).ToString)

            ' The array Edit_Receivers is now used for "compacting" process of entries
            For i = LBound(Edit_Receivers) To UBound(Edit_Receivers)
                If (i - LBound(Edit_Receivers)) <= UBound(Edit_Receivers) Then
                    ' LBound(Edit_Receivers) = 0; if first = 1, then deduct 1 from the index to base 1
                    Edit_Receivers(i) = Receivers.Item(i - LBound(Edit_Receivers))
                End If
            Next

            FLOW_DESCRIPTION += "g"
            ' StringLength is the joined length, capped so it fits in Int16. The stages below
            ' adjust it by length differences instead of joining the array again.
            StringLength = min(Len(Join(Edit_Receivers, ";")), 32767)
            Shrink = Shrink.NoShrink
            ' SingleLength counts the live entries. ShrinkAdresses lowers it to drop entries from
            ' the end.
            SingleLength = UBound(Edit_Receivers) - LBound(Edit_Receivers) + 1
            FLOW_DESCRIPTION += "h"
            ' Each pass of the While moves one stage further and then applies that stage to every
            ' live entry. The order is ShrinkAt, ShrinkSpace, ShrinkAdresses (repeated, dropping
            ' one entry per pass until one is left), then ShrinkToTen.
            While StringLength > MaxLen
                If Shrink = Shrink.NoShrink Then
                    ' Verwijderen local-part van het @ domain part
                    Shrink = Shrink.ShrinkAt
                ElseIf Shrink = Shrink.ShrinkAt Then
                    ' Vraag of string nog steeds te lang is.
                    ' dan: Verwijderen emailadres (en gebruik < en >)
                    Shrink = Shrink.ShrinkSpace
                ElseIf Shrink = Shrink.ShrinkSpace Then
                    ' Alleen het laatste EmailAdres verwijderen
                    ' vraag of string nog steeds te lang is.
                    Shrink = Shrink.ShrinkAdresses
                ElseIf Shrink = Shrink.ShrinkAdresses Then
                    ' Because 22-11-2021: Shrink Lastly; SingleLength < 2; if only one address at 22-11-2021
                    ' Dat wil zeggen dat de eerste receiver net zo lang is als MaxLen
                    If SingleLength = 1 Then
                        ' Start bij volgende
                        Shrink = Shrink.ShrinkToTen
                    End If
                ElseIf Shrink = Shrink.ShrinkToTen Then
                    ' WIll not occur
                    Exit While
                End If
                For i = 0 To SingleLength - 1 ' SingleLength = # Receivers; 0 based
                    Select Case Shrink
                        Case Shrink.ShrinkAt '@non
                            FirstLimiter = CType(InStr(Edit_Receivers(i), "@", CompareMethod.Binary), Short)
                            If FirstLimiter > 0 Then
                                StringLength -= Len(Edit_Receivers(i))
                                Edit_Receivers(i) = Left(Edit_Receivers(i), FirstLimiter - 1)
                                StringLength += Len(Edit_Receivers(i))
                                If (Edit_Receivers(i).Length = Replace(Edit_Receivers(i), "'", "").Length + 1) Then
                                    Edit_Receivers(i) = Replace(Edit_Receivers(i), "'", "")
                                    StringLength -= 1
                                End If
                            End If
                        Case Shrink.ShrinkSpace
                            ' Keeps only the part before the first space, so "Piet Jansen" becomes
                            ' "Piet".
                            FirstLimiter = CType(InStr(Edit_Receivers(i), " ", CompareMethod.Binary), Short)
                            If FirstLimiter > 0 Then
                                StringLength -= Len(Edit_Receivers(i))
                                Edit_Receivers(i) = Left(Edit_Receivers(i), FirstLimiter - 1)
                                StringLength += Len(Edit_Receivers(i))
                            End If
                        Case Shrink.ShrinkAdresses
                            ' Only the last live entry is emptied, and StringLength also drops by
                            ' 1 for its ";" separator. A single remaining entry is never removed.
                            If (i = (SingleLength - 1)) And Not (SingleLength = 1) Then
                                SingleLength -= 1
                                StringLength -= Len(Edit_Receivers(i)) + Len(";")
                                Edit_Receivers(i) = ""
                            End If
                        Case Shrink.ShrinkToTen
                            ' For those who will shrink this app: please write the same code for ReceiversNames
                            StringLength -= Len(Edit_Receivers(i))
                            If Len(Edit_Receivers(i)) > MaxLen Then
                                Edit_Receivers(i) = Left(Edit_Receivers(i), MaxLen)
                            End If
                            StringLength += Len(Edit_Receivers(i))
                    End Select
                Next
            End While

            FLOW_DESCRIPTION += "i"
            ' Walks from the end and removes empty entries, which ShrinkAdresses leaves behind, by
            ' shrinking the array with ReDim Preserve and marking that addresses were left out.
            ' When the upper bound is 1, the empty entry at index 1 is instead replaced by
            ' resource string 12.
            For i = UBound(Edit_Receivers) To LBound(Edit_Receivers) Step -1
                If Edit_Receivers(i) Like "" Then
                    If UBound(Edit_Receivers) = 1 Then
                        Edit_Receivers(1) = LAN().ResString(12, ILang.ResStringType.RSCommon, Nothing)
                    Else
                        ' Translation: "Remove array element"
                        ReDim Preserve Edit_Receivers(UBound(Edit_Receivers) - 1)
                        MoreAddresses = True
                    End If
                End If
            Next

            FLOW_DESCRIPTION += "j"
            ShrinkIt = Join(Edit_Receivers, ";")
            ' Example: "piet;anna" with MoreAddresses set becomes "piet;anna;Etc.".
            If MoreAddresses Then
                If Not ShrinkIt.EndsWith(";") Then ShrinkIt += ";"
                ShrinkIt += "Etc."
            ElseIf ShrinkIt.EndsWith(";") Then
                ' Now: sure no etc. must be added to sender; just a receiver was shrinked out.
                ShrinkIt = ShrinkIt.Substring(ShrinkIt.Length - 1)
            End If
            Return ShrinkIt
        Catch ex As Exception
            ' The logged flow letters show the last stage reached. The first receiver, or the
            ' sender when there are no receivers, is returned without shortening.
            LogError(ex, "Flow=" & FLOW_DESCRIPTION & "; ")
            If Receivers Is Nothing Then Return Sender
            If Receivers.Count > 0 Then Return Receivers(0)
            Return Sender
        Finally
            LogMethodTrace("ShrinkIt", False)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when zip checking is enabled, the mail object exists and the attachment's
    ''' text form contains ZipString. Any exception gives False.
    ''' </summary>
    Public Function IsZipFile(EMail As M2F_Mail, AttNumber As Integer) As Boolean
        Try
            If Not REG.CheckZip Then Return False
            If EMail.oRDOMail Is Nothing Then Return False
            ' AttNumber counts from 0 while the attachments collection counts from 1, hence the
            ' +1.
            Dim Att As Redemption.RDOAttachment = EMail.oRDOMail.Attachments.Item(AttNumber + 1)
            Dim x As String = ""
            Dim ZipString = "PK" & Chr(5) & Chr(6)
            Dim v As String
            v = Att.AsText
            If v.Length < x.Length Then Return False
            If Not v.StartsWith(x) Then Return False
            Return v.Contains(ZipString)
        Catch ex As Exception
            LogError(ex, "IsZipFile")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Records that OldFilename is to be replaced by NewFilename later, for ProcessRecoveryList to
    ''' carry out. Either name being empty ends the call with no change.
    ''' </summary>
    Public Sub Add2RecoveryList(ByRef OldFilename As String, ByRef NewFilename As String)


        If OldFilename Like "" Or NewFilename Like "" Then Return

        On Error GoTo CatchBlock

        ' This procedure will always run within a Lock()
        Dim RecLines As Object
        Dim RecIndex As Short
        Dim RecValues As Object
        Dim RecListChanged As Boolean
        Dim FoundOne As Boolean
        Dim TempList As String = ""

        ' The list is one string of entries joined by RecSeparator1, each entry being the old
        ' name, RecSeparator2 and the new name. For example, an empty list plus ("a.msg", "b.msg")
        ' becomes "a.msg" & RecSeparator2 & "b.msg".
        If REG.RecoveryList Like "" Then
            REG.RecoveryList = OldFilename & RecSeparator2 & NewFilename
        Else
            RecListChanged = False
            FoundOne = False
            RecLines = Split(REG.RecoveryList, RecSeparator1)
            ' An entry with the same old name is rewritten only when its new name differs. Adding
            ' the same pair again leaves the list untouched, so no duplicate is added.
            For RecIndex = LBound(RecLines) To UBound(RecLines)
                RecValues = Split(RecLines(RecIndex), RecSeparator2)
                If RecValues(LBound(RecValues)) = OldFilename Then ' Always a first value, second is optional
                    FoundOne = True ' Only then, compare method has found one
                    If Not (RecValues(UBound(RecValues)) = NewFilename) Then
                        RecLines(RecIndex) = OldFilename & RecSeparator2 & NewFilename
                        RecListChanged = True
                        Exit For
                    End If
                End If
            Next
            If Not FoundOne Then
                ' An old name not yet in the list is appended as a new last entry.
                ReDim Preserve RecLines(UBound(RecLines) + 1)
                RecLines(UBound(RecLines)) = OldFilename & RecSeparator2 & NewFilename
                RecListChanged = True
            End If
            If RecListChanged Then
                For RecIndex = LBound(RecLines) To UBound(RecLines)

                    TempList = TempList & RecLines(RecIndex) & RecSeparator1
                Next
                ' Removes the RecSeparator1 added after the last entry.
                TempList = Left(TempList, Len(TempList) - Len(RecSeparator1))
                REG.RecoveryList = TempList
            End If
        End If

        Exit Sub

CatchBlock:
        ' Errors are only logged. The stored list stays as it was when the failure comes before
        ' the assignment.
        PublicValues.Logger.ErrorR(Err.Description, Err.Number)
    End Sub

    ''' <summary>
    ''' Replays the list built by Add2RecoveryList. For each pair it deletes the old file, renames
    ''' the new file to the old name and points the database reference at it. Entries whose old file
    ''' could not be deleted are kept for a later run, and all others are dropped.
    ''' </summary>
    Public Sub ProcessRecoveryList()


        If REG.RecoveryList Like "" Then Exit Sub

        On Error GoTo CatchBlock
        Dim RecLines As Object
        Dim RecIndex As Short
        Dim RecValues As Object
        Dim OldFilename As String
        Dim NewFileName As String
        Dim RefProp As String
        Dim NewList As String

        LogMethodTrace("ProcessRecoveryList", True)

        RecLines = Split(REG.RecoveryList, RecSeparator1)
        For RecIndex = LBound(RecLines) To UBound(RecLines)
            RecValues = Split(RecLines(RecIndex), RecSeparator2)
            OldFilename = RecValues(LBound(RecValues))
            ' An entry with no RecSeparator2 gives the same string as both old and new name.
            NewFileName = RecValues(UBound(RecValues))
            If OldFilename Like "" Or NewFileName Like "" Then
                ' Each entry gets a flag appended. False means done or unusable, and the entry is
                ' dropped; True means try again later.
                RecLines(RecIndex) = RecLines(RecIndex) & RecSeparator2 & "False"
            ElseIf Not System.IO.File.Exists(NewFileName) Then
                LogLog(NewFileName & " bestaat niet meer!", CLogger.LogCommandType.StandardLog_Command)
                RecLines(RecIndex) = RecLines(RecIndex) & RecSeparator2 & "False"
            Else
                ' The Ref property is read while the file still has its new name, before the move
                ' below renames it.
                RefProp = DSO21Properties.GetCustomPropertyFromFile(NewFileName, "Ref")
                If ForceDeleteFile(OldFilename) Then
                    LogLog("Verwijderen van '" & OldFilename & "' gelukt!", CLogger.LogCommandType.StandardLog_Command)
                    ' File.Move fails if OldFilename still exists, so the move runs only after
                    ' ForceDeleteFile returned True.
                    System.IO.File.Move(NewFileName, OldFilename)
                    LogLog("Hernoemen in '" & NewFileName & "' gelukt!", CLogger.LogCommandType.StandardLog_Command)
                    If Not RefProp Like "" Then
                        ' The database record for RefProp is pointed at OldFilename, which is now
                        ' the file's name. A failed update is only logged, and the entry is still
                        ' dropped.
                        If DatabaseController.UpdateRefRecord(RefProp, OldFilename, #1/1/1900#, "") Then
                            LogLog("Database-update gelukt!", CLogger.LogCommandType.StandardLog_Command)
                        Else
                            LogLog("Database-update mislukt!", CLogger.LogCommandType.StandardLog_Command)
                        End If
                    End If
                    RecLines(RecIndex) = RecLines(RecIndex) & RecSeparator2 & "False"
                Else
                    ' Deleting the old file failed, so the pair stays in the list to be tried
                    ' again.
                    RecLines(RecIndex) = RecLines(RecIndex) & RecSeparator2 & "True"
                End If
            End If
        Next
        NewList = ""
        ' Rebuilds the list from the old and new name of each entry whose flag is not False. The
        ' flag itself is not written back.
        For RecIndex = LBound(RecLines) To UBound(RecLines)
            RecValues = Split(RecLines(RecIndex), RecSeparator2)
            If RecValues(UBound(RecValues)) Like "True" Then
                NewList = NewList & RecValues(LBound(RecValues)) & RecSeparator2 &
                          RecValues(LBound(RecValues) + 1) & RecSeparator1
            ElseIf Not RecValues(UBound(RecValues)) Like "False" Then
                NewList = NewList & RecValues(LBound(RecValues)) & RecSeparator2 &
                          RecValues(LBound(RecValues) + 1) & RecSeparator1
            End If
        Next
        If Not NewList Like "" Then
            NewList = Left(NewList, Len(NewList) - Len(RecSeparator1))
        End If
        ' An empty result clears the list, so the next call exits at once.
        REG.RecoveryList = NewList
        LogValue("REG.RecoveryList", REG.RecoveryList)
        LogMethodTrace("ProcessRecoveryList", False)
        Exit Sub

CatchBlock:
        ' An error mid-run skips the rebuild, so REG.RecoveryList keeps its previous content.
        ' Pairs already moved are then flagged False on the next run, because their new name no
        ' longer exists.
        PublicValues.Logger.ErrorR(Err.Description, Err.Number)
        LogMethodTrace("ProcessRecoveryList", False)
    End Sub

End Module
