Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Temporary folders, child processes and databases made from the program's schemas.</summary>
Friend Module TestHelpers
    Friend Function NewFolder() As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "wse_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        Return sFolder
    End Function

    ''' <summary>Starts sleep, or a copy of it under another image name that no other test shares.</summary>
    Friend Function StartSleeper(Optional ByVal sImageName As String = "sleep") As Process
        Dim sImage As String = "/bin/sleep"
        If sImageName <> "sleep" Then
            sImage = Path.Combine(NewFolder(), sImageName)
            File.Copy("/bin/sleep", sImage)
        End If
        Return Process.Start(New ProcessStartInfo(sImage, "60") With {.UseShellExecute = False})
    End Function

    ''' <summary>Makes Workspace.mde and RegExLibrary.mde in the folder from the shipped schemas.</summary>
    Friend Function CreateDatabases(ByVal sFolder As String) As String
        For Each sName As String In {"Workspace", "RegExLibrary"}
            Using oConnection As New SqliteConnection("Data Source=" & Path.Combine(sFolder, sName & ".mde"))
                oConnection.Open()
                Using oCommand As New SqliteCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sName & ".sql")), oConnection)
                    oCommand.ExecuteNonQuery()
                End Using
            End Using
        Next
        Return sFolder
    End Function

    Friend Function QueryColumn(ByVal sDatabase As String, ByVal sSql As String) As List(Of Object)
        Dim oValues As New List(Of Object)
        Using oConnection As New SqliteConnection("Data Source=" & sDatabase)
            oConnection.Open()
            Using oReader As SqliteDataReader = New SqliteCommand(sSql, oConnection).ExecuteReader()
                While oReader.Read()
                    oValues.Add(oReader.GetValue(0))
                End While
            End Using
        End Using
        Return oValues
    End Function
End Module
