' Reads, writes, tests and deletes a fixed set of named Outlook user properties on mail items,
' either through the M2F_Mail wrapper or on a raw MailItem. The properties are an archive number,
' an info marker, an archive date, a reference string and an archive-OK flag. Every helper gets
' the property names from the functions in the first region, so they all agree on the text.
' Archive numbers come from nextID, which bumps a per-user counter, and references come either
' from DatabaseController or from a string the caller passes in. Most methods catch exceptions and
' return a neutral value (False, 0, -1 or Nothing); only addID and add_M2FInfo call Save.
Imports Microsoft.Office.Interop.Outlook
Imports M2FRoutines.CLogger
Imports M2FRoutines.CLogger.LogCommandType

Module UserPropsModule

#Region "       Names of User Properties on Outlook Items"
    ''' <summary>
    ''' Each property is looked up by this exact text, so changing a returned name means items
    ''' already stored under the old name are no longer found by Find or Item.
    ''' </summary>
    Friend Function UserProp_ArchNr() As String
        Return "Arch. nr."
    End Function
    Friend Function UserProp_MailToFile_Info() As String
        Return ">| MailToFile Info"
    End Function
    Friend Function UserProp_ArchDD() As String
        Return "Arch. d.d."
    End Function
    Friend Function UserProp_ArchOK() As String
        Return "Arch. OK"
    End Function
    ''' <summary>
    ''' This one is Private, unlike the others, so the reference property is reached only through
    ''' the helpers in this module.
    ''' </summary>
    Private Function UserProp_RefString() As String
        Return "DB Ref"
    End Function
#End Region

#Region "       ID = Archive Item Number (Postbus Archive Number)"
    ''' <summary>
    ''' SetID below zero (the default -1) draws a new number from nextID; zero or above is stored as
    ''' given. For example, SetID 17 stores 17, while SetID -1 with a counter of 41 stores 42.
    ''' </summary>
    Public Function addID(ByRef MyItem As M2F_Mail,
                          Optional ByRef SetID As Integer = -1) As Integer

        Try
            LogMethodTrace("addID", True)
            ' When pDontSave is set, nothing is written or saved, the counter is untouched and 0
            ' is returned.
            If pDontSave Then
                addID = 0
            Else
                LogValue("MyItem Is Nothing", MyItem Is Nothing)
                Dim myNextID As Integer
                If SetID < 0 Then
                    myNextID = nextID()
                Else
                    myNextID = SetID
                End If
                ' The property is created as a number type first, and its value is then set by
                ' looking it up by name.
                MyItem.UserProperties.Add(UserProp_ArchNr(), OlUserPropertyType.olNumber)
                LogValue("MyItem.UserProperties.Count", MyItem.UserProperties.Count)
                LogLog("VLAK VOOR: MyItem.UserProperties.Item(" & UserProp_ArchNr() & ").Value = " & myNextID)
                MyItem.UserProperties.Item(UserProp_ArchNr()).Value = myNextID
                LogLog("ID " & myNextID & " toegevoegd aan Mail/Meeting/Report")
                ' The archive number is persisted by this Save; the caller does not need to save
                ' the item afterwards.
                MyItem.Save()
                addID = myNextID
            End If

        Catch ex As Exception
            LogError(ex, "addID [M2F_Mail]")
            ' On failure the item's own NoID value is returned, so callers compare against that
            ' rather than against 0, which only the pDontSave path returns.
            addID = MyItem.NoID
        Finally
            LogMethodTrace("addID", False)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Returns True only when the marker was absent and has just been written and saved. An item
    ''' that already carries it gives False, the same as a null item or a failure.
    ''' </summary>
    Public Function add_M2FInfo(ByRef MyItem As M2F_Mail) As Boolean
        Try
            Dim myResult As Boolean = False

            LogMethodTrace("add_M2FInfo", True)
            If MyItem IsNot Nothing Then
                If (MyItem.UserProperties IsNot Nothing) Then
                    Dim objUser As UserProperty
                    ' Find is checked first so the marker is never added twice.
                    objUser = MyItem.UserProperties.Find(UserProp_MailToFile_Info())
                    If objUser Is Nothing Then
                        MyItem.UserProperties.Add(UserProp_MailToFile_Info(), OlUserPropertyType.olText)
                        ' The stored text is a fixed token; its presence matters, and
                        ' existsM2FInfo tests only for the property, not its value.
                        MyItem.UserProperties.Item(UserProp_MailToFile_Info()).Value = ">]"
                        MyItem.Save()

                        myResult = True
                        LogLog("'>]' toegevoegd als userproperty '" & UserProp_MailToFile_Info() & "'")
                    End If
                End If
            End If
            add_M2FInfo = myResult

        Catch ex As Exception
            LogError(ex)
            add_M2FInfo = False

        Finally
            LogMethodTrace("add_M2FInfo", False)
        End Try
    End Function

    ''' <summary>
    ''' Unlike add_M2FInfo, this does not call Save, so persisting the removal is left to the
    ''' caller.
    ''' </summary>
    Public Function delete_M2FInfo(ByRef MyItem As M2F_Mail) As Boolean
        Try
            If MyItem Is Nothing Then
                delete_M2FInfo = False
            ElseIf MyItem.UserProperties Is Nothing Then
                delete_M2FInfo = False
            ElseIf Not (MyItem.UserProperties.Find(UserProp_MailToFile_Info) Is Nothing) Then
                MyItem.UserProperties.Item(UserProp_MailToFile_Info).Delete()
                delete_M2FInfo = True
            Else
                delete_M2FInfo = False
            End If

        Catch ex As Exception
            LogError(ex, "delete_M2FInfo")
            delete_M2FInfo = False
        End Try
    End Function

