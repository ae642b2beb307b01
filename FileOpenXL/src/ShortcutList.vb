''' <summary>
''' Keeps a list of shortcut file names alongside a parallel list of their resolved targets, which
''' is filled on demand. Setting ListOfFullNames resets the parallel list to empty strings of the
''' same length. Item gives a display name taken from the file name. Path resolves a target through
''' Library.ResolveShortcut on first use and caches it.
''' </summary>
Friend Class ShortcutList
    Private _ListOfFullNames As New List(Of String)
    Private _ResolvedPaths As New List(Of String)

    Friend Property ListOfFullNames() As List(Of String)
        Get
            Return _ListOfFullNames
        End Get
        Set(ByVal value As List(Of String))
            ' Starts over with one empty slot per name, to be filled later by Path.
            _ListOfFullNames = value
            _ResolvedPaths.Clear()
            For i As Integer = 0 To (_ListOfFullNames.Count - 1)
                _ResolvedPaths.Add("")
            Next
        End Set
    End Property

    ''' <summary>
    ''' Returns the last path segment without a .lnk ending, so C:\Links\Docs.lnk gives Docs. A name
    ''' whose last backslash is its first character gives an empty string, as does an index past the
    ''' end.
    ''' </summary>
    Default Friend ReadOnly Property Item(ByVal Index As Integer) As String
        Get
            If Index <= (_ListOfFullNames.Count - 1) Then
                Dim s As String
                s = _ListOfFullNames(Index)
                If s.LastIndexOf("\") = 0 Then Return "" 'Root: Do not display'
                s = s.Substring(s.LastIndexOf("\") + 1)
                If s.ToLower.EndsWith(".lnk") Then s = s.Substring(0, s.Length - 4)
                Return s
            Else
                Return ""
            End If
        End Get
    End Property

    Friend ReadOnly Property Path(ByVal Index As Integer) As String
        Get
            If Index <= (_ResolvedPaths.Count - 1) Then
                ' An empty cached entry triggers resolution, so a target that resolves to an empty
                ' string is looked up again on every call.
                If _ResolvedPaths.Item(Index) = "" Then
                    _ResolvedPaths(Index) = Library.ResolveShortcut(_ListOfFullNames(Index))
                End If
                Return _ResolvedPaths(Index)
            Else
                Return ""
            End If
        End Get
    End Property

    Friend ReadOnly Property Count() As Integer
        Get
            Return _ListOfFullNames.Count
        End Get
    End Property

    Friend Sub Clear()
        ' The setter stores the caller's list by reference, so this also empties the list the
        ' caller passed in.
        If _ListOfFullNames IsNot Nothing Then _ListOfFullNames.Clear()
        If _ResolvedPaths IsNot Nothing Then _ResolvedPaths.Clear()
    End Sub

End Class
