' Stand-in for Office's ribbon interfaces (Microsoft.Office.Core). The add-in implements
' IRibbonExtensibility; the host program implements IRibbonUI and IRibbonControl and calls the
' callbacks named in the ribbon XML.

' What an add-in hands to the host: the ribbon XML for a ribbon id such as "Microsoft.Outlook.Explorer".
Public Interface IRibbonExtensibility
    Function GetCustomUI(RibbonID As String) As String
End Interface

' The host's ribbon, passed to the onLoad callback.
Public Interface IRibbonUI
    Sub Invalidate()
    Sub InvalidateControl(ControlID As String)
    Sub ActivateTabMso(ControlID As String)
End Interface

' One ribbon control, passed to each callback.
Public Interface IRibbonControl
    ReadOnly Property Id As String
    ReadOnly Property Tag As String
    ReadOnly Property Context As Object
End Interface

Public Enum MsoAppLanguageID
    msoLanguageIDInstall = 1
    msoLanguageIDUI = 2
    msoLanguageIDHelp = 3
End Enum

' The languages Office runs in; here the languages of the running process.
Public Interface LanguageSettings
    Default ReadOnly Property LanguageID(Id As MsoAppLanguageID) As Integer
End Interface

Public Class LanguageSettingsClass
    Implements LanguageSettings

    Default Public ReadOnly Property LanguageID(Id As MsoAppLanguageID) As Integer Implements LanguageSettings.LanguageID
        Get
            If Id = MsoAppLanguageID.msoLanguageIDInstall Then Return Globalization.CultureInfo.InstalledUICulture.LCID
            Return Globalization.CultureInfo.CurrentUICulture.LCID
        End Get
    End Property
End Class
