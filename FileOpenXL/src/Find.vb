''' <summary>
''' Acts as a search-criteria dialog where the user enters search text, sender and recipient fields,
''' attachment and date filters, and a starting directory. Find accepts only an existing directory
''' and then hides the form with DialogResult OK; Cancel hides it with DialogResult Cancel. Because
''' the form is hidden rather than closed, the control values stay available for the caller to read
''' and reuse. Load fills the four combo boxes, and several change handlers enable or grey out
''' dependent controls based on what has been entered. NewSession is set from outside and makes the
''' next activation move focus to the search box.
''' </summary>
Public Class Find
    ''' <summary>
    ''' Cleared by the Activated handler on first use, so the focus move happens once per session
    ''' rather than on every activation.
    ''' </summary>
    Friend NewSession As Boolean
    Private MyCulture As Globalization.CultureInfo
    ''' <summary>
    ''' Created on the first Browse click and then kept, so later browses reuse the same dialog
    ''' instance.
    ''' </summary>
    Private fldBrowser As FolderBrowserDialog
    Private BrowserCaption As String = My.Resources.SelectFolder

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        ' An empty directory is rejected first, then one that does not exist; only an existing
        ' directory closes the dialog with OK.
        If txtDirectory.Text = "" Then
            MessageBox.Show(My.Resources.EnterDir, My.Resources.FindCaption, _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtDirectory.Focus()
        Else
            If FileIO.FileSystem.DirectoryExists(txtDirectory.Text) = False Then
                MessageBox.Show(My.Resources.DirNotFound & vbNewLine & txtDirectory.Text, My.Resources.FindCaption, _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtDirectory.Focus()

            Else
                Me.DialogResult = DialogResult.OK
                ' Hide keeps the form and its entries alive, so the caller can read the criteria
                ' and show the form again with them intact.
                Me.Hide()

            End If

        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        If fldBrowser Is Nothing Then
            fldBrowser = New FolderBrowserDialog
            fldBrowser.ShowNewFolderButton = False
        End If
        ' The browser opens at the folder already typed; an empty result is treated as a cancel
        ' and leaves the text box unchanged.
        fldBrowser.SelectedPath = txtDirectory.Text
        Dim Result As String = Library.BrowseFolder(Me, fldBrowser, txtDirectory.Text, BrowserCaption)
        If Not Result = "" Then
            txtDirectory.Text = Result
        End If
    End Sub

    Private Sub Find_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Works as a one-shot flag: it is reset at once, so later activations in the same session
        ' leave focus where the user put it.
        If NewSession Then
            NewSession = False
            txtFind.Focus()

        End If
    End Sub

    Private Sub Find_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MyCulture = Threading.Thread.CurrentThread.CurrentUICulture
        MainScreen.Logger.Value("Find_Load > MyCulture", MyCulture.ToString)
        Me.Text = My.Resources.FindCaption

        With cboLocation
            ' Items are added only to an empty list, so existing entries are not duplicated; the
            ' text defaults to the first entry only when nothing is shown.
            If .Items.Count = 0 Then
                .Items.Add(My.Resources.FindIn0)
                .Items.Add(My.Resources.FindIn1)
                .Items.Add(My.Resources.FindIn2)
                .Items.Add(My.Resources.FindIn3)
                If .Text = "" Then .Text = .Items(0).ToString
            End If
        End With

        With cboCondition
            If .Items.Count = 0 Then
                .Items.Add(My.Resources.FindCond1)
                .Items.Add(My.Resources.FindCond2)
                .Items.Add(My.Resources.FindCond3)
                If .Text = "" Then .Text = .Items(0).ToString
            End If
        End With

        With cboSentRcvd
            If .Items.Count = 0 Then
                .Items.Add(My.Resources.FindSR1)
                .Items.Add(My.Resources.FindSR2)
                .Items.Add(My.Resources.FindSR3)
                If .Text = "" Then .Text = .Items(0).ToString
            End If
        End With

        With cboAttachments
            If .Items.Count = 0 Then
                ' The blank first entry means no attachment filter; the third entry, at index 2,
                ' is the one that enables attachment-name input.
                .Items.Add("")
                .Items.Add(My.Resources.FindAtt2)
                .Items.Add(My.Resources.FindAtt3)
                .Text = ""
            End If
        End With

    End Sub

    Private Sub txtFind_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged
        ' Location needs any non-blank text, while condition needs at least two words after
        ' trimming, e.g. "a b" enables it but " a " trims to "a" and does not; the label colours
        ' follow the same two rules.
        cboLocation.Enabled = txtFind.Text.Trim <> ""
        cboCondition.Enabled = txtFind.Text.Trim.Contains(" ")
        If txtFind.Text.Trim = "" Then
            lblIn.ForeColor = SystemColors.GrayText
            lblCondition.ForeColor = SystemColors.GrayText
        Else
            If txtFind.Text.Trim.Contains(" ") Then
                lblIn.ForeColor = SystemColors.ControlText
                lblCondition.ForeColor = SystemColors.ControlText
            Else
                lblIn.ForeColor = SystemColors.ControlText
                lblCondition.ForeColor = SystemColors.GrayText
            End If
        End If
    End Sub

    Private Sub chkBetween_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBetween.CheckedChanged
        dtpFrom.Enabled = chkBetween.Checked
        dtpTill.Enabled = chkBetween.Checked
    End Sub

    Private Sub txtDirectory_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDirectory.TextChanged

    End Sub

    Private Sub cboAttachments_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAttachments.SelectedIndexChanged
        ' Only index 2 enables the names box; the blank entry at 0, the entry at 1, or no
        ' selection (-1) disable it and grey the label.
        txtAttachmentNames.Enabled = cboAttachments.SelectedIndex = 2
        If cboAttachments.SelectedIndex = 2 Then
            lblAttachmenNames.ForeColor = SystemColors.ControlText
        Else
            lblAttachmenNames.ForeColor = SystemColors.GrayText
        End If
    End Sub

    Private Sub Find_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Reset relies on Load having filled the combo lists; on an empty list, Items(0) throws
        ' and the Catch only logs the error.
        Try
            txtFind.Text = ""
            cboCondition.Text = cboCondition.Items(0).ToString
            cboLocation.Text = cboLocation.Items(0).ToString
            cboSentRcvd.Text = cboSentRcvd.Items(0).ToString
            txtFrom.Text = ""
            txtTo.Text = ""
            txtCC.Text = ""
            txtBCC.Text = ""
            cboAttachments.Text = cboAttachments.Items(0).ToString
            txtAttachmentNames.Text = ""
            chkBetween.CheckState = CheckState.Unchecked
            dtpFrom.Value = Now.Date
            dtpTill.Value = Now.Date
            ' The directory resets to the path of the node currently selected in the main screen's
            ' tree.
            txtDirectory.Text = MainScreen.GetNodePath(MainScreen.tv.SelectedNode)
            chkSubdirs.CheckState = CheckState.Checked
            chkReread.Checked = False
        Catch ex As Exception
            MainScreen.Logger.Error_("Find -> btnReset_Click", ex.Message)
        End Try


    End Sub

    Private Sub Input_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFrom.TextChanged, txtTo.TextChanged, txtCC.TextChanged, txtBCC.TextChanged
        Try
            Dim i As Integer = 0
            If txtFrom.Text <> "" Then i += 1
            If txtTo.Text <> "" Then i += 1
            If txtCC.Text <> "" Then i += 1
            If txtBCC.Text <> "" Then i += 1
            ' The any-address option is enabled only when at least two of the four address boxes
            ' are non-empty, e.g. From and CC filled gives i = 2; the text is not trimmed, so a
            ' lone space counts.
            chkAnyAddress.Enabled = i >= 2

        Catch ex As Exception
            MainScreen.Logger.Error_("Input_TextChanged", ex.Message)
        End Try
    End Sub

End Class
