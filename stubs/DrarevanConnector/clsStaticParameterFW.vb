' Stand-in for the connector's settings: the channel's user and password, the fixed header values and
' the back office's address. Address, user and password come from DRAREVAN_URL, DRAREVAN_USER and
' DRAREVAN_PASSWORD when these are set.
Public Class clsStaticParameterFW
    Public Shared DrarevanUrl As String = If(Environment.GetEnvironmentVariable("DRAREVAN_URL"), "http://127.0.0.1:8085/")
    Public Shared userNameFW As String = If(Environment.GetEnvironmentVariable("DRAREVAN_USER"), "BRARODOR")
    Public Shared passwordFW As String = If(Environment.GetEnvironmentVariable("DRAREVAN_PASSWORD"), "")
    Public Const ChannelType As String = "XML"
    Public Const VersionNum As String = "1.0"
    Public Const BatchId As String = "0"
    Public Const ContinueOnError As String = "N"
    Public Const IsOnline As String = "Y"
End Class
