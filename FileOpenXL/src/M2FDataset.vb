''' <summary>
''' A DataSet subclass that also owns a separate inner DataSet, created by each constructor, and
''' carries a Moment date-time value kept in a backing field.
''' </summary>
Friend Class M2FDataset
    Inherits DataSet

    Dim _ds As DataSet

    Public Sub New()
        MyBase.New()
        _ds = New DataSet
    End Sub

    Public Sub New(ByVal DirName As String)
        MyBase.New(DirName)
        ' DirName names this dataset and the inner one.
        _ds = New DataSet(DirName)
    End Sub

#Region "Properties"
    Private _Moment As DateTime
    Friend Property Moment() As DateTime
        Get
            Return _Moment
        End Get
        Set(ByVal value As DateTime)
            _Moment = value
        End Set
    End Property

#End Region

End Class
