''' <summary>
''' Runs the remote server diagnosis the way a client does, and prints what each check found.
''' </summary>
Module Example

    Function Main(Args As String()) As Integer
        If Args.Length < 4 Then
            Console.WriteLine("usage: mono Example.exe SERVER HTTP_PORT LITE_HTTP_PORT PUBLIC_IP_PAGE_HOST [--proxy]")
            Return 2
        End If
        ' The checks raise their events through the context of the thread that builds them.
        Threading.SynchronizationContext.SetSynchronizationContext(New Threading.SynchronizationContext)

        Dim Settings As New MemoryRemoteSiteSetting
        Settings.Http.Address = Args(0)
        Settings.Http.Port = CInt(Args(1))
        Settings.LiteHttp.Address = Args(0)
        Settings.LiteHttp.Port = CInt(Args(2))
        TestWebHost = Args(3)

        Dim Tester As New RemoteServerTester(Settings)
        Tester.ProxySettings = New MemoryBasicServiceSetting With {.UseWebProxy = Args.Length > 4 AndAlso Args(4) = "--proxy"}
        Tester.Start()
        Do While Tester.State = TestState.InProgress
            Threading.Thread.Sleep(100)
        Loop

        For Each Test In Tester.Tests
            Console.WriteLine("{0}: {1}", Test.Name, Test.Status)
            Console.WriteLine("    " & Test.Result.Replace(Environment.NewLine, Environment.NewLine & "    "))
        Next
        Console.WriteLine("State: {0}", Tester.State)
        Return If(Tester.State = TestState.Passed, 0, 1)
    End Function

End Module
