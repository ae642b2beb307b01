' Reads the installed Outlook version and bitness from the registry and lets the user open a
' prefilled Outlook mail that carries them. The info button first takes the current Outlook ProgID
' from HKCR, then uses its version number to find the bitness under HKLM, and writes both into
' text boxes. Any text change in either box re-checks whether the mail button should be enabled.
' The mail handler starts Outlook through COM interop and then disables its own button.
Imports Microsoft.Win32
Imports Microsoft.Office.Interop

Public Class frmMain

    ' Get registry value
    Friend Function GetRegistryValue(rHive As RegistryHive, SectionName As String, KeyName As String, Optional DefaultValue As String = "") As String
        Try
            Dim ReturnValue As String = ""

            ' If GetHive returns Nothing, OpenSubKey throws and the catch returns "", not
            ' DefaultValue.
            Using rk As RegistryKey = GetHive(rHive).OpenSubKey(SectionName)
                If (rk Is Nothing) Then
                    ReturnValue = DefaultValue
                Else
                    ' GetValue falls back to DefaultValue when the value name is missing. An empty
                    ' KeyName reads the key's unnamed default value.
                    ReturnValue = rk.GetValue(KeyName, DefaultValue).ToString()
                End If
            End Using

            Return ReturnValue
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ' Get Registry hive
    Private Function GetHive(rHive As RegistryHive) As RegistryKey
        Try
            Dim rkHive As RegistryKey = Nothing

            ' Maps the enum to the matching static root key. Any unmatched member leaves rkHive as
            ' Nothing.
            Select Case rHive
                Case RegistryHive.ClassesRoot
                    rkHive = Registry.ClassesRoot
                    Exit Select
                Case RegistryHive.CurrentConfig
                    rkHive = Registry.CurrentConfig
                    Exit Select
                Case RegistryHive.CurrentUser
                    rkHive = Registry.CurrentUser
                    Exit Select
                Case RegistryHive.LocalMachine
                    rkHive = Registry.LocalMachine
                    Exit Select
                Case RegistryHive.Users
                    rkHive = Registry.Users
                    Exit Select
                Case RegistryHive.PerformanceData
                    rkHive = Registry.PerformanceData
                    Exit Select
            End Select

            Return rkHive
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    Private Sub btnInfoGet_Click(sender As Object, e As EventArgs) Handles btnInfoGet.Click
        Try

            ' The empty KeyName reads the default value of CurVer, such as
            ' "Outlook.Application.16". A CurVer shorter than two characters makes Substring
            ' throw, and the handler's message box catches it.
            Dim CurrentVersion As String = GetRegistryValue(RegistryHive.ClassesRoot, "Outlook.Application\CurVer", "")
            If CurrentVersion = "" Then
                txtVersion.Text = "??"
            Else
                ' Get last two characters
                Dim Version As String = CurrentVersion.Substring(CurrentVersion.Length - 2)
                txtVersion.Text = Version

                ' Get Bitness
                Dim Bitness As String = GetRegistryValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Office\" & Version & ".0\Outlook", "Bitness")
                If Bitness = "" Then
                    ' A missing or unreadable Bitness value is treated as 32-bit.
                    Bitness = "x32"
                End If
                txtBitness.Text = Bitness

                EnableMailButton()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical)
        End Try
    End Sub

    Private Sub btnInfoMail_Click(sender As Object, e As EventArgs) Handles btnInfoMail.Click
        Try
            Cursor = Cursors.WaitCursor

            ' A COM failure, for example when Outlook is not installed, goes to the catch and is
            ' shown as a message.
            Dim eMail As Outlook.MailItem = CType(CType(New Outlook.Application, Outlook.Application).CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
            Dim Prefix As String = "--------------------" & vbCrLf & "Outlook info:" & vbCrLf & "Version=" & txtVersion.Text & vbCrLf & "Bitness=" & txtBitness.Text & vbCrLf & "--------------------" & vbCrLf
            eMail.To = "support@helpdesk.example"
            eMail.Subject = "Outlook Info concerning MailToFile"
            eMail.Body = Prefix
            ' Display only opens the draft. The user still decides whether to send it.
            eMail.Display()

            ' Disable button to avoid opening multiple new eMail
            btnInfoMail.Enabled = False

        Catch ex As Exception
            Cursor = Cursors.Default
            MsgBox(ex.Message, vbCritical)
        Finally
            ' The cursor is reset on both the success and the failure path.
            Cursor = Cursors.Default
        End Try
    End Sub

    ' Enable 'mail info' button
    Private Sub txtVersion_TextChanged(sender As Object, e As EventArgs) Handles txtVersion.TextChanged
        EnableMailButton()
    End Sub
    Private Sub txtBitness_TextChanged(sender As Object, e As EventArgs) Handles txtBitness.TextChanged
        EnableMailButton()
    End Sub
    Private Sub EnableMailButton()
        ' When the version shows "??", the bitness box has not been filled by this form, so the
        ' button stays off until both boxes have text.
        btnInfoMail.Enabled = (txtVersion.Text <> "" AndAlso txtBitness.Text <> "")
    End Sub

End Class
