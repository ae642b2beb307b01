Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' The "Arch. OK" column (UserProp_ArchOK, the user property filing stamps on a mail) in the
''' table view of an explorer's current folder. The view is reached late-bound (CurrentView,
''' ViewFields, UserDefinedProperties), as Outlook hands it out per view type.
''' </summary>
Module ViewColumnManagement

    ' OVC: the Outlook view whose column was last looked at, released on disconnect.
    Private m_OVC As Object = Nothing
    Private m_LatestErrorMsg As String = ""

    Friend Function LatestErrorMsg() As String
        Return m_LatestErrorMsg
    End Function

    Friend Sub DestroyOVC()
        m_OVC = Nothing
    End Sub

    ''' <summary>
    ''' True when the current view of the explorer shows the column; False otherwise or on error.
    ''' </summary>
    Friend Function ColumnVisible(ByVal Explorer As Outlook.Explorer) As Boolean
        Try
            m_LatestErrorMsg = ""
            m_OVC = CObj(Explorer).CurrentView
            For Each Field As Object In m_OVC.ViewFields
                If StrComp(Field.ColumnFormat.Label, UserProp_ArchOK(), CompareMethod.Text) = 0 Then Return True
            Next
            Return False
        Catch ex As Exception
            m_LatestErrorMsg = ex.Message
            LogError(ex, "ColumnVisible")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The folder gets the user property if it lacks it, then the view gets the column and is
    ''' saved.
    ''' </summary>
    Friend Function AddColumn(ByVal Explorer As Outlook.Explorer) As Boolean
        Try
            m_LatestErrorMsg = ""
            Dim Folder As Object = CObj(Explorer).CurrentFolder
            If Folder.UserDefinedProperties.Find(UserProp_ArchOK()) Is Nothing Then
                Folder.UserDefinedProperties.Add(UserProp_ArchOK(), Outlook.OlUserPropertyType.olText)
            End If
            m_OVC = CObj(Explorer).CurrentView
            m_OVC.ViewFields.Add(UserProp_ArchOK())
            m_OVC.Save()
            m_OVC.Apply()
            Return True
        Catch ex As Exception
            m_LatestErrorMsg = ex.Message
            LogError(ex, "AddColumn")
            Return False
        End Try
    End Function

    Friend Function RemoveColumn(ByVal Explorer As Outlook.Explorer) As Boolean
        Try
            m_LatestErrorMsg = ""
            m_OVC = CObj(Explorer).CurrentView
            m_OVC.ViewFields.Remove(UserProp_ArchOK())
            m_OVC.Save()
            m_OVC.Apply()
            Return True
        Catch ex As Exception
            m_LatestErrorMsg = ex.Message
            LogError(ex, "RemoveColumn")
            Return False
        End Try
    End Function

End Module
