' Stand-in of a mail (SMTP) server, to which ESSregO (Form_mail) sends the registration request: on
' 127.0.0.1 (a free port unless one is given) until it is stopped. It takes one client after another,
' answers each SMTP command, and prints and keeps what it received.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Public Class PostaServer
    Implements IDisposable
    Private ReadOnly slusac As TcpListener
    Private ReadOnly nit As Threading.Thread
    Private ReadOnly tekst As New Text.StringBuilder
    Private ReadOnly primljena As New Threading.ManualResetEvent(False)
    Public ReadOnly Port As Integer

    Public Sub New(Optional port As Integer = 0)
        slusac = New TcpListener(IPAddress.Loopback, port)
        slusac.Start()
        Me.Port = CType(slusac.LocalEndpoint, IPEndPoint).Port
        nit = New Threading.Thread(AddressOf Primi) With {.IsBackground = True}
        nit.Start()
    End Sub

    Private Sub Primi()
        Do
            Dim klijent As TcpClient
            Try
                klijent = slusac.AcceptTcpClient()
            Catch ex As Exception
                Return ' stopped
            End Try
            Dim mail As New Text.StringBuilder
            Try
                Using klijent
                    klijent.ReceiveTimeout = 10000
                    Dim citac As New StreamReader(klijent.GetStream(), Text.Encoding.ASCII)
                    Dim pisac As New StreamWriter(klijent.GetStream(), Text.Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
                    pisac.WriteLine("220 stand-in")
                    Dim podaci = False
                    Dim red = citac.ReadLine()
                    While red IsNot Nothing
                        mail.AppendLine(red)
                        If podaci Then
                            If red = "." Then podaci = False : pisac.WriteLine("250 OK")
                        ElseIf red.StartsWith("DATA") Then
                            podaci = True : pisac.WriteLine("354 Go on")
                        ElseIf red.StartsWith("QUIT") Then
                            pisac.WriteLine("221 Bye")
                            Exit While
                        Else
                            pisac.WriteLine("250 OK")
                        End If
                        red = citac.ReadLine()
                    End While
                End Using
            Catch ex As Exception ' the client went silent
            End Try
            Console.Write(mail)
            SyncLock tekst
                tekst.Append(mail)
            End SyncLock
            primljena.Set()
        Loop
    End Sub

    ' What the clients sent, once one has been served (or after ten seconds).
    Public Function Primljeno() As String
        primljena.WaitOne(10000)
        SyncLock tekst
            Return tekst.ToString()
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        slusac.Stop()
        nit.Join(10000)
    End Sub
End Class
