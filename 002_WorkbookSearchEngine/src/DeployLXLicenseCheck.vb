Imports DeployLX.Licensing.v3
Imports System, System.ComponentModel, System.IO, System.Security.Cryptography, System.Text

'This VB.NET sample demonstrates how to integrate DeployLX Licensing with your application.
'For complete information about the licensing system, see http://www.deploylx.com/licensing
'
'To validate a license, simply call the static SecureLicenseManager.Validate() method.
'
'If successful, the returned value will be an instance of SecureLicense.
'You can use the SecureLicense object to access all the licensing functions, status 
'information, etc.

<LicenseProvider(GetType(SecureLicenseManager))> Public Class DeployLXLicenseCheck
        Friend Username As String = ""
        Friend SerialNumber As String = ""
        Friend LicenseFilePath As String
        Friend ActiveLicense As SecureLicense
        ''' <summary>
        ''' Validate must run first, because ActiveLicense is Nothing until it does; the same
        ''' applies to IsTrial and DeleteLicenseFile.
        ''' </summary>
        Public Sub ClearSerialNumber()
            ActiveLicense.ClearSerialNumbersAndActivationData(True)

        End Sub
        Public ReadOnly Property IsTrial() As Boolean
            Get
                Return ActiveLicense.IsTrial
            End Get
        End Property
        Public Property SpecificLicenseFile() As String
            Get
                Return LicenseFilePath
            End Get
            Set(ByVal Value As String)
                LicenseFilePath = Value
            End Set
        End Property
        ''' <summary>
        ''' An empty, Nothing or missing LicenseFilePath falls back to the installed license without
        ''' any error, so a wrong path looks like a normal check.
        ''' </summary>
        Public Sub Validate()
            'If a license key file is specified, we'll just load the license file to validate ( if it exists).
            If (LicenseFilePath IsNot Nothing AndAlso LicenseFilePath.Length > 0 AndAlso File.Exists(LicenseFilePath)) Then
                Dim request As New LicenseValidationRequestInfo()
                Dim licensefile As New LicenseFile()
                licensefile.Load(LicenseFilePath)
                request.LicenseFile = licensefile

                'Here we tell the manager to validate the license file we just loaded.   
                'Note that "Me" must be passed since we don't have a machine-wide key file
                ActiveLicense = SecureLicenseManager.Validate(Me, Nothing, request)
            Else


                'Here we tell the manager to validate the license for the current CLR assembly.  
                'This will return the user account license file or machine-account license file as appropriate.
                ActiveLicense = SecureLicenseManager.Validate(Me, GetType(DeployLXLicenseCheck), Nothing)
            End If


            'Here we check the status.
            If (ActiveLicense.IsUnlocked) Then
                ' These fields change only when the license is unlocked, so a failed validation
                ' keeps the values from an earlier successful one, or "" if there was none.
                Username = ActiveLicense.Username
                SerialNumber = ActiveLicense.SerialNumber
            End If
        End Sub

        Public Sub DeleteLicenseFile()
            ActiveLicense.LicenseFile.Delete(True, True)
        End Sub

        ''' <summary>
        ''' This returns "" until a validation has unlocked the license.
        ''' </summary>
        Public ReadOnly Property GetSerialNumber() As String
            Get
                Return SerialNumber
            End Get
        End Property
        Public ReadOnly Property GetUsername() As String
            Get
                Return Username
            End Get
        End Property


    End Class
