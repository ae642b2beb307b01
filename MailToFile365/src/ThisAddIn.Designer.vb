Partial Class ThisAddIn

    ''' <summary>
    ''' Redemption's view of the running Outlook (bitness, install path), created once by
    ''' M2F_Controller.OLBitness_Redemption and bound to OLInstance there.
    ''' </summary>
    Friend SafeApplication As Redemption.SafeApplication

End Class

''' <summary>
''' The add-in and the VSTO factory, as the VSTO loader hands them to ThisAddIn (set in its
''' constructor and Initialize).
''' </summary>
Friend NotInheritable Class Globals

    Private Sub New()
    End Sub

    Friend Shared Property ThisAddIn As ThisAddIn

    Friend Shared Property Factory As Global.Microsoft.Office.Tools.Outlook.Factory

End Class
