' Stand-in for the shared data-access library's query class, on a SQLite file whose path is the
' setting COMMONLIB_DB_PATH (default BraroDor.db in the working directory). The schema ships in
' Database/Schema.sql and is created when missing; a stored procedure is the file of its name there.
Public Class NewDal
    ' A stored-procedure call as the callers write it: UspName @Param = 'value', quotes doubled.
    Private Shared ReadOnly ProcedureCall As New Regex("^\s*(\w+)\s+(@\w+)\s*=\s*'((?:[^']|'')*)'\s*$")

    ''' <summary>
    ''' Returns the first column of the first row as a string, "" when there is none. A procedure
    ''' call runs the procedure's body with its argument bound as a parameter.
    ''' </summary>
    Public Function ExecScalerQuiery(ByVal sql As String) As String
        Using connection As SqliteConnection = OpenConnection(), command As SqliteCommand = connection.CreateCommand()
            Dim procedure As Match = ProcedureCall.Match(sql)
            If procedure.Success Then
                command.CommandText = ReadDatabaseFile(procedure.Groups(1).Value & ".sql")
                command.Parameters.AddWithValue(procedure.Groups(2).Value, procedure.Groups(3).Value.Replace("''", "'"))
            Else
                command.CommandText = sql
            End If
            Return Convert.ToString(command.ExecuteScalar())
        End Using
    End Function

    Friend Shared Function OpenConnection() As SqliteConnection
        Dim builder As New SqliteConnectionStringBuilder With {
            .DataSource = If(Environment.GetEnvironmentVariable("COMMONLIB_DB_PATH"), "BraroDor.db")}
        Dim connection As New SqliteConnection(builder.ConnectionString)
        connection.Open()
        Using schema As SqliteCommand = connection.CreateCommand()
            schema.CommandText = ReadDatabaseFile("Schema.sql")
            schema.ExecuteNonQuery()
        End Using
        Return connection
    End Function

    Private Shared Function ReadDatabaseFile(ByVal strName As String) As String
        Using reader As New StreamReader(GetType(NewDal).Assembly.GetManifestResourceStream(strName))
            Return reader.ReadToEnd()
        End Using
    End Function
End Class