#Region "       ID = Archive Item Number (Postbus Archive Number)"
    ''' <summary>
    ''' Missing or non-numeric values make CInt or the lookup throw, and the caught exception turns
    ''' into 0.
    ''' </summary>
    Public Function getID(ByRef MyItem As M2F_Mail) As Integer
        Dim myID As Integer

        Try
            myID = CInt(MyItem.UserProperties.Item(UserProp_ArchNr()).Value)

        Catch ex As Exception
            myID = 0
        End Try

        getID = myID

    End Function
    ''' <summary>
    ''' The raw MailItem variant returns -1 instead of 0 when the property is missing or unreadable,
    ''' so the two getters use different "no ID" values.
    ''' </summary>
    Public Function OLMail_getID(ByRef MyItem As MailItem) As Integer
        Try
            OLMail_getID = CInt(MyItem.UserProperties.Item(UserProp_ArchNr()).Value)
        Catch ex As Exception
            OLMail_getID = -1
        End Try
    End Function


    ''' <summary>
    ''' Tests only whether the property exists, not whether it holds a usable number; getID may
    ''' still return 0 for an existing but bad value.
    ''' </summary>
    Public Function existsID(ByRef MyItem As M2F_Mail) As Boolean
        Try
            If MyItem Is Nothing Then
                LogLog("Function existsID: MyItem Is Nothing!")
                existsID = False
            Else
                If MyItem.UserProperties Is Nothing Then
                    LogLog("Function existsID: MyItem.UserProperties Is Nothing!")
                    existsID = False
                Else
                    existsID = (MyItem.UserProperties.Find(UserProp_ArchNr) IsNot Nothing)
                End If
            End If
        Catch ex As Exception
            LogError(ex, "existsID")
            existsID = False
        End Try
    End Function

    ''' <summary>
    ''' Overload for a raw Outlook MailItem, with the same result rules as the M2F_Mail version plus
    ''' extra log lines.
    ''' </summary>
    Public Function existsID(ByRef olMItem As MailItem) As Boolean
        Try
            If olMItem Is Nothing Then
                existsID = False
            ElseIf olMItem.UserProperties Is Nothing Then
                LogLog("Function existsID: olMItem.UserProperties Is Nothing!")
                existsID = False
            Else
                LogLog("Function existsID: olMItem.Properties IsNot Nothing")
                existsID = (olMItem.UserProperties.Find(UserProp_ArchNr) IsNot Nothing)
            End If
        Catch ex As Exception
            LogError(ex, "existsID")
            existsID = False
        End Try
    End Function

    Public Function existsM2FInfo(ByRef MyItem As M2F_Mail) As Boolean
        Try
            If MyItem Is Nothing Then
                existsM2FInfo = False
            ElseIf MyItem.UserProperties Is Nothing Then
                existsM2FInfo = False
            Else
                existsM2FInfo = (MyItem.UserProperties.Find(UserProp_MailToFile_Info) IsNot Nothing)
            End If

        Catch ex As Exception
            LogError(ex, "existsM2FInfo")
            existsM2FInfo = False
        End Try
    End Function
    ''' <summary>
    ''' There is no separate UserProperties null check here; any failure, including that one, falls
    ''' into the Catch and gives False.
    ''' </summary>
    Public Function OLMail_existsID(ByRef MyItem As MailItem) As Boolean
        Try
            If MyItem Is Nothing Then
                OLMail_existsID = False
            Else
                OLMail_existsID = (MyItem.UserProperties.Find(UserProp_ArchNr) IsNot Nothing)
            End If
        Catch ex As Exception
            OLMail_existsID = False
        End Try
    End Function
