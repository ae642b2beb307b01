Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Module Update

    ' 07/05/2025
    Public Function UpdateChecked() As Boolean
        Try
            Call LogMethodTrace("UpdateChecked", True)
            UpdateChecked = (GetM2FRegINIValue(M2FRegType.MailToFile_USER_SETTINGS, "NoUpdates", "false").ToLower = "true")
            If UpdateChecked = False Then
                Call LogValue("Return value", "Always False")
            End If
        Catch ex As Exception
            Call LogError(ex, "")
            UpdateChecked = True
        Finally
            Call LogMethodTrace("UpdateChecked", False)
        End Try
    End Function

    Private Declare Function InternetConnect Lib "wininet.dll" Alias "InternetConnectA" (ByVal hInternetSession As Long, ByVal sServerName As String, ByVal nServerPort As Integer, ByVal sUsername As String, ByVal sPassword As String, ByVal lService As Long, ByVal lFlags As Long, ByVal lContext As Long) As Long
    Private Declare Function HttpOpenRequest Lib "wininet.dll" Alias "HttpOpenRequestA" (ByVal hHttpSession As Long, ByVal sVerb As String, ByVal sObjectName As String, ByVal sVersion As String, ByVal sReferer As String, ByVal something As Long, ByVal lFlags As Long, ByVal lContext As Long) As Long
    Private Declare Function HttpSendRequest Lib "wininet.dll" Alias "HttpSendRequestA" (ByVal hHttpRequest As Long, ByVal sHeaders As String, ByVal lHeadersLength As Long, ByVal sOptional As String, ByVal lOptionalLength As Long) As Integer
    Private Declare Function InternetOpen Lib "wininet.dll" Alias "InternetOpenA" (ByVal sAgent As String, ByVal lAccessType As Long, ByVal sProxyName As String, ByVal sProxyBypass As String, ByVal lFlags As Long) As Long
    Private Declare Function HttpQueryInfo Lib "wininet.dll" Alias "HttpQueryInfoA" (ByVal hHttpRequest As Integer, ByVal lInfoLevel As Integer, ByVal sBuffer As String, ByRef lBufferLength As Integer, ByRef lIndex As Integer) As Integer
    Private Declare Function InternetReadFile Lib "wininet.dll" (ByVal hFile As Long, ByVal sBuffer As String, ByVal lNumBytesToRead As Long, ByVal lNumberOfBytesRead As Long) As Integer
    <DllImport("wininet.dll", EntryPoint:="InternetSetOption", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.Cdecl)>
    Public Function InternetSetOption(ByVal hInternet As IntPtr, ByVal dwOption As Integer,
            ByVal lpBuffer As IntPtr, ByVal dwBufferLength As Integer) As Boolean
    End Function
    Private Declare Function InternetSetOptionStr Lib "wininet.dll" Alias "InternetSetOptionA" (ByVal hInternet As Long, ByVal lOption As Long, ByVal sBuffer As String, ByVal lBufferLength As Long) As Integer
    Private Declare Function InternetCloseHandle Lib "wininet.dll" (ByVal hInet As Long) As Integer
    <DllImport("wininet.dll", EntryPoint:="InternetQueryOption", SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
    Public Function InternetQueryOption(ByVal hInternet As IntPtr, ByVal dwOption As UInteger,
                                           ByVal lpBuffer As Char(), ByRef lpdwBufferLength As Integer) As Boolean
    End Function
    Private Declare Function HttpAddRequestHeaders Lib "wininet.dll" Alias "HttpAddRequestHeadersA" (ByVal hHttpRequest As Long, ByVal sHeaders As String, ByVal lHeadersLength As Long, ByVal lModifiers As Long) As Integer

    Private hInternetSession As Long
    Private hInternetConnect As Long
    Private hHttpOpenRequest As Long

    Private Const scUserAgent As String = "MailToFile"
    Private Const INTERNET_OPEN_TYPE_PRECONFIG As Integer = 0
    Private Const INTERNET_DEFAULT_FTP_PORT As Integer = 21
    Private Const INTERNET_DEFAULT_GOPHER_PORT As Integer = 70
    Private Const INTERNET_DEFAULT_HTTP_PORT As Integer = 80
    Private Const INTERNET_DEFAULT_HTTPS_PORT As Integer = 443
    Private Const INTERNET_DEFAULT_SOCKS_PORT As Integer = 1080
    Private Const INTERNET_OPTION_CONNECT_TIMEOUT As Integer = 2
    Private Const INTERNET_OPTION_RECEIVE_TIMEOUT As Integer = 6
    Private Const INTERNET_OPTION_SEND_TIMEOUT As Integer = 5
    Private Const INTERNET_OPTION_USERNAME As Integer = 28
    Private Const INTERNET_OPTION_PASSWORD As Integer = 29
    Private Const INTERNET_OPTION_PROXY_USERNAME As Integer = 43
    Private Const INTERNET_OPTION_PROXY_PASSWORD As Integer = 44
    Private Const INTERNET_SERVICE_FTP As Integer = 1
    Private Const INTERNET_SERVICE_GOPHER As Integer = 2
    Private Const INTERNET_SERVICE_HTTP As Integer = 3
    Private Const INTERNET_FLAG_RELOAD As Integer = &H80000000
    Private Const INTERNET_FLAG_KEEP_CONNECTION As Integer = &H400000
    Private Const INTERNET_OPTION_SECURITY_FLAGS As Integer = 31
    Private Const SECURITY_FLAG_IGNORE_UNKNOWN_CA As Integer = 256
    Private Const INTERNET_FLAG_IGNORE_CERT_DATE_INVALID As Integer = &H2000
    Private Const INTERNET_FLAG_IGNORE_CERT_CN_INVALID As Integer = &H1000
    Private Const INTERNET_FLAG_SECURE As Integer = &H800000
    Private Const HTTP_QUERY_CONTENT_TYPE As Integer = 1
    Private Const HTTP_QUERY_CONTENT_LENGTH As Integer = 5
    Private Const HTTP_QUERY_EXPIRES As Integer = 10
    Private Const HTTP_QUERY_LAST_MODIFIED As Integer = 11
    Private Const HTTP_QUERY_PRAGMA As Integer = 17
    Private Const HTTP_QUERY_VERSION As Integer = 18
    Private Const HTTP_QUERY_STATUS_CODE As Integer = 19
    Private Const HTTP_QUERY_STATUS_TEXT As Integer = 20
    Private Const HTTP_QUERY_RAW_HEADERS As Integer = 21
    Private Const HTTP_QUERY_RAW_HEADERS_CRLF As Integer = 22
    Private Const HTTP_QUERY_FORWARDED As Integer = 30
    Private Const HTTP_QUERY_SERVER As Integer = 37
    Private Const HTTP_QUERY_USER_AGENT As Integer = 39
    Private Const HTTP_QUERY_SET_COOKIE As Integer = 43
    Private Const HTTP_QUERY_REQUEST_METHOD As Integer = 45
    Private Const HTTP_STATUS_DENIED As Integer = 401
    Private Const HTTP_STATUS_PROXY_AUTH_REQ As Integer = 407
    Private Const HTTP_QUERY_FLAG_REQUEST_HEADERS As Integer = &H80000000
    Private Const HTTP_QUERY_FLAG_NUMBER As Integer = &H20000000
    Private Const INTERNET_OPTION_VERSION As Integer = 40

    Private Const HTTP_ADDREQ_FLAG_ADD_IF_NEW As Integer = &H10000000
    Private Const HTTP_ADDREQ_FLAG_ADD As Integer = &H20000000
    Private Const HTTP_ADDREQ_FLAG_REPLACE As Integer = &H80000000

    ' 07/05/2025
    Public Function InternetReady() As Boolean
        Try
            hInternetSession = InternetOpen(scUserAgent, 0, vbNullString, vbNullString, INTERNET_OPEN_TYPE_PRECONFIG)
            Call LogValue("InternetReady", (hInternetSession <> 0).ToString)
            InternetReady = (hInternetSession <> 0)
        Catch ex As Exception
            Call LogError(ex, "InternetReady")
            InternetReady = False
        End Try
    End Function

    ' 27/04/2025_
    Public Sub GetUpdateInfo(ByVal AppVersion As String, ByVal AccountInfo As String, Optional ExtraLine As String = "")
        Dim sLoc As String = "a"
        Dim pHeader As String
        Dim Licensed As String
        Dim CheckParam As String
        Dim URLE As String
        Dim RetInfo As String
        Dim Pos As Integer
        Dim Version As String
        Dim Message As String

        Const sURLROOT As String = "https://www.productsite.example/"
        Const sURLROOT_ALT As String = "http://www.vendorsite.example/"

        Version = "" : Message = ""

        Try
            Dim MsgBoxString As String = LAN().ResString(95, ILang.ResStringType.RSMsgBoxes, Nothing)

            Call LogMethodTrace("GetUpdateInfo", True)

            Dim sCurrentMailAccount As String = FCBewaar.UserName()

            pHeader = "[XL] " & AccountInfo & "#@#"
            If AccountInfo <> "" AndAlso AccountInfo.Contains(sCurrentMailAccount) Then
                pHeader = pHeader & "User: " & sCurrentMailAccount & "#@#"
            End If
            pHeader = pHeader & GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "RegINaam", "") & "#@#"
            pHeader = pHeader & GetM2FRegINIValue(M2FRegType.MailToFile_SETTINGS, "RegRCode", "") & "#@#"
            pHeader = pHeader & REG().EmailCounter & "#@#"
            pHeader = pHeader & AppVersion & "#@#"
            sLoc = sLoc & "b"
            pHeader = pHeader & M2FLicense() & "#@#"
            pHeader = pHeader & "ii" & FolderBrowseInfo() & "#@#"
            If pLogInfo = "" Then pLogInfo = IIf(REG().DebugMode, "Aan", "Uit")
            pHeader = pHeader & pLogInfo & "#@#"
            pHeader = pHeader & NETFWInfo() & "#@#"
            pHeader = pHeader & CurrentWindowsVersion() & "-" & CurrentOutlookVersion(False, False) & MainAddIn.MyBitness() & "#@#"
            sLoc = sLoc & "c"
            pHeader = pHeader & LangInfo(WindowsInstallLanguage(False, False, False), OutlookLanguageID(True)) & "-" & M2FLanguage(False) & "#@#"
            pHeader = pHeader & FileOpenCounter() & "#@#"
            pHeader = pHeader & Left(REG().ActionOnSend, 1) & "#@#"
            If gWW Like "" Then
                sLoc = sLoc & "d"
                pHeader = pHeader & "<No pw>"
            Else
                sLoc = sLoc & "e"
                pHeader = pHeader & "<pw>" & gWW
            End If
            pHeader = pHeader & "#@#"
            If Not ExtraLine Like "" Then
                pHeader = pHeader & "#@#" & ExtraLine
            End If

            If M2FRegSetting("CheckUpdateShow", False) Then
                Call MsgBox(pHeader, MsgBoxStyle.Information, "Statistieken")
            End If
            sLoc = sLoc & "f"
            pHeader = Encrypt(pHeader)
            sLoc = sLoc & "g"
            Licensed = "Mailtofile_Version_Information" & LAN().LanguageCode & ".txt"
            URLE = "https://www.productsite.example/"
            Call LogValue("URL", URLE)
            If False Then
                RetInfo = GetInternetFile(URLE & Licensed)
            Else
                Call LogLog("ReadURI > 1 (" & URLE & ")", CLogger.LogCommandType.StandardLog_Command)
                RetInfo = ReadURI(URLE & Licensed & "?CheckLicense", "1 (" & URLE & ")")
            End If
            Call LogValue("RetInfo from " & URLE, RetInfo)

            CheckParam = "?CheckUpdate(" & pHeader & ")"
            sLoc = sLoc & "h"
            If False Then
                RetInfo = GetInternetFile(URLE & Licensed & CheckParam)
            Else
                Call LogLog("ReadURI > 2 (" & URLE & ")", CLogger.LogCommandType.StandardLog_Command)
                RetInfo = ReadURI(URLE & Licensed & CheckParam)
            End If
            Call LogValue("RetInfo from " & URLE, RetInfo)

            If RetInfo <> "" Then
                Pos = InStr(RetInfo, vbCrLf)
                If Pos > 0 Then
                    Version = Left(RetInfo, Pos - 1)
                    Message = Mid(RetInfo, Pos).Trim    ' Va 14.0.4 rev 3.2.7 t/m 14.0.6 
                Else
                    Version = RetInfo
                    Message = ""
                End If
            End If
            sLoc = sLoc & "i"
            URLE = sURLROOT_ALT
            If False Then
                RetInfo = GetInternetFile(URLE & Licensed & CheckParam)
            Else
                Call LogLog("ReadURI > 3 (" & URLE & ")", CLogger.LogCommandType.StandardLog_Command)
                RetInfo = ReadURI(URLE & Licensed & CheckParam)
            End If
            sLoc = sLoc & "j"
            Call LogValue("RetInfo from " & URLE, RetInfo)

            URLE = sURLROOT
            Call LogLog("ReadURI > 4 (" & URLE & ")", CLogger.LogCommandType.StandardLog_Command)
            RetInfo = ReadURI(URLE & Licensed)
            Call LogValue("RetInfo from " & URLE, RetInfo)

            If RetInfo = "" Then
                sLoc = sLoc & "k"
                SkipLog = False
                Call LogLog("No info returned from website! Cannot check version.", CLogger.LogCommandType.StandardLog_Command)
                SkipLog = True
            Else
                Pos = InStr(RetInfo, vbCrLf)
                If Pos > 0 Then
                    Version = Left(RetInfo, Pos - 1)
                    Message = Mid(RetInfo, Pos).Trim    ' Va 14.0.4 rev 3.2.7 t/m 14.0.6 
                Else
                    Version = RetInfo
                    Message = ""
                End If
                SkipLog = False
                Call LogValue("Version", Version)
                Call LogValue("Message", Message)
                SkipLog = True
            End If

        Catch ex As Exception
            Call LogError(ex, "")
        Finally
            Call LogMethodTrace("GetUpdateInfo (" & sLoc & ")", False)
        End Try
    End Sub

    ' 14/06/2023
    Friend Function NewUpdateCheck(URL As String, FileName As String, Volgnr As String, Optional UserInfo As String = "") As String

        Try
            Call LogMethodTrace("NewUpdateCheck", True)

            Dim FullURL As String
            Dim RetInfo As String = ""
            Dim param As String = ""

            If UserInfo <> "" Then
                param = FileName & UserInfo
            End If
            FullURL = URL & param
            If FullURL.Length < 100 Then
                Call LogValue("URL", FullURL)
            Else
                Call LogValue("URL [left(100)]", FullURL.Substring(0, 100) & "...")
            End If

            Dim Loc As String = "a"

            Try
                Using wClient As New System.Net.WebClient

                    Loc &= "b"
                    wClient.Credentials = New System.Net.NetworkCredential("", "")
                    Loc &= "c"
                    wClient.DownloadStringAsync(New Uri(FullURL))
                    Loc &= "d"

                End Using
            Catch ex As System.Net.WebException
                SkipLog = False
                Call LogError(ex, "NewUpdateCheck > WebException " & Volgnr & " (" & Loc & ")")
                SkipLog = True
            Catch ex As Exception
                SkipLog = False
                Call LogError(ex, "NewUpdateCheck >  Exception " & Volgnr & " (" & Loc & ")")
                SkipLog = True
            End Try

            Return RetInfo

        Catch ex As Exception
            Call LogError(ex, "")
            Return ""
        Finally
            Call LogMethodTrace("NewUpdateCheck", False)
        End Try

    End Function

    Private cArray(12) As Integer

    Private Sub InitCoding()
        cArray(0) = 0 : cArray(1) = 0 : cArray(2) = 0 : cArray(3) = 0
        cArray(4) = 0 : cArray(5) = 0 : cArray(6) = 0 : cArray(7) = 0
        cArray(8) = 0 : cArray(9) = 0 : cArray(10) = 0 : cArray(11) = 0
        cArray(12) = 0
    End Sub

    Private Function Encrypt(ByVal Bare As String) As String
        Dim Pos As Integer
        Dim Tri As String
        Dim Crypt As String = ""

        Call InitCoding()

        Tri = Bare
        For Pos = 1 To Len(Tri)
            Crypt = Crypt & Char2Hex(Mid(Tri, Pos, 1))
        Next Pos
        Tri = Crypt
        Crypt = ""
        For Pos = 1 To Len(Tri)
            Crypt = Crypt & Chr(Asc(Mid(Tri, Pos, 1)) + cArray(Pos Mod 13))
        Next Pos
        Encrypt = Crypt
    End Function

    Private Function Decrypt(ByVal encString As String) As String
        Dim Pos As Integer
        Dim Tri, Tri2 As String
        Dim Crypt As String = ""

        Call InitCoding()

        Tri = encString
        For Pos = 1 To Len(Tri)
            Crypt = Crypt & Chr(Asc(Mid(Tri, Pos, 1)) - cArray(Pos Mod 13))
        Next Pos
        Tri = Crypt
        Crypt = "" : Tri2 = ""
        For Pos = 1 To Len(Tri) Step 2
            Tri2 = Mid(Tri, Pos, 2)
            Crypt = Crypt & Chr(Hex2Dec(Tri2))
        Next Pos
        Decrypt = Crypt
    End Function

    Private Function Hex2Dec(ByVal sHex As String) As Integer
        Dim nAsc As Integer
        Dim nValue As Integer
        If Len(sHex) <> 2 Then Hex2Dec = 95 : Exit Function
        nAsc = Asc(UCase(Left(sHex, 1)))
        If (nAsc >= 48 And nAsc <= 57) Then
            nValue = (nAsc - 48) * 16
        ElseIf (nAsc >= 65 And nAsc <= 70) Then
            nValue = (nAsc - 55) * 16
        Else
            Hex2Dec = 95 : Exit Function
        End If
        nAsc = Asc(UCase(Right(sHex, 1)))
        If (nAsc >= 48 And nAsc <= 57) Then
            nValue = nValue + nAsc - 48
        ElseIf (nAsc >= 65 And nAsc <= 70) Then
            nValue = nValue + nAsc - 55
        Else
            Hex2Dec = 95 : Exit Function
        End If
        Hex2Dec = nValue
    End Function

    Private Function Char2Hex(ByVal c As String) As String
        Dim sTringy As String
        sTringy = Hex(Asc(c))
        If Len(sTringy) <> 2 Then sTringy = Hex(95)
        Char2Hex = sTringy
    End Function

    Private Function GetInternetFile(ByVal URL As String) As String
        Dim sLoc As String = "a"
        Try
            Const HTTP_QUERY_STATUS_CODE As Integer = 19
            Dim ret As Integer
            Dim data As String
            Dim nBufLen As Long
            Dim QueryBuffer As Char() = Nothing
            Dim nInBuf As Long
            Dim nPort As Long
            Dim nStatusLen As Long
            Dim nOption As Long
            Dim nSeconds As Long
            Dim nTries As Integer

            If hInternetSession = 0 Then
                sLoc = sLoc & "y"
                GetInternetFile = ""
                Exit Function
            End If

            sLoc = sLoc & "b"

            Call InternetQueryOption(hInternetSession, INTERNET_OPTION_VERSION, QueryBuffer, Len(QueryBuffer))

            sLoc = sLoc & "c"
            nPort = INTERNET_DEFAULT_HTTP_PORT
            nOption = 0
            hInternetConnect = InternetConnect(hInternetSession, CheckUrl(URL), nPort, "", "", INTERNET_SERVICE_HTTP, 0, 0)

            sLoc = sLoc & "d"
            If hInternetConnect <= 0 Then
                sLoc = sLoc & "x"
                GetInternetFile = ""
                Exit Function
            End If
            sLoc = sLoc & "e"
            data = vbNullString
            nBufLen = 0
            hHttpOpenRequest = HttpOpenRequest(hInternetConnect, "GET", GetUrlObject(URL), "HTTP/1.0", Nothing, 0, INTERNET_FLAG_RELOAD Or INTERNET_FLAG_KEEP_CONNECTION Or nOption, 0)

            sLoc = sLoc & "f"
            If hHttpOpenRequest = 0 Then
                sLoc = sLoc & "w"
                GetInternetFile = ""
                Exit Function
            End If
            Dim sHeaders As String
            sLoc = sLoc & "g"
            sHeaders = "Accept-Language: en" & vbCrLf
            Dim num As Integer = HttpAddRequestHeaders(hHttpOpenRequest, sHeaders, Len(sHeaders), HTTP_ADDREQ_FLAG_ADD Or HTTP_ADDREQ_FLAG_REPLACE)

            sLoc = sLoc & "h"
            sHeaders = "Connection: Keep-Alive" & vbCrLf
            num = HttpAddRequestHeaders(hHttpOpenRequest, sHeaders, Len(sHeaders), HTTP_ADDREQ_FLAG_ADD Or HTTP_ADDREQ_FLAG_REPLACE)

            sLoc = sLoc & "i"
            nSeconds = 2000 '2 * 1000
            num = InternetSetOption(hHttpOpenRequest, 2, nSeconds, 4)

            sLoc = sLoc & "j"
            num = InternetSetOption(hHttpOpenRequest, 6, nSeconds, 4)

            sLoc = sLoc & "k"
            num = InternetSetOption(hHttpOpenRequest, 5, nSeconds, 4)

            sLoc = sLoc & "l"
            For nTries = 0 To 10
                ret = HttpSendRequest(hHttpOpenRequest, vbNullString, 0, data, nBufLen)
                sLoc = sLoc & "m"

                If ret <> 1 And Err.LastDllError = 12045 Then ' 12045 = ERROR_INTERNET_INVALID_CA
                    sLoc = sLoc & "n"
                    GetInternetFile = ""
                    Exit Function
                ElseIf Not ret Then
                    sLoc = sLoc & "v"
                    GetInternetFile = ""
                    Exit Function
                Else
                    sLoc = sLoc & "p"
                    nStatusLen = Len(nInBuf)
                    Call HttpQueryInfo(hHttpOpenRequest, HTTP_QUERY_STATUS_CODE Or HTTP_QUERY_FLAG_NUMBER, nInBuf, nStatusLen, 0)
                    sLoc = sLoc & "q"
                    Select Case nInBuf
                        Case HTTP_STATUS_DENIED
                            sLoc = sLoc & "t"
                            ret = InternetSetOptionStr(hHttpOpenRequest, INTERNET_OPTION_USERNAME, "IUSR_SAMPLEHOST", Len("IUSR_SAMPLEHOST") + 1)
                            sLoc = sLoc & "u"
                            ret = InternetSetOptionStr(hHttpOpenRequest, INTERNET_OPTION_PASSWORD, "PASSWORD_PLACEHOLDER", Len("PASSWORD_PLACEHOLDER") + 1)
                        Case HTTP_STATUS_PROXY_AUTH_REQ
                            sLoc = sLoc & "r"
                            ret = InternetSetOptionStr(hHttpOpenRequest, INTERNET_OPTION_PROXY_USERNAME, "IUSR_SAMPLEHOST", Len("IUSR_SAMPLEHOST") + 1)
                            sLoc = sLoc & "s"
                            ret = InternetSetOptionStr(hHttpOpenRequest, INTERNET_OPTION_PROXY_PASSWORD, "PASSWORD_PLACEHOLDER", Len("PASSWORD_PLACEHOLDER") + 1)
                    End Select
                End If
            Next

            Dim FileOK As Boolean = True
            Dim rBuf As String
            rBuf = Space(2048)

            Dim fTxt As String : fTxt = CStr("")
            While FileOK
                sLoc = sLoc & "z"
                rBuf = vbNullString
                FileOK = InternetReadFile(hHttpOpenRequest, rBuf, Len(rBuf), nInBuf)
                sLoc = sLoc & "1"
                fTxt = fTxt & Left(rBuf, nInBuf)
                If nInBuf = 0 Then FileOK = False
                sLoc = sLoc & "2"
            End While

            sLoc = sLoc & "3"
            GetInternetFile = fTxt
            Exit Function

        Catch ex As Exception
            Call LogError(ex, "GetInternetFile (" & sLoc & ")")
            GetInternetFile = ""
        End Try
    End Function

    Private Function CheckUrl(ByVal URL As String) As String
        If URL Like "" Then
            CheckUrl = ""
        ElseIf InStr(URL, "/") Then
            CheckUrl = Left(URL, InStr(URL, "/") - 1)
        Else
            CheckUrl = URL
        End If
    End Function

    Private Function GetUrlObject(ByVal URL As String) As String
        If InStr(URL, "/") Then
            GetUrlObject = Right(URL, Len(URL) - InStr(URL, "/") + 1)
        Else
            GetUrlObject = ""
        End If
    End Function

    ' 27/04/2025_
    Private Function NETFWInfo() As String
        NETFWInfo = "Highest .NET FW Version: " & GetVersionFromRegistry()
    End Function

    ' 07/05/2025
    Private Function GetVersionFromRegistry() As String
        Try
            ' Opens the registry key for the .NET Framework entry.
            Dim highestInstalledVersion As String = ""

            Using ndpKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, "").OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\")

                For Each versionKeyName As String In ndpKey.GetSubKeyNames()

                    If versionKeyName.StartsWith("v") Then
                        Dim versionKey As Microsoft.Win32.RegistryKey = ndpKey.OpenSubKey(versionKeyName)
                        Dim name As String = DirectCast(versionKey.GetValue("Version", ""), String)

                        Dim sp As String = versionKey.GetValue("SP", "").ToString
                        Dim install As String = versionKey.GetValue("Install", "").ToString

                        If install = "" Then
                            ' no install info, ignore
                            Debug.WriteLine(versionKeyName & "  " & name)
                        ElseIf sp <> "" AndAlso install = "1" Then
                            Debug.WriteLine(versionKeyName & "  " & name & "  SP" & sp)
                        End If

                        If name <> "" Then
                            If name > highestInstalledVersion Then highestInstalledVersion = name
                        Else
                            ' The parent key has no value, look in its subkeys.
                            For Each subKeyName As String In versionKey.GetSubKeyNames()
                                Dim subKey As Microsoft.Win32.RegistryKey = versionKey.OpenSubKey(subKeyName)
                                name = DirectCast(subKey.GetValue("Version", ""), String)
                                If name <> "" Then
                                    sp = subKey.GetValue("SP", "").ToString
                                End If
                                install = subKey.GetValue("Install", "").ToString
                                If install = "" Then
                                    Debug.WriteLine(versionKeyName & "  " & name)
                                ElseIf sp <> "" AndAlso install = "1" Then
                                    Debug.WriteLine("  " & subKeyName & "  " & name & "  SP" & sp)
                                ElseIf install = "1" Then
                                    Debug.WriteLine("  " & subKeyName & "  " & name)
                                End If
                                If name > highestInstalledVersion Then highestInstalledVersion = name
                            Next
                        End If
                    End If
                Next

            End Using

            Return highestInstalledVersion

        Catch ex As Exception
            Call LogError(ex, "GetVersionFromRegistry: ")
            Return "Error: " & ex.Message
        End Try
    End Function

    Friend Sub REGCheckUpdate()
        ' 29/04/2025_
        Try
            Call LogMethodTrace("REGCheckUpdate", True)
            Dim M2FVerCurrent As String = CurrentAppVersion()
            Dim M2FVerRegistry As String = GetM2FRegINIValue(M2FRegType.MailToFile_USER_SETTINGS, "CurVer", "")
            Call LogValue("M2FVerCurrent", M2FVerCurrent)
            Call LogValue("M2FVerRegistry", M2FVerRegistry)
            If M2FVerCurrent <> M2FVerRegistry Then
                Call LogLog("REGCheckUpdate: CheckUpdate wordt leeg gemaakt", CLogger.LogCommandType.StandardLog_Command)
                Call SetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "CheckUpdate", "", RegistryValueKind.String)
                Call SetM2FRegValue(M2FRegType.MailToFile_USER_SETTINGS, "CurVer", M2FVerCurrent, RegistryValueKind.String)
            End If
        Catch ex As Exception
            Call LogError(ex, "")
        Finally
            Call LogMethodTrace("REGCheckUpdate", False)
        End Try
    End Sub

    ' 07/04/2024
    Friend Function ReadURI(URIName As String, Optional UserName As String = "", Optional Password As String = "") As String

        Try
            Dim Tekst As String = ""

            Using wClient = New WebClient
                System.Net.ServicePointManager.SecurityProtocol = DirectCast(System.Net.SecurityProtocolType.Tls12, System.Net.SecurityProtocolType)
                wClient.Credentials = New NetworkCredential(UserName, Password)
                Dim str = wClient.OpenRead(New Uri(URIName))
                Using sr As New StreamReader(str)
                    Tekst = sr.ReadToEnd
                End Using
            End Using

            ReadURI = Tekst

        Catch exNetwork As System.Net.WebException
            Call LogError(exNetwork, "ReadURI [WebException]")
            ReadURI = ""
        Catch ex As Exception
            Call LogError(ex, "ReadURI")
            ReadURI = ""
        End Try

    End Function

End Module
