' Resolves the folder the application uses for its user files and caches it in static locals for
' later calls. It prefers pSpecialLogDir when that folder exists, then a MailToFile_App folder
' under the documents path, then the application base directory. TheMyDocsPath separately caches
' the user's Personal folder.
Imports System.IO
Imports EFLibrary
Module MailToFilePad

	Private Const HKEY_CURRENT_USER As Integer = -2147483647

	Public pSpecialLogDir As String

	''' <summary>
	''' SetPath keeps its value across calls, so the lookup runs only while the cache is empty or
	''' when CreateSpecFol is set. OudeLokatie returns the Personal folder and also overwrites the
	''' cache with it.
	''' </summary>
	Public Function UserM2FPath(Optional ByVal OudeLokatie As Boolean = False, Optional ByVal CreateSpecFol As Boolean = False, Optional ByVal MyDocsPath As String = "") As String
		Static SetPath As String
		Static AltPath As String
		Static LogDirPath As String

		Try
			If OudeLokatie Then
				SetPath = M2FLib.GetDir(Environment.GetFolderPath(Environment.SpecialFolder.Personal), True)
				Return SetPath
			End If
			' Like "" matches only an empty or unset string, so an unset static cache counts as
			' empty.
			If SetPath Like "" Or CreateSpecFol Then
				LogDirPath = pSpecialLogDir
				If LogDirPath <> "" Then
					LogDirPath = M2FLib.GetDir(LogDirPath, True)
					If My.Computer.FileSystem.DirectoryExists(LogDirPath) Then SetPath = LogDirPath
				End If
				' With CreateSpecFol set this branch runs even after the log directory matched, so
				' MailToFile_App replaces it.
				If SetPath = "" Or CreateSpecFol Then
					AltPath = MyDocsPath
					If AltPath = "" Then AltPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
					If Not My.Computer.FileSystem.DirectoryExists(AltPath) Then
						AltPath = TheMyDocsPath()
					End If
					If AltPath Like "" Then
						SetPath = M2FLib.GetDir(AppDomain.CurrentDomain.BaseDirectory, True)
						Return SetPath
					Else
						SetPath = M2FLib.GetDir(AltPath, True) & "MailToFile_App"
						If Not My.Computer.FileSystem.DirectoryExists(SetPath) Then
							' Only CreateSpecFol creates the folder. Without it, a missing
							' MailToFile_App folder falls back to the base directory.
							If CreateSpecFol Then
								My.Computer.FileSystem.CreateDirectory(SetPath)
							Else
								SetPath = M2FLib.GetDir(AppDomain.CurrentDomain.BaseDirectory, True)
								Return SetPath
							End If
						End If
					End If

				End If
			End If
			SetPath = M2FLib.GetDir(SetPath, True)
			Return SetPath
		Catch ex As Exception
			Logger.ErrorR("UserM2FPath: " & ex.Message, ex.HResult)
			' This fallback is not cached.
			Return M2FLib.GetDir(Environment.GetFolderPath(Environment.SpecialFolder.Personal), True)
		End Try
	End Function

	''' <summary>
	''' Caches the Personal folder after the first successful call. The current-directory fallback
	''' in the catch is returned but not cached.
	''' </summary>
	Public Function TheMyDocsPath() As String
		Static MyDocsPath As String = ""
		Try
			If MyDocsPath Like "" Then MyDocsPath = M2FLib.GetDir(Environment.GetFolderPath(Environment.SpecialFolder.Personal), True)
			Return MyDocsPath
		Catch ex As Exception
			Logger.ErrorR("TheMyDocsPath: " & ex.Message, ex.HResult)
			Return M2FLib.GetDir(My.Computer.FileSystem.CurrentDirectory, True)
		End Try
	End Function
End Module
