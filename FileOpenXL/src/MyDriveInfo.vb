''' <summary>
''' One drive shown in the tree: its root name ("C:\"), its type, and for a network drive the UNC
''' path it maps to ("" until AddUncPaths fills it in).
''' </summary>
Friend Class MyDriveInfo
    Friend DrvName As String
    Friend DrvType As IO.DriveType
    Friend DrvUNCPath As String = ""

    Sub New(ByVal Name As String, ByVal DriveType As IO.DriveType)
        DrvName = Name
        DrvType = DriveType
    End Sub
End Class