#End Region

#Region "       Delete All User Props"
    ''' <summary>
    ''' Each property is deleted in its own Try, so a missing one raises an exception that the empty
    ''' Catch swallows and the remaining deletions still run. Nothing is saved here.
    ''' </summary>
    Public Sub DeleteAllUserProps(ByRef MyItem As M2F_Mail)
        If Not (MyItem.UserProperties Is Nothing) Then
            ' With zero properties there is nothing to delete, so the five lookups are skipped.
            If MyItem.UserProperties.Count <> 0 Then

                Try
                    MyItem.UserProperties.Item(UserProp_MailToFile_Info()).Delete()
                Catch ex As Exception
                End Try
                Try
                    MyItem.UserProperties.Item(UserProp_ArchNr()).Delete()
                Catch ex As Exception
                End Try
                Try
                    MyItem.UserProperties.Item(UserProp_ArchDD()).Delete()
                Catch ex As Exception
                End Try
                Try
                    MyItem.UserProperties.Item(UserProp_RefString()).Delete()
                Catch ex As Exception
                End Try
                Try
                    MyItem.UserProperties.Item(UserProp_ArchOK()).Delete()
                Catch ex As Exception
                End Try
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same five deletions for a raw MailItem, with no null or count guard, and a log line only for
    ''' each property actually deleted. A null item or missing collection simply makes every Try
    ''' fail silently.
    ''' </summary>
    Friend Sub DeleteAllOutlookMailProps(ByVal OLItem As MailItem)
        Try
            OLItem.UserProperties.Item(UserProp_MailToFile_Info()).Delete()
            LogLog("UserProperty " & UserProp_MailToFile_Info() & " deleted")
        Catch ex As Exception
        End Try
        Try
            OLItem.UserProperties.Item(UserProp_ArchNr()).Delete()
            LogLog("UserProperty " & UserProp_ArchNr() & " deleted")
        Catch ex As Exception
        End Try
        Try
            OLItem.UserProperties.Item(UserProp_ArchDD()).Delete()
            LogLog("UserProperty " & UserProp_ArchDD() & " deleted")
        Catch ex As Exception
        End Try
        Try
            OLItem.UserProperties.Item(UserProp_RefString()).Delete()
            LogLog("UserProperty " & UserProp_RefString() & " deleted")
        Catch ex As Exception
        End Try
        Try
            OLItem.UserProperties.Item(UserProp_ArchOK()).Delete()
            LogLog("UserProperty " & UserProp_ArchOK() & " deleted")
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' A missing or unconvertible date does not throw to the caller; it is logged and the OLE
    ''' Automation date for 0.0 is returned as a sentinel.
    ''' </summary>
    Public Function getDate(ByRef MyItem As M2F_Mail) As Date
        Try
            getDate = CDate(MyItem.UserProperties.Item(UserProp_ArchDD()).Value)

        Catch ex As Exception
            LogError(ex, "getDate")
            getDate = Date.FromOADate(0.0)
        End Try
    End Function

    ''' <summary>
    ''' Tests presence only; getDate can still fail to convert an existing value.
    ''' </summary>
    Public Function existsDate(ByRef MyItem As M2F_Mail) As Boolean
        Try
            If MyItem Is Nothing Then
                existsDate = False
            ElseIf MyItem.UserProperties Is Nothing Then
                existsDate = False
            Else
                existsDate = (MyItem.UserProperties.Find(UserProp_ArchDD()) IsNot Nothing)
            End If

        Catch ex As Exception
            existsDate = False
        End Try
    End Function

