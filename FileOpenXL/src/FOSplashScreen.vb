''' <summary>
''' Serves both as start-up splash and as about box. The AboutScreen flag, set before showing,
''' selects which fields Load fills.
''' </summary>
Friend NotInheritable Class FOSplashScreen
    Friend AboutScreen As Boolean = False

    Friend Delegate Sub ClosedSS()

    ''' <summary>
    ''' Raised only from FormClosed. A click only hides the form, so it never raises it; Escape
    ''' and the exit label end the About dialog, which raises it.
    ''' </summary>
    Friend Event SSClosed As ClosedSS

    Private Sub FOSplashScreen_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        RaiseEvent SSClosed()
    End Sub

    Private Sub FOSplashScreen_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then
            ' Hide rather than Close keeps the instance reusable. DialogResult ends the About dialog
            ' (after Hide alone, Mono leaves the main window disabled); on the splash screen, which
            ' is not a dialog, it changes nothing.
            Me.DialogResult = DialogResult.Cancel
            Me.Hide()
        End If

    End Sub

    Private Sub FOSplashScreen_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If Not AboutScreen Then

            Me.lblVersion.Text = "Version " & Library.GetVersion()

        Else

            ' A Static local in an instance method is kept per form instance, so the about fields
            ' are filled only on the first Load of that instance.
            Static isCalled As Boolean = False

            If Not isCalled Then
                If My.Application.Info.Title <> "" Then
                    Me.lblApplicationTitle.Text = My.Application.Info.Title
                Else
                    Me.lblApplicationTitle.Text = IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
                End If

                Dim sVersie As String = "Version " & Library.GetVersion()
                ' The language must be read before the Select Case below uses it.
                RegModule.M2FLanguage = RegModule.MyLanguage(False)
                Me.lblVersion.Text = sVersie
                Me.lblCopyright.Text = My.Application.Info.Copyright
                Me.lblCompany.Text = "Contoso Software"
                ' Any other language code leaves the company name without a country suffix.
                Select Case RegModule.M2FLanguage
                    Case "en"
                        Me.lblCompany.Text &= ", The Netherlands"

                    Case "de"
                        Me.lblCompany.Text &= ", Niederlande"

                    Case "fr"
                        Me.lblCompany.Text &= ", Pays-Bas"

                End Select

                isCalled = True
            Else
                Exit Sub
            End If

        End If

    End Sub


    Private Sub lnklblOnlineSupport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnklblOnlineSupport.LinkClicked

        Library.ShellExec(Library.SupportSite(), "")
    End Sub

    Private Sub About_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick, lblApplicationTitle.MouseClick, lblVersion.MouseClick, lblCopyright.MouseClick, lblCompany.MouseClick, TableLayoutPanel1.MouseClick, MainLayoutPanel.MouseClick

        ' While the exit label is visible, clicks elsewhere do not close the form; only the label
        ' does.
        If Not lblExit.Visible Then
            Me.Hide()
        End If

    End Sub

    Private Sub lblExit_Click(sender As Object, e As EventArgs) Handles lblExit.Click

        ' Ends the About dialog (ShowDialog): after Hide, Mono leaves the main window disabled.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub lblExit_MouseHover(sender As Object, e As EventArgs) Handles lblExit.MouseHover

        lblExit.ForeColor = Color.Red
        ' This sets the form's cursor, so MouseLeave must restore it.
        Cursor = Cursors.Hand
    End Sub

    Private Sub lblExit_MouseLeave(sender As Object, e As EventArgs) Handles lblExit.MouseLeave

        lblExit.ForeColor = Color.Blue
        Cursor = Cursors.Default
    End Sub

    Private Sub FOSplashScreen_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        MainScreen.Logger.Log("FOSplashScreen_Shown wordt aangeroepen")
    End Sub

    Private Sub FOSplashScreen_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

        MainScreen.Logger.Log("FOSplashScreen_VisibleChanged wordt aangeroepen")
    End Sub

End Class
