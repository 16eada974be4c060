' Drives clsBraroDor as the example does, with CommonLib on a temporary database file and the
' Drarevan stand-in started in-process on a free port. Tests that need a reply the stand-in never
' gives serve their own on a local listener.
Public Class ClsBraroDorTests
    Private Shared ReadOnly StandInUrl As String = "http://127.0.0.1:" & FreePort() & "/"
    ''' <summary>
    ''' A new GUID per run gives each run an empty database. The request ids used here (7001–7007
    ''' and 100 plus the mode) only need to differ within a run.
    ''' </summary>
    Private Shared ReadOnly DbPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "BraroDor.Tests." & Guid.NewGuid().ToString("N") & ".db")

    ''' <summary>
    ''' Runs once, before any test touches the class, so COMMONLIB_DB_PATH is set before NewDal
    ''' opens its first connection, and each connection reads it again. The password "secret" lets
    ''' later tests see it sent in clear and stored masked. One DrarevanHost on StandInUrl then
    ''' serves every test for the life of the process.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("COMMONLIB_DB_PATH", DbPath)
        clsStaticParameterFW.passwordFW = "secret"
        Drarevan.DrarevanHost.Start(StandInUrl)
    End Sub

    <Fact>
    Public Sub BuildsTheRequestWithoutSendingIt()
        Dim sample As XmlDocument = LoadSample("order.xml")
        ' With no request id, the request is only built, so nothing is posted or recorded. The
        ' header check fixes both the names and the order of all 16 children.
        Dim request As XmlDocument = New clsBraroDor().RequesXmlTransformation(sample, 51)
        Dim header As XmlNode = request.SelectSingleNode("/Request/Header")
        Assert.Equal({"ChannelId", "ChannelUserId", "ChannelPwd", "ChannelType", "TxnDate", "TxnTime", "TxnRefNum", "ServiceId", "ModuleId",
                      "VersionNum", "HostUserId", "MachineRef", "BatchId", "ContinueOnError", "IsOnline", "NumofBlocks"},
                     header.ChildNodes.Cast(Of XmlNode).Select(Function(node) node.Name))
        Assert.Equal("secret", header("ChannelPwd").InnerText)
        Assert.Equal("FWORDCONF", header("ServiceId").InnerText)
        Assert.Equal("FWOC", header("ModuleId").InnerText)
        Assert.Equal("OPS01", header("HostUserId").InnerText)
        Assert.Equal("127.0.0.1", header("MachineRef").InnerText)
        Assert.Equal("2", header("NumofBlocks").InnerText)
        ' DataHead is expected verbatim. Data must hold the sample's DataItems concatenated in
        ' document order.
        Assert.Equal(sample.SelectSingleNode("//DataHead").InnerXml, request.SelectSingleNode("/Request/DataBlock/DataHead").InnerXml)
        Assert.Equal(String.Concat(sample.SelectNodes("//DataItem").Cast(Of XmlNode).Select(Function(item) item.OuterXml)),
                     request.SelectSingleNode("/Request/DataBlock/Data").InnerXml)
    End Sub

    ' itemFields are copied from each item; replyFields from the first match in the whole reply.
    <Theory>
    <InlineData(51, "order.xml", "OrderNo", "")>
    <InlineData(52, "order.xml", "OrderNo", "")>
    <InlineData(54, "order.xml", "OrderNo", "")>
    <InlineData(67, "order.xml", "OrderNo", "")>
    <InlineData(68, "order.xml", "OrderNo", "")>
    <InlineData(70, "order.xml", "OrderNo", "")>
    <InlineData(53, "eod.xml", "", "EODDate,IsEODCompleted,IsReconCompleted")>
    <InlineData(55, "dividend.xml", "", "ReferenceID")>
    <InlineData(56, "dividend.xml", "", "ReferenceID")>
    <InlineData(57, "fundincome.xml", "ReferenceID,ProductClass,SecurityCode,IncomeType,DistributedAmount,AssetTypeID,SecurityID", "")>
    <InlineData(58, "wht.xml", "", "ReferenceID,ProductClass,SecurityCode,IncomeType,DistributedAmount,TaxAmount")>
    <InlineData(59, "ledger.xml", "VoucherNumber,LedgerAccountCode", "")>
    <InlineData(60, "accrual.xml", "PlanCode,DividendAmount", "")>
    <InlineData(66, "security.xml", "", "SchemeName")>
    <InlineData(69, "cheque.xml", "", "ChequeNo,IsAvailable")>
    <InlineData(71, "uitf.xml", "", "")>
    <InlineData(72, "uitf.xml", "", "")>
    Public Sub RoundTripMapsTheInterfaceFields(mode As Integer, sampleName As String, itemFields As String, replyFields As String)
        ' Expected values come from a second, separately loaded copy, so nothing done to the
        ' document passed to Send can change them.
        Dim sent As XmlNodeList = LoadSample(sampleName).SelectNodes("//DataItem")
        ' The request id is 100 plus the mode, so each row has its own id and TxnRefNum. For
        ' example, mode 57 gives 157.
        Dim root As XmlElement = Send(mode, LoadSample(sampleName), 100 + mode).DocumentElement
        Assert.Equal("INT_Response_" & CType(mode, clsBraroDor.Interface_Name).ToString(), root.Name)
        Assert.Equal("S", root.SelectSingleNode("Header/HostStatus").InnerText)
        Assert.Equal(CStr(100 + mode), root.SelectSingleNode("Header/TxnRefNum").InnerText)
        ' The LedgerExport response has no Data/ResStatus, and its DataItems sit directly under
        ' the root, as the XPath below shows.
        If mode <> clsBraroDor.Interface_Name.LedgerExport Then
            Assert.Equal("S", root.SelectSingleNode("Data/ResStatus").InnerText)
            Assert.Equal("", root.SelectSingleNode("Data/ErrorDesc").InnerText)
        End If
        Dim items As XmlNodeList = root.SelectNodes(If(mode = clsBraroDor.Interface_Name.LedgerExport, "DataItem", "Data/DataDetail/DataItem"))
        Assert.Equal(sent.Count, items.Count)
        For i As Integer = 0 To items.Count - 1
            For Each field As String In itemFields.Split(","c, StringSplitOptions.RemoveEmptyEntries)
                Assert.Equal(sent(i)(field).InnerText, items(i)(field).InnerText)
            Next
            For Each field As String In replyFields.Split(","c, StringSplitOptions.RemoveEmptyEntries)
                ' replyFields are compared with the first sent item, because their values come
                ' from the first match in the whole reply.
                Assert.Equal(sent(0)(field).InnerText, items(i)(field).InnerText)
            Next
            If mode = clsBraroDor.Interface_Name.FundIncome Then
                ' FundIncome items carry no Status, so its Error_Code and ReferenceNo are not
                ' checked either.
                Assert.Null(items(i)("Status"))
            Else
                Assert.Equal("S", items(i)("Status").InnerText)
                Assert.Equal("", items(i)("Error_Code").InnerText & items(i)("Error_Message").InnerText)
                ' DrarevanHost builds ReferenceNo as TxnRefNum, a dash and the 1-based item index.
                ' For mode 57, the second item is "157-2".
                If mode <> clsBraroDor.Interface_Name.LedgerExport Then Assert.Equal((100 + mode) & "-" & (i + 1), items(i)("ReferenceNo").InnerText)
            End If
        Next
    End Sub

    <Fact>
    Public Sub RecordsStatusTimesMaskedRequestAndResponse()
        Dim sentBody As String = Nothing, statusAtSend As String = Nothing, storedAtSend As String = Nothing
        ' The handler runs while clsBraroDor waits for the HTTP reply, so these queries see the
        ' rows as they stand at send time.
        Dim response As XmlDocument = SendWithReply(51, LoadSample("order.xml"), 7001,
            Function(body)
                sentBody = body
                ' IFNULL is needed because SQLite's || yields NULL when any operand is NULL. An
                ' unset CompleteTime would otherwise make the whole scalar empty.
                statusAtSend = Scalar("SELECT Request_Status || '|' || Request_ProcessTime || '|' || IFNULL(Request_CompleteTime, '') FROM Request WHERE Request_Id = @Id", 7001)
                storedAtSend = Scalar("SELECT XML_Data FROM RequestResponseXML WHERE Request_Id = @Id AND XML_Type = 2", 7001)
                Return "<Response><Header><HostStatus>S</HostStatus><HostResponseCode>0000</HostResponseCode></Header><DataItem><OrderNo>1</OrderNo></DataItem></Response>"
            End Function)
        Dim atSend As String() = statusAtSend.Split("|"c)
        ' At send time the status is 2 and no complete time is stored yet.
        Assert.Equal({"2", ""}, {atSend(0), atSend(2)})
        Assert.Contains("<ChannelPwd>secret</ChannelPwd>", sentBody)
        ' The stored request (type 2) must equal the posted body with only the password replaced
        ' by ****.
        Assert.Equal(sentBody.Replace("<ChannelPwd>secret</ChannelPwd>", "<ChannelPwd>****</ChannelPwd>"), storedAtSend)
        Dim atEnd As String() = Scalar("SELECT Request_Status || '|' || Request_ProcessTime || '|' || Request_CompleteTime FROM Request WHERE Request_Id = @Id", 7001).Split("|"c)
        ' After the reply, the status is 3 and ProcessTime is unchanged.
        Assert.Equal({"3", atSend(1)}, {atEnd(0), atEnd(1)})
        ' An ordinal string comparison orders these times correctly because clsDBUpdate writes
        ' them as yyyy-MM-dd HH:mm:ss.fff.
        Assert.True(String.CompareOrdinal(atEnd(2), atEnd(1)) >= 0)
        ' The response stored as type 1 must match the returned document's InnerXml.
        Assert.Equal(response.InnerXml, Scalar("SELECT XML_Data FROM RequestResponseXML WHERE Request_Id = @Id AND XML_Type = 1", 7001))
    End Sub

    <Fact>
    Public Sub InvalidInterfaceIsAnsweredWithoutSending()
        ' 61 is not a valid interface, so the root name gets an empty suffix. No request is
        ' stored, yet the status still ends at 3.
        Dim root As XmlElement = Send(61, LoadSample("order.xml"), 7002).DocumentElement
        Assert.Equal("INT_Response_", root.Name)
        Assert.Equal("F", root.SelectSingleNode("Data/HostStatus").InnerText)
        Assert.Equal("You are calling invalid Interface.", root.SelectSingleNode("Data/ErrorDesc").InnerText)
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM RequestResponseXML WHERE Request_Id = @Id AND XML_Type = 2", 7002))
        Assert.Equal("3", Scalar("SELECT Request_Status FROM Request WHERE Request_Id = @Id", 7002))
    End Sub

    <Fact>
    Public Sub UnreachableBackOfficeGivesTheConnectorMessage()
        ' A port just probed and released normally has no listener. The post is refused, and the
        ' error text names that port.
        Dim port As Integer = FreePort()
        Dim root As XmlElement = Send(51, LoadSample("order.xml"), 7003, "http://127.0.0.1:" & port & "/").DocumentElement
        Assert.Equal("INT_Response_OrderConfirmation", root.Name)
        Assert.Equal("", root("Header").InnerXml)
        Assert.Equal("F", root.SelectSingleNode("Data/HostStatus").InnerText)
        Assert.Contains(CStr(port), root.SelectSingleNode("Data/ErrorDesc").InnerText)
    End Sub

    <Fact>
    Public Sub UnmappableReplyGivesTheDatabaseDescription()
        ' Removing OrderNo from the sample makes the echoed reply lack it, so the reply cannot be
        ' mapped. The expected text comes from the database's error-code table.
        Dim root As XmlElement = Send(51, LoadSample("order.xml", "//OrderNo"), 7004).DocumentElement
        Assert.Equal("7004", root.SelectSingleNode("Header/TxnRefNum").InnerText)
        Assert.Equal("F", root.SelectSingleNode("Data/HostStatus").InnerText)
        Assert.Equal("The back office reply could not be transformed", root.SelectSingleNode("Data/ErrorDesc").InnerText)
    End Sub

    <Fact>
    Public Sub SuccessWithoutDataItemsIsNoRecordFound()
        ' With no DataItems sent, the host echoes none back. The test expects success with "No
        ' Record Found" and an empty DataDetail.
        Dim data As XmlNode = Send(51, LoadSample("order.xml", "//DataItem"), 7005).SelectSingleNode("/*/Data")
        Assert.Equal("S", data("ResStatus").InnerText)
        Assert.Equal("No Record Found", data("ErrorDesc").InnerText)
        Assert.False(data("DataDetail").HasChildNodes)
    End Sub

    <Theory>
    <InlineData("1001", "Invalid input XML")>
    <InlineData("1002", " Invalid Channel Name")>
    <InlineData("1003", "Required XML Tag is not found")>
    <InlineData("1004", " Incorrect UserId or Password")>
    <InlineData("1005", " Input XML is invalid: ServiceId is not found")>
    <InlineData("1006", " Unknown Error occurred")>
    <InlineData("1007", "Time out expired")>
    <InlineData("1008", " No Record Found")>
    <InlineData("1009", "Internal Error occurred: Please Contact Administrator")>
    Public Sub FailedReplyGivesItsHostResponseCodeMessage(code As String, message As String)
        ' Several expected messages start with a space, and they are compared exactly. The items
        ' are still mapped on failure, as the OrderNo check shows.
        Dim data As XmlNode = SendWithReply(51, LoadSample("order.xml"), 7006,
            Function(body) "<Response><Header><HostStatus>F</HostStatus><HostResponseCode>" & code & "</HostResponseCode></Header>" &
                           "<DataItem><OrderNo>ORD1001</OrderNo></DataItem></Response>").SelectSingleNode("/*/Data")
        Assert.Equal("F", data("ResStatus").InnerText)
        Assert.Equal(message, data("ErrorDesc").InnerText)
        Assert.Equal("ORD1001", data.SelectSingleNode("DataDetail/DataItem/OrderNo").InnerText)
    End Sub

    <Fact>
    Public Sub ChequeThatIsAvailableFails()
        Dim sample As XmlDocument = LoadSample("cheque.xml")
        ' DrarevanHost always sets Status S, so the expected F must come from clsBraroDor's own
        ' check of IsAvailable.
        sample.SelectSingleNode("//IsAvailable").InnerText = "True"
        Assert.Equal("F", Send(69, sample, 7007).SelectSingleNode("//DataItem/Status").InnerText)
    End Sub

    ''' <summary>
    ''' removedNodes is an XPath, and every node it matches is removed from the loaded sample.
    ''' </summary>
    Private Shared Function LoadSample(name As String, Optional removedNodes As String = Nothing) As XmlDocument
        Dim sample As New XmlDocument
        sample.Load(IO.Path.Combine(AppContext.BaseDirectory, "samples", name))
        If removedNodes IsNot Nothing Then
            For Each node As XmlNode In sample.SelectNodes(removedNodes)
                node.ParentNode.RemoveChild(node)
            Next
        End If
        Return sample
    End Function

    Private Shared Function Send(mode As Integer, sample As XmlDocument, requestId As Integer, Optional url As String = Nothing) As XmlDocument
        ' DrarevanUrl is shared, so every Send sets it. A test that points it elsewhere therefore
        ' cannot leak its address into the next test.
        clsStaticParameterFW.DrarevanUrl = If(url, StandInUrl)
        Return New clsBraroDor().RequesXmlTransformation(sample, mode, requestId)
    End Function

    ' Sends through a listener that answers the one request with handler's reply to its body.
    Private Shared Function SendWithReply(mode As Integer, sample As XmlDocument, requestId As Integer, handler As Func(Of String, String)) As XmlDocument
        ' The listener answers exactly one request. GetContext blocks until the library posts.
        Dim url As String = "http://127.0.0.1:" & FreePort() & "/"
        Using listener As New HttpListener
            listener.Prefixes.Add(url)
            listener.Start()
            Dim serving As Task = Task.Run(
                Sub()
                    Dim context As HttpListenerContext = listener.GetContext()
                    Try
                        Dim reply As Byte() = Text.Encoding.UTF8.GetBytes(handler(New IO.StreamReader(context.Request.InputStream).ReadToEnd()))
                        context.Response.OutputStream.Write(reply, 0, reply.Length)
                    Finally
                        ' Closing in Finally completes the HTTP exchange even if the handler
                        ' throws, so the library's post returns.
                        context.Response.Close()
                    End Try
                End Sub)
            Dim response As XmlDocument = Send(mode, sample, requestId, url)
            ' Waiting ensures the handler has finished and its captured variables are set before
            ' the caller asserts. Wait also rethrows any handler exception.
            serving.Wait()
            Return response
        End Using
    End Function

    Private Shared Function Scalar(sql As String, requestId As Integer) As String
        ' This connection opens the database file directly rather than through NewDal, so no
        ' schema script runs. Convert.ToString turns a NULL result into "".
        Using connection As New SqliteConnection("Data Source=" & DbPath), command As SqliteCommand = connection.CreateCommand()
            connection.Open()
            command.CommandText = sql
            command.Parameters.AddWithValue("@Id", requestId)
            Return Convert.ToString(command.ExecuteScalar())
        End Using
    End Function

    Private Shared Function FreePort() As Integer
        ' Port 0 makes the system choose a free port. The port is read back and the probe stopped
        ' so that others can bind it.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function
End Class
