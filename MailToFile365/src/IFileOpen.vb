' Shows a localized "not yet implemented" notice, and starts an external FileOpen program. The
' program's path comes from the user setting FileOpenXL or, failing that, from the add-in's base
' directory.
Option Strict On
Option Explicit On

Public Class IFileOpen
    Friend Sub ShowMessage()
        Try
            Dim MsgText As String = ""
            ' Language 0 gives Dutch, 2 German and 3 French; 1, 4 and any other value fall to
            ' English. Any error is swallowed, so nothing is shown then.
            Select Case LanReg.LAN.Language
                Case 0
                    MsgText = "Deze functie is nog niet geïmplementeerd."
                Case 2
                    MsgText = "Diese Funktion ist noch nicht implementiert."
                Case 3
                    MsgText = "Cette fonctionnalité n’est pas encore implémentée."
                Case Else
                    MsgText = "This feature is not yet implemented."
            End Select
            MsgBox(MsgText, MsgBoxStyle.Information, "MailToFile - FileOpen")
        Catch ex As Exception

        End Try
    End Sub

    Friend Function RunFileOpen() As Boolean
        Try
            Dim sFileOpenPath As String = GetM2FRegINIValue( _
                M2FRegType.MailToFile_USER_SETTINGS, "FileOpenXL", "")
            ' An empty or stale setting also fails this check, so the executable beside the add-in
            ' is tried next.
            If Not IO.File.Exists(sFileOpenPath) Then
                sFileOpenPath = AppDomain.CurrentDomain.BaseDirectory & PublicValues.MainAddIn.FileOpenExe
            End If
            If Not IO.File.Exists(sFileOpenPath) Then
                MsgBox(LAN.ResString(48, ILang.ResStringType.RSConstants) & vbCrLf & sFileOpenPath, MsgBoxStyle.Exclamation, "MailToFile")
                Return False
            End If
            ' Shell starts the program without waiting, so True means it was launched, not that it
            ' finished.
            Shell(sFileOpenPath, AppWinStyle.NormalFocus)
            Return True
        Catch ex As Exception
            LogError(ex, "RunFileOpen: ")
            Return False
        End Try
    End Function
End Class
