' Stand-in of a WMS map server, which ESSgeowms (Form_wms) asks for a map: on 127.0.0.1 (a free port
' unless one is given) until it is closed. GetMap of its layer "ortofoto" gets a PNG of the asked
' size, anything else a service exception (XML). Each request is printed and kept.
Imports System.IO
Imports System.Net

Public Class WmsServer
    Implements IDisposable
    Private ReadOnly slusac As New HttpListener
    Public ReadOnly Adresa As String
    Public ReadOnly Zahtjevi As New Concurrent.ConcurrentQueue(Of String)

    Public Sub New(Optional port As Integer = 0)
        If port = 0 Then
            Dim slobodan As New Sockets.TcpListener(IPAddress.Loopback, 0)
            slobodan.Start()
            port = CType(slobodan.LocalEndpoint, IPEndPoint).Port
            slobodan.Stop()
        End If
        Adresa = "http://127.0.0.1:" & port & "/wms"
        slusac.Prefixes.Add("http://127.0.0.1:" & port & "/")
        slusac.Start()
        slusac.BeginGetContext(AddressOf Odgovori, Nothing)
    End Sub

    Private Sub Odgovori(rezultat As IAsyncResult)
        Dim zahtjev As HttpListenerContext
        Try
            zahtjev = slusac.EndGetContext(rezultat)
        Catch ex As Exception
            Return ' closed
        End Try
        Dim q = zahtjev.Request.QueryString
        Zahtjevi.Enqueue(zahtjev.Request.Url.Query)
        Console.WriteLine("WMS: " & zahtjev.Request.Url.Query)
        Dim podaci = Text.Encoding.UTF8.GetBytes("<ServiceExceptionReport><ServiceException code=""LayerNotDefined""/></ServiceExceptionReport>")
        zahtjev.Response.ContentType = "application/vnd.ogc.se_xml"
        If q("REQUEST") = "GetMap" AndAlso q("LAYERS") = "ortofoto" Then
            Using slika As New Drawing.Bitmap(CInt(q("WIDTH")), CInt(q("HEIGHT"))), tok As New MemoryStream
                Drawing.Graphics.FromImage(slika).Clear(Drawing.Color.ForestGreen)
                slika.Save(tok, Drawing.Imaging.ImageFormat.Png)
                podaci = tok.ToArray()
            End Using
            zahtjev.Response.ContentType = "image/png"
        End If
        zahtjev.Response.OutputStream.Write(podaci, 0, podaci.Length)
        zahtjev.Response.Close()
        slusac.BeginGetContext(AddressOf Odgovori, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        slusac.Close()
    End Sub
End Class
