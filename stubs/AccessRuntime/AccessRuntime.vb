' Stand-in for the Microsoft Access runtime, which can't be had here. Given /runtime and a RegEx library
' database, it opens that database, prints its report of groups and patterns (qryRegExPatternsWithGroup)
' and exits 0; it exits 1 when the database can't be opened or read.
Module AccessRuntime
    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 OrElse args(0) <> "/runtime" Then
            Console.Error.WriteLine("Usage: AccessRuntime.exe /runtime <database>")
            Return 1
        End If
        Try
            Using oConnection As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & args(1).Replace("\"c, IO.Path.DirectorySeparatorChar) & ";FailIfMissing=True")
                oConnection.Open()
                Dim oCommand As New Mono.Data.Sqlite.SqliteCommand("SELECT GroupName, GroupDescription, RegExDescription, RegExPattern, Enabled FROM qryRegExPatternsWithGroup ORDER BY GroupName, RegExDescription", oConnection)
                Using oReader As Mono.Data.Sqlite.SqliteDataReader = oCommand.ExecuteReader()
                    Console.WriteLine("RegEx Library: " & args(1))
                    Dim sGroup As String = Nothing
                    While oReader.Read()
                        If oReader.GetString(0) <> sGroup Then
                            sGroup = oReader.GetString(0)
                            Console.WriteLine()
                            Console.WriteLine(sGroup & " - " & oReader.GetString(1))
                        End If
                        Console.WriteLine("  {0,-30} {1,-40} {2}", oReader.GetString(2), oReader.GetString(3), If(oReader.GetBoolean(4), "Enabled", "Disabled"))
                    End While
                End Using
            End Using
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function
End Module
