''' <summary>
''' Wraps a folder-picker dialog. The caller supplies the owner window handle, initial path and
''' title through the constructor or properties, calls ShowDialog, and then reads SelectedPath and
''' ErrorMsg. ShowDialog resets both outputs at the start, so they always describe the latest call
''' only.
''' </summary>
Public Class CFBrowser
  Private m_ObjectPtr As IntPtr = 0
  Private m_InitialPath As String = ""
  Private m_Title As String = ""
  Private m_ErrorMsg As String = ""
  Private m_SelectedPath As String = ""

  Public Sub New()
    m_ObjectPtr = 0
    m_InitialPath = ""
    m_Title = ""
  End Sub
  Public Sub New(ByVal ObjectPtr As IntPtr, ByVal InitialPath As String, ByVal Title As String)
    m_ObjectPtr = ObjectPtr
    m_InitialPath = InitialPath
    m_Title = Title
  End Sub

  Public Property ObjectPtr() As IntPtr
    Get
      Return m_ObjectPtr
    End Get
    Set(ByVal Value As IntPtr)
      m_ObjectPtr = Value
    End Set
  End Property
  Public Property InitialPath() As String
    Get
      Return m_InitialPath
    End Get
    Set(ByVal Value As String)
      m_InitialPath = Value
    End Set
  End Property
  Public Property Title() As String
    Get
      Return m_Title
    End Get
    Set(ByVal Value As String)
      m_Title = Value
    End Set
  End Property
  Public ReadOnly Property ErrorMsg() As String
    Get
      Return m_ErrorMsg
    End Get
  End Property
  Public ReadOnly Property SelectedPath() As String
    Get
      Return m_SelectedPath
    End Get
  End Property

  ''' <summary>
  ''' Returns True whenever the dialog ran, including when the user cancels, in which case
  ''' SelectedPath is empty. Returns False only on an exception, and the message is then left in
  ''' ErrorMsg. Before the dialog opens, the drive list built from the initial path is passed to
  ''' CheckDrives.
  ''' </summary>
  Public Function ShowDialog() As Boolean
    Try
      m_SelectedPath = ""
      m_ErrorMsg = ""
      Dim lDrives As List(Of String) = DriveList(m_InitialPath, "", "", "", "")
      CheckDrives(lDrives)
      Using dialog As New Microsoft.WindowsAPICodePack.Dialogs.CommonOpenFileDialog
        dialog.IsFolderPicker = True
        dialog.EnsureFileExists = True
        dialog.EnsurePathExists = True
        dialog.AllowNonFileSystemItems = False
        dialog.Multiselect = False
        dialog.Title = m_Title
        dialog.InitialDirectory = InitialPath
        If dialog.ShowDialog(m_ObjectPtr) = Microsoft.WindowsAPICodePack.Dialogs.CommonFileDialogResult.Ok Then
          m_SelectedPath = dialog.FileName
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
