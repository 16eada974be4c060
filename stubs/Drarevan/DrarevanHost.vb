' Plain stand-in for the back-office host; the real back office is not rebuilt. An HTTP listener that
' answers each posted Request with a Response built from that request: its Header without
' ChannelPwd plus HostStatus S and HostResponseCode 0000, and its DataBlock with each DataItem given
' Status S, a ReferenceNo made from TxnRefNum, and empty Error_Code and Error_Message. A request
' that does not parse gets status 400.
Public Class DrarevanHost
    Private ReadOnly listener As New HttpListener()

    ''' <summary>
    ''' Starts listening on the prefix, for example http://127.0.0.1:8085/, and serves in the
    ''' background for the life of the process.
    ''' </summary>
    Public Shared Function Start(ByVal strPrefix As String) As DrarevanHost
        Dim host As New DrarevanHost
        host.listener.Prefixes.Add(strPrefix)
        host.listener.Start()
        Task.Run(AddressOf host.Serve)
        Return host
    End Function

    Private Sub Serve()
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Dim reply As Byte() = Encoding.UTF8.GetBytes(BuildReply(New StreamReader(context.Request.InputStream).ReadToEnd()))
                context.Response.ContentType = "application/xml"
                context.Response.OutputStream.Write(reply, 0, reply.Length)
            Catch ex As Exception
                context.Response.StatusCode = 400
            End Try
            context.Response.Close()
        Loop
    End Sub

    Private Shared Function BuildReply(ByVal strRequest As String) As String
        Dim request As New XmlDocument
        request.LoadXml(strRequest)
        Dim reply As New XmlDocument
        Dim root As XmlNode = reply.AppendChild(reply.CreateElement("Response"))
        Dim header As XmlNode = root.AppendChild(reply.ImportNode(request.SelectSingleNode("/Request/Header"), True))
        header.RemoveChild(header.SelectSingleNode("ChannelPwd"))
        AddText(header, "HostStatus", "S")
        AddText(header, "HostResponseCode", "0000")
        Dim txnRefNum As String = header.SelectSingleNode("TxnRefNum").InnerText
        Dim dataBlock As XmlNode = root.AppendChild(reply.ImportNode(request.SelectSingleNode("/Request/DataBlock"), True))
        Dim items As XmlNodeList = dataBlock.SelectNodes("Data/DataItem")
        For i As Integer = 0 To items.Count - 1
            AddText(items(i), "Status", "S")
            AddText(items(i), "ReferenceNo", txnRefNum & "-" & (i + 1))
            AddText(items(i), "Error_Code", "")
            AddText(items(i), "Error_Message", "")
        Next
        Return reply.OuterXml
    End Function

    Private Shared Sub AddText(ByVal parent As XmlNode, ByVal strName As String, ByVal strText As String)
        parent.AppendChild(parent.OwnerDocument.CreateElement(strName)).InnerText = strText
    End Sub
End Class
