' Wraps one Outlook inspector window: records its window handle on first activation, turns the
' open item into an M2F_Mail and runs the MailToFile action from an in-window or ribbon button. On
' Close it first removes the handle from OLHandles and the add-in's list, then raises
' InspectorObjectClosing. This same class handles that event, clearing the inspector and, when
' RunCollect is set, releasing the COM item and inspector and forcing garbage collection. CV_Item
' and the Parent fields are not set inside this class; only InspectorHandle is, on Activate.
Imports System.Runtime.InteropServices
Imports Office = Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

Friend Class IInsp
    Implements ICloneable
    Friend WithEvents InspectorObject As Outlook.Inspector
    ''' <summary>
    ''' Stays 0 until the first Activate fetches the window handle; closing before any Activate
    ''' passes 0 to OLHandles and the list update.
    ''' </summary>
    Friend InspectorHandle As Int32 = 0
    Friend CV_Item As M2F_Mail
    Friend ParentType As ParentTypes
    Friend ParentHandle As Int32
    ''' <summary>
    ''' Only ParentEntryID is read in this class, passed on to Mail2File for a sent item; the other
    ''' parent fields are not used here.
    ''' </summary>
    Friend ParentEntryID As String = ""
    Friend ParentStoreID As String = ""
    Friend ParentIsMsg As Boolean = False
    Friend InspectorCaption As String

    ''' <summary>
    ''' Both overloads log and return Nothing on any failure. This one reads the inspector's
    ''' CurrentItem; the other accepts any Outlook item object. Both build through
    ''' AddInCode.Make_M2F_Mail with DontSave passed on.
    ''' </summary>
    Friend Function MyIInspItem(ByRef MyInsp As Outlook.Inspector, Optional ByVal DontSave As Boolean = False) As M2F_Mail
        Try
            Return AddInCode.Make_M2F_Mail(MyInsp.CurrentItem, DontSave)
        Catch ex As Exception
            LogError(ex, "MyIInspItem")
            Return Nothing
        End Try
    End Function

    Friend Function MyIInspItem(ByRef OutlookObject As Object, Optional ByVal DontSave As Boolean = False) As M2F_Mail
        Try
            Return AddInCode.Make_M2F_Mail(OutlookObject, DontSave)
        Catch ex As Exception
            LogError(ex, "MyIInspItem")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Make M2F Mail van een Outlook item via Inspector
    ''' </summary>
    ''' <param name="MyIInsp">Outlook Inspector</param>
    ''' <returns>M2F mail object of Nothing</returns>
    Friend Function MyM2F_Mail(ByRef MyIInsp As Outlook.Inspector) As M2F_Mail
        ' Builds the mail directly with Make(item, False) rather than through
        ' AddInCode.Make_M2F_Mail, and reports failures through Logger.ErrorR instead of LogError.
        Dim tmpM2F_Mail As M2F_Mail
        Try
            tmpM2F_Mail = New M2F_Mail
            tmpM2F_Mail.Make(MyIInsp.CurrentItem, False)
            Return tmpM2F_Mail
        Catch ex As Exception
            Logger.ErrorR("MyM2F_Mail: " & ex.Message, ex.HResult)
            Return Nothing
        End Try
    End Function

    Private Sub InspectorObject_Activate() Handles InspectorObject.Activate
        ' Activate fires on every focus change; the zero test fetches the handle only once per
        ' wrapper.
        If InspectorHandle = 0 Then
            LogLog("Inspector.Activate", CLogger.LogCommandType.StandardLog_Command)
            InspectorHandle = InteropForms.GetSafeInspectorHandle(InspectorObject)
        End If
    End Sub

    Private Sub InspectorObject_Close() Handles InspectorObject.Close
        Try
            LogMethodTrace("InspectorObject_Close", True)
            LogLog("Closing Inspector " & InspectorCaption, CLogger.LogCommandType.StandardLog_Command)
            ' Order matters: the handle is removed from OLHandles and the list while
            ' InspectorHandle is still set, before the closing handler releases and clears the COM
            ' objects.
            IInsp_Finalize()

            ' Handled by IInsp_InspectorObjectClosing in this class, so the release runs
            ' synchronously here, before the inspector list is logged.
            RaiseEvent InspectorObjectClosing()
            AddInCode.LogOLIInspectors()
            LogValue("IsFax", IsFax.ToString)
            LogValue("pSingleMsgFile", pSingleMsgFile.ToString)
        Catch ex As Exception
            LogError(ex, "")
        Finally
            LogMethodTrace("InspectorObject_Close", False)
        End Try
    End Sub

    Private Sub IInsp_Finalize(Optional ByRef FinalizeOptions As FinalizeOptions = FinalizeOptions.FinalizeNormal, Optional ByRef isUitgaand As Boolean = False)
        Try
            LogMethodTrace("Inspector_Finalize", True)
            ' FinalizeNot skips the cleanup, but the Finally still writes the exit trace; Close
            ' passes no options, so it takes the normal path.
            If FinalizeOptions = FinalizeOptions.FinalizeNot Then Return
            OLHandles.RemoveFromHandles(InspectorHandle)
            AddInCode.UpdateList(InspectorHandle)
        Catch ex As Exception
            Logger.ErrorR(ex.Message, ex.HResult)
        Finally
            LogMethodTrace("Inspector_Finalize", False)
        End Try
    End Sub

    Friend Event InspectorObjectClosing()

    Private Enum FinalizeOptions
        FinalizeNormal = 0
        FinalizeNot = 1
    End Enum

    Friend Enum ParentTypes
        ParentTypeUnknown = 0
        ParentTypeExplorer = 1
        ParentTypeInspector = 2
    End Enum

    ''' <summary>
    ''' Guards come first: it returns without work while Veel2FileBezig is set, when the
    ''' auto-archive check fails or when the end date is reached. A sent item goes to Mail2File with
    ''' ParentEntryID, a contact goes with the inspector's selection, and anything else only gets a
    ''' message box.
    ''' </summary>
    Friend Sub InScreenButton_Click(Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean)
        Try
            LogMethodTrace("Inspector_MailToFile", True)
            Logger.TimerReset()
            If Veel2FileBezig Then Return
            ' Bug 5635: Test op EindDatumBereikt 
            If Not AutoArchive.CheckAutoArchive() Then Return
            If M2FMain.EindDatumBereikt() Then Return
            LogValue("CV_Item.MySubject", CV_Item.MySubject(False))
            LogValue("CV_Item.Sent", CV_Item.Sent.ToString)
            LogValue("GetOLExplorers.Count", PublicValues.MainAddIn.GetOLExplorers(False).Count.ToString)


            Dim oMailToFileMetaData As New mcInterface.FCMeta
            If CV_Item.Sent Then
                LogValue("InspectorObject.IsWordMail", InspectorObject.IsWordMail.ToString)
                ' MailToFileBezig marks the export as running; the Finally resets it even when
                ' Mail2File throws.
                MailToFileBezig = True
                oMailToFileMetaData = M2FMain.Mail2File(
                    InspectorHandle,
                    Nothing,
                    CV_Item, ParentEntryID,
                    M2FMain.SendStatus.AlreadySent)
                MailToFileBezig = False

                ' When Mail2File chose to save neither the mail nor its parent, the item is saved
                ' here through CV_Item.Save(False, False).
                If oMailToFileMetaData.FCCommon.SaveMail = False And oMailToFileMetaData.FCCommon.SaveParent = False Then
                    CV_Item.Save(False, False)
                End If
            ElseIf InspectorObject.CurrentItem.Class =
            Outlook.OlObjectClass.olContact Then
                ' Reached for unsent contacts. The inspector is handled as a late-bound Object to
                ' read Selection, which goes to Mail2File with no mail and an empty parent ID and
                ' is assigned back afterwards.
                With CType(InspectorObject, Object)
                    Dim oSelection As Object
                    oSelection = CType(.Selection, Object)
                    oMailToFileMetaData = M2FMain.Mail2File(
                        InspectorHandle, oSelection, Nothing, "", M2FMain.SendStatus.AlreadySent)
                    .Selection = oSelection
                End With
            Else
                MsgBox(LAN.ResString(5, ILang.ResStringType.RSMsgBoxes) & vbCrLf &
                       LAN.ResString(6, ILang.ResStringType.RSMsgBoxes),
                       MsgBoxStyle.Information, My.Application.Info.Title)
            End If
        Catch ex As Exception
            LogError(ex, "")
            ' The message shows the exception HResult next to the localized error text.
            MsgBox(LAN.ResString(8, ILang.ResStringType.RSErrors) & vbCr & "Error: " & ex.HResult)
        Finally
            MailToFileBezig = False
            LogMethodTrace("Inspector_MailToFile", False)

        End Try
    End Sub

    Friend Sub RibbonButton_Click()
        ' Ribbon clicks have no CommandBar control, and the literal False means any change to
        ' CancelDefault is discarded.
        InScreenButton_Click(Nothing, False)
    End Sub
