' Stand-in for DeployLX Licensing v3, which no registry serves. It is a licence check and stays in
' force: SecureLicenseManager.Validate always refuses with NoLicenseException, as on a machine without
' a licence. It makes and accepts no key.
Public Class SecureLicenseManager
    Public Shared Function Validate(ByVal instance As Object, ByVal type As Type, ByVal info As LicenseValidationRequestInfo) As SecureLicense
        Throw New NoLicenseException("No valid license was found for this software.")
    End Function
End Class

Public Class NoLicenseException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

''' <summary>Never handed out: Validate refuses before a licence could be returned.</summary>
Public Class SecureLicense
    Public ReadOnly Property IsTrial As Boolean
    Public ReadOnly Property IsUnlocked As Boolean
    Public ReadOnly Property Username As String = ""
    Public ReadOnly Property SerialNumber As String = ""
    Public ReadOnly Property LicenseFile As LicenseFile

    Private Sub New()
    End Sub

    Public Sub ClearSerialNumbersAndActivationData(ByVal clearAll As Boolean)
    End Sub
End Class

Public Class LicenseValidationRequestInfo
    Public Property LicenseFile As LicenseFile
End Class

Public Class LicenseFile
    Public Sub Load(ByVal path As String)
    End Sub

    Public Sub Delete(ByVal deleteFile As Boolean, ByVal deleteBackups As Boolean)
    End Sub
End Class
