Imports System.IO

''' <summary>
''' Holds the plain dialogs of the simple save (RunSimpleSaveNET): a file-save dialog and a folder
''' browser. The form itself is never shown. The caller sets the values, calls ShowFileSave or
''' ShowBrowseDirs, and reads the chosen name and folder back when the call returns True.
''' </summary>
Public Class clsDialogs
    Private m_FileSaveFileName As String = ""
    Private m_FileSaveInitialPath As String = ""
    Private m_FileSaveSelectedPath As String = ""
    Private m_BrowseDirTitle As String = ""
    Private m_BrowseDirSelectedPath As String = ""

    Public WriteOnly Property FileSaveDialogTitle() As String
        Set(ByVal value As String)
            SaveFileDialog1.Title = value
        End Set
    End Property

    ''' <summary>
    ''' In the "description|pattern|description|pattern" layout of SaveFileDialog.Filter.
    ''' </summary>
    Public WriteOnly Property FileSaveFileFilter() As String
        Set(ByVal value As String)
            SaveFileDialog1.Filter = value
        End Set
    End Property

    ''' <summary>
    ''' One-based, as in SaveFileDialog. After ShowFileSave it holds the filter the user chose.
    ''' </summary>
    Public Property FileSaveFilterIndex() As Integer
        Get
            Return SaveFileDialog1.FilterIndex
        End Get
        Set(ByVal value As Integer)
            SaveFileDialog1.FilterIndex = value
        End Set
    End Property

    ''' <summary>
    ''' The proposed name. After ShowFileSave it holds the chosen name without its folder.
    ''' </summary>
    Public Property FileSaveFileName() As String
        Get
            Return m_FileSaveFileName
        End Get
        Set(ByVal value As String)
            m_FileSaveFileName = value
        End Set
    End Property

    Public Property FileSaveInitialPath() As String
        Get
            Return m_FileSaveInitialPath
        End Get
        Set(ByVal value As String)
            m_FileSaveInitialPath = value
        End Set
    End Property

    ''' <summary>
    ''' The folder of the file chosen in the last ShowFileSave that returned True.
    ''' </summary>
    Public ReadOnly Property FileSaveSelectedPath() As String
        Get
            Return m_FileSaveSelectedPath
        End Get
    End Property

    Public WriteOnly Property BrowseDirTitle() As String
        Set(ByVal value As String)
            m_BrowseDirTitle = value
        End Set
    End Property

    ''' <summary>
    ''' The folder the browser starts in; after ShowBrowseDirs returns True, the chosen folder.
    ''' </summary>
    Public Property BrowseDirSelectedPath() As String
        Get
            Return m_BrowseDirSelectedPath
        End Get
        Set(ByVal value As String)
            m_BrowseDirSelectedPath = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when the user chose a file; False on cancel or error, with the values as they
    ''' were.
    ''' </summary>
    Public Function ShowFileSave() As Boolean
        Try
            LogMethodTrace("ShowFileSave", True)
            With SaveFileDialog1
                .InitialDirectory = m_FileSaveInitialPath
                .FileName = m_FileSaveFileName
                If .ShowDialog() <> DialogResult.OK Then Return False
                m_FileSaveFileName = Path.GetFileName(.FileName)
                m_FileSaveSelectedPath = Path.GetDirectoryName(.FileName)
            End With
            Return True
        Catch ex As Exception
            LogError(ex, "ShowFileSave")
            Return False
        Finally
            LogMethodTrace("ShowFileSave", False)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the user chose a folder. A cancel gives an empty path from BrowseFolder
    ''' and returns False.
    ''' </summary>
    Public Function ShowBrowseDirs() As Boolean
        Try
            LogMethodTrace("ShowBrowseDirs", True)
            Dim newpath As String = M2FLib.BrowseFolder(Me, FolderBrowserDialog1, m_BrowseDirSelectedPath, m_BrowseDirTitle)
            If newpath = "" Then Return False
            m_BrowseDirSelectedPath = newpath
            Return True
        Catch ex As Exception
            LogError(ex, "ShowBrowseDirs")
            Return False
        Finally
            LogMethodTrace("ShowBrowseDirs", False)
        End Try
    End Function
End Class
