' Deze class is nodig voor DSO File voor Office 16, want die is in de WIndows Registry apart te getypeerd.
' Getest op Win7 und Win10 Pro en Home, allemaal 64-bit, met Office 16 64-bit.
Friend Class GetProperties21
    ''' <summary>
    ''' Holds the reason for the last failed ReadProperties call, either "File not found", "DocProps
    ''' not instantiated" or "HResult: message" from a caught exception, and is reset to "" at the
    ''' start of each call.
    ''' </summary>
    Private m_ErrorMsg As String
    Private m_Title As String
    Private m_Subject As String
    Private m_Author As String
    Private m_Comments As String
    ' Custom Properties (cp)
    Private m_To As String
    Private m_CC As String
    Private m_BCC As String
    Private m_From As String
    Private m_Attachments As String
    Private m_MailToFile As String
    Private m_MailID As String
    Private m_Status As String
    Private m_InOut As String
    Private m_Ref As String
    ''' <summary>
    ''' Built by concatenating every custom property whose name starts with "Body" and is longer
    ''' than four characters.
    ''' </summary>
    Private m_Body As String
    Private m_OutlookVersion As String
    Private m_WindowsVersion As String
    ''' <summary>
    ''' Filled from the custom property named "InternalID", not from one named "Conversation".
    ''' </summary>
    Private m_Conversation As String

    ''' <summary>
    ''' Both collections are set only inside ReadProperties and reset to Nothing in its Finally
    ''' block, so they never outlive one call.
    ''' </summary>
    Private m_DocProps As DSOFile.SummaryProperties = Nothing
    Private m_CustProps As DSOFile.CustomProperties = Nothing
    Sub New()
    End Sub

    ''' <summary>
    ''' Only closes the shared Library.PropReader; the property values read so far stay as they are.
    ''' </summary>
    Sub Reinitialize()
        If Library.PropReader() IsNot Nothing Then Library.PropReader.Close()
    End Sub

    ''' <summary>
    ''' True when the shared reader object exists, whether or not a file has been read.
    ''' </summary>
    ReadOnly Property Initialized() As Boolean
        Get
            Return (Not (Library.PropReader() Is Nothing))
        End Get
    End Property

    ReadOnly Property ErrorMessage() As String
        Get
            Return m_ErrorMsg
        End Get
    End Property

    Private Sub ClearErr()
        m_ErrorMsg = ""
    End Sub

    ''' <summary>
    ''' Must run before each read because m_Body is appended with &amp;=, and any field whose
    ''' property is absent from the file is left as "".
    ''' </summary>
    Private Sub ClearProperties()
        m_Title = "" : m_Subject = "" : m_Author = "" : m_Comments = "" : m_To = "" : m_CC = "" : m_BCC = "" : m_From = "" : m_Attachments = "" : m_MailToFile = "" : m_MailID = "" : m_Status = "" : m_InOut = "" : m_Ref = "" : m_Body = "" : m_OutlookVersion = "" : m_WindowsVersion = "" : m_Conversation = ""
    End Sub

    ReadOnly Property Title() As String
        Get
            Return m_Title
        End Get
    End Property
    ReadOnly Property Subject() As String
        Get
            Return m_Subject
        End Get
    End Property
    ReadOnly Property Author() As String
        Get
            Return m_Author
        End Get
    End Property
    ReadOnly Property Comments() As String
        Get
            Return m_Comments
        End Get
    End Property
    ''' <summary>
    ''' Returns the value of the custom property "To".
    ''' </summary>
    ReadOnly Property Too() As String
        Get
            Return m_To
        End Get
    End Property
    ReadOnly Property CC() As String
        Get
            Return m_CC
        End Get
    End Property
    ReadOnly Property BCC() As String
        Get
            Return m_BCC
        End Get
    End Property
    ReadOnly Property From() As String
        Get
            Return m_From
        End Get
    End Property
    ReadOnly Property Attachments() As String
        Get
            Return m_Attachments
        End Get
    End Property
    ReadOnly Property MailToFile() As String
        Get
            Return m_MailToFile
        End Get
    End Property
    ReadOnly Property MailID() As String
        Get
            Return m_MailID
        End Get
    End Property
    ReadOnly Property Status() As String
        Get
            Return m_Status
        End Get
    End Property
    ReadOnly Property InOut() As String
        Get
            Return m_InOut
        End Get
    End Property
    ReadOnly Property Ref() As String
        Get
            Return m_Ref
        End Get
    End Property
    ReadOnly Property Body() As String
        Get
            Return m_Body
        End Get
    End Property
    ReadOnly Property OutlookVersion() As String
        Get
            Return m_OutlookVersion
        End Get
    End Property
    ReadOnly Property WindowsVersion() As String
        Get
            Return m_WindowsVersion
        End Get
    End Property
    ReadOnly Property Conversation() As String
        Get
            Return m_Conversation
        End Get
    End Property

    ''' <summary>
    ''' Fills all fields from the file's summary and custom properties through the shared
    ''' Library.PropReader and returns True; on failure it sets ErrorMessage and returns False.
    ''' </summary>
    Public Function ReadProperties(FullName As String) _
    As Boolean
        Dim sName As String
        Dim sValue As String
        Dim iv As Integer
        Dim sBody As New System.Collections.Generic.List(Of String)
        Try
            ClearErr()
            ' This return comes before ClearProperties, so the values from an earlier successful
            ' call are still readable; callers must check the result.
            If Not (System.IO.File.Exists(FullName)) Then
                m_ErrorMsg = "File not found: '" & FullName & "'"
                Return False
            End If
            ' Closing first releases any document the shared reader still has open before this
            ' file is opened.
            If Library.PropReader() IsNot Nothing Then
                ' Open the document; get the properties collection
                Library.PropReader.Close()
                Library.PropReader.Open(FullName, True,
                                DSOFile.dsoFileOpenOptions.dsoOptionDefault)
                m_DocProps = Library.PropReader.SummaryProperties
            End If
            ' When PropReader is Nothing, m_DocProps is still Nothing here because the previous
            ' call's Finally reset it, so the call fails with this message.
            If (m_DocProps Is Nothing) Then
                m_ErrorMsg = "DocProps not instantiated for file: '" & FullName & "'"
                Return False
            End If
            ClearProperties()
            With m_DocProps
                m_Title = .Title
                m_Subject = .Subject
                m_Author = .Author
                m_Comments = .Comments
            End With
            If Library.PropReader() IsNot Nothing Then m_CustProps = Library.PropReader.CustomProperties
            If m_CustProps IsNot Nothing Then
                iv = -1
                ' Names not in the list are ignored, and if a name occurs twice the later value
                ' overwrites the earlier one.
                For lv = 0 To m_CustProps.Count - 1
                    sName = m_CustProps.Item(lv).Name
                    sValue = (m_CustProps.Item(lv).Value).ToString
                    Select Case sName
                        Case "To" : m_To = sValue
                        Case "CC" : m_CC = sValue
                        Case "BCC" : m_BCC = sValue
                        Case "From" : m_From = sValue
                        Case "Attachments" : m_Attachments = sValue
                        Case "MailToFile" : m_MailToFile = sValue
                        Case "MailID" : m_MailID = sValue
                        Case "Status" : m_Status = sValue
                        Case "In/Out" : m_InOut = sValue
                        Case "Ref" : m_Ref = sValue
                        Case "Outlook Version" : m_OutlookVersion = sValue
                        Case "Windows Version" : m_WindowsVersion = sValue
                        Case "InternalID" : m_Conversation = sValue

                        Case Else
                            ' A property named exactly "Body" has length 4 and is skipped; "Body1"
                            ' or "Body_2" is collected.
                            If Len(sName) > 4 Then
                                If Left(sName, 4) Like "Body" Then
                                    sBody.Add(sValue)

                                End If
                            End If
                    End Select
                Next ' lv
                ' Parts are joined in reverse order of enumeration: if sBody holds "a", "b", "c",
                ' the loop runs from index 2 down to 0 and m_Body becomes "cba".
                For get_lng As Integer = sBody.Count - 1 To 0 Step -1
                    m_Body &= sBody(get_lng)
                Next
            End If
            ' Closing here releases the file after a successful read; the Catch block closes it on
            ' failure.
            If Library.PropReader() IsNot Nothing Then Library.PropReader.Close()

            Return True
        Catch ex As Exception
            ' The catch has no Return, so the function ends with the Boolean default, False.
            m_ErrorMsg = ex.HResult.ToString & ": " & ex.Message
            MainScreen.Logger.Error_(System.Reflection.MethodBase.GetCurrentMethod.Name, m_ErrorMsg)
            If Library.PropReader() IsNot Nothing Then Library.PropReader.Close()
        Finally
            ' These run on every path, including the early returns, so the Nothing check on
            ' m_DocProps in the next call sees only a collection fetched by that call.
            m_CustProps = Nothing
            m_DocProps = Nothing
        End Try
    End Function
End Class
