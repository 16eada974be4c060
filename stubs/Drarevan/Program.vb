' Starts the plain back-office stand-in on the address that DrarevanConnector sends to
' (clsStaticParameterFW.DrarevanUrl, set by DRAREVAN_URL) and serves until the process is stopped.
Module Program
    Sub Main()
        DrarevanHost.Start(clsStaticParameterFW.DrarevanUrl)
        Console.WriteLine("Drarevan stand-in listening on " & clsStaticParameterFW.DrarevanUrl)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
