' The stand-in servers on this machine, for ESSgeowms (WmsServer) and ESSregO (PostaServer), until
' the program is stopped (Ctrl+C):  mono Servers.exe [WMS port, 8080] [SMTP port, 25]
Module Program
    Sub Main(args As String())
        Dim wms As New WmsServer(If(args.Length > 0, CInt(args(0)), 8080))
        Dim posta As New PostaServer(If(args.Length > 1, CInt(args(1)), 25))
        Console.WriteLine("WMS: " & wms.Adresa & " (sloj ortofoto)")
        Console.WriteLine("SMTP: 127.0.0.1, port " & posta.Port)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
