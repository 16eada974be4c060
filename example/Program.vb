' The library's start: dotnet run --project example -- <interface number> <request XML file> [request id]
' Without a request id it only builds the back-office request; with one it sends the request and
' records it. Either way it prints the XML that clsBraroDor returns.
Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: dotnet run --project example -- <interface number> <request XML file> [request id]")
            Return 1
        End If
        Dim xmlDocIntegraRequest As New XmlDocument
        xmlDocIntegraRequest.Load(args(1))
        Dim objBraroDor As New BraroDor.clsBraroDor
        Dim xmlDocResult As XmlDocument
        If args.Length > 2 Then
            xmlDocResult = objBraroDor.RequesXmlTransformation(xmlDocIntegraRequest, CInt(args(0)), CInt(args(2)))
        Else
            xmlDocResult = objBraroDor.RequesXmlTransformation(xmlDocIntegraRequest, CInt(args(0)))
        End If
        Using writer As XmlWriter = XmlWriter.Create(Console.Out, New XmlWriterSettings With {.Indent = True})
            xmlDocResult.Save(writer)
        End Using
        Console.WriteLine()
        Return 0
    End Function
End Module