#Region "       REFERENTIE"
    ''' <summary>
    ''' When m2fObject is given, it is used late-bound instead of MyItem, and MyItem is ignored. Any
    ''' failure, including a missing property, gives False.
    ''' </summary>
    Public Function DeleteDate(ByRef MyItem As M2F_Mail, Optional m2fObject As Object = Nothing) As Boolean
        Try
            If m2fObject Is Nothing Then
                MyItem.UserProperties.Item(UserProp_ArchDD()).Delete()
            Else
                m2fObject.UserProperties.Item(UserProp_ArchDD).Delete()
            End If

            DeleteDate = True

        Catch ex As Exception
            DeleteDate = False
        End Try
    End Function

    ''' <summary>
    ''' With an empty NewRefString, a database record is created first and its reference parts are
    ''' written to the item. With a non-empty string, that text is stored as is and parsed back into
    ''' the returned structure. Nothing is returned when the database reports an error, when all
    ''' three reference parts are empty, or when the item has no property collection. The item is
    ''' not saved here.
    ''' </summary>
    Public Function addReference(ByRef MyItem As M2F_Mail, Optional NewRefString As String = "") As M2F_Mail.TypPostBoekInfo
        Try
            Dim tempTPBI As M2F_Mail.TypPostBoekInfo = Nothing
            'Caution:   If NewRefString = "", the entry will be made valid as maintained in the Database-tables
            If NewRefString Like "" Then
                tempTPBI = DatabaseController.AddDBRecord(MyItem)
                If DatabaseController.IsErrorStatus Then
                    Return Nothing
                End If
                ' A record with empty VoorloopRef, Referentie and AchterRef is treated as no
                ' reference, and no property is written.
                If tempTPBI.VoorloopRef = "" And tempTPBI.Referentie = "" And tempTPBI.AchterRef = "" Then
                    Return Nothing
                End If
            End If
            If (MyItem.UserProperties Is Nothing) Then
                Return Nothing
            Else
                MyItem.UserProperties.Add(UserProp_RefString(), OlUserPropertyType.olText)
                If NewRefString Like "" Then
                    ' The structure is turned into its stored text by TPBIToStr; getReference
                    ' reverses this with StrToTPBI_M2F.
                    MyItem.UserProperties.Item(UserProp_RefString()).Value = TPBIToStr(tempTPBI)
                Else
                    MyItem.UserProperties.Item(UserProp_RefString()).Value = NewRefString
                    tempTPBI = StrToTPBI_M2F(NewRefString)
                End If
                Return tempTPBI
            End If
        Catch ex As Exception
            LogError(ex, "addReference")
            Return Nothing
        End Try
    End Function

    Public Function getReference(ByRef MyItem As M2F_Mail) As M2F_Mail.TypPostBoekInfo
        Try
            ' A missing property makes the lookup fail, which is logged and gives Nothing.
            Return StrToTPBI_M2F(MyItem.UserProperties.Item(UserProp_RefString()).Value)
        Catch ex As Exception
            LogError(ex, "getReference")
            Return Nothing
        End Try
    End Function

    Public Function IsEmptyReference(ByRef MyItem As M2F_Mail) As Boolean
        Try
            ' An unreadable or missing reference counts as empty, so this returns True for it as
            ' well as for an empty string.
            Return (MyItem.UserProperties.Item(UserProp_RefString()).Value Like "")
        Catch ex As Exception
            LogError(ex, "IsEmptyReference")
            Return True
        End Try
    End Function

    Public Function existsReference(ByRef MyItem As M2F_Mail) As Boolean
        ' The letters record which branch was reached before an exception and are appended to the
        ' error log: "a" alone means the failure came at the property check or the Find.
        Dim myDebug As String = "a"
        Try
            If MyItem Is Nothing Then
                myDebug = myDebug & "b"
                existsReference = False
            Else
                If MyItem.UserProperties Is Nothing Then
                    myDebug = myDebug & "c"
                    existsReference = False
                Else
                    existsReference = (MyItem.UserProperties.Find(UserProp_RefString()) IsNot Nothing)
                End If
            End If
        Catch ex As Exception
            LogError(ex, "existsReference (" & myDebug & ")")
            existsReference = False
        End Try
    End Function
    ''' <summary>
    ''' Quietly does nothing when there are no properties or no reference property; the item is not
    ''' saved.
    ''' </summary>
    Public Sub DeleteReference(ByRef MyItem As M2F_Mail)

        Try
            If MyItem.UserProperties Is Nothing Then
                Exit Sub
            Else
                ' With zero properties the lookup below can only fail, so the method exits early.
                If MyItem.UserProperties.Count = 0 Then
                    Exit Sub
                End If
            End If
            MyItem.UserProperties.Item(UserProp_RefString()).Delete()
        Catch ex As Exception
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Reads the per-user counter, stores it plus one and returns that same value, so the stored
    ''' counter always equals the last number issued. For example, a counter of 41 becomes 42 and 42
    ''' is returned. If that fails, the registry value is read directly (default "0") and returned
    ''' plus one, without being written back.
    ''' </summary>
    Friend Function nextID() As Integer
        Try
            Dim myEmailCounter As Integer
            myEmailCounter = LanReg.REG().EmailCounter
            LanReg.REG().EmailCounter = myEmailCounter + 1
            nextID = myEmailCounter + 1
        Catch ex As Exception
            ' The fallback reads the same counter straight from the current user's registry key,
            ' treating a missing value as "0".
            nextID = CInt(LocalNetwork.GetRegKeyValue("Software\MailToFile\USER_SETTINGS", "EmailCounter", LocalNetwork.HKeys_Enum.CURRENT_USER, "0")) + 1
        End Try

    End Function

End Module
