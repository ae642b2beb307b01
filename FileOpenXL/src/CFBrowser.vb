' Wraps the Windows API Code Pack common open dialog as a single-folder picker. Callers supply the
' owner window handle, initial folder and title, either through the constructor or through the
' properties. They then call ShowDialog and read SelectedPath and ErrorMsg.
Imports Microsoft.WindowsAPICodePack.Dialogs

Public Class CFBrowser
	Dim m_ObjectPtr As System.IntPtr = 0
	Dim m_InitialPath As String = ""
	Dim m_Title As String = ""
	Dim m_ErrorMsg As String = ""
	Dim m_SelectedPath As String = ""


	Sub New()
		m_ObjectPtr = 0
		m_InitialPath = ""
		m_Title = ""
	End Sub

	Sub New(ObjectPtr As System.IntPtr, InitialPath As String, Title As String)
		m_ObjectPtr = ObjectPtr
		m_InitialPath = InitialPath
		m_Title = Title
	End Sub

	Public Property ObjectPtr As System.IntPtr
		Get
			Return m_ObjectPtr
		End Get
		Set(value As System.IntPtr)
			m_ObjectPtr = value
		End Set
	End Property

	Public Property InitialPath As String
		Get
			Return m_InitialPath
		End Get
		Set(value As String)
			m_InitialPath = value
		End Set
	End Property

	Public Property Title As String
		Get
			Return m_Title
		End Get
		Set(value As String)
			m_Title = value
		End Set
	End Property

	Public ReadOnly Property ErrorMsg As String
		Get
			Return m_ErrorMsg
		End Get
	End Property

	Public ReadOnly Property SelectedPath As String
		Get
			Return m_SelectedPath
		End Get
	End Property

	''' <summary>
	''' Returns True whenever the dialog ran, including a cancel, which leaves SelectedPath empty.
	''' It returns False only when an exception was thrown, and then ErrorMsg holds its message.
	''' </summary>
	Public Function ShowDialog() As Boolean
		Try
			' Both results are reset first, so values from an earlier call never carry over.
			m_SelectedPath = ""
			m_ErrorMsg = ""

			Using dlg As New Microsoft.WindowsAPICodePack.Dialogs.CommonOpenFileDialog

				' In folder-picker mode, FileName holds the chosen folder's path.
				dlg.IsFolderPicker = True
				dlg.EnsureFileExists = True
				dlg.EnsurePathExists = True
				dlg.AllowNonFileSystemItems = False
				dlg.Multiselect = False
				dlg.Title = m_Title
				dlg.InitialDirectory = InitialPath
				Dim r As Microsoft.WindowsAPICodePack.Dialogs.CommonFileDialogResult = dlg.ShowDialog(m_ObjectPtr)
				If (r = CommonFileDialogResult.Ok) Then
					m_SelectedPath = dlg.FileName
				Else
					m_SelectedPath = ""
				End If
			End Using
			Return True
		Catch ex As Exception
			m_ErrorMsg = ex.Message
			Return False
		End Try
	End Function
End Class
