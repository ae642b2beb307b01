Partial Module PublicValues

    ''' <summary>
    ''' The running add-in, set by ThisAddIn_Startup; the rest of the code reaches Outlook's
    ''' Application, explorers, inspectors and the temp folder through it.
    ''' </summary>
    Public MainAddIn As ThisAddIn

End Module
