' Stand-in for the connector's failure: raised when the back office cannot be reached or its reply
' cannot be read, with the cause as InnerException.
Public Class FWConnectorException
    Inherits Exception

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