#Region "Properties"
    Friend Property ItemEntryID As String = ""
    Friend Property IsFax As Boolean = False
#End Region
#Region "Clone"
    Private m_GetHandle As Boolean = True
    ''' <summary>
    ''' MemberwiseClone is shallow: the clone shares the same InspectorObject and CV_Item references
    ''' as the original.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Try
            Return MemberwiseClone()
        Catch ex As Exception
            Throw New NotImplementedException
        End Try
    End Function

#End Region
    Friend Sub New()
        MyBase.New
    End Sub

    Private Sub IInsp_InspectorObjectClosing() Handles Me.InspectorObjectClosing
        ' msg collects one letter per step reached, so the exit trace shows where the release
        ' stopped if an exception occurs.
        Dim msg As String = "a"
        Try
            LogMethodTrace("IInsp_InspectorObjectClosing", True)
            If Not CV_Item Is Nothing Then
                msg &= "3"
                ' COM objects are released and CV_Item cleared only when RunCollect is set;
                ' otherwise CV_Item is kept.
                If RunCollect Then
                    If Not CV_Item Is Nothing Then
                        ' FinalReleaseComObject drops all runtime-callable-wrapper references, so
                        ' nothing sharing these objects, such as a clone, may use them afterwards.
                        If CV_Item.OLItem IsNot Nothing Then Marshal.FinalReleaseComObject(CV_Item.OLItem)
                        If CV_Item.oRDOMail IsNot Nothing Then Marshal.FinalReleaseComObject(CV_Item.oRDOMail)
                    End If
                    Try
                        If Not CV_Item Is Nothing Then
                            CV_Item = Nothing
                        End If
                    Catch ex As Exception
                        LogLog("error accessing CV_Item", CLogger.LogCommandType.StandardLog_Command)
                    End Try
                End If
            End If

            If Not InspectorObject Is Nothing Then
                If RunCollect Then
                    msg &= "f"
                    If InspectorObject.CurrentItem IsNot Nothing Then
                        msg &= "g"
                        Marshal.FinalReleaseComObject(InspectorObject.CurrentItem)
                    End If
                    msg &= "h"
                    Marshal.FinalReleaseComObject(InspectorObject)
                End If
                msg &= "i"
                Try
                    If Not InspectorObject Is Nothing Then
                        ' Clearing the WithEvents field also detaches this object's Activate and
                        ' Close handlers.
                        InspectorObject = Nothing
                    End If
                Catch ex As Exception
                    LogLog("error accessing InspectorObject", CLogger.LogCommandType.StandardLog_Command)
                End Try
            End If

            If RunCollect Then
                msg &= "j"
                ' Collect, wait for finalizers, then collect again, so COM wrappers freed by
                ' finalizers are reclaimed too.
                GC.Collect()
                msg &= "k"
                GC.WaitForPendingFinalizers()
                msg &= "l"
                GC.Collect()
            End If
            msg &= "n"
        Catch ex As Exception
            LogError(ex, "")
        Finally
            LogMethodTrace("IInsp_InspectorObjectClosing (" & msg & ")", False)
        End Try
    End Sub

End Class
