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
        Dim sResponse As String = ""
        ExecuteWorkspaceCommand("SELECT WebResponse FROM " & AppStartup.LastWebResponseTableName,
                                Sub(oCommand)
                                    Dim oReader As OleDb.OleDbDataReader = oCommand.ExecuteReader()
                                    If oReader.Read() Then sResponse = oReader.Item("WebResponse").ToString
                                    oReader.Close()
                                End Sub)
        Return sResponse
    End Function

    ''' <summary>
    ''' Replaces the stored answer with this one.
    ''' </summary>
    Public Sub WriteLastWebResponse(ByVal sResponse As String)
        ExecuteWorkspaceCommand("DELETE FROM " & AppStartup.LastWebResponseTableName, Sub(oCommand) oCommand.ExecuteNonQuery())
        If Not SuccessFlag Then Exit Sub
        ExecuteWorkspaceCommand("INSERT INTO " & AppStartup.LastWebResponseTableName & " (WebResponse) VALUES(?)",
                                Sub(oCommand)
                                    oCommand.Parameters.AddWithValue("WebResponse", sResponse)
                                    oCommand.ExecuteNonQuery()
                                End Sub)
    End Sub

    Private Sub ExecuteWorkspaceCommand(ByVal sSQL As String, ByVal runCommand As Action(Of OleDb.OleDbCommand))
        Dim sWorkspace As String = ApplicationState.ApplicationFolder & "\" & ApplicationState.ControlDatabaseFileName
        Dim oConnection As OleDb.OleDbConnection = Nothing
        Dim oCommand As OleDb.OleDbCommand = Nothing
        SuccessFlag = True
        LastErrorMessage = ""
        Try
            If Not IO.File.Exists(sWorkspace) Then
                Throw New Exception("Required Component Missing: '" & sWorkspace & "'!")
            End If
            oConnection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sWorkspace & ";")
            oConnection.Open()
            oCommand = New OleDb.OleDbCommand
            oCommand.CommandType = CommandType.Text
            oCommand.Connection = oConnection
            oCommand.CommandText = sSQL
            runCommand(oCommand)
        Catch ex As Exception
            SuccessFlag = False
            LastErrorMessage = ex.Message
        Finally
            If oCommand IsNot Nothing Then oCommand.Dispose()
            If oConnection IsNot Nothing Then
                If oConnection.State <> ConnectionState.Closed Then oConnection.Close()
                oConnection.Dispose()
            End If
        End Try
    End Sub
End Class
