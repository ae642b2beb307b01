''' <summary>
''' A dialog for managing shortcut (.lnk) files kept in one folder. The dropdown is filled from that
''' folder by LoadFavorites. Add creates a shortcut named from txtName that points to m_scFullPath,
''' and Delete removes the chosen .lnk file after confirmation. Setting scFolderFavs reloads the
''' list at once, and scFullPath decides whether adding is possible. After a successful add or
''' delete, Changed tells the caller the folder's contents changed.
''' </summary>
Friend Class frmShortcuts

    Friend Changed As Boolean = False

    Private m_scCaption As String = ""
    Private m_scFullPath As String = ""
    Private m_scFolderFavs As String = ""
    Private m_scDeleteQuestion As String = ""

    ''' <summary>
    ''' Untyped, so it takes any Object; each assignment immediately rebuilds the dropdown from the
    ''' new folder.
    ''' </summary>
    Friend WriteOnly Property scFolderFavs()
        Set(value)
            m_scFolderFavs = value
            LoadDropdown()
        End Set
    End Property

    Friend WriteOnly Property scCaption As String
        Set(value As String)
            m_scCaption = value
            Me.Text = m_scCaption
            lblShortcuts.Text = m_scCaption & ":"
        End Set
    End Property

    Friend WriteOnly Property scAddCaption As String
        Set(value As String)
            btnAdd.Text = value
        End Set
    End Property

    Friend WriteOnly Property scDeleteCaption As String
        Set(value As String)
            btnDelete.Text = value
        End Set
    End Property

    Friend WriteOnly Property scCloseCaption As String
        Set(value As String)
            btnClose.Text = value
        End Set
    End Property

    Friend WriteOnly Property scPrompt As String
        Set(value As String)
            lblPrompt.Text = value
        End Set
    End Property

    Friend WriteOnly Property scDeleteQuestion As String
        Set(value As String)
            m_scDeleteQuestion = value
        End Set
    End Property

    Friend WriteOnly Property scInitialText As String
        Set(value As String)
            txtName.Text = value
        End Set
    End Property

    Friend WriteOnly Property scFullPath As String
        Set(value As String)
            m_scFullPath = value
            ' With no target path, the add controls are disabled while deleting stays possible.
            btnAdd.Enabled = (m_scFullPath <> "")
            txtName.Enabled = (m_scFullPath <> "")
            lblPrompt.Enabled = (m_scFullPath <> "")
        End Set
    End Property

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click

        Me.Close()

    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click

        Try
            ' Uses the folder returned by M2FMetaCollect rather than the one set through
            ' scFolderFavs, and stores it so later deletes and reloads use the same folder.
            Dim FolderFavs = M2FMetaCollect.GetShortcutFolder()
            m_scFolderFavs = FolderFavs
            If MakeShortcut(FolderFavs, txtName.Text, m_scFullPath) Then
                ' Rebuilds the list and shows the new shortcut's name as the current text.
                LoadDropdown(txtName.Text)
                Changed = True
            End If

        Catch ex As Exception
            LogError(ex, "btnAdd_Click")
        End Try

    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

        Dim sPath As String = cboShortcuts.Text
        ' Nothing selected or typed means there is nothing to delete.
        If sPath = "" Then
            Exit Sub
        End If
        If MsgBox(m_scDeleteQuestion & " '" & sPath & "'?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, m_scCaption) = MsgBoxResult.Yes Then
            ' The dropdown holds names without extension, so the file path is GetDir's result
            ' followed by the name and ".lnk". For example, the entry "Invoices" becomes
            ' GetDir(folder, True) & "Invoices.lnk".
            sPath = GetDir(m_scFolderFavs, True) & sPath & ".lnk"
            Try
                ' If the file is already gone, the user is warned and the list is reloaded from
                ' disk so the stale entry disappears.
                If Not IO.File.Exists(sPath) Then
                    MsgBox(LAN().ResString(35, ILang.ResStringType.RSMsgBoxes, Nothing) & vbNewLine & vbNewLine & sPath, MsgBoxStyle.Exclamation, m_scCaption)
                    LoadDropdown()
                    Exit Sub
                End If
                IO.File.Delete(sPath)

                ' Removes the entry from the combo first; the reload that follows rebuilds the
                ' list from the folder anyway.
                cboShortcuts.Items.RemoveAt(cboShortcuts.SelectedIndex) ' Alternativ LoadDropDown aufrufen
                LoadDropdown()
                Changed = True

            Catch ex As Exception
                ' Delete errors are shown to the user, and Changed is left untouched.
                MsgBox(ex.Message, MsgBoxStyle.Critical, m_scCaption)

            End Try
        End If

    End Sub

    Private Sub LoadDropdown(Optional ByVal ShowText As String = "")

        Try
            ' Fills cboShortcuts from the shortcut folder, with False as the third argument.
            InteropForms.frmInteractor.LoadFavorites(cboShortcuts, m_scFolderFavs, False)
            If ShowText = "" Then
                ' With no text requested, selects the first entry; on an empty list this throws,
                ' and the empty Catch leaves the combo as it is.
                cboShortcuts.SelectedIndex = 0
            Else
                cboShortcuts.Text = ShowText
            End If
        Catch ex As Exception
        End Try

    End Sub

End Class
