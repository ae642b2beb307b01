Public Class StopWatch
    Private mlngStart As Integer

    Public Sub StartTimer()
        ' Stores the system tick count in milliseconds.
        mlngStart = Environment.TickCount
    End Sub

    Public Function Elapsed() As Integer
        Dim ss = CInt((CLng(Environment.TickCount) - mlngStart) And &HFFFFFFFFL)
        Return ss
    End Function

End Class
