' Stand-in for the Jet 4.0 OLE DB members that the programs call; Mono has no OLE DB. It hands on to
' SQLite through Mono.Data.Sqlite: the Data Source of the Jet connection string names the .mde file,
' which is a SQLite database.
Public Class OleDbConnection
    Implements IDisposable
    Friend ReadOnly Inner As Mono.Data.Sqlite.SqliteConnection

    Public Sub New(ByVal connectionString As String)
        ' This stub takes only Data Source from the connection string and ignores Provider and
        ' every other Jet key, such as a database password.
        Dim sFile As String = Regex.Match(connectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value
        Inner = New Mono.Data.Sqlite.SqliteConnection("Data Source=" & sFile.Replace("\"c, IO.Path.DirectorySeparatorChar) & ";FailIfMissing=True")
    End Sub

    Public ReadOnly Property State As ConnectionState
        Get
            Return Inner.State
        End Get
    End Property

    Public Sub Open()
        Inner.Open()
    End Sub

    Public Sub Close()
        Inner.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Inner.Dispose()
    End Sub
End Class

Public Class OleDbParameterCollection
    Friend ReadOnly Values As New List(Of Object)

    ''' <summary>Jet binds "?" placeholders by position, so the name is not used.</summary>
    Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
        Values.Add(value)
    End Sub

    Public Sub Clear()
        Values.Clear()
    End Sub
End Class

Public Class OleDbCommand
    Implements IDisposable
    Public Property CommandType As CommandType = CommandType.Text
    Public Property Connection As OleDbConnection
    Public Property CommandText As String
    Public ReadOnly Parameters As New OleDbParameterCollection

    Public Function ExecuteNonQuery() As Integer
        Using oCommand As Mono.Data.Sqlite.SqliteCommand = Prepare()
            Return oCommand.ExecuteNonQuery()
        End Using
    End Function

    Public Function ExecuteReader() As OleDbDataReader
        Dim dtResults As New DataTable
        Using oCommand As Mono.Data.Sqlite.SqliteCommand = Prepare(), oReader As IDataReader = oCommand.ExecuteReader()
            dtResults.Load(oReader)
        End Using
        Return New OleDbDataReader(dtResults)
    End Function

    Private Function Prepare() As Mono.Data.Sqlite.SqliteCommand
        ' CommandType is ignored here, so CommandText is always run as SQL. A StoredProcedure
        ' command naming a saved query is therefore not called by name as OleDbCommand would call
        ' it.
        Dim oCommand As New Mono.Data.Sqlite.SqliteCommand(CommandText, Connection.Inner)
        For Each oValue As Object In Parameters.Values
            oCommand.Parameters.Add(New Mono.Data.Sqlite.SqliteParameter() With {.Value = oValue})
        Next
        Return oCommand
    End Function

    ''' <summary>
    ''' This releases nothing, unlike OleDbCommand. Each SQLite command is instead disposed by the
    ''' ExecuteNonQuery or ExecuteReader call that made it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

''' <summary>The rows are read at once, so the reader holds no connection; each member hands on to a
''' DataTableReader over them.</summary>
Public Class OleDbDataReader
    Implements IDataReader
    Private ReadOnly Rows As DataTableReader

    Friend Sub New(ByVal results As DataTable)
        Rows = results.CreateDataReader()
    End Sub

    Public Function GetBoolean(i As Integer) As Boolean Implements IDataRecord.GetBoolean
        Return Rows.GetBoolean(i)
    End Function
    Public Function GetByte(i As Integer) As Byte Implements IDataRecord.GetByte
        Return Rows.GetByte(i)
    End Function
    Public Function GetBytes(i As Integer, fieldOffset As Long, buffer As Byte(), bufferOffset As Integer, length As Integer) As Long Implements IDataRecord.GetBytes
        Return Rows.GetBytes(i, fieldOffset, buffer, bufferOffset, length)
    End Function
    Public Function GetChar(i As Integer) As Char Implements IDataRecord.GetChar
        Return Rows.GetChar(i)
    End Function
    Public Function GetChars(i As Integer, fieldOffset As Long, buffer As Char(), bufferOffset As Integer, length As Integer) As Long Implements IDataRecord.GetChars
        Return Rows.GetChars(i, fieldOffset, buffer, bufferOffset, length)
    End Function
    Public Function GetData(i As Integer) As IDataReader Implements IDataRecord.GetData
        Return CType(Rows, IDataRecord).GetData(i)
    End Function
    Public Function GetDataTypeName(i As Integer) As String Implements IDataRecord.GetDataTypeName
        Return Rows.GetDataTypeName(i)
    End Function
    Public Function GetDateTime(i As Integer) As Date Implements IDataRecord.GetDateTime
        Return Rows.GetDateTime(i)
    End Function
    Public Function GetDecimal(i As Integer) As Decimal Implements IDataRecord.GetDecimal
        Return Rows.GetDecimal(i)
    End Function
    Public Function GetDouble(i As Integer) As Double Implements IDataRecord.GetDouble
        Return Rows.GetDouble(i)
    End Function
    Public Function GetFieldType(i As Integer) As Type Implements IDataRecord.GetFieldType
        Return Rows.GetFieldType(i)
    End Function
    Public Function GetFloat(i As Integer) As Single Implements IDataRecord.GetFloat
        Return Rows.GetFloat(i)
    End Function
    Public Function GetGuid(i As Integer) As Guid Implements IDataRecord.GetGuid
        Return Rows.GetGuid(i)
    End Function
    Public Function GetInt16(i As Integer) As Short Implements IDataRecord.GetInt16
        Return Rows.GetInt16(i)
    End Function
    Public Function GetInt32(i As Integer) As Integer Implements IDataRecord.GetInt32
        Return Rows.GetInt32(i)
    End Function
    Public Function GetInt64(i As Integer) As Long Implements IDataRecord.GetInt64
        Return Rows.GetInt64(i)
    End Function
    Public Function GetName(i As Integer) As String Implements IDataRecord.GetName
        Return Rows.GetName(i)
    End Function
    Public Function GetOrdinal(name As String) As Integer Implements IDataRecord.GetOrdinal
        Return Rows.GetOrdinal(name)
    End Function
    Public Function GetString(i As Integer) As String Implements IDataRecord.GetString
        Return Rows.GetString(i)
    End Function
    Public Function GetValue(i As Integer) As Object Implements IDataRecord.GetValue
        Return Rows.GetValue(i)
    End Function
    Public Function GetValues(values As Object()) As Integer Implements IDataRecord.GetValues
        Return Rows.GetValues(values)
    End Function
    Public Function IsDBNull(i As Integer) As Boolean Implements IDataRecord.IsDBNull
        Return Rows.IsDBNull(i)
    End Function
    Public Function GetSchemaTable() As DataTable Implements IDataReader.GetSchemaTable
        Return Rows.GetSchemaTable()
    End Function
    Public Function NextResult() As Boolean Implements IDataReader.NextResult
        Return Rows.NextResult()
    End Function
    Public Function Read() As Boolean Implements IDataReader.Read
        Return Rows.Read()
    End Function
    Public ReadOnly Property FieldCount As Integer Implements IDataRecord.FieldCount
        Get
            Return Rows.FieldCount
        End Get
    End Property
    Public ReadOnly Property Depth As Integer Implements IDataReader.Depth
        Get
            Return Rows.Depth
        End Get
    End Property
    Public ReadOnly Property IsClosed As Boolean Implements IDataReader.IsClosed
        Get
            Return Rows.IsClosed
        End Get
    End Property
    Public ReadOnly Property RecordsAffected As Integer Implements IDataReader.RecordsAffected
        Get
            Return Rows.RecordsAffected
        End Get
    End Property
    Public Default ReadOnly Property Item(name As String) As Object Implements IDataRecord.Item
        Get
            Return Rows(name)
        End Get
    End Property
    Public Default ReadOnly Property Item(i As Integer) As Object Implements IDataRecord.Item
        Get
            Return Rows(i)
        End Get
    End Property
    Public Sub Close() Implements IDataReader.Close
        Rows.Close()
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Rows.Dispose()
    End Sub
End Class
