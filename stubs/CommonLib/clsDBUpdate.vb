' Stand-in for the shared data-access library's request-record writer: each request's status and
' times, and the request and response XML stored for it, in the database that NewDal opens.
Public Class clsDBUpdate
    Private Shared ReadOnly TimeColumns As String() = {"Request_ProcessTime", "Request_CompleteTime"}

    ''' <summary>
    ''' Sets the request row's status and stamps the named time column with the current time; a
    ''' request id with no row gets one.
    ''' </summary>
    Public Sub UpdateRequestStatusByReqId(ByVal iRequest_Id As Integer, ByVal iStatus As Integer, ByVal strTimeColumnName As String)
        ' The column name is part of the statement, so only the request table's time columns pass.
        If Array.IndexOf(TimeColumns, strTimeColumnName) < 0 Then
            Throw New ArgumentException("Unknown time column: " & strTimeColumnName)
        End If
        Execute(String.Format("INSERT INTO Request (Request_Id, Request_Status, {0}) VALUES (@Id, @Status, @Time) " &
            "ON CONFLICT (Request_Id) DO UPDATE SET Request_Status = excluded.Request_Status, {0} = excluded.{0}", strTimeColumnName),
            "@Id", iRequest_Id, "@Status", iStatus)
    End Sub

    ''' <summary>
    ''' Stores one row per call: type 2 is the request as sent, 1 the response.
    ''' </summary>
    Public Sub SaveRequestResponseXML(ByVal iRequest_Id As Integer, ByVal iType As Integer, ByVal strXml As String)
        Execute("INSERT INTO RequestResponseXML (Request_Id, XML_Type, XML_Data, Created_Time) VALUES (@Id, @Type, @Xml, @Time)",
            "@Id", iRequest_Id, "@Type", iType, "@Xml", strXml)
    End Sub

    ' Runs a statement with its name/value parameter pairs and @Time bound to the current time.
    Private Shared Sub Execute(ByVal strSql As String, ByVal ParamArray nameValuePairs As Object())
        Using connection As SqliteConnection = NewDal.OpenConnection(), command As SqliteCommand = connection.CreateCommand()
            command.CommandText = strSql
            For i As Integer = 0 To nameValuePairs.Length - 1 Step 2
                command.Parameters.AddWithValue(CStr(nameValuePairs(i)), nameValuePairs(i + 1))
            Next
            command.Parameters.AddWithValue("@Time", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff"))
            command.ExecuteNonQuery()
        End Using
    End Sub
End Class
