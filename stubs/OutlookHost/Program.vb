' Stand-in for Outlook the program (OUTLOOK.EXE), the host of the MailToFile365 add-in: started
' with a store folder, it opens the Outlook stand-in over it, loads the add-in as Outlook's VSTO
' loader does (AddInHost) and shows one plain explorer window (ExplorerWindow). Closing that
' window shuts the add-in down and ends the program.
Imports Microsoft.Win32

Public Module Program

    Public Sub Main(Args As String())
        If Args.Length < 1 Then
            MsgBox("Usage: OutlookHost.exe <store folder>", MsgBoxStyle.Information, "Outlook")
            Return
        End If
        Application.EnableVisualStyles()
        RegisterOutlook()
        Dim Host As New AddInHost(IO.Path.GetFullPath(Args(0)))
        Application.Run(Host.Start())
    End Sub

    ' What an Outlook install leaves in the registry and the add-in reads for the Outlook version:
    ' HKCR\Outlook.Application\CurVer = "Outlook.Application.<major version>". Written when missing;
    ' True when it was written.
    Friend Function RegisterOutlook() As Boolean
        Using Key = Registry.ClassesRoot.OpenSubKey("Outlook.Application\CurVer")
            If Key IsNot Nothing AndAlso CStr(Key.GetValue("", "")) <> "" Then Return False
        End Using
        Dim Major = GetType(Microsoft.Office.Interop.Outlook.ApplicationClass).Assembly.GetName().Version.Major
        Using Key = Registry.ClassesRoot.CreateSubKey("Outlook.Application\CurVer")
            Key.SetValue("", "Outlook.Application." & Major)
        End Using
        Return True
    End Function
End Module
