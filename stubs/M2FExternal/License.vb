' Stand-in for the M2FExternal licence component, a COM server that can't be had here.
' Like a licence server that can't be reached, it always refuses: every key is refused, no
' registration code is handed out, and the edition it answers is the Demo edition.
Imports System.Runtime.InteropServices

<CoClass(GetType(LicenseClass))>
Public Interface License
    Function GetMailToFileLicense(ByRef IName As String, RCode As String) As Integer
    Function SetMailToFileLicense(ByRef IName As String, ByRef ICode As String) As String
    ReadOnly Property ExpiryYear As Short
    ReadOnly Property ExpiryDate As Date
    ReadOnly Property HasExpired As Boolean
    ReadOnly Property HasEndDate As Boolean
End Interface

<ProgId("M2FExternal.License")>
Public Class LicenseClass
    Implements License

    ' The Demo edition (TMailToFileDemo in M2FRoutines).
    Private Const DemoEdition As Integer = 4096

    ' Whatever the name and code, the edition is Demo.
    Public Function GetMailToFileLicense(ByRef IName As String, RCode As String) As Integer Implements License.GetMailToFileLicense
        Return DemoEdition
    End Function

    ' Every key is refused: no registration code comes back.
    Public Function SetMailToFileLicense(ByRef IName As String, ByRef ICode As String) As String Implements License.SetMailToFileLicense
        Return ""
    End Function

    ' The Demo edition has no end date.
    Public ReadOnly Property ExpiryYear As Short Implements License.ExpiryYear
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property ExpiryDate As Date Implements License.ExpiryDate
        Get
            Return Date.MinValue
        End Get
    End Property

    Public ReadOnly Property HasExpired As Boolean Implements License.HasExpired
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property HasEndDate As Boolean Implements License.HasEndDate
        Get
            Return False
        End Get
    End Property
End Class
