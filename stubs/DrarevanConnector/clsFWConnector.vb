' Stand-in for the connector to the back office: posts the request XML over HTTP to
' clsStaticParameterFW.DrarevanUrl and returns the reply as an XmlDocument.
Public Class clsFWConnector
    Private Shared ReadOnly Client As New HttpClient()

    ''' <summary>
    ''' Any failure, a refused connection, an error status or a reply that is not XML, raises
    ''' FWConnectorException with the cause as its InnerException.
    ''' </summary>
    Public Function GetFWResponse(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer, ByVal iRequest_Id As Integer) As XmlDocument
        Try
            Using content As New StringContent(xmlDocFWRequest.OuterXml, Encoding.UTF8, "application/xml"),
                  response As HttpResponseMessage = Client.PostAsync(clsStaticParameterFW.DrarevanUrl, content).GetAwaiter().GetResult()
                response.EnsureSuccessStatusCode()
                Dim xmlDocFWResponse As New XmlDocument
                xmlDocFWResponse.LoadXml(response.Content.ReadAsStringAsync().GetAwaiter().GetResult())
                Return xmlDocFWResponse
            End Using
        Catch ex As Exception
            Throw New FWConnectorException("The back office request failed.", ex)
        End Try
    End Function
End Class
