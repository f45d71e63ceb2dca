''' <summary>
''' Keeps the IDs of the automation program's processes in an Access control table so a later run
''' can end any that are still alive. Errors are not thrown to the caller; each public call sets
''' Success and LastErrorText instead.
''' </summary>
Public Class AutomationControl

    ''' <summary>
    ''' {0} is the missing property name or names and {1} is the assembly full name.
    ''' </summary>
    Friend Const MissingPropertyFormat As String = "Missing property: {0} in class: {1}!"

    Friend AssemblyFullName As String
    Friend ProcessNameFilter As String = Nothing
    Friend SuccessFlag As Boolean
    Friend LastErrorMessage As String
    Friend ControlDbPath As String
    Friend ControlTableName As String
    Public Sub New()
        AssemblyFullName = System.Reflection.Assembly.GetExecutingAssembly.FullName
    End Sub

    ''' <summary>
    ''' Returns the executing assembly's full name, not the type name.
    ''' </summary>
    Public ReadOnly Property ClassName() As String
        Get
            Return AssemblyFullName
        End Get
    End Property

    Public ReadOnly Property LastErrorText() As String
        Get
            Return LastErrorMessage
        End Get
    End Property

    Public ReadOnly Property Success() As Boolean
        Get
            Return SuccessFlag
        End Get
    End Property
    ''' <summary>
    ''' Every public operation starts here, so Success and LastErrorText describe only the most
    ''' recent call.
    ''' </summary>
    Private Sub ClearError()
        LastErrorMessage = ""
        SuccessFlag = True
    End Sub

    Public Property ControlDBPathAndFile() As String
        Get
            Return ControlDbPath
        End Get
        Set(ByVal value As String)
            ControlDbPath = value
        End Set
    End Property

    Public Property ControlDBTable() As String
        Get
            Return ControlTableName
        End Get
        Set(ByVal value As String)
            ControlTableName = value
        End Set
    End Property

    Public Property ProcessName() As String
        Get
            Return ProcessNameFilter
        End Get
        Set(ByVal value As String)
            ProcessNameFilter = value
        End Set
    End Property

    ''' <summary>
    ''' Inserts each current PID that is not already in the saved list. It stops at the first failed
    ''' insert, and rows added before it stay in the table. Contains compares boxed values with
    ''' Equals, so a saved Long 5 does not match an Integer 5.
    ''' </summary>
    Public Sub ComparePIDsAndSaveInDB(ByRef oSavedProcessList As ArrayList, ByRef oCurrentProcessList As ArrayList)
        Try
            ClearError()
            Dim oProcessId As String

            ' With nothing saved yet, every current PID is inserted without a lookup.
            If oSavedProcessList.Count = 0 Then
                For Each oProcessId In oCurrentProcessList

                    ' Add each ProcessID to the database!
                    Call AddProcessIDToDB(oProcessId)

                    ' Error Check
                    If Not Success Then
                        ' Error condition!
                        Exit Sub
                    End If
                Next

                Exit Sub
            End If

            For Each oProcessId In oCurrentProcessList

                ' Add each ProcessID to the database!
                If Not oSavedProcessList.Contains(CInt(oProcessId)) Then
                    Call AddProcessIDToDB(oProcessId)

                    ' Error Check
                    If Not Success Then
                        ' Error condition!
                        Exit Sub
                    End If
                End If
            Next

        Catch ex As Exception
            LastErrorMessage = ex.Message
            SuccessFlag = False

        End Try
    End Sub

    ''' <summary>
    ''' Both properties must be non-empty and the file must exist. On failure it sets the error
    ''' state itself, so callers only need to return. File.Exists also returns False for an invalid
    ''' path or a path the process cannot read.
    ''' </summary>
    Private Function CheckDBProperties() As Boolean
        Try
            Dim strErrMsg As String
            ClearError()

            If (ControlDbPath Is Nothing OrElse ControlDbPath.Length = 0 OrElse ControlTableName Is Nothing OrElse ControlTableName.Length = 0) Then
                ' Class is missing a required property!
                strErrMsg = String.Format(MissingPropertyFormat, "ControlDBPathAndFile and/or ControlDBTable", AssemblyFullName)
                LastErrorMessage = strErrMsg
                SuccessFlag = False
                Return False
            End If

            If Not System.IO.File.Exists(ControlDbPath) Then
                strErrMsg = "File does NOT exist!" & Environment.NewLine & ControlDbPath
                LastErrorMessage = strErrMsg
                SuccessFlag = False
                Return False
            End If

            Return True

        Catch ex As Exception
            LastErrorMessage = ex.Message
            SuccessFlag = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The order is: read the saved IDs, list the running processes with ProcessNameFilter, end the
    ''' saved IDs that are running, then empty the table. If any step fails, the table is left as it
    ''' is and the next call works from the same rows.
    ''' </summary>
    Public Sub KillSavedProcessIDs()
        Dim oCurrentProcesses As ArrayList
        Dim oSavedProcessIds As ArrayList
        Dim strErrMsg As String
        Dim strProcessId As String

        Try
            ClearError()

            ' The name is required because a PID can be reused by the system after a process ends.
            ' Only a process that still has this name is ended.
            If ProcessNameFilter Is Nothing OrElse ProcessNameFilter.Length = 0 Then
                ' Class is missing a required property!
                strErrMsg = String.Format(MissingPropertyFormat, "ProcessName", AssemblyFullName)
                LastErrorMessage = strErrMsg
                SuccessFlag = False
                Exit Sub
            End If

            ' Get a list of all the saved ProcessIDs
            oSavedProcessIds = GetProcessIDListDB()
            ' Error Check
            If Not Success Then
                ' Error condition!
                Exit Sub
            End If
            ' With an empty table, nothing is listed, ended or deleted.
            If oSavedProcessIds.Count > 0 Then
                ' Get a list of all the currently running processes having the name: ProcessNameFilter ("EFT'sAutomation")
                 oCurrentProcesses = GetRunningProcessList(ProcessNameFilter)
                ' Error Check
                If Not Success Then
                    ' Error condition!
                    Exit Sub
                End If

                ' If none are running, no process is ended, but the table is still emptied below.
                If oCurrentProcesses.Count > 0 Then
                    ' only kill saved ProcessIDs that are running!
                    For Each strProcessId In oSavedProcessIds
                        ' Saved values go through CInt to match the boxed Integer IDs from
                        ' GetRunningProcessList.
                        If oCurrentProcesses.Contains(CInt(strProcessId)) Then
                            Call KillProcessID(strProcessId, ProcessNameFilter)

                            ' Error Check
                            If Not Success Then
                                ' Error condition!
                                Exit Sub
                            End If
                        End If
                    Next
                End If

                ' Clear all the saved ProcessIDs!
                ClearProcessIDListDB()

                ' Error Check
                If Not Success Then
                    ' Error condition!
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            LastErrorMessage = ex.Message
            SuccessFlag = False

        End Try
    End Sub

    ''' <summary>
    ''' Returns boxed Integer process IDs. The name match ignores case, and ProcessName has no
    ''' ".exe" extension. Returns Nothing on failure, so check Success before using the result.
    ''' </summary>
    Public Function GetRunningProcessList(Optional ByVal sProcessName As String = "") As ArrayList
        Dim arReturnList As ArrayList
        Dim oProcess As Process
        Dim aProcesses() As Process

        Try
            ClearError()

            arReturnList = New ArrayList
            aProcesses = Process.GetProcesses 'Return the array processes

            For Each oProcess In aProcesses
                ' See if we are getting ALL running Processes OR just processes having a specific name.
                If Not oProcess Is Nothing Then

                    ' In VB, Nothing compares equal to "", so an unset name also lists every
                    ' process.
                    If sProcessName = "" Then
                        ' Get all processes running
                        arReturnList.Add(oProcess.Id)
                    ElseIf oProcess.ProcessName.ToLower = sProcessName.ToLower Then
                        arReturnList.Add(oProcess.Id)
                    End If

                End If
            Next

            Return arReturnList

        Catch ex As Exception
            LastErrorMessage = ex.Message
            SuccessFlag = False
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Ends one process by ID. A failure sets Success False and LastErrorText: a PID that is no
    ''' longer running throws in GetProcessById, a non-numeric ID fails in CInt, and Kill can be
    ''' refused.
    ''' </summary>
    Public Sub KillProcessID(ByVal sProcessID As String, Optional ByVal sProcessName As String = "")
        Dim oProcess As Process = Nothing

        Try
            ClearError()
            ' NOTE: See if we are checking the process name to kill or we are just going to kill the specified PID
            Dim PID As Integer = CInt(sProcessID)
            oProcess = System.Diagnostics.Process.GetProcessById(PID) ' Return Process is found else throws an ArgumentException specifying the PID is not running
            If Not oProcess Is Nothing Then
                ' A name mismatch means the PID now belongs to another program, so nothing is
                ' ended.
                If sProcessName <> "" Then
                    If oProcess.ProcessName.ToLower = sProcessName.ToLower Then
                        oProcess.Kill()
                        ' WaitForExit has no timeout and blocks until the process has actually
                        ' exited.
                        oProcess.WaitForExit()
                    End If
                Else
                    oProcess.Kill()
                    oProcess.WaitForExit()
                End If

            End If

        Catch ex As Exception
            LastErrorMessage = ex.Message
            SuccessFlag = False
        Finally
            If Not oProcess Is Nothing Then
                oProcess.Close()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Returns the ProcessID column values as stored, so their type follows the column type. A Null
    ''' row is added as DBNull.Value. Returns Nothing if the properties are invalid or the query
    ''' fails.
    ''' </summary>
    Public Function GetProcessIDListDB() As ArrayList  ' Return a list of all the ProcessIDs in the database
        Dim strCNInfo As String
        Dim cnnOLEdb As OleDb.OleDbConnection = Nothing
        Dim cmdOLEdb As OleDb.OleDbCommand = Nothing
        Dim rdrOLEdb As OleDb.OleDbDataReader
        Dim strSQL As String
        Dim oReturnList As ArrayList = New ArrayList

        Try
            ClearError()

            If Not CheckDBProperties() Then
                ' data error
                Return Nothing
            End If

            ' The Jet 4.0 OLE DB provider is only available to 32-bit processes.
            strCNInfo = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
            "Data Source=" & ControlDbPath & ";"

            cnnOLEdb = New OleDb.OleDbConnection(strCNInfo)
            cnnOLEdb.Open()

            cmdOLEdb = New OleDb.OleDbCommand

            With cmdOLEdb
                .CommandType = CommandType.Text
                .Connection = cnnOLEdb

                ' Build and assign the command text
                strSQL = ""
                strSQL = strSQL & " SELECT ProcessID"
                strSQL = strSQL & " FROM {0}"
                ' The table name is placed into the text because OLE DB parameters can only stand
                ' for values, not for identifiers.
                .CommandText = String.Format(strSQL, ControlTableName)

                rdrOLEdb = .ExecuteReader() ' ExecuteScalar OR ExecuteReader

                While rdrOLEdb.Read()
                    oReturnList.Add(rdrOLEdb.Item("ProcessID"))
                End While

                rdrOLEdb.Close()
            End With

            Return oReturnList

        Catch ex As Exception
            LastErrorMessage = ex.Message
            SuccessFlag = False
            Return Nothing
        Finally
            If Not cmdOLEdb Is Nothing Then
                cmdOLEdb.Dispose()
            End If

            If Not cnnOLEdb Is Nothing Then
                If (cnnOLEdb.State <> ConnectionState.Closed) Then
                    cnnOLEdb.Close()
                End If
                cnnOLEdb.Dispose()
            End If

        End Try
    End Function

    ''' <summary>
    ''' Deletes every row in the table; there is no filter.
    ''' </summary>
    Public Sub ClearProcessIDListDB() ' Clear the list of process IDs in the database!
        Dim strCNInfo As String
        Dim cnnOLEdb As OleDb.OleDbConnection = Nothing
        Dim cmdOLEdb As OleDb.OleDbCommand = Nothing
        Dim strSQL As String

        Try
            ClearError()

            If Not CheckDBProperties() Then
                ' data error
                Exit Sub
            End If

            strCNInfo = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
            "Data Source=" & ControlDbPath & ";"

            cnnOLEdb = New OleDb.OleDbConnection(strCNInfo)
            cnnOLEdb.Open()

            cmdOLEdb = New OleDb.OleDbCommand

            With cmdOLEdb
                .CommandType = CommandType.Text
                .Connection = cnnOLEdb

                ' Build and assign the command text
                strSQL = ""
                strSQL = strSQL & " DELETE FROM {0}"
                .CommandText = String.Format(strSQL, ControlTableName)

                .ExecuteNonQuery()

            End With

        Catch ex As Exception
            LastErrorMessage = ex.Message
            SuccessFlag = False
        Finally
            If Not cmdOLEdb Is Nothing Then
                cmdOLEdb.Dispose()
            End If

            If Not cnnOLEdb Is Nothing Then
                If (cnnOLEdb.State <> ConnectionState.Closed) Then
                    cnnOLEdb.Close()
                End If
                cnnOLEdb.Dispose()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' The value is sent as a text parameter, and the ProcessID column type decides how it is
    ''' stored.
    ''' </summary>
    Public Sub AddProcessIDToDB(ByVal sProcessID As String) ' Add a ProcessID to the database!
        Dim strCNInfo As String
        Dim cnnOLEdb As OleDb.OleDbConnection = Nothing
        Dim cmdOLEdb As OleDb.OleDbCommand = Nothing
        Dim strSQL As String

        Try
            ClearError()

            If Not CheckDBProperties() Then
                ' data error
                Exit Sub
            End If

            strCNInfo = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
            "Data Source=" & ControlDbPath & ";"

            cnnOLEdb = New OleDb.OleDbConnection(strCNInfo)
            cnnOLEdb.Open()

            cmdOLEdb = New OleDb.OleDbCommand

            With cmdOLEdb
                .CommandType = CommandType.Text
                .Connection = cnnOLEdb

                ' Build and assign the command text
                strSQL = ""
                strSQL = strSQL & " INSERT INTO {0}"
                strSQL = strSQL & " ([ProcessID])"
                ' OLE DB binds "?" by position, so the parameter name below is not used for
                ' matching.
                strSQL = strSQL & " VALUES(?)"

                .CommandText = String.Format(strSQL, ControlTableName)
                .Parameters.AddWithValue("ProcessID", sProcessID)

                .ExecuteNonQuery()

            End With

        Catch ex As Exception
            LastErrorMessage = ex.Message
            SuccessFlag = False
        Finally
            If Not cmdOLEdb Is Nothing Then
                cmdOLEdb.Dispose()
            End If

            If Not cnnOLEdb Is Nothing Then
                If (cnnOLEdb.State <> ConnectionState.Closed) Then
                    cnnOLEdb.Close()
                End If
                cnnOLEdb.Dispose()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' ReleaseComObject returns the remaining reference count, so the loop ends at zero. A non-COM
    ''' object throws, which sets Success to False. Setting oComObject to Nothing clears only this
    ''' ByVal copy, not the caller's variable.
    ''' </summary>
    Public Sub ReleaseComObjectReferences(ByVal oComObject As Object)
        Try
            ClearError()

            Do While System.Runtime.InteropServices.Marshal.ReleaseComObject(oComObject) > 0
                ' ReleaseComObject should return 1 as each subsequent time it is executed after the first we are releasing one more reference to the current object
                ' in the event the return value is not 1 this loop insures that we release EVERY reference to let the object "Come back to Life"!
            Loop

        Catch ex As Exception
            LastErrorMessage = ex.Message
            SuccessFlag = False

        Finally
            oComObject = Nothing

        End Try
    End Sub

End Class
