Imports System.Runtime.InteropServices
Imports M2FRoutines
Imports Microsoft.Win32
Imports MailToFileInterOp

Public Class clsInfoScreen

    ''' <summary>
    ''' Original colour of the close label, captured in the constructor so the red hover colour can
    ''' be undone on click or when the pointer moves over the form.
    ''' </summary>
    Dim m_ForeColor As Color
    Public WriteOnly Property LicenseeText As String
        Set(value As String)
            lblLicensee.Text = value
        End Set
    End Property
    Private m_LanguageCode As String
    Private m_LicFormFormTitle As String
    Private m_LicFormFile As String
    Private m_LicFormButton As String
    Private m_LicenseFileNotFoundErrMsg As String
    Private m_LicenseeHeight As Integer
    Private m_LicenseeY As Integer
    Private m_Bovendestreep As String
    ''' <summary>
    ''' Text for lblLicensee. Outside the demo modes FillCaptions overwrites any value set here; in
    ''' the demo modes it fills it only when it is empty.
    ''' </summary>
    Public Property BovenDeStreep As String
        Get
            Return m_Bovendestreep
        End Get
        Set(value As String)
            m_Bovendestreep = value
        End Set
    End Property
    Private m_Onderdestreep As String
    ''' <summary>
    ''' Text for lblLicenseData, handled by FillCaptions the same way as BovenDeStreep.
    ''' </summary>
    Public Property OnderDeStreep As String
        Get
            Return m_Onderdestreep
        End Get
        Set(value As String)
            m_Onderdestreep = value
        End Set
    End Property

    Public WriteOnly Property LicenseDataText As String
        Set(value As String)
            lblLicenseData.Text = value
        End Set
    End Property
    Public WriteOnly Property RegisterText As String
        Set(value As String)
            lblRegister.Text = value
        End Set
    End Property
    Public WriteOnly Property RegisterVisible As Boolean
        Set(value As Boolean)
            lblRegister.Visible = value
        End Set
    End Property
    Public WriteOnly Property LicenseText As String
        Set(value As String)
            lblLicense.Text = value
        End Set
    End Property
    Public WriteOnly Property CloseText As String
        Set(value As String)
            lblClose.Text = value
        End Set
    End Property
    Public WriteOnly Property LicenseFileNotFoundErrMsg As String
        Set(value As String)
            m_LicenseFileNotFoundErrMsg = value
        End Set
    End Property

    Public WriteOnly Property LanguageCode As String
        Set(value As String)
            m_LanguageCode = value
        End Set
    End Property
    Public WriteOnly Property LicFormFile As String
        Set(value As String)
            m_LicFormFile = value
        End Set
    End Property
    Public WriteOnly Property LicFormButton As String
        Set(value As String)
            m_LicFormButton = value
        End Set
    End Property
    Public WriteOnly Property LicFormFormTitle As String
        Set(value As String)
            m_LicFormFormTitle = value
        End Set
    End Property

    ''' <summary>
    ''' Restores the normal colour before closing so the label is not left red.
    ''' </summary>
    Private Sub lblClose_Click(sender As Object, e As EventArgs) Handles lblClose.Click
        lblClose.ForeColor = m_ForeColor
        Close()
    End Sub

    ''' <summary>
    ''' Turns the label red while the pointer is over it; NagScreen_MouseMove resets it when the
    ''' pointer is back on the form.
    ''' </summary>
    Private Sub lblClose_MouseMove(sender As Object, e As MouseEventArgs) Handles lblClose.MouseMove
        lblClose.ForeColor = Color.Red
    End Sub

    ''' <summary>
    ''' Escape closes the form. F12 runs the directory dump only when the gzinfo setting reads
    ''' "true", in any letter case.
    ''' </summary>
    Private Sub NagScreenNew_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
        If e.KeyCode = Keys.F12 Then
            Dim tst As String = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "gzinfo", "").ToLower
            If tst = "true" Then
                Try
                    Dim sRoot As String = InputBox("Root dir", "gzinfo")
                    ' An empty entry or a cancelled prompt gives an empty string and stops here.
                    If sRoot = "" Then
                        Exit Sub
                    End If
                    Dim dRootInfo As New IO.DirectoryInfo(sRoot)
                    If Not dRootInfo.Exists Then
                        Exit Sub
                    End If
                    ' The log is deleted first so the append-mode writer below starts with an
                    ' empty file.
                    Dim ig As New IO.FileInfo(UserM2FPath(False, False, "") & "XmlInfo.log")
                    If ig.Exists Then ig.Delete()
                    Dim f As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(ig.FullName, True)
                    ig = Nothing
                    WriteXmlInfo(dRootInfo, f)
                    f.Close()
                    MsgBox("Klaar", MsgBoxStyle.Information, "gzinfo")
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "gzinfo")
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recursive, depth-first. For each directory, EF returns pipe-joined values for the fields
    ''' mi_MailID and mi_MsgFile; these are split and paired by position, and each pair is written
    ''' as one tab-separated line ending with the directory path. For example, "A|B" and "x|y" give
    ''' "A&lt;tab&gt;x&lt;tab&gt;path" and "B&lt;tab&gt;y&lt;tab&gt;path". An exception at one level
    ''' returns False for that level, and the caller ignores the result.
    ''' </summary>
    Private Function WriteXmlInfo(di As IO.DirectoryInfo, _Writer As IO.StreamWriter)
        Try
            Dim r1 As String = EF.GetFieldValueList(di.FullName, "mi_MailID", "|", False)
            Dim r2 As String = EF.GetFieldValueList(di.FullName, "mi_MsgFile", "|", False)

            ' Lines are written only when both lists are non-empty, and the pairing needs both
            ' lists to have the same number of entries.
            If r1 <> "" And r2 <> "" Then
                Dim a1 As String() = Split(r1, "|")
                Dim a2 As String() = Split(r2, "|")
                For j = LBound(a1) To UBound(a1)
                    _Writer.WriteLine(a1(j) & vbTab & a2(j) & vbTab & di.FullName)
                Next
            End If
            'subdirs
            For Each subdir As IO.DirectoryInfo In di.GetDirectories
                WriteXmlInfo(subdir, _Writer)
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub NagScreen_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        lblClose.ForeColor = m_ForeColor
    End Sub

    'sub starts here
    Public Sub New()
        InitializeComponent()
        ' Captured right after InitializeComponent, before any hover can change the colour.
        m_ForeColor = lblClose.ForeColor
        m_LicenseeHeight = lblLicensee.Height
        m_LicenseeY = lblLicensee.Location.Y

        ' Each property setter pushes its caption straight into its label.
        RegisterText = LAN.ResString(118, ILang.ResStringType.RSCaptions, Nothing)
        LicenseText = LAN.ResString(117, ILang.ResStringType.RSCaptions, Nothing)
        CloseText = LAN.ResString(69, ILang.ResStringType.RSCaptions, Nothing)
        LanguageCode = LAN.LanguageCode
        m_LicenseFileNotFoundErrMsg = LAN.ResString(48, ILang.ResStringType.RSMsgBoxes, Nothing)
        ' The path is checked for existence only when the license label is clicked.
        LicFormFile = theLicenseFile()
        LicFormFormTitle = LAN.ResString(162, ILang.ResStringType.RSCaptions, Nothing)
        LicFormButton = LAN.ResString(163, ILang.ResStringType.RSCaptions, Nothing)

    End Sub

    ''' <summary>
    ''' Logs the path. If the file is missing it warns with the localized message and stops;
    ''' otherwise it passes the file to RunLicenseScreenNET.
    ''' </summary>
    Private Sub lblLicense_Click(sender As Object, e As EventArgs) Handles lblLicense.Click
        Dim y As New clsLicenseInfo
        Logger.Value("LicenseFile", m_LicFormFile)
        If Not My.Computer.FileSystem.FileExists(m_LicFormFile) Then
            MsgBox(m_LicenseFileNotFoundErrMsg, MsgBoxStyle.Exclamation, "MailToFileXL")
            Exit Sub
        End If
        RunLicenseScreenNET(m_LicFormFile)

    End Sub

    ''' <summary>
    ''' Defaults to HelpScreen. Errors while building captions or showing the modal dialog are
    ''' logged, not rethrown.
    ''' </summary>
    Public Sub Display(Optional DisplayType As InfoDisplayType = InfoDisplayType.HelpScreen)
        Try
            m_DType = DisplayType
            FillCaptions()
            Me.ShowDialog()
        Catch ex As Exception
            Logger.ErrorR("Display: " & ex.Message, ex.HResult)
        End Try
    End Sub

    Private Sub FillCaptions()
        ' Collects letters a to d as sections finish, so the error log shows where a failure
        ' happened. For example, "Flow=abc" means the failure came after the register-caption
        ' section.
        Dim flow As String = "a"
        Try
            LogMethodTrace("FillCaptions", True)
            'toptext
            Dim Bdr As String = Trim(LAN.ResString(70, ILang.ResStringType.RSCaptions, Nothing)) & " "
            ' The RegINaamW setting takes precedence over RegINaam. If both are empty, caption 140
            ' is used instead of a name.
            Dim bg As String = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "RegINaamW", "")
            If bg = "" Then bg = INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "RegINaam", "")
            If bg Like "" Then
                Bdr = Bdr & LAN.ResString(140, ILang.ResStringType.RSCaptions, Nothing)
            Else
                ' Every ampersand is doubled so the label shows it literally instead of reading it
                ' as a mnemonic: "A&B" becomes "A&&B" and displays as "A&B".
                Bdr = Bdr & Replace(bg, "&", "&&", 1)
            End If

            ' Caption 117 is re-cased with its first character kept and the rest lowercased, so
            ' "LICENSE" becomes "License". An empty caption makes Substring throw, and the error
            ' is logged with Flow=a.
            Bdr = Bdr & vbNewLine & LAN.ResString(117, ILang.ResStringType.RSCaptions, Nothing).Substring(0, 1) & LAN.ResString(117, ILang.ResStringType.RSCaptions, Nothing).Substring(1).ToLower & " >> " & REG.LicenseString()

            ' Adds caption 30 if the expiry date is still in the future, otherwise message 45,
            ' then the short date in parentheses.
            If REG.LicenseHasEndDate Then
                If REG.LicenseExpiryDate > Now() Then
                    Bdr = Bdr & " (" & LAN.ResString(30, ILang.ResStringType.RSCommon, Nothing)
                Else
                    Bdr = Bdr & " (" & LAN.ResString(45, ILang.ResStringType.RSMsgBoxes, Nothing)
                End If
                Bdr = Bdr & " " & REG.LicenseExpiryDate.ToShortDateString & ")"
            End If

            If REG.DebugMode Then Bdr = Bdr & vbNewLine & "Logdir: " & UserM2FPath(False, False, "")

            'bottomtext
            flow = flow & "b"
            Dim fVersie As Version = My.Application.Info.Version
            Dim Odr As String = LAN.ResString(15, ILang.ResStringType.RSConstants, Nothing) & " " & fVersie.Major & "." & fVersie.Minor & "." & fVersie.Build & MainAddIn.ThisVersion & ", Windows v " & WindowsVersion() & vbNewLine &
                                                        Chr(169) & " 2002-" & Year(Now) & " Brarano Performance bv" & LAN.ResString(33, ILang.ResStringType.RSConstants, Nothing)

            'adjust Register
            If m_DType = InfoDisplayType.DemoTimeScreen Then
                LogValue("DType", "DemoTimeScreen")
                lblRegister.Text = LAN.ResString(118, ILang.ResStringType.RSCaptions, Nothing)
            ElseIf m_DType = InfoDisplayType.DemoTimeOver Then
                LogValue("DType", "DemoTimeOver")
                lblRegister.Text = LAN.ResString(118, ILang.ResStringType.RSCaptions, Nothing)
            ElseIf m_DType = InfoDisplayType.HelpScreen Then
                lblRegister.Visible = True
                LogValue("DType", "HelpScreen")
                lblRegister.Text = LAN.ResString(109, ILang.ResStringType.RSCaptions, Nothing)
            ElseIf m_DType = InfoDisplayType.StartScreen Then
                LogValue("DType", "StartScreen")
            Else
                LogValue("DType", "<[error]: not set!!!!>")
            End If
            flow = flow & "c"
            'adjust Close and License
            lblClose.Text = LAN.ResString(69, ILang.ResStringType.RSCaptions, Nothing)
            lblLicense.Text = LAN.ResString(117, ILang.ResStringType.RSCaptions, Nothing)
            ' Any visible register label gets caption 109 here. The demo branch below switches it
            ' back to 118, so in practice demo modes show 118 and the other modes show 109.
            If lblRegister.Visible Then lblRegister.Text = LAN.ResString(109, ILang.ResStringType.RSCaptions, Nothing)

            If m_DType = InfoDisplayType.DemoTimeScreen Or m_DType = InfoDisplayType.DemoTimeOver Then
                If lblRegister.Visible Then lblRegister.Text = LAN.ResString(118, ILang.ResStringType.RSCaptions, Nothing)
            Else
                ' Outside the demo modes, the composed texts replace any values set through the
                ' properties. The demo modes keep caller-supplied texts.
                m_Bovendestreep = Bdr
                m_Onderdestreep = Odr
                If m_DType = InfoDisplayType.HelpScreen Then lblRegister.Text = LAN.ResString(109, ILang.ResStringType.RSCaptions, Nothing)
            End If

            If m_Bovendestreep Like "" Then m_Bovendestreep = Bdr
            If m_Onderdestreep Like "" Then m_Onderdestreep = Odr
            LogValue("BovenDeStreep", m_Bovendestreep)
            LogValue("OnderDeStreep", m_Onderdestreep)
            flow = flow & "d"
            ' Collapses doubled CRLF and doubled CR, then turns CRLF into LF, so "a\r\n\r\nb"
            ' becomes "a\nb". Only the upper text is normalized.
            m_Bovendestreep = m_Bovendestreep.Replace(vbNewLine & vbNewLine, vbNewLine)
            m_Bovendestreep = m_Bovendestreep.Replace(vbCr & vbCr, vbCr)
            m_Bovendestreep = m_Bovendestreep.Replace(vbNewLine, vbLf)
            lblLicensee.Text = m_Bovendestreep
            lblLicenseData.Text = m_Onderdestreep
        Catch ex As Exception
            Logger.ErrorR(ex.Message & " (Flow=" & flow & ")", ex.HResult)
        Finally
            LogMethodTrace("FillCaptions", False)
        End Try
    End Sub

    ''' <summary>
    ''' Branches on the label's current caption compared with resource strings, so it depends on
    ''' FillCaptions having set caption 118 or 109.
    ''' </summary>
    Private Sub lblRegister_Click(sender As Object, e As EventArgs) Handles lblRegister.Click
        Try
            If lblRegister.Text = LAN.ResString(118, ILang.ResStringType.RSCaptions, Nothing) Then
                Dim uri As String = "www.vendorsite.example"
                ' A non-empty language code is appended as a path segment, for example "/de".
                If m_LanguageCode <> "" Then uri = uri & "/" & m_LanguageCode
                System.Diagnostics.Process.Start(uri)

            ElseIf lblRegister.Text = LAN.ResString(109, ILang.ResStringType.RSCaptions, Nothing) Then
                ' If the major version is below 5 and GetOLVersion reports 16 or higher, caption
                ' 140 is shown and registration is skipped.
                If My.Application.Info.Version.Major < 5 And GetOLVersion() >= 16 Then
                    MsgBox(LAN.ResString(140, ILang.ResStringType.RSCaptions, Nothing), vbInformation, "MailToFile")
                    Exit Sub
                End If
                ' On success, the ConfigKey setting is removed and the captions are rebuilt so the
                ' new license status appears.
                If RunRegistrationScreenNET() Then
                    Call INIRegistryLib.DeleteM2FRegValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "ConfigKey")
                    FillCaptions()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Enum InfoDisplayType
        StartScreen
        HelpScreen
        DemoTimeScreen
        DemoTimeOver
    End Enum

    ''' <summary>
    ''' Set by Display before FillCaptions runs; FillCaptions reads it again when the register label
    ''' is clicked.
    ''' </summary>
    Private m_DType As InfoDisplayType


End Class
