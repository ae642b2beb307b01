''' <summary>
''' Holds one set of mail search criteria, copied and validated from a Find form and handed back as
''' a single CriteriaType value. SetCriteria first resets the private fields through ClearCriteria.
''' It then reads each control in turn and stops with False at the first invalid choice, so Criteria
''' is meant to be read only after it returns True. HasCriteria reports whether the stored values
''' narrow the search, and Reread can be changed on its own after the copy.
''' </summary>
Friend Class Search

#Region "Properties"

    ''' <summary>
    ''' Snapshot of the search settings returned by Criteria. Text and address fields hold trimmed
    ''' lowercase text, and the two time strings are only refreshed when CTDate is set.
    ''' </summary>
    Friend Structure CriteriaType
        Dim CTText As String
        Dim CTCondition As ConditionType
        Dim CTAllFields As Boolean
        Dim CTSubject As Boolean
        Dim CTBody As Boolean
        Dim CTFrom As String
        Dim CTTo As String
        Dim CTCC As String
        Dim CTBCC As String
        Dim CTAny As Boolean
        Dim CTSent As Boolean
        Dim CTRcvd As Boolean
        Dim CTAttachments As AttachType
        Dim CTAttachNames As String
        Dim CTDate As Boolean
        Dim CTFromTime As String
        Dim CTTillTime As String
        Dim CTDirectory As String
        Dim CTSubdirs As Boolean
        Dim CTReread As Boolean
    End Structure

    ''' <summary>
    ''' SetCriteria sets at most one of these flags, and none when the condition box text matches no
    ''' known choice.
    ''' </summary>
    Friend Structure ConditionType
        Dim Cond_Or As Boolean
        Dim Cond_And As Boolean
        Dim Cond_Whole As Boolean
    End Structure

    ''' <summary>
    ''' ATReset is True only between ClearCriteria and the attachment step of SetCriteria. When that
    ''' step succeeds, exactly one of the other three flags is set.
    ''' </summary>
    Friend Structure AttachType
        Dim ATReset As Boolean
        Dim ATAll As Boolean
        Dim ATWith As Boolean
        Dim ATWithout As Boolean
    End Structure

    Private _Cr_Text As String
    Private _Cr_Condition As ConditionType
    ''' <summary>
    ''' Set only when the location is FindIn0, together with subject and body. Criteria passes it
    ''' out as CTAllFields.
    ''' </summary>
    Private _Cr_SentRcvd As Boolean
    Private _Cr_Subject As Boolean
    Private _Cr_Body As Boolean
    Private _Cr_From As String
    Private _Cr_To As String
    Private _Cr_CC As String
    Private _Cr_BCC As String
    Private _Cr_Sent As Boolean
    Private _Cr_Rcvd As Boolean
    Private _Cr_Any As Boolean
    Private _Cr_Attachments As AttachType
    Private _Cr_AttachNames As String
    Private _Cr_Date As Boolean
    Private _Cr_FromTime As String
    Private _Cr_TillTime As String
    Private _Cr_Directory As String
    Private _Cr_Subdirs As Boolean
    Private _Cr_Reread As Boolean

    ''' <summary>
    ''' Fills the implicit return variable named after the property, field by field. Because
    ''' CriteriaType is a structure, callers get a copy that later SetCriteria calls do not change.
    ''' </summary>
    Friend ReadOnly Property Criteria() As CriteriaType
        Get
            With Criteria
                .CTText = _Cr_Text
                .CTCondition = _Cr_Condition
                .CTAllFields = _Cr_SentRcvd
                .CTSubject = _Cr_Subject
                .CTBody = _Cr_Body
                .CTFrom = _Cr_From
                .CTTo = _Cr_To
                .CTCC = _Cr_CC
                .CTBCC = _Cr_BCC
                .CTAny = _Cr_Any
                .CTSent = _Cr_Sent
                .CTRcvd = _Cr_Rcvd
                .CTAttachments = _Cr_Attachments
                .CTAttachNames = _Cr_AttachNames
                .CTDirectory = _Cr_Directory
                .CTDate = _Cr_Date
                .CTFromTime = _Cr_FromTime
                .CTTillTime = _Cr_TillTime
                .CTSubdirs = _Cr_Subdirs
                .CTReread = _Cr_Reread
            End With
            Return Criteria
        End Get
    End Property

    ''' <summary>
    ''' Checks the filters in order and stops at the first one that narrows the result. Choosing
    ''' only sent or only received counts, since Not (Sent And Rcvd) is then True; for example, Sent
    ''' True and Rcvd False returns True. Attachments count whenever ATAll is off. The any-address
    ''' flag, the subject and body choices, the directory, subdirectory and reread settings are not
    ''' considered.
    ''' </summary>
    Friend ReadOnly Property HasCriteria() As Boolean
        Get
            If _Cr_Text <> "" Then
                Return True
            ElseIf Not (_Cr_Sent And _Cr_Rcvd) Then
                Return True
            ElseIf _Cr_From <> "" Then
                Return True
            ElseIf _Cr_To <> "" Then
                Return True
            ElseIf _Cr_CC <> "" Then
                Return True
            ElseIf _Cr_BCC <> "" Then
                Return True
            ElseIf Not _Cr_Attachments.ATAll Then
                Return True
            ElseIf _Cr_AttachNames <> "" Then
                Return True
            ElseIf _Cr_Date Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Friend Property Reread() As Boolean
        Get
            Return _Cr_Reread
        End Get
        Set(ByVal value As Boolean)
            _Cr_Reread = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Resets what SetCriteria may leave unset. The from and till times, the directory and the
    ''' any-address flag are not touched here and keep their earlier values until SetCriteria writes
    ''' them.
    ''' </summary>
    Private Sub ClearCriteria()
        _Cr_Text = ""
        With _Cr_Condition
            .Cond_Or = False
            .Cond_And = False
            .Cond_Whole = False
        End With
        _Cr_SentRcvd = False
        _Cr_Subject = False
        _Cr_Body = False
        _Cr_From = ""
        _Cr_To = ""
        _Cr_CC = ""
        _Cr_BCC = ""
        _Cr_Sent = False
        _Cr_Rcvd = False
        With _Cr_Attachments
            .ATReset = True
            .ATAll = False
            .ATWith = False
            .ATWithout = False
        End With
        _Cr_AttachNames = ""
        _Cr_Date = False
        _Cr_Subdirs = False
        _Cr_Reread = False
    End Sub

    ''' <summary>
    ''' Returns True only when every control holds a valid choice and a directory is given. On a
    ''' False return the fields stay partly filled by this call, so Criteria should not be used
    ''' then.
    ''' </summary>
    Friend Function SetCriteria(ByRef frm As Find, Optional DateTimeFormat As String = "yyyy-MM-dd") As Boolean
        Try 'Copy and validate criteria from windows form'
            Dim s As String
            ClearCriteria()
            _Cr_Text = frm.txtFind.Text.Trim.ToLower
            s = frm.cboCondition.Text
            ' An unrecognised condition text is accepted without a message and leaves all
            ' condition flags False.
            Select Case s
                Case My.Resources.FindCond1
                    _Cr_Condition.Cond_Or = True
                Case My.Resources.FindCond2
                    _Cr_Condition.Cond_And = True
                Case My.Resources.FindCond3
                    _Cr_Condition.Cond_Whole = True
                Case Else
            End Select

            s = frm.cboLocation.Text
            ' Unlike the condition, an unknown location shows an error and ends the copy.
            Select Case s
                Case My.Resources.FindIn0
                    _Cr_SentRcvd = True
                    _Cr_Subject = True
                    _Cr_Body = True
                Case My.Resources.FindIn2
                    _Cr_Subject = True
                Case My.Resources.FindIn3
                    _Cr_Body = True
                Case My.Resources.FindIn1
                    _Cr_Subject = True
                    _Cr_Body = True
                Case Else
                    MessageBox.Show(My.Resources.FindInvalidLoc & vbCrLf & s, My.Resources.FindCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
            End Select

            s = frm.cboSentRcvd.Text
            Select Case s
                Case My.Resources.FindSR1
                    _Cr_Sent = True
                    _Cr_Rcvd = True
                Case My.Resources.FindSR2
                    _Cr_Sent = True
                Case My.Resources.FindSR3
                    _Cr_Rcvd = True
                Case Else
                    MessageBox.Show(My.Resources.FindInvalidSentRcvd & vbCrLf & s, My.Resources.FindCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
            End Select
            _Cr_From = frm.txtFrom.Text.Trim.ToLower
            _Cr_To = frm.txtTo.Text.Trim.ToLower
            _Cr_CC = frm.txtCC.Text.Trim.ToLower
            _Cr_BCC = frm.txtBCC.Text.Trim.ToLower
            If frm.chkAnyAddress.Enabled Then _Cr_Any = frm.chkAnyAddress.Checked Else _Cr_Any = False

            s = frm.cboAttachments.Text
            ' Only an empty box, FindAtt2 or FindAtt3 is accepted. Empty means attachments do not
            ' filter, and any other text is reported as invalid.
            With _Cr_Attachments
                .ATReset = False
                Select Case s
                    Case "" : .ATAll = True
                    Case My.Resources.FindAtt2 : .ATWithout = True
                    Case My.Resources.FindAtt3 : .ATWith = True
                    Case Else
                        MessageBox.Show(My.Resources.FindInvalidAtt & vbCrLf & s, My.Resources.FindCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                End Select
            End With
            _Cr_AttachNames = frm.txtAttachmentNames.Text.Trim.ToLower
            _Cr_Date = frm.chkBetween.Checked
            ' The times are formatted only when the range is enabled. With the default format a
            ' value becomes year, month and day digits joined by hyphens, so the strings sort in
            ' date order.
            If _Cr_Date Then
                _Cr_FromTime = Format(frm.dtpFrom.Value, DateTimeFormat) 'yyyy-MM-dd'
                _Cr_TillTime = Format(frm.dtpTill.Value, DateTimeFormat) 'yyyy-MM-dd'
            End If

            ' An empty directory fails without showing a message, unlike the other checks.
            If frm.txtDirectory.Text = "" Then Return False 'Empty directory invalid'
            _Cr_Directory = frm.txtDirectory.Text
            _Cr_Subdirs = frm.chkSubdirs.Checked

            ' A disabled checkbox leaves Reread at the False set by ClearCriteria.
            If frm.chkReread.Enabled Then _Cr_Reread = frm.chkReread.Checked
            Return True
        Catch ex As Exception
            ' Any unexpected error is shown with the form as owner and reported as a failure.
            MessageBox.Show(frm, ex.Message, My.Resources.FindCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

End Class
