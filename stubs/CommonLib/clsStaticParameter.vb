' Stand-in for the shared data-access library's constants: the response codes whose descriptions the
' error-code table of the stand-in database holds.
Public Class clsStaticParameter
    Public Const ErrorRespCodeCommunicationFailed As String = "CommunicationFailed"
    Public Const ErrorRespCodeXMLTransformation As String = "XMLTransformation"
End Class
