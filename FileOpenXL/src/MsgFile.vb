' Holds the metadata of one stored message file and turns it into a display row. The constructors
' and the FullName setter split a path at its last backslash into _Path, passed through
' Library.GetDir, and _FileName. Setting MailID derives _DateTime from the ID's leading date and
' time. MsgFileRow falls back to the file's last write time only while _DateTime is still empty,
' then maps direction, sender and recipient into eight columns. CreateDeepCopy differs from Clone
' by giving the copy its own _Row array.
Imports System.IO


<Serializable()>
Friend Class MsgFile
    Implements ICloneable

    'Custom Class for Unserializing MsgFile Files
    Private _Row() As String = Nothing
    Private _FullName As String = ""
    Private _FileName As String = ""
    Private _Path As String = ""
    Private _Title As String = ""
    Private _Author As String = ""
    Private _Subject As String = ""
    Private _Comments As String = ""
    Private _To As String = ""
    Private _CC As String = ""
    Private _BCC As String = ""
    Private _From As String = ""
    Private _Attachments As String = ""
    Private _MailToFile As String = ""
    Private _MailID As String = ""
    ''' <summary>
    ''' MsgFileRow reads this three ways: empty is unknown, "In" is received, and any other value is
    ''' sent.
    ''' </summary>
    Private _InOut As String = ""
    Private _Ref As String = ""
    Private _Body As String = ""
    ''' <summary>
    ''' Holds a digit string in year, month, day, time order, set from MailID or by CheckDateTime;
    ''' empty means not yet known.
    ''' </summary>
    Private _DateTime As String = ""
    Private _Delete As Boolean = False
    Private _OutlookVersion As String = ""
    Private _WindowsVersion As String = ""
    Private _Conversation As String = ""
    Private _Database As String = ""

    Friend Sub New() 'Must define a default Sub New, as we will overload w/ another Sub New for our use
    End Sub

    ''' <summary>
    ''' A non-empty name must contain a backslash, since LastIndexOf would give -1 and Substring(0,
    ''' -1) throws. For "D:\Box\m1.msg", _Path comes from "D:\Box" and _FileName is "m1.msg"; an
    ''' empty name leaves both empty.
    ''' </summary>
    Friend Sub New(ByVal FullName As String) 'Overloaded Sub New
        _FullName = FullName
        If _FullName <> "" Then
            _Path = Library.GetDir(_FullName.Substring(0, _FullName.LastIndexOf("\")), True)
            _FileName = _FullName.Substring(_FullName.LastIndexOf("\") + 1)
        End If
    End Sub


    ''' <summary>
    ''' With DirectoryOnly set, only _Path is filled; otherwise the text is split like the
    ''' one-argument constructor, but a name with no backslash is accepted.
    ''' </summary>
    Friend Sub New(ByVal DirectoryOnly As Boolean, ByVal DirectoryOrFileName As String)
        If DirectoryOnly Then
            _Path = Library.GetDir(DirectoryOrFileName, True)
        Else
            ' InStrRev is 1-based, so pos points just past the backslash. For "C:\Mail\a.msg", pos
            ' is 8, _FileName is "a.msg", _FullName holds the whole name and _Path comes from
            ' "C:\Mail".
            Dim pos As Integer = InStrRev(DirectoryOrFileName, "\")
            If pos > 0 Then
                _FileName = DirectoryOrFileName.Substring(pos)
                _FullName = DirectoryOrFileName
                _Path = Library.GetDir(DirectoryOrFileName.Substring(0, pos - 1), True)
            Else
                ' With no backslash, the whole text is the file name and _Path stays empty.
                _FileName = DirectoryOrFileName
                _FullName = DirectoryOrFileName
            End If
        End If
    End Sub

    ''' <summary>
    ''' CheckDateTime runs first so a file without a usable MailID still gets a date. Columns are:
    ''' raw date or the unknown label, title, direction, two address columns, an attachment marker,
    ''' the date through Library.RegionalDate, and Ref.
    ''' </summary>
    Friend ReadOnly Property MsgFileRow() As String()
        Get
            CheckDateTime()
            Dim msgCol(7) As String
            msgCol(0) = CStr(IIf(_DateTime = "", My.Resources.MsgUnknown, _DateTime))
            msgCol(1) = _Title
            msgCol(2) = CStr(IIf(_InOut = "", My.Resources.MsgUnknown, CStr(IIf(_InOut = "In", My.Resources.MsgRcvd, My.Resources.MsgSent))))
            ' Columns 3 and 4 swap by direction: received gives _From then _To, sent gives _To
            ' then _From, so column 3 is the other party. When the direction is unknown, both
            ' carry From/To labels. IIf evaluates every argument before it chooses.
            msgCol(3) = CStr(IIf(_InOut = "", My.Resources.MsgFrom & " " & CStr(IIf(_From = "", My.Resources.MsgUnknown, _From)), CStr(IIf(_InOut = "In", _From, _To))))
            msgCol(4) = CStr(IIf(_InOut = "", My.Resources.MsgTo & " " & CStr(IIf(_To = "", My.Resources.MsgUnknown, _To)), CStr(IIf(_InOut = "In", _To, _From))))
            msgCol(5) = CStr(IIf(_Attachments = "", "", My.Resources.MsgAttYes))
            msgCol(6) = Library.RegionalDate(_DateTime, "G")
            msgCol(7) = _Ref
            Return msgCol
        End Get
    End Property

    Friend Property FullName() As String
        Get
            Return _FullName
        End Get
        Set(value As String)
            _FullName = value
            ' Same split as the one-argument constructor; an empty value replaces only _FullName
            ' and leaves _Path and _FileName as they were.
            If _FullName <> "" Then
                _Path = Library.GetDir(_FullName.Substring(0, _FullName.LastIndexOf("\")), True)
                _FileName = _FullName.Substring(_FullName.LastIndexOf("\") + 1)
            End If
        End Set
    End Property

    Friend Property Path() As String
        Get
            Return _Path
        End Get
        Set(value As String)
            ' _FullName is rebuilt by plain concatenation with no separator added, so any
            ' separator between folder and file must come from the value GetDir returns.
            _Path = Library.GetDir(value, True)
            _FullName = _Path & _FileName
        End Set
    End Property

    Friend ReadOnly Property FileName() As String
        Get
            Return _FileName
        End Get
    End Property

    Friend Property Title() As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property

    Friend Property Author() As String
        Get
            Return _Author
        End Get
        Set(value As String)
            _Author = value
        End Set
    End Property

    Friend Property Subject() As String
        Get
            Return _Subject
        End Get

        Set(value As String)
            _Subject = value
        End Set
    End Property

    Friend Property Comments() As String
        Get
            Return _Comments
        End Get
        Set(value As String)
            _Comments = value
        End Set
    End Property

    Friend Property Too() As String
        Get
            Return _To
        End Get
        Set(value As String)
            _To = value
        End Set
    End Property

    Friend Property CC() As String
        Get
            Return _CC
        End Get
        Set(value As String)
            _CC = value
        End Set
    End Property

    Friend Property BCC() As String
        Get
            Return _BCC
        End Get
        Set(value As String)
            _BCC = value
        End Set
    End Property

    Friend Property From() As String
        Get
            Return _From
        End Get
        Set(value As String)
            _From = value
        End Set
    End Property

    Friend Property Attachments() As String
        Get
            Return _Attachments
        End Get
        Set(value As String)
            _Attachments = value
        End Set
    End Property

    Friend Property MailToFile() As String
        Get
            Return _MailToFile
        End Get
        Set(value As String)
            _MailToFile = value
        End Set
    End Property

    Friend Property MailID() As String
        Get
            Return _MailID
        End Get
        Set(value As String)
            _MailID = value
            ' IDs shorter than 19 characters leave _DateTime as it was. Longer ones overwrite it,
            ' with "" when the ID cannot be parsed, which lets CheckDateTime fall back to the file
            ' time later.
            If _MailID.Length >= 19 Then
                _DateTime = MailID2DateTime(_MailID)
            End If
        End Set
    End Property

    Friend Property InOut() As String
        Get
            Return _InOut
        End Get
        Set(value As String)
            _InOut = value
        End Set
    End Property

    Friend Property Ref() As String
        Get
            Return _Ref
        End Get
        Set(value As String)
            _Ref = value
        End Set
    End Property

    Friend Property Body() As String
        Get
            Return _Body
        End Get
        Set(value As String)
            _Body = value
        End Set
    End Property

    Friend Property Delete() As Boolean
        Get
            Return _Delete
        End Get
        Set(value As Boolean)
            _Delete = value
        End Set
    End Property

    Friend Property OutlookVersion() As String
        Get
            Return _OutlookVersion
        End Get
        Set(value As String)
            _OutlookVersion = value
        End Set
    End Property

    Friend Property WindowsVersion() As String
        Get
            Return _WindowsVersion
        End Get
        Set(value As String)
            _WindowsVersion = value
        End Set
    End Property

    Friend Property Conversation() As String
        Get
            Return _Conversation
        End Get
        Set(value As String)
            _Conversation = value
        End Set
    End Property

    Friend Property Database() As String
        Get
            Return _Database
        End Get
        Set(value As String)
            _Database = value
        End Set
    End Property

    ''' <summary>
    ''' Runs only while _DateTime is empty and a file name is known, so a date taken from MailID is
    ''' never replaced. The yyyyMMddHHmmss format keeps the same year, month, day, time order; any
    ''' error leaves _DateTime empty, so the row shows the unknown label.
    ''' </summary>
    Private Sub CheckDateTime()
        If _DateTime <> "" Then Exit Sub
        If _FullName = "" Then Exit Sub
        Try
            Dim CurrentFile As IO.FileInfo
            CurrentFile = New System.IO.FileInfo(_FullName)
            _DateTime = Format(CurrentFile.LastWriteTime, "yyyyMMddHHmmss")
            CurrentFile = Nothing
        Catch ex As Exception
            'ignore errors
        End Try
    End Sub

    ''' <summary>
    ''' Splits the ID at its first space into a date part and a time part that ends at the next
    ''' space; dashes and dots are removed from the time part only. The first '-', else '.', else
    ''' '/', locates the date separator, and its position picks the layout: 2 means dd?mm?yyyy, 4
    ''' means yyyy?mm?dd, and anything else returns "". For example, "dd.mm.yyyy hh.mm.ss", exactly
    ''' 19 characters, gives yyyymmddhhmmss.
    ''' </summary>
    Private Function MailID2DateTime(ByVal M_ID As String) As String

        If M_ID.Length < 19 Then Return ""

        Dim loc As Integer = M_ID.IndexOf(" ")
        ' No space, or a space at the very start, means there is no date part.
        If loc <= 0 Then Return ""

        Dim MD As String = M_ID.Substring(0, loc)
        Dim TM As String = M_ID.Substring(loc + 1)

        loc = TM.IndexOf(" ")
        If loc > 0 Then
            TM = TM.Substring(0, loc)
        End If

        TM = TM.Replace("-", "").Replace(" ", "").Replace(".", "")

        loc = MD.IndexOf("-")
        If loc <= 0 Then
            loc = MD.IndexOf(".")
        End If
        If loc <= 0 Then
            loc = MD.IndexOf("/")
        End If

        Dim YY As String = ""
        Dim MM As String = ""
        Dim DD As String = ""

        Select Case loc
            Case 2
                DD = MD.Substring(0, 2)
                MM = MD.Substring(3, 2)
                YY = MD.Substring(6, 4)
            Case 4
                DD = MD.Substring(8, 2)
                MM = MD.Substring(5, 2)
                YY = MD.Substring(0, 4)
            Case Else
                Return ""
        End Select

        Return YY & MM & DD & TM
    End Function

    ''' <summary>
    ''' MemberwiseClone leaves the copy sharing the same _Row array as the original.
    ''' </summary>
    Friend Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone 'Shallow copy doesn't really solve our issue...
    End Function

    ''' <summary>
    ''' Copies the given instance, not Me, and clones _Row so the copy's array is separate; the
    ''' String fields still refer to the same strings, which cannot be changed in place.
    ''' </summary>
    Friend Function CreateDeepCopy(ByVal inputcls As MsgFile) As MsgFile
        Dim copy As MsgFile = CType(inputcls.MemberwiseClone, MsgFile)
        If inputcls._Row IsNot Nothing Then copy._Row = CType(inputcls._Row.Clone, String())
        Return copy
    End Function

End Class
