''' <summary>
''' A status window for long-running work. The work calls UpdateStatus to show progress text, which
''' repaints the window and pumps pending messages so a Cancel click can be handled mid-loop. The
''' work then polls OnderbreekViaStatusScherm to see whether the user cancelled, and calls
''' ResetCancelSaving before a new run. Initialize must run before StatusToForeground, because it
''' stores the window handle that StatusToForeground passes to SetForegroundWindow.
''' </summary>
Public Class clsStatusScreen

    Private m_CancelSaving As Boolean = False
    Private m_hWnd As IntPtr
    Private m_hWndParent As IntPtr

    ''' <summary>
    ''' Time of the last bring-to-foreground call; StatusToForeground uses it to throttle itself.
    ''' </summary>
    Private m_StatusUpdatedDateTime As Date = Now()

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        ' Only raises the flag; nothing stops until the running work polls
        ' OnderbreekViaStatusScherm.
        m_CancelSaving = True

    End Sub

    Friend Function Initialize() As Boolean

        Try
            ' Reading Handle forces the window handle to be created, so a valid handle is stored
            ' even before the window is shown.
            m_hWnd = Me.Handle
            LogValue("m_hWnd", m_hWnd.ToString)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Friend Property CancelSaving As Boolean
        Set(value As Boolean)
            m_CancelSaving = value
            ' Setting the flag also shows the Cancel button when True and hides it when False.
            btnCancel.Visible = m_CancelSaving
        End Set
        Get
            Return m_CancelSaving
        End Get
    End Property

    Friend Property CancelSavingVisible As Boolean
        Set(value As Boolean)
            btnCancel.Visible = value
        End Set
        Get
            Return btnCancel.Visible
        End Get
    End Property

    Friend Sub UpdateStatus(ByVal Status As String)

        Try
            ' A hidden screen ignores updates, so callers may call this without checking
            ' visibility.
            If Not Me.Visible Then Exit Sub
            StatusToForeground()
            ' Doubled ampersands make the label show a literal "&" instead of treating it as a
            ' mnemonic prefix.
            SetMessageLblCaption(Status.Replace("&", "&&"))
            Me.Refresh()
            ' Lets queued input, such as the Cancel click, run while the caller's loop holds the
            ' UI thread.
            Application.DoEvents()
        Catch ex As Exception
            LogError(ex, "UpdateStatus")
        End Try

    End Sub

    Public Sub Verberg()

        If Me.Visible Then
            SetMessageLblCaption("")
            Me.Hide()
        End If

    End Sub

    Public Function OnderbreekViaStatusScherm() As Boolean

        Return m_CancelSaving

    End Function

    Private Sub SetMessageLblCaption(ByVal CaptionText As String)

        lblMessage.Text = CaptionText

    End Sub

    Public Sub ResetCancelSaving()

        m_CancelSaving = False

    End Sub

    Public Sub StatusToForeground()

        ' Status-Fenster in den Vordergrund
        If CLng((Now() - m_StatusUpdatedDateTime).TotalSeconds) > 1 Then
            ' Runs only when more than a second has passed, after CLng rounding: 1.4 s rounds to 1
            ' and is skipped, while 1.6 s rounds to 2 and proceeds.
            APICalls.SetForegroundWindow(m_hWnd)
            m_StatusUpdatedDateTime = Now()
        End If

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        btnCancel.Location = New Point(Me.Width - btnCancel.Width - 12, _
                                       Me.Height - btnCancel.Height - 12)

    End Sub

    Private Sub clsStatusScreen_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            ' When pAutoArchiveAutoSwitch is True, " [Auto Archive]" is appended to the localized
            ' caption.
            Me.Text = LAN().ResString(71, ILang.ResStringType.RSCaptions, Nothing) & IIf(pAutoArchiveAutoSwitch, " [Auto Archive]", "")
            btnCancel.Text = LAN().ResString(72, ILang.ResStringType.RSCaptions, Nothing)
        Catch ex As Exception
            LogError(ex, "clsStatusScreen_Load")
        End Try

    End Sub

End Class
