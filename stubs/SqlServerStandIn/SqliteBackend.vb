' SqlServerStandIn: a stand-in for Microsoft SQL Server that speaks just the TDS that Mono's
' SqlClient uses and runs each statement on SQLite. This file: the SQLite database behind it,
' shared by all client connections one statement at a time.

Public Class SqliteBackend
    Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly connection As SqliteConnection
    Private ReadOnly gate As New Object

    ' Opens the file; a new file gets the schema's statements.
    Sub New(dbFile As String, schemaFile As String)
        Dim isNew = Not File.Exists(dbFile)
        Dim builder As New SqliteConnectionStringBuilder With {.DataSource = dbFile, .Pooling = False}
        connection = New SqliteConnection(builder.ToString())
        connection.Open()
        If isNew AndAlso schemaFile IsNot Nothing Then
            Try
                Using command = connection.CreateCommand()
                    command.CommandText = File.ReadAllText(schemaFile)
                    command.ExecuteNonQuery()
                End Using
            Catch
                connection.Close()
                File.Delete(dbFile)
                Throw
            End Try
        End If
    End Sub

    ' Waits for the shared connection.
    Private Sub Enter()
        If Not Monitor.TryEnter(gate, 20000) Then Throw New StandInError(1222, "Lock request time out period exceeded.")
    End Sub

    ' Runs a batch with its @parameters and writes result sets, row counts and the closing DONE.
    Sub Execute(sql As String, parameters As List(Of KeyValuePair(Of String, Object)), reply As TokenWriter, inProc As Boolean)
        ' SQLite binds names case-sensitively: write each @name as the parameter spells it.
        For Each parameter In parameters
            Dim name = parameter.Key
            sql = Regex.Replace(sql, Regex.Escape(name) & "(?![\w@#$])", Function(m) name, RegexOptions.IgnoreCase)
        Next
        Dim verb = Regex.Match(sql, "^\s*(INSERT|UPDATE|DELETE)\b", RegexOptions.IgnoreCase).Groups(1).Value.ToUpperInvariant()
        Dim curCmd = If(verb = "INSERT", &HC3, If(verb = "DELETE", &HC4, If(verb = "UPDATE", &HC5, 0)))
        Dim affected As Integer
        Enter()
        Try
            Using command = connection.CreateCommand()
                command.CommandText = sql
                For Each parameter In parameters
                    command.Parameters.AddWithValue(parameter.Key, ToSqlite(parameter.Value))
                Next
                Using reader = command.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then
                            Dim rows = WriteResultSet(reader, reply)
                            reply.Done(If(inProc, &HFF, &HFD), &H11, &HC1, rows)
                        End If
                    Loop While reader.NextResult()
                    affected = reader.RecordsAffected
                End Using
            End Using
        Finally
            Monitor.Exit(gate)
        End Try
        ' ExecuteNonQuery adds up the counts of DONE tokens with status 0x10.
        If inProc Then
            If curCmd <> 0 Then reply.Done(&HFF, &H11, curCmd, affected)
            reply.ReturnStatus(0)
            reply.Done(&HFE, 0, 0, 0)
        Else
            reply.Done(&HFD, If(curCmd <> 0, &H10, 0), curCmd, If(curCmd <> 0, affected, 0))
        End If
    End Sub

    Private Shared Function ToSqlite(value As Object) As Object
        If value Is Nothing Then Return DBNull.Value
        If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss.fff", Invariant)
        If TypeOf value Is Boolean Then Return If(CBool(value), 1L, 0L)
        If TypeOf value Is Decimal Then
            Dim d = CDec(value)
            If d = Decimal.Truncate(d) AndAlso d >= Long.MinValue AndAlso d <= Long.MaxValue Then Return CLng(d)
            Return CDbl(d)
        End If
        Return value
    End Function

    ' COLMETADATA and one ROW per row; returns the row count.
    Private Function WriteResultSet(reader As SqliteDataReader, reply As TokenWriter) As Integer
        Dim count = reader.FieldCount
        Dim declared = DeclaredTypes(reader)
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim values(count - 1) As Object
            reader.GetValues(values)
            rows.Add(values)
        End While
        reply.U8(&H81) : reply.U16(count)
        Dim columns(count - 1) As ColumnType
        For i = 0 To count - 1
            Dim column = i
            Dim values = rows.Select(Function(row) row(column)).ToList()
            columns(i) = If(declared(i) Is Nothing, ColumnType.FromValues(values), ColumnType.FromDeclared(declared(i)))
            columns(i).FitText(values)
            reply.I32(0) : reply.U16(&H9) ' user type; flags: nullable, updatable
            columns(i).WriteTypeInfo(reply)
            reply.BVarChar(reader.GetName(i))
        Next
        For Each row In rows
            reply.U8(&HD1)
            For i = 0 To count - 1
                columns(i).WriteValue(reply, row(i))
            Next
        Next
        Return rows.Count
    End Function

    ' The declared type of each column that comes straight from a table; Nothing for computed ones.
    Private Function DeclaredTypes(reader As SqliteDataReader) As String()
        Dim result(reader.FieldCount - 1) As String
        For Each info As DataRow In reader.GetSchemaTable().Rows
            Dim table = TryCast(info("BaseTableName"), String), column = TryCast(info("BaseColumnName"), String)
            If String.IsNullOrEmpty(table) OrElse String.IsNullOrEmpty(column) Then Continue For
            Using command = connection.CreateCommand()
                command.CommandText = "SELECT type FROM pragma_table_info($table) WHERE name = $column COLLATE NOCASE"
                command.Parameters.AddWithValue("$table", table)
                command.Parameters.AddWithValue("$column", column)
                result(CInt(info("ColumnOrdinal"))) = TryCast(command.ExecuteScalar(), String)
            End Using
        Next
        Return result
    End Function
End Class
