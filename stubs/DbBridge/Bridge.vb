' Stand-in for the product's SQL Server databases, which can't be had here: opens a MariaDB connection
' (MySqlConnector) from a SQL Server-style connection string and maps the T-SQL that the product's SQL uses
' before running it. Used by the SubSonic and core-library stand-ins and by the library's UtilService.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports MySqlConnector

Public Module Bridge

    ''' <summary>MySQL connection string for a SQL Server one (Data Source=host[,port]; Database=…; User ID=…; Password=… or Integrated Security=true).</summary>
    Public Function ToMySql(connectionString As String) As String
        Dim sqlServer As New DbConnectionStringBuilder()
        sqlServer.ConnectionString = connectionString
        Dim result As New MySqlConnectionStringBuilder()
        For Each key As String In sqlServer.Keys
            Dim value As String = CStr(sqlServer(key)).Trim()
            Select Case key.ToLowerInvariant()
                Case "data source", "server", "address", "addr", "network address"
                    Dim hostAndPort = value.Split(","c)
                    result.Server = hostAndPort(0).Split("\"c)(0).Trim()
                    If hostAndPort.Length > 1 Then result.Port = CUInt(hostAndPort(1).Trim())
                Case "port"
                    result.Port = CUInt(value)
                Case "initial catalog", "database"
                    result.Database = value
                Case "user id", "uid", "user"
                    result.UserID = value
                Case "password", "pwd"
                    result.Password = value
                Case "integrated security", "trusted_connection"
                    If value.ToLowerInvariant() = "true" OrElse value.ToLowerInvariant() = "sspi" OrElse value.ToLowerInvariant() = "yes" Then
                        result.UserID = Environment.UserName
                    End If
            End Select
        Next
        ' DBBRIDGE_PORT, when set, points every connection at the MariaDB listening on that port of the same host.
        Dim port = Environment.GetEnvironmentVariable("DBBRIDGE_PORT")
        If Not String.IsNullOrEmpty(port) Then result.Port = CUInt(port)
        result.CharacterSet = "utf8mb4"
        result.ConvertZeroDateTime = True
        result.AllowUserVariables = True
        ' The server runs with sql_mode NO_BACKSLASH_ESCAPES (T-SQL string literals): parameters are escaped to match.
        result.NoBackslashEscapes = True
        Return result.ConnectionString
    End Function

    Public Function Open(connectionString As String) As MySqlConnection
        Dim connection As New MySqlConnection(ToMySql(connectionString))
        connection.Open()
        Return connection
    End Function

    ''' <summary>Maps the T-SQL of the product's hand-written statements to MariaDB.</summary>
    Public Function Translate(sql As String) As String
        sql = Regex.Replace(sql, "CONVERT\s*\(\s*DATETIME\s*,\s*'([^']*)'\s*,\s*105\s*\)", Function(m) "'" & ParseDayFirst(m.Groups(1).Value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'", RegexOptions.IgnoreCase)
        Dim parts = Regex.Split(sql, "('(?:[^']|'')*')")
        For i As Integer = 0 To parts.Length - 1 Step 2
            Dim code = parts(i)
            code = Regex.Replace(code, "\[([^\]]*)\]", "`$1`")
            code = Regex.Replace(code, "\bGETDATE\s*\(\s*\)", "NOW()", RegexOptions.IgnoreCase)
            code = Regex.Replace(code, "\bSCOPE_IDENTITY\s*\(\s*\)", "LAST_INSERT_ID()", RegexOptions.IgnoreCase)
            code = Regex.Replace(code, "\bDELETE\s+(?!FROM\b)", "DELETE FROM ", RegexOptions.IgnoreCase)
            code = Regex.Replace(code, "\bUSE\s+master\s+", "", RegexOptions.IgnoreCase)
            code = Regex.Replace(code, "\bsysdatabases\b", "(SELECT SCHEMA_NAME AS name FROM information_schema.SCHEMATA) AS sysdatabases", RegexOptions.IgnoreCase)
            parts(i) = code
        Next
        Return String.Concat(parts)
    End Function

    ''' <summary>A date written day first (style 105: dd-MM-yyyy, or the pt-PT short date and date-time).</summary>
    Public Function ParseDayFirst(text As String) As Date
        Dim formats = {"d-M-yyyy", "d/M/yyyy", "d-M-yyyy H:m:s", "d/M/yyyy H:m:s", "d-M-yyyy H:m", "d/M/yyyy H:m", "yyyy-M-d", "yyyy-M-d H:m:s"}
        Dim result As Date
        If Date.TryParseExact(text.Trim(), formats, CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then Return result
        Return Date.Parse(text, CultureInfo.CurrentCulture)
    End Function

    Public Function CreateCommand(connection As MySqlConnection, sql As String, parameters As IEnumerable(Of KeyValuePair(Of String, Object))) As MySqlCommand
        Dim command As New MySqlCommand(Translate(sql), connection)
        If parameters IsNot Nothing Then
            For Each p In parameters
                command.Parameters.AddWithValue(p.Key, If(p.Value, DBNull.Value))
            Next
        End If
        Return command
    End Function

    Public Function GetDataSet(connectionString As String, sql As String, Optional parameters As IEnumerable(Of KeyValuePair(Of String, Object)) = Nothing) As DataSet
        Using connection = Open(connectionString)
            Using command = CreateCommand(connection, sql, parameters)
                Dim result As New DataSet()
                Using adapter As New MySqlDataAdapter(command)
                    adapter.Fill(result)
                End Using
                If result.Tables.Count = 0 Then result.Tables.Add()
                Return result
            End Using
        End Using
    End Function

    Public Function Execute(connectionString As String, sql As String, Optional parameters As IEnumerable(Of KeyValuePair(Of String, Object)) = Nothing) As Integer
        Using connection = Open(connectionString)
            Using command = CreateCommand(connection, sql, parameters)
                Return command.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>Runs an INSERT and returns the identity it generated.</summary>
    Public Function Insert(connectionString As String, sql As String, parameters As IEnumerable(Of KeyValuePair(Of String, Object))) As Long
        Using connection = Open(connectionString)
            Using command = CreateCommand(connection, sql, parameters)
                command.ExecuteNonQuery()
                Return command.LastInsertedId
            End Using
        End Using
    End Function

    ''' <summary>An open reader; closing it closes its connection.</summary>
    Public Function ExecuteReader(connectionString As String, sql As String, Optional parameters As IEnumerable(Of KeyValuePair(Of String, Object)) = Nothing) As IDataReader
        Dim connection = Open(connectionString)
        Dim command = CreateCommand(connection, sql, parameters)
        Return command.ExecuteReader(CommandBehavior.CloseConnection)
    End Function

End Module
