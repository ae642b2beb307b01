Imports Microsoft.Office.Interop.Access.Dao

Partial Module DatabaseController

    ''' <summary>
    ''' Registers the mail as a new record in the register table (REG.DBTable) and returns its
    ''' reference: the year prefix ("24.") when GebruikJaar, the record's number (REG.DBIDColumn),
    ''' and "u"/"i" when GebruikAchterRef, as DBRefToTPBIm2f builds it. The fields are those
    ''' UpdateDBRecord fills; Archief and the final date follow through UpdateRefRecord once the
    ''' file is saved. An empty reference (Nothing) when the database can't be used; the error
    ''' status is then set, as UpdateDBRecord does.
    ''' </summary>
    Public Function AddDBRecord(ByVal EMail As M2F_Mail) As M2F_Mail.TypPostBoekInfo
        Dim MyRec As Recordset = Nothing
        Dim pFlow As String = "a"
        Try
            LogMethodTrace("AddDBRecord", True)
            If HuidigeStatus() = DBStatus.DBError Then Return Nothing
            If pFlexCentralDB = False And REG().FlexDB <> "" And EMail.ProjectDir <> "" Then
                HuidigeStatus(M2FOpenDataBase(EMail, EMail.ProjectDir))
            Else
                HuidigeStatus(M2FOpenDataBase(EMail))
            End If
            If HuidigeStatus() = DBStatus.DBError Then Return Nothing
            pFlow &= "b"
            MyRec = CM2FDB.NewERecord(REG.DBTable)
            If MyRec Is Nothing Then
                SetErrorStatus()
                Return Nothing
            End If
            Dim Outgoing As Boolean = (EMail.MailStatus(False) = M2F_Mail.M2F_MailStatus.Outgoing)
            With MyRec
                .AddNew()
                pFlow &= "c"
                .Fields("DatumDocument").Value = EMailDate(EMail)
                ' As in UpdateDBRecord: the internal party goes to InternVan_Aan, the external one
                ' to Geadresseerde, each text cut to the field's Size.
                If Outgoing Then
                    .Fields("PostInUit").Value = "u"
                    .Fields("InternVan_Aan").Value = Left(GetOutmailSender(EMail), .Fields("InternVan_Aan").Size)
                    .Fields("Geadresseerde").Value = Left(EMail.oRDOMail.To, .Fields("Geadresseerde").Size)
                    .Fields("emailadres").Value = Left(OntvangersEMailWeergave(EMail, EMailWeergave.Adres, False, False, False), .Fields("emailadres").Size)
                Else
                    .Fields("PostInUit").Value = "i"
                    .Fields("InternVan_Aan").Value = Left(EMail.oRDOMail.To, .Fields("InternVan_Aan").Size)
                    .Fields("emailadres").Value = Left(Geadresseerde(EMail, EMailWeergave.Adres, True, False), .Fields("emailadres").Size)
                    .Fields("Geadresseerde").Value = Left(GetSender(EMail), .Fields("Geadresseerde").Size)
                End If
                pFlow &= "d"
                Dim sAtts As String = ""
                For ai As Integer = 0 To EMail.MyAttachments.Count - 1
                    sAtts &= (EMail.MyAttachments(ai).Filename & ";")
                Next
                If Len(sAtts) > 1 Then sAtts = Left(sAtts, Len(sAtts) - 1)
                .Fields("Bijlagen").Value = Left(sAtts, .Fields("Bijlagen").Size)
                Dim CcBcc As String = EMail.MyCC(False)
                If CcBcc <> "" And EMail.MyBCC(False) <> "" Then CcBcc &= "; "
                CcBcc &= EMail.MyBCC(False)
                .Fields("InternCC").Value = Left(CcBcc, .Fields("InternCC").Size)
                .Fields("Betreft").Value = Left(EMail.MySubject(False), .Fields("Betreft").Size)
                .Fields("SoortDocument").Value = "Email"
                pFlow &= "e"
                .Update()
                ' The new record, numbered by the database (AutoNumber), is the table's last one;
                ' its number is the reference.
                .MoveLast()
                Dim ID As String = CStr(.Fields(REG.DBIDColumn).Value)
                pFlow &= "f"
                LogValue("New DB record", ID)
                Return DBRefToTPBIm2f(Now.ToString("yy") & "." & ID, Outgoing)
            End With
        Catch ex As Exception
            LogError(ex, "AddDBRecord (" & pFlow & ")")
            SetErrorStatus()
            Return Nothing
        Finally
            If MyRec IsNot Nothing Then MyRec.Close()
            MyRec = Nothing
            LogMethodTrace("AddDBRecord (" & pFlow & ")", False)
        End Try
    End Function

End Module
