''' <summary>
''' Keeps the usage website's last answer in the workspace database (table LastWebResponseTableName).
''' Each call sets Success and LastErrorText. The workspace is found from ApplicationFolder, because
''' RunApplication sets WorkspacePath only later.
''' </summary>
Public Class LicensingHelper
    Friend SuccessFlag As Boolean
    Friend LastErrorMessage As String = ""

    Public ReadOnly Property Success() As Boolean
        Get
            Return SuccessFlag
        End Get
    End Property

    Public ReadOnly Property LastErrorText() As String
        Get
            Return LastErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored answer; an empty table reads as "" and is no error.
    ''' </summary>
    Public Function ReadLastWebResponse() As String
        Dim dtResponse As DataTable = RunWorkspaceQuery("SELECT WebResponse FROM " & AppStartup.LastWebResponseTableName, Nothing)
        If dtResponse Is Nothing OrElse dtResponse.Rows.Count = 0 Then Return ""
        Return dtResponse.Rows(0).Item("WebResponse").ToString
    End Function

    ''' <summary>
    ''' Replaces the stored answer with this one.
    ''' </summary>
    Public Sub WriteLastWebResponse(ByVal sResponse As String)
        If RunWorkspaceQuery("DELETE FROM " & AppStartup.LastWebResponseTableName, Nothing) IsNot Nothing Then
            RunWorkspaceQuery("INSERT INTO " & AppStartup.LastWebResponseTableName & " (WebResponse) VALUES(?)", sResponse)
        End If
    End Sub

    Private Function RunWorkspaceQuery(ByVal sSQL As String, ByVal pValue As Object) As DataTable
        SuccessFlag = True
        LastErrorMessage = ""
        Try
            Return WorkbookReviewer.ExecuteWorkspaceQuery(sSQL, pValue)
        Catch ex As Exception
            SuccessFlag = False
            LastErrorMessage = ex.Message
            Return Nothing
        End Try
    End Function
End Class
