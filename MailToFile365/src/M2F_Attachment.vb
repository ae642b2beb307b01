''' <summary>
''' Holds the per-attachment state used while saving a mail: its names, save status, inline
''' classification, duplicate flag and the wrapped Redemption attachment.
''' </summary>
Class M2F_Attachment

    Friend Enum AttachmentSaveIO
        IODont = 0
        IOWant = 1
        IOSaved = 2
        IOError = 3
    End Enum

    Friend Enum InLineResult
        ILUnknown = 0
        ILIsInline = 1
        ILIsAttachment = 2
        ILError = 3
        ILNew = 4
    End Enum

    Friend Property Status() As AttachmentSaveIO
    Friend Property Filename As String
    Friend Property FullName As String
    Friend Property OriginalName As String

    Private m_AttObject As Redemption.RDOAttachment = Nothing
    Friend Property AttObject As Redemption.RDOAttachment
        Get
            Return m_AttObject
        End Get
        Set(value As Redemption.RDOAttachment)
            m_AttObject = value
        End Set
    End Property

    Friend Property DateTime As Date
    Friend Property RenameToZip As String
    Friend Property InlineStatus As InLineResult
    Friend Property DoubleOccurrence As Boolean


    Sub New()

    End Sub

    ''' <summary>
    ''' Sets only the two names; Status starts as IODont and InlineStatus as ILUnknown, because both
    ''' enums default to zero.
    ''' </summary>
    Sub New(FileName As String, OriginalName As String)

        Try
            Me.Filename = FileName
            Me.OriginalName = OriginalName
        Catch ex As Exception

        End Try

    End Sub
End Class
