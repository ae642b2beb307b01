Imports System.Runtime.InteropServices
Imports Microsoft.WindowsAPICodePack.Shell
Imports Microsoft.WindowsAPICodePack.Shell.PropertySystem

Module FileDirLib

    Friend Function GetFileVersion(FullName As String) As String
        Try
            ' A missing file returns "" without logging.
            If Not IO.File.Exists(FullName) Then Return ""
            Dim verinfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(FullName)
            If verinfo.FileVersion Is Nothing Then Return ""
            Return verinfo.FileVersion
        Catch ex As Exception
            PublicValues.Logger.ErrorR("GetFileVersion: " & ex.Message, ex.HResult)
            Return ""
        End Try

    End Function

    Public Function isFolder(ByRef fldr As String) As Boolean

        Try
            Return IO.Directory.Exists(fldr)
        Catch ex As Exception

            PublicValues.LogError(ex, "isFolder")

            Return False
        End Try

    End Function

    '''	<summary>
    '''	Ermittelt das Root-Directory aus einem Pfad 
    '''	</summary>
    '''	<remarks>
    '''	</remarks>
    '''	<param name="Foldername">	</param>
    Public Function DriveRoot(Foldername As String) As String
        ' A Nothing name throws at Trim, which is caught here, logged, and returns "".
        Try
            '	Gibt es etwas zu tun?
            If Foldername.Trim = "" Then
                Return ""
            End If
            '	Einladen rückwaerts und erstes gefundenes Verzeichnis zurueckliefern
            For i = Len(Foldername) To 1 Step -1
                ' Walks back from the end, so the deepest existing folder wins. For
                ' "C:\a\b\file.txt" it tests "C:\a\b\", then "C:\a\", then "C:\". A path that ends
                ' in "\" tests itself first.
                If Mid(Foldername, i, 1) Like "\" Then
                    If isFolder(Left(Foldername, i)) Then
                        Return M2FLib.GetDir(Left(Foldername, i), True)
                    End If
                End If
            Next
            '	Nix gefunden, Laufwerksbuchstaben ermitteln
            Return M2FLib.GetDir(GetDriveLetter(Foldername), True)
        Catch ex As Exception

            PublicValues.LogError(ex, "DriveRoot")

            Return ""
        End Try

    End Function
    '''	<summary>
    '''	Ermittelt den Laufwerksbuchstaben eines Pfades 
    '''	</summary>
    '''	<remarks>
    '''	</remarks>
    '''	<param name="PathName">	</param>
    '''	<param name="UpperCase">	</param>
    Friend Function GetDriveLetter(ByRef PathName As String, Optional ByRef UpperCase As Boolean = True) As String

        Try
            If PathName Like "" Then
                Return ""
            End If

            '	Es muss mit einem Buchstaben losgehen
            Dim zLetter = Left(LCase(PathName), 1)
            ' The first character is lowercased first, so "C" and "c" both pass.
            If Asc(zLetter) < Asc("a") Or Asc(zLetter) > Asc("z") Then
                Return ""
            End If
            '	dann muss ein : kommen
            If Len(PathName) >= 2 Then

                ' Anything but a colon in second place rejects the path, so "C:" and "c:" pass
                ' while "ab" returns "". A one-character path gives back its letter.
                If Mid(PathName, 2, 1) <> ":" Then
                    Return ""
                End If

            End If
            If UpperCase Then
                Return UCase(zLetter)
            End If

            Return zLetter
        Catch ex As Exception
            PublicValues.Logger.ErrorR("GetDriveLetter: " & ex.Message, ex.HResult)
            Return ""
        End Try

    End Function

End Module
