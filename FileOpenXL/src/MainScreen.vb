' Holds part of the application's main window: the designer-declared menu items, toolbar buttons,
' text box and dialogs, plus the private state that other parts of the partial class share, such
' as grid column layout, filtering, sorting, search text and position, and skip or busy flags. The
' controls are declared WithEvents so that handlers elsewhere in the class can bind to them with
' Handles clauses. The constructor builds the controls, and Dispose releases the component
' container before the base form cleans up.
Imports System
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Data
Imports System.Threading.Thread
Imports Microsoft.WindowsAPICodePack.Dialogs

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainScreen
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new control to one moves its Handles-bound
    ''' handlers to the new instance, and the fields stay Nothing until they are assigned.
    ''' </summary>
    Friend WithEvents rtbBody As RichTextBox
    Friend WithEvents ExitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AboutFileOpenXmlToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents tsBtnPrint As ToolStripButton
    Friend WithEvents tsBtnCopy As ToolStripButton
    Friend WithEvents tsmiCopyMails As ToolStripMenuItem
    Friend WithEvents tsmiPrint As ToolStripMenuItem
    Friend WithEvents tsmiExport As ToolStripMenuItem
    Friend WithEvents tsBtnExcel As ToolStripButton
    Friend WithEvents context2CopyMsgfile As ToolStripMenuItem
    Friend WithEvents FindEmailsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents FilterDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents context2CopyPath As ToolStripMenuItem
    Friend WithEvents CopyPathToolStripMenuItem As ToolStripMenuItem

    Private _colWidth As New List(Of Integer)
    Private _colDispIndex As New List(Of Integer)
    Private dgvColInfo As ColumnInfo = Nothing
    Friend _Search As Search
    Private _Interrupt As Boolean = False
    Private _SkipEvent As Boolean = False
    Private _SkipDblClick As Boolean = False
    Private _LeaveRef As Boolean = False
    Private CheckSubdirs As Boolean = False
    Private _ContextCancel As Boolean = False
    Private _VisibleDrives As List(Of MyDriveInfo) = New List(Of MyDriveInfo)
    Friend _Shortcuts As ShortcutList = New ShortcutList
    Private _RemapNetwork As Boolean = False
    ''' <summary>
    ''' Unlike the other skip flags, this one starts True, so the first pass through the code that
    ''' checks it is skipped.
    ''' </summary>
    Private _SkipActivateMainscreen As Boolean = True
    Private _sScreen As FOSplashScreen
    Private _WindowState As FormWindowState = FormWindowState.Normal
    Private fldBrowser As FolderBrowserDialog
    Private tForm As TitleForm
    Private _DataTable As DataTable
    Private _EmptyDataTable As DataTable
    Private _DSList As DatasetList = New DatasetList 'inmemory databases
    Private _DataFilter As DataTable = Nothing
    Private _LastFilter As String = ""
    ''' <summary>
    ''' The sort starts on this column, with the direction kept as a one-letter code in the next
    ''' field.
    ''' </summary>
    Private _SortColumn As String = "mi_MailID"
    Private _SortDirect As String = "D"
    Private _DefaultDir As String = ""
    Private _DateTimeFormat As String = ""
    Private _FindForm As Find
    Private _FindText As String = ""
    ''' <summary>
    ''' Starts at 1 rather than 0.
    ''' </summary>
    Private _FindTextPos As Integer = 1
    Private EditValues As New List(Of Boolean)
    Private _SaveQuery As EnumerableRowCollection(Of DataRow)
    Private _SaveStartDir As String
    Private _SaveFindText As String
    Private _SaveCondition As String
    Private _FirstDisplayedScrollingRowIndex As Integer
    Private _CurrentRowIndex As Integer
    Private _ShowErrors As Boolean = False
    Private _DisplayIndexChanged As Boolean = False
    Private _SelectedRowKeys As List(Of String) = New List(Of String)
    Private _PreviousDirectoriesText As String = ""
    Private _BusyExporting As Boolean = False
    Private _ArrowPressed As Boolean = False
    Private _SelectSkipped As Boolean = False
    Private _MoveFocus As Boolean = False
    Private _FirstTime1 As Boolean = True
    Private _FirstTime2 As Boolean = True

    ''' <summary>
    ''' Shared, so a single logger is created when the class initializes and is used by every
    ''' MainScreen instance.
    ''' </summary>
    Friend Shared Logger As New App_Logger

    ''' <summary>
    ''' InitializeComponent must run first, because the control fields above are Nothing until it
    ''' assigns them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Dispose still runs if disposing the components throws.
        Try
            ' When disposing is False, the call comes from finalization and the managed components
            ' are left alone; components may also be Nothing.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
