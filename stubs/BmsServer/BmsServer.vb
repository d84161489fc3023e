' Stand-in for the remote BMS server and for the public-IP page, which are not rebuilt: it listens
' on 127.0.0.1 at each port it is given and answers every request with 200 and "OK " followed by
' the caller's IP address.
Public Module BmsServer

    Sub Main(Ports As String())
        If Ports.Length = 0 Then
            Console.WriteLine("usage: mono BmsServer.exe PORT [PORT ...]")
            Return
        End If
        Start(Ports)
        Console.WriteLine("Listening on 127.0.0.1 at port " & String.Join(", ", Ports))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Starts listening, and answers requests on a background thread.</summary>
    Public Sub Start(ParamArray Ports As String())
        Dim Listener As New Net.HttpListener
        For Each Port In Ports
            Listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", Port))
        Next
        Listener.Start()
        Dim Worker As New Threading.Thread(Sub() Serve(Listener)) With {.IsBackground = True}
        Worker.Start()
    End Sub

    Private Sub Serve(Listener As Net.HttpListener)
        Do
            Dim Context = Listener.GetContext()
            Dim Reply = Text.Encoding.ASCII.GetBytes("OK " & Context.Request.RemoteEndPoint.Address.ToString)
            Context.Response.ContentLength64 = Reply.Length
            Context.Response.OutputStream.Write(Reply, 0, Reply.Length)
            Context.Response.Close()
        Loop
    End Sub

End Module
