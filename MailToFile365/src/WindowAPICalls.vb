Imports System.Runtime.InteropServices
Imports System.Text
''' <summary>
''' Window handles are passed as 32-bit Integer throughout this module. A handle of 0 means no
''' window was found.
''' </summary>
Module WindowAPICalls
    Private Const GW_HWNDNEXT As Short = 2
    Private Const GW_OWNER As Short = 4
    Private Const SW_SHOW As Short = 5
    Private Const SW_RESTORE As Short = 9
    Private Const LWA_COLORKEY As Integer = 1
    Private Const LWA_ALPHA As Integer = 2
    Private Const GWL_EXSTYLE As Short = -20
    Private Const GWL_STYLE As Short = -16
    Private Const WS_EX_LAYERED As Integer = &H80000
    Private Const WS_CHILD As Integer = &H40000000
    Private Const GWL_HWNDPARENT As Short = (-8)
    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOACTIVATE As Integer = &H10
    Private Const SWP_SHOWWINDOW As Integer = &H40
    Private Const HWND_TOPMOST As Short = (-1)
    Private Const HWND_NOTOPMOST As Short = (-2)
    Private Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
    Private Const LANG_NEUTRAL As Integer = &H0
    Public pWordEdit As Boolean

    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As Integer, ByRef lpdwProcessId As Integer) As Integer
    Private Declare Function ShowWindow Lib "user32" (ByVal hWnd As Integer, ByVal nCmdShow As Integer) As Integer
    Private Declare Function SetFocus Lib "user32" (ByVal hWnd As Integer) As Integer
    Private Declare Function GetParent Lib "user32" (ByVal hWnd As Integer) As Integer
    Private Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    Private Declare Function DestroyWindow Lib "user32" (ByVal hWnd As Integer) As Integer
    Private Declare Function GetCurrentProcess Lib "kernel32" () As Integer
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer) As Integer
    Private Declare Function IsZoomed Lib "user32" (ByVal hWnd As Integer) As Integer
    Private Declare Function SetLayeredWindowAttributes Lib "user32" (ByVal hWnd As Integer, ByVal crKey As Integer, ByVal bAlpha As Byte, ByVal dwFlags As Integer) As Integer
    Private Declare Function GetActiveWindow Lib "user32" () As Integer
    Private Declare Function SetWindowPos Lib "user32" (ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    <DllImport("user32.dll", SetLastError:=True)>
    Private Function BringWindowToTop(ByVal hwnd As IntPtr) As Boolean
    End Function

    <DllImport("user32")>
    Public Function GetWindow(ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer
    End Function
    <DllImport("user32")>
    Public Function GetWindowText(ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    End Function
    <DllImport("Kernel32.dll", EntryPoint:="FormatMessageW", CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Function FormatMessage(ByVal dwFlags As Integer, ByRef lpSource As IntPtr, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByRef lpBuffer As String, ByVal nSize As Integer, ByRef Arguments As IntPtr) As Integer
    End Function
    <DllImport("Kernel32.dll", EntryPoint:="FormatMessageW", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Function FormatMessageText(ByVal dwFlags As Integer, ByVal lpSource As IntPtr, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As StringBuilder, ByVal nSize As Integer, ByVal Arguments As IntPtr) As Integer
    End Function
    Private Declare Function GetLastError Lib "kernel32" () As Integer
    Private Declare Function IsWow64Process Lib "kernel32" (ByVal hProcess As Integer, ByRef Wow64Process As Integer) As Integer
    <DllImport("kernel32")>
    Private Function GetVersionEx(ByRef osvi As OSVERSIONINFO) As Boolean
    End Function

    ''' <summary>
    ''' Scans all top-level windows in Z-order and returns True on the first one whose caption
    ''' contains sCaption, with case counting. lWnd is left unchanged when nothing matches. An empty
    ''' sCaption matches the first window, because InStr returns the start position for an empty
    ''' search string.
    ''' </summary>
    Friend Function GetHandleFromPartialCaption(ByRef lWnd As Long, ByVal sCaption As String _
      ) As Boolean
        Dim lCurWnd As Long
        Dim sTemp As String = String.Empty

        GetHandleFromPartialCaption = False

        ' Loop through all Windows
        lCurWnd = APIs.FindWindow(vbNullString, vbNullString)
        Do While lCurWnd <> 0
            ' get the window's text
            Dim sbTemp As New StringBuilder(APIs.GetWindowTextLength(lCurWnd) + 1)
            APIs.GetWindowText(CInt(lCurWnd), sbTemp, sbTemp.Capacity)
            ' The buffer keeps one slot for the terminator, which ToString leaves out.
            sTemp = sbTemp.ToString
            'save the handle if its a match
            If InStr(1, sTemp, sCaption, vbBinaryCompare) > 0 Then
                GetHandleFromPartialCaption = True
                lWnd = lCurWnd
                Exit Do
            End If
            lCurWnd = GetWindow(lCurWnd, GW_HWNDNEXT)
        Loop

    End Function

    Public Function GetWindowHandle(ByVal FormTitle As String, Optional ByRef Quick As Boolean = False) As Integer

        '============================================================================================================
        'Name : GetWindowHandle
        'Parameter : For FormTitle: The FormTitle where the windowhandle should be found for
        'Action : This program gets the windowhandle for the window whoose title is given.
        '         And returns this.
        ' FLOW: 
        'Name			  Date		 Description of change
        'V2.5  07-03-2013 Improved speed in collecting Window information
        '============================================================================================================
        '* Try not again the same bug when trying to get a window handle.
        Dim FoundWindow As Boolean
        Dim FoundTitle As String
        Dim FoundHwnd As Integer
        Dim CurrentHwnd As Integer
        Dim hWnd As Integer = 0
        Try
            PublicValues.LogMethodTrace("GetWindowHandle", True)
            PublicValues.LogValue("FormTitle", FormTitle)
            'Als er geen window is meegegeven, dan terugkeren
            If FormTitle = "" Then
                PublicValues.LogLog("[Met lege Formtitle]", CLogger.LogCommandType.StandardLog_Command)
                Return hWnd
            End If
            ' Titles are cut to 254 characters here and on every found title. A title longer than
            ' that therefore matches any window whose first 254 characters are equal.
            If Len(FormTitle) > 254 Then
                FormTitle = Microsoft.VisualBasic.Left(FormTitle, 254)
                PublicValues.LogLog("FormTitle gewijzigd in '" & FormTitle & "'", CLogger.LogCommandType.StandardLog_Command)
            End If

            'De windowhandle ophalen 
            'V2.5 (07-03-2013) Eerst Word-proc proberen daarna pas Foreground-proc
            'V2.5 (01-04-2013) Nieuwe procedure werkt, maar heeft erg lang nodig op Outlook te reageren.
            If hWnd = 0 Then
                '*
                'Try ClassName of Microsoft Outlook item

                ' V 2.1.3
                hWnd = APIs.FindWindow("rctrl_renwnd32", FormTitle)
                '**
                If hWnd <> 0 Then
                    FoundTitle = WindowTitle(hWnd)
                    If Len(FoundTitle) > 254 Then
                        FoundTitle = Microsoft.VisualBasic.Left(FoundTitle, 254)
                    End If
                    ' This check uses StrComp with vbTextCompare, so a case difference still
                    ' counts as a match here. The Word and foreground checks below use the <>
                    ' operator instead.
                    If StrComp(FoundTitle, FormTitle, vbTextCompare) <> 0 Then
                        PublicValues.LogLog("De gevonden window heeft in de OL-Proc niet dezelfde titel als de gezochte", CLogger.LogCommandType.StandardLog_Command)
                        PublicValues.LogValue("FoundTitle", FoundTitle)
                        FoundTitle = ""
                        hWnd = 0
                    End If
                End If
            End If

            If hWnd = 0 Then
                '*
                'Try ClassName of Word
                PublicValues.LogLog("Word-proc", CLogger.LogCommandType.StandardLog_Command)
                hWnd = APIs.FindWindow("OpusApp", FormTitle)

                ' V 2.1.3
                If hWnd <> 0 Then
                    FoundTitle = WindowTitle(hWnd)
                    If Len(FoundTitle) > 254 Then
                        FoundTitle = Microsoft.VisualBasic.Left(FoundTitle, 254)
                    End If
                    If FoundTitle <> FormTitle Then
                        PublicValues.LogLog("De gevonden window heeft in de Word-procedure niet dezelfde titel als de gezochte", CLogger.LogCommandType.StandardLog_Command)
                        PublicValues.LogValue("FoundTitle", FoundTitle)
                        FoundTitle = ""
                        hWnd = 0
                    Else
                        PublicValues.LogLog("Word-proc gelukt, hWnd=" & hWnd, CLogger.LogCommandType.StandardLog_Command)
                    End If
                End If
            End If

            'V2.5 (01-03-2013) Toegevoegd Foreground-proc
            If hWnd = 0 Then
                PublicValues.LogLog("Foreground proc.", CLogger.LogCommandType.StandardLog_Command)
                hWnd = APIs.GetForegroundWindow
                If hWnd <> 0 Then
                    FoundTitle = WindowTitle(hWnd)
                    If Len(FoundTitle) > 254 Then
                        FoundTitle = Microsoft.VisualBasic.Left(FoundTitle, 254)
                    End If
                    If FoundTitle <> FormTitle Then
                        PublicValues.LogLog("De gevonden window heeft in de Foreground proc. niet dezelfde titel als de gezochte", CLogger.LogCommandType.StandardLog_Command)
                        PublicValues.LogValue("FoundTitle", FoundTitle)
                        hWnd = 0
                        FoundTitle = ""
                    Else
                        PublicValues.LogLog("Foreground proc. gelukt, hWnd=" & hWnd, CLogger.LogCommandType.StandardLog_Command)
                    End If
                End If
            End If

            'Als de uitgebreide procedure moet worden toegepast
            If Quick Then
                PublicValues.LogLog("[QUICK]", CLogger.LogCommandType.StandardLog_Command)
                Return hWnd
            End If

            'Indien uitgebreid, ga dan verder met onderstaande
            FoundTitle = ""
            If hWnd = 0 Then
                'Als alle procedures geen resultaat geven, dan doorgaan met de onderstaande code
                'Eindeloos totdat er windows aan de gesloten zijn, oude procedure
                PublicValues.LogLog("Noodproc", CLogger.LogCommandType.StandardLog_Command)
                ' The fallback walks the Z-order downward from the current foreground window.
                ' Windows above it are never examined.
                CurrentHwnd = GetForegroundWindowHandle()
                FoundHwnd = 0
                FoundWindow = True
                PublicValues.LogLog("While doorzoeken...", CLogger.LogCommandType.StandardLog_Command)

                ' The loop ends either on a title match or when GetWindow returns the handle
                ' already held. After the last window FoundHwnd becomes 0, CurrentHwnd is set to
                ' 0, and the next step returns 0 again, which stops the loop with hWnd = 0.
                Do While FoundWindow
                    FindNextWindowInZOrder(CurrentHwnd, FoundHwnd, FoundTitle)
                    If Len(FoundTitle) > 254 Then
                        FoundTitle = Microsoft.VisualBasic.Left(FoundTitle, 254)
                    End If

                    'Hebben we dezelfde titel?
                    If FoundTitle = FormTitle Then
                        FoundWindow = False
                        hWnd = FoundHwnd
                        PublicValues.LogLog("GEVONDEN!", CLogger.LogCommandType.StandardLog_Command)
                    Else
                        'Bovenste window hebben we reeds geprobeerd. Ging niet
                        If CurrentHwnd = FoundHwnd Then
                            'Als wel het volgende de al geprobeerde window, dan afbreken
                            FoundWindow = False
                            'windows gesloten: Breek deze procedure af en reset de browse-procedure
                            hWnd = 0
                        Else
                            'Indien een ander window, dan opnieuw proberen
                            CurrentHwnd = FoundHwnd
                        End If
                    End If
                    PublicValues.LogValue("While -> FoundTitel", FoundTitle)
                Loop
            End If
            ' On an exception the Catch returns whatever hWnd held at that moment. A handle from a
            ' lookup that had not yet been rejected by its title check can come back this way.
            GetWindowHandle = hWnd

        Catch ex As Exception
            PublicValues.LogError(ex, "")
            GetWindowHandle = hWnd
        Finally
            PublicValues.LogValue("GetWindowHandle", hWnd.ToString)
            PublicValues.LogMethodTrace("GetWindowHandle", False)
        End Try
    End Function
    ''' <summary>
    ''' Get Outlook or other windowhandle from partial formtitle
    ''' </summary>
    ''' <param name="FormTitle"></param>
    ''' <returns></returns>
    ''' <remarks>new in 6.13.400. 
    ''' Reeds gebruikt in FindFromWindowTitle  (ZoekMailBericht)  en  DoWordAZIPOpeningen</remarks>
    Public Function GetWindowHandle2(FormTitle As String) As Integer
        Try
            Dim FTitle As String = FormTitle.Trim
            If FTitle = "" Then Return 0
            ' The first window whose caption contains the trimmed title wins, ignoring case. Which
            ' one that is depends on the order of the GetOpenWindows list.
            Dim CurrentWindows As List(Of OpenWindows.SingleWindow) = OpenWindows.GetOpenWindows()
            For t = 0 To CurrentWindows.Count - 1
                'FormTitle kan korter zijn dan in Outlook
                If CurrentWindows(t).sCaption.ToLower.Contains(FTitle.ToLower) Then
                    Return CurrentWindows(t).hWnd
                End If
            Next
            'Controleren of het een outlook-mailwindow is ( V 2.1.3 )
            ' rctrl_renwnd32 is de Outlook-winclass  
            Dim MailHnd As Integer = APIs.FindWindow("rctrl_renwnd32", FTitle)
            If MailHnd <> 0 Then
                For t = 0 To CurrentWindows.Count - 1
                    If CurrentWindows(t).hWnd = MailHnd Then
                        PublicValues.LogValue("GetWindowHandle2 Caption", CurrentWindows(t).sCaption)
                        Return MailHnd
                    End If
                Next
            End If
            Return 0
        Catch ex As Exception
            PublicValues.LogError(ex, "GetWindowHandle2")
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns a list for all windows containing the FormTitle text. 
    ''' Partially matched, so for PdfAsistPro will also find my sign screen which has PdfAsistPro3 in the windowstext
    ''' (there are more of those unwanted windows)
    ''' </summary>
    ''' <param name="FormTitle"></param>
    ''' <returns></returns>
    ''' <remarks>Not used in MailToFile, but excellent in tracing all windows that are open at a given moment
    ''' </remarks>
    Public Function GetWindowHandle3(FormTitle As String) As List(Of OpenWindows.SingleWindow)
        Try
            PublicValues.LogMethodTrace("GetWindowHandle3", True)
            Dim FTitle As String = FormTitle.Trim
            Dim MatchedWindows As New List(Of OpenWindows.SingleWindow)
            PublicValues.LogValue("FormTitle", "'" & FTitle & "'")
            ' Returns Nothing, not an empty list, for an empty title or on an error. An empty list
            ' means no caption matched.
            If FTitle = "" Then Return Nothing
            Dim CurrentWindows As List(Of OpenWindows.SingleWindow) = OpenWindows.GetOpenWindows()
            Dim ActiveIndex As Integer = -1
            For t = 0 To CurrentWindows.Count - 1
                ActiveIndex = PublicValues.OLHandles.InHandles(CurrentWindows(t).hWnd)
                ' A non-negative index from InHandles marks the window with '*' in the log.
                PublicValues.LogValue("CurrentWindows(" & t.ToString("00") & ")", IIf(ActiveIndex >= 0, "*", " ") & "[" & CurrentWindows(t).hWnd.ToString & "] '" & CurrentWindows(t).sCaption & "'")
                If CurrentWindows(t).sCaption.ToLower.Contains(FTitle.ToLower) Then
                    PublicValues.LogLog("Window " & t.ToString & " added to list", CLogger.LogCommandType.StandardLog_Command)
                    MatchedWindows.Add(CurrentWindows(t))
                End If
            Next
            Return MatchedWindows
        Catch ex As Exception
            PublicValues.LogError(ex, "GetWindowHandle3")
            Return Nothing
        Finally
            PublicValues.LogMethodTrace("GetWindowHandle3", False)
        End Try
    End Function
    ''' <summary>
    ''' List all open windows with the Outlook mailhandle
    ''' </summary>
    ''' <remarks>
    ''' V5.10 under develop
    ''' </remarks>
    Friend Sub ListOpenOLWindows()
        Try
            PublicValues.LogMethodTrace("ListOpenOLWindows", True)

            Dim CurrentWindows As List(Of OpenWindows.SingleWindow) = OpenWindows.GetOpenWindows()
            For t = 0 To CurrentWindows.Count - 1
                Dim Actindx As Integer = PublicValues.OLHandles.InHandles(CurrentWindows(t).hWnd)
                If Actindx >= 0 Then
                    PublicValues.LogValue("CurrentWindows(" & t.ToString & ")", "*[" & CurrentWindows(t).hWnd.ToString & "] '" & CurrentWindows(t).sCaption & "'")
                End If
            Next
        Catch ex As Exception
            PublicValues.LogError(ex, "")
        Finally
            PublicValues.LogMethodTrace("ListOpenOLWindows", False)
        End Try
    End Sub
    Public Function GetForegroundWindowHandle() As Integer

        '****************************************************
        'Name : GetForegroundWindowHandle
        'Parameter : None
        'Action : This program returns the foreground window
        '         Window Handle
        'V2.5 (07-03-2013) Replace deze functie door de onderstaande
        ' Foreground-Window handle can change quickly when working with other windows as happening sometimes
        '  seen in Word-application in V 2.1.3
        ' workaround for this: do this as last action in this function or even better use  GetWindowHandle

        GetForegroundWindowHandle = CInt(APIs.GetForegroundWindow)
    End Function
    Public Function IsForegroundWindow(ByVal hWnd As Integer) As Boolean

        IsForegroundWindow = (hWnd = APIs.GetForegroundWindow())
        PublicValues.LogValue("IsForegroundWindow", CStr(IsForegroundWindow))
    End Function


    Public Sub ActivateWindow(ByVal hWnd As Integer, Optional ByVal SkipLogging As Boolean = False)
        Try
            If hWnd <= 0 Then Exit Sub ' No window handle
            PublicValues.LogLog("=> Now activating window " & LogHandle(hWnd), CLogger.LogCommandType.StandardLog_Command)
            ' SkipLog is raised only after the activation line is logged, so that line is always
            ' written. The Finally block puts SkipLog back to False on every path, including the
            ' early exit for a handle of 0 or below.
            If SkipLogging Then PublicValues.SkipLog = True
            APIs.SetActiveWindow(hWnd)

        Catch ex As Exception
            PublicValues.LogError(ex, "ActivateWindow")
        Finally
            PublicValues.SkipLog = False
        End Try
    End Sub
    Public Function ConnectToOwner(ByRef Child_hWnd As Integer, ByRef Parent_hWnd As Integer) As Boolean
        '' Met SetParent worden alle handles die de window verwijst naar "clent" ook geraakt. Dat is ongewenst
        ''Deze functie gebruiken heeft nog geen succes opgeleverd, wel een vensterje... (V 2.1.2)
        On Error GoTo ErrorHandler

        PublicValues.LogLog("Calling ConnectToOwner child=" & Child_hWnd.ToString & " parent=" & Parent_hWnd.ToString, CLogger.LogCommandType.StandardLog_Command)
        If Parent_hWnd <= 0 Then Return False
        If Child_hWnd <= 0 Then Return False
        ' True means SetParent returned a non-zero handle. Handles of 0 or below return False
        ' without calling it. On an error the handler logs LastDllError and the function returns
        ' False.
        Return CBool(SetParent(Child_hWnd, Parent_hWnd))

ErrorHandler:
        PublicValues.Logger.ErrorR(Err.LastDllError, Err.Number)
        Exit Function

    End Function

    Public Function DoSetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer, Optional ByRef UndoHnd As Integer = 0) As Integer

        PublicValues.LogLog("Calling DoSetParent", CLogger.LogCommandType.StandardLog_Command)

        If UndoHnd > 0 Then
            ' With a positive UndoHnd this only writes UndoHnd back as the style and does not call
            ' SetParent. UndoHnd is meant to be the value this function returned on an earlier
            ' attach call.
            DoSetParent = SetWindowLong(hWndChild, GWL_STYLE, UndoHnd)
        Else
            ' WS_CHILD must be added before SetParent is called. SetWindowLong returns the
            ' previous style, so a caller can keep it for undo. For example, style &H14CF0000
            ' becomes &H54CF0000, and &H14CF0000 is returned. An UndoHnd of 0 or less takes this
            ' attach path.
            DoSetParent = SetWindowLong(hWndChild, GWL_STYLE, GetWindowLong(hWndChild, GWL_STYLE) Or WS_CHILD)
            SetParent(hWndChild, hWndNewParent)
        End If

    End Function

    Public Function DoGetParent(ByVal hWndChild As Integer) As Integer

        DoGetParent = GetParent(hWndChild)

    End Function
    Public Sub LogForegroundWindow()
        Try
            ' Any error here is swallowed, so logging the foreground window never interrupts the
            ' caller.
            Dim hWnd As IntPtr = APIs.GetForegroundWindow()
            PublicValues.LogLog("Huidige ForegroundWindow = " & hWnd.ToString & " (" & GetWindowCaption(CInt(hWnd)) & ")", CLogger.LogCommandType.StandardLog_Command)
        Catch ex As Exception

        End Try
    End Sub
    Public Function GetWindowCaption(ByVal hWnd As Integer) As String
        Dim buf As New StringBuilder(256)
        ' Captions are cut to 255 characters, because GetWindowText keeps one of the 256 places
        ' for the terminator. This limit is above the 254 used for title comparison.
        Try
            APIs.GetWindowText(hWnd, buf, buf.Capacity)
        Catch ex As Exception
        End Try
        GetWindowCaption = buf.ToString()
    End Function
    Public Function GetWindowCaption2(hWnd As Integer) As String
        Try
            Dim CurrentWindows As List(Of OpenWindows.SingleWindow) = OpenWindows.GetOpenWindows
            For t = 0 To CurrentWindows.Count - 1
                If CurrentWindows(t).hWnd = hWnd Then
                    Return CurrentWindows(t).sCaption
                End If
            Next
            ' "??" marks a handle that is not in the open-window list or an error. An empty string
            ' means the window exists with an empty caption.
            Return "??"
        Catch ex As Exception
            PublicValues.LogError(ex, "GetWindowCaption2")
            Return "??"
        End Try

    End Function
    Public Sub DoSetFocus(ByRef hWnd As Integer)

        PublicValues.LogLog("Calling DoSetFocus " & hWnd.ToString, CLogger.LogCommandType.StandardLog_Command)

        ' SetFocus only accepts a window attached to the calling thread's message queue.
        SetFocus(hWnd)

    End Sub
    Public Sub DoShowWindow(ByRef hWnd As Integer)

        PublicValues.LogLog("Calling DoShowWindow " & hWnd.ToString, CLogger.LogCommandType.StandardLog_Command)

        ShowWindow(hWnd, SW_SHOW)
    End Sub
    Public Sub LogParentDescription(ByRef hWndChild As Integer)
        Dim hWndParent As Integer

        ' Nothing is looked up when there is no logger.
        If PublicValues.Logger IsNot Nothing Then
            Dim Descrip As String = "Parent van MailToFile window = "
            hWndParent = GetParent(CInt(hWndChild))
            If hWndParent = 0 Then
                Descrip = Descrip & " < geen parent>"
            Else
                Descrip = Descrip & GetWindowCaption(hWndParent)
            End If
            PublicValues.LogLog(Descrip, CLogger.LogCommandType.StandardLog_Command)
        End If

    End Sub

    Public Function WindowTitle(ByRef hWnd As Integer) As String

        WindowTitle = GetWindowCaption(hWnd)

    End Function

    Public Function IsMaximized(ByRef hWnd As Integer) As Boolean

        IsMaximized = CBool(IsZoomed(hWnd))

    End Function
    ''' <summary>
    ''' Als het windowcaption wordt meegegeven, dan wordt deze gebruikt om de window te vinden, anders de actieve proc of window
    ''' </summary>
    ''' <param name="WindowCaption"></param>
    ''' <param name="OnlyOLWindows"></param>
    ''' <returns>0 if none found</returns>
    ''' <remarks></remarks>
    Public Function GetForeGroundOLWindow(Optional ByRef WindowCaption As Object = "", Optional ByRef OnlyOLWindows As Boolean = False) As Integer
        Dim ForegroundWindow As Integer

        PublicValues.LogLog("Calling GetForeGroundOLWindow", CLogger.LogCommandType.StandardLog_Command)
        ' In plaats van foregroundwindowhandle is het beter om de naam mee te geven. Dat is bsxonderstaand gedaan
        ForegroundWindow = GetForegroundWindowHandle()
        '  Je houdt ook actieve word-docs mee dan. Pdf bijvoorbeeld
        If OnlyOLWindows = True Then
            ' Like "" is True only for an empty caption, and then the first Outlook-class window
            ' is taken. If a caption is given but has no exact match, any Outlook-class window is
            ' taken instead.
            If WindowCaption Like "" Then
                ForegroundWindow = APIs.FindWindow("rctrl_renwnd32", vbNullString)
            Else
                ForegroundWindow = APIs.FindWindow("rctrl_renwnd32", WindowCaption)
                If ForegroundWindow = 0 Then
                    ForegroundWindow = APIs.FindWindow("rctrl_renwnd32", vbNullString)
                End If
            End If
        End If
        ' GetActiveWindow is the last fallback. It returns the active window of the calling
        ' thread, so it is 0 if this thread owns none.
        If ForegroundWindow = 0 Then ForegroundWindow = GetActiveWindow()
        GetForeGroundOLWindow = ForegroundWindow
        Exit Function

    End Function

    Public Function SendFromOLWindow(ByRef hWnd As Integer) As Boolean
        Dim OLWindow As Integer

        PublicValues.LogLog("Calling SendFromOLWindow " & hWnd.ToString, CLogger.LogCommandType.StandardLog_Command)

        ' Only the first window FindWindow returns for this class counts. Any other open Outlook
        ' window gives False.
        OLWindow = APIs.FindWindow("rctrl_renwnd32", vbNullString)

        SendFromOLWindow = (OLWindow = hWnd)

    End Function

    Public Function SendFromWord(ByRef hWnd As Integer) As Boolean
        Dim Winword As Integer

        ' Only the first Word window FindWindow returns counts. Other open Word documents give
        ' False.
        Winword = APIs.FindWindow("OpusApp", vbNullString)

        SendFromWord = (Winword = hWnd)

    End Function
    ''' <summary>
    ''' Gets the windows in the Z-order, first the top one
    ''' </summary>
    ''' <param name="CurrentHwnd">Start with 0 to get the top window</param>
    ''' <param name="FoundHwnd"></param>
    ''' <param name="FoundTitle"></param>
    ''' <returns>When False, end of list</returns>
    ''' <remarks></remarks>
    Public Function FindNextWindowInZOrder(ByRef CurrentHwnd As Integer, ByRef FoundHwnd As Integer, ByRef FoundTitle As String) As Boolean

        PublicValues.LogLog("Calling FindNextWindowInZOrder", CLogger.LogCommandType.StandardLog_Command)

        FoundHwnd = GetWindow(CurrentHwnd, GW_HWNDNEXT)

        ' At the end of the Z-order FoundHwnd is 0 and FoundTitle is "NoTitleFound". Callers
        ' comparing titles should keep this in mind.
        If FoundHwnd = 0 Then
            FindNextWindowInZOrder = False
            FoundTitle = "NoTitleFound"
        Else
            FindNextWindowInZOrder = True
            FoundTitle = WindowTitle(FoundHwnd)
        End If

    End Function


    Public Function GetThreadInfo(ByRef hWnd As Integer) As String

        Dim ThreadID As Integer
        '============================================================================================================
        'Name : GetThreadInfo
        'Parameter : For hWnd: The windowhandle of the MailToFile window
        'Action : Returns info about the thread and process the window belongs to
        '============================================================================================================
        Dim ProcessID As Integer

        ' The thread id is the return value, and the process id comes back through ProcessID.
        ThreadID = GetWindowThreadProcessId(hWnd, ProcessID)

        GetThreadInfo = "'" & WindowTitle(hWnd) & "': ThreadID = " & CStr(ThreadID) & _
                        ", PID = " & CStr(ProcessID)

    End Function

    Public Function GetOwnerInfo(ByRef hWnd As Integer) As String

        Dim OwnerID As Integer


        ' The owner is 0 for a window without an owner.
        OwnerID = GetWindow(hWnd, GW_OWNER)

        GetOwnerInfo = "'" & WindowTitle(hWnd) & "': Owner = " & CStr(OwnerID) & _
                             " (" & WindowTitle(OwnerID) & ")"

    End Function

    Public Sub SetOpacity(ByRef hWnd As Integer, ByRef Alpha As Byte)

        Dim WindowAttr As Integer

        ' WS_EX_LAYERED must be set before SetLayeredWindowAttributes, or that call has no layered
        ' window to act on. For example, Alpha 128 gives about half transparency.
        WindowAttr = GetWindowLong(hWnd, GWL_EXSTYLE)
        WindowAttr = WindowAttr Or WS_EX_LAYERED
        SetWindowLong(hWnd, GWL_EXSTYLE, WindowAttr)

        'Alpha specifies the opacity: close to 0 = almost transparent
        'close to 255 = almost opaque
        SetLayeredWindowAttributes(hWnd, 0, Alpha, LWA_ALPHA)

    End Sub


    Public Function IsInForeground(ByRef hWnd As Integer) As Boolean

        'Returns true if the window calling is in the
        'foreground, false if not
        IsInForeground = (hWnd = APIs.GetForegroundWindow())

    End Function

    Public Sub PositionWindows(ByRef OwnerHnd As Integer, ByRef OwnedHandle As Integer)

        PublicValues.LogLog("Calling PositionWindows > SetWindowPos", CLogger.LogCommandType.StandardLog_Command)

        ' This places OwnerHnd directly behind OwnedHandle in the Z-order. The position and size
        ' zeros are ignored because of SWP_NOMOVE and SWP_NOSIZE.
        SetWindowPos(OwnerHnd, OwnedHandle, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOMOVE)
        Exit Sub

    End Sub

    Public Sub SetWindowTopMost(ByRef wHnd As Integer)

        PublicValues.LogLog("Calling SetWindowTopMost > SetWindowPos", CLogger.LogCommandType.StandardLog_Command)

        ' SWP_NOACTIVATE makes the window topmost without taking focus from the window the user is
        ' in.
        SetWindowPos(wHnd, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOACTIVATE Or SWP_NOMOVE Or SWP_NOSIZE Or SWP_SHOWWINDOW)
        Exit Sub

    End Sub
    Private Enum APIBOOL
        APIFALSE = 0
        APITRUE = 1
    End Enum

    Private Structure RECT
        Dim Left_Renamed As Integer
        Dim Top As Integer
        Dim Right_Renamed As Integer
        Dim Bottom As Integer
    End Structure
    Public Function APIError() As String
        'Geeft de laatste fout terug
        Dim RetString As String
        RetString = Space(200)
        ' The nSize of 200 must stay equal to the capacity of the buffer.
        Dim RetBuf As New StringBuilder(200)
        FormatMessageText(FORMAT_MESSAGE_FROM_SYSTEM, IntPtr.Zero, Marshal.GetLastWin32Error(), LANG_NEUTRAL, RetBuf, 200, IntPtr.Zero)
        RetString = RetBuf.ToString
        APIError = RetString
    End Function
    Public Function DestroyInspector(ByRef hWnd As Integer) As Boolean
        ' DestroyWindow succeeds only for a window created by the calling thread. It returns False
        ' otherwise.
        DestroyInspector = CBool(DestroyWindow(hWnd))
    End Function
    Public Sub ShowLastError()
        'Permanente functie voor API-calls die fouten geeft
        Dim sError As String
        sError = Space(200)

        ' Same buffer rule as in APIError: the 200 passed here must match the buffer capacity.
        Dim ErrBuf As New StringBuilder(200)
        FormatMessageText(FORMAT_MESSAGE_FROM_SYSTEM, IntPtr.Zero, Marshal.GetLastWin32Error(), LANG_NEUTRAL, ErrBuf, 200, IntPtr.Zero)
        sError = ErrBuf.ToString
        MsgBox(sError, vbExclamation, "MailToFile")

    End Sub
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure OSVERSIONINFO

        Public dwOSVersionInfoSize As Integer
        Public dwMajorVersion As Integer
        Public dwMinorVersion As Integer
        Public dwBuildNumber As Integer
        Public dwPlatformId As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128), VBFixedString(128)>
        Public szCSDVersion As String
        Public wServicePackMajor As Short
        Public wServicePackMinor As Short
        Public wSuiteMask As Short
        Public wProductType As Byte
        Public wReserved As Byte

    End Structure
    Public Function WindowsMajorVersion() As Integer

        Dim osvi As New OSVERSIONINFO

        ' The size field must be filled in before GetVersionEx is called, or the call fails and -1
        ' is returned.
        osvi.dwOSVersionInfoSize = Len(osvi)

        ' Since Windows 8.1, a process not manifested for the running version gets 6.2 from
        ' GetVersionEx, so the major version reads 6 there.
        If GetVersionEx(osvi) = 0 Then
            'return an ecode of -1
            WindowsMajorVersion = -1
        Else
            WindowsMajorVersion = osvi.dwMajorVersion
        End If


    End Function
    Public Function Is64bit() As Boolean
        '=============================================================================================================
        'Name : Isx64
        'Parameter 
        'Action : determines whether the current operating system is 64-bit.
        'Flow: 
        'Name			  Date			   Description of change
        '24-11-2011	Creation.
        '===============================================================================================================
        Dim OUT As Integer
        ' GetCurrentProcess gives a pseudo-handle for this process. IsWow64Process reports True
        ' only for a 32-bit process running on 64-bit Windows, so a 64-bit process is recognised
        ' by its pointer size instead.
        IsWow64Process(GetCurrentProcess(), OUT)
        Return IntPtr.Size = 8 OrElse OUT <> 0
    End Function
    Friend Function SearchForWindow(ByVal searchWildCard As String, Optional ByVal MatchCase As Boolean = False) As String
        Debug.Print("SearchForWindow: " & searchWildCard)
        Dim searchProcess As New System.Diagnostics.Process()

        PublicValues.LogLog("Calling SearchForWindow", CLogger.LogCommandType.StandardLog_Command)


        For Each searchProcess In System.Diagnostics.Process.GetProcesses()
            Dim mainTitle As String = searchProcess.MainWindowTitle
            ' Only titles strictly longer than the search text are checked, so a title exactly
            ' equal to it is skipped. Returns "" when no process matches, and the first match in
            ' process-enumeration order otherwise.
            If mainTitle.Length > searchWildCard.Length Then
                If MatchCase Then
                    If mainTitle.Contains(searchWildCard) Then
                        Return searchProcess.MainWindowTitle
                    End If
                Else
                    If mainTitle.ToLower.Contains(searchWildCard.ToLower) Then
                        Return searchProcess.MainWindowTitle
                    End If
                End If

            End If
        Next
        Return ""
    End Function
    Friend Function LogHandle(ByVal hWnd As Integer) As String
        ' Example: handle 1234 with caption "Inbox" gives "1234 [Inbox]".
        Return hWnd.ToString & " [" & WindowAPICalls.GetWindowCaption(hWnd) & "]"
    End Function
End Module
