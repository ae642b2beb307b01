''' <summary>
''' Keeps a list of distinct, nonzero window handles and logs each addition and removal. InHandles
''' returns a handle's position or -1, and RemoveFromHandles deletes by that index.
''' </summary>
Class HwndPool

    Private m_Handles As New List(Of Integer)

    Public Function InHandles(ByRef hWnd As Integer) As Integer

        Try
            ' A handle that is absent, or an exception, falls through to -1.
            If (m_Handles.Contains(hWnd) = True) Then
                Return m_Handles.IndexOf(hWnd)
            End If
        Catch ex As Exception
            PublicValues.LogError(ex, "InHandles")
        End Try

        Return -1

    End Function

    Public Sub AddToHandles(ByRef hWnd As Integer)

        Try
            ' A zero handle is logged as an error and never stored.
            If (hWnd = 0) Then
                PublicValues.LogError("hWnd is 0", -7646)
                Return
            End If

            ' Duplicates are skipped, so RemoveAt always removes the only copy.
            If (m_Handles.Contains(hWnd) = False) Then
                m_Handles.Add(hWnd)
                PublicValues.LogLog("OLHANDLES => Added new Handle: " & WindowAPICalls.LogHandle(hWnd), CLogger.LogCommandType.StandardLog_Command)
            End If
        Catch ex As Exception
            PublicValues.LogError(ex, "AddToHandles")
        End Try

    End Sub

    Public Sub RemoveFromHandles(ByRef hWnd As Integer)

        Dim iIndex As Integer = InHandles(hWnd)
        ' An unknown handle is ignored without logging.
        If (iIndex < 0) Then Return

        PublicValues.LogLog("OLHANDLES => Removing Handle: " & WindowAPICalls.LogHandle(hWnd), CLogger.LogCommandType.StandardLog_Command)
        m_Handles.RemoveAt(iIndex)

    End Sub

    Public Sub New()
        ' Nix
    End Sub

    Public Sub ClearHandles()
        Try
            m_Handles.Clear()
        Catch ex As Exception
        End Try
    End Sub

End Class
