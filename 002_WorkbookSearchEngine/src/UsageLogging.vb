''' <summary>
''' Sends this copy's usage report to the usage website named by the setting cfgUsageWebsiteUrl. No
''' answer (offline) is not a failure: Success stays True and WebsiteResponded False.
''' </summary>
Public Class UsageLogging
    Public Property CustomerID As String = ""
    Public Property ProductID As String = ""
    Public Property CopyID As String = ""
    Public Property MiscInfo As String = ""
    Public ReadOnly Property Success As Boolean
    Public ReadOnly Property WebsiteResponded As Boolean
    Public ReadOnly Property WebSiteResponse As String = ""

    ''' <summary>
    ''' True when the website answered that this copy's licence is disabled.
    ''' </summary>
    Public ReadOnly Property LicenseDisabled As Boolean
        Get
            Return WebSiteResponse.ToUpper = AppStartup.DisabledLicenseMarker
        End Get
    End Property

    Public Sub Log_Product_Usage()
        _Success = True
        _WebsiteResponded = False
        _WebSiteResponse = ""
        Try
            Dim sReport As String = String.Format("CustomerID={0}&ProductID={1}&CopyID={2}&MiscInfo={3}", Uri.EscapeDataString(CustomerID),
                                                  Uri.EscapeDataString(ProductID), Uri.EscapeDataString(CopyID), Uri.EscapeDataString(MiscInfo))
            Dim oRequest As Net.HttpWebRequest = CType(Net.WebRequest.Create(My.Settings.cfgUsageWebsiteUrl), Net.HttpWebRequest)
            oRequest.Method = "POST"
            oRequest.ContentType = "application/x-www-form-urlencoded"
            oRequest.Timeout = 10000
            Dim aBody As Byte() = Text.Encoding.UTF8.GetBytes(sReport)
            Using oStream As IO.Stream = oRequest.GetRequestStream()
                oStream.Write(aBody, 0, aBody.Length)
            End Using
            Using oResponse As Net.WebResponse = oRequest.GetResponse(), oReader As New IO.StreamReader(oResponse.GetResponseStream())
                _WebSiteResponse = oReader.ReadToEnd().Trim()
            End Using
            _WebsiteResponded = True
        Catch ex As Net.WebException When ex.Response Is Nothing
            ' offline: the website can't be reached
        Catch ex As Exception
            _Success = False
        End Try
    End Sub
End Class
