Public Class StopWatch
    Private mlngStart As Integer

    Public Sub StartTimer()
        ' Stores only the millisecond component of the current time, 0 to 999.
        mlngStart = DateAndTime.Now.Millisecond
    End Sub

    Public Function Elapsed() As Integer
        Dim ss = (DateAndTime.Now.Millisecond - mlngStart)
        Return ss
    End Function

End Class
