Partial Friend Class IExplorer

    ''' <summary>
    ''' The maintenance password (debug mode, update info). The add-in holds no password and no
    ''' rule to derive one, and the stored LogPw is only what was last typed, so every entry is
    ''' refused.
    ''' </summary>
    Private Function CorrectPw(ByVal Pw As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Puts right the settings the Options screen converts before it opens: RunOptionsScreenNET
    ''' reads InitialSelection with CShort, so a value that is no number would keep the screen
    ''' from opening; it goes back to its default.
    ''' </summary>
    Private Sub FixSpecificRegValues()
        Try
            If Not IsNumeric(REG().InitialSelection) Then REG().InitialSelection = REG().InitialSelectionValueDefault
        Catch ex As Exception
            LogError(ex, "FixSpecificRegValues")
        End Try
    End Sub

End Class
