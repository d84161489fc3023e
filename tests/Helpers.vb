' TestWebHost is one setting for the whole process, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the SynchronizationContext that a caller must have, and one stand-in
''' server whose ports serve the HTTP service, the lite HTTP service and the public-IP page.
''' </summary>
Module Helpers

    ReadOnly HttpPort As Integer = FreePort(), LiteHttpPort As Integer = FreePort(), PagePort As Integer = FreePort()

    Sub New()
        BmsServer.Start(HttpPort, LiteHttpPort, PagePort)
    End Sub

    ''' <summary>A port on this machine where nothing listens.</summary>
    Function FreePort() As Integer
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = DirectCast(Listener.LocalEndpoint, Net.IPEndPoint).Port
        Listener.Stop()
    End Function

    ''' <summary>
    ''' Installs a SynchronizationContext on this thread, points the public-IP page at the
    ''' stand-in, and returns settings whose services are on the stand-in or on ports where nothing
    ''' listens.
    ''' </summary>
    Function Prepare(HttpListening As Boolean, LiteHttpListening As Boolean) As MemoryRemoteSiteSetting
        SynchronizationContext.SetSynchronizationContext(New SynchronizationContext)
        TestWebHost = "127.0.0.1:" & PagePort
        Dim Settings As New MemoryRemoteSiteSetting
        Settings.Http.Address = "127.0.0.1"
        Settings.Http.Port = If(HttpListening, HttpPort, FreePort())
        Settings.LiteHttp.Address = "127.0.0.1"
        Settings.LiteHttp.Port = If(LiteHttpListening, LiteHttpPort, FreePort())
        Return Settings
    End Function

    Sub WaitUntil(Condition As Func(Of Boolean))
        Dim Watch = Stopwatch.StartNew()
        Do Until Condition()
            Assert.True(Watch.Elapsed.TotalSeconds < 30, "timed out")
            Thread.Sleep(50)
        Loop
    End Sub

End Module
