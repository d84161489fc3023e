''' <summary>
''' Runs the DNS, ping, network and internet checks synchronously on the test thread, against the
''' loopback host and the local server that Helpers starts. Each test calls Prepare first, so a
''' SynchronizationContext is installed and TestWebHost points at the page port. Each check is
''' judged by its Status, its Result text and whether it kept an Exception.
''' </summary>
Public Class DiagTests

    ''' <summary>
    ''' Start runs the check to its end before returning, so the returned check can go straight into
    ''' assertions.
    ''' </summary>
    Private Shared Function Run(Check As TestBase) As TestBase
        Check.Start()
        Return Check
    End Function

    <Fact>
    Sub DnsResolution()
        Prepare(True, True)
        Dim Local = Run(New TestDnsResolution("localhost"))
        Assert.True(Local.Passed)
        Assert.EndsWith("resolves to IP 127.0.0.1", Local.Result)
        ' An empty host name ends in NotTested, not Failed.
        Assert.Equal(TestState.NotTested, Run(New TestDnsResolution("")).Status)
        Dim Unknown = Run(New TestDnsResolution("no-such-host.invalid"))
        Assert.True(Unknown.Failed)
        Assert.NotNull(Unknown.Exception)
        ' This machine's hosts file may name localhost by IPv4 alone.
        Dim Both = {Net.IPAddress.IPv6Loopback, Net.IPAddress.Loopback}
        ' With IncludeIPv6 False the IPv6 loopback is dropped, and the order of what remains is
        ' kept.
        Assert.Equal("127.0.0.1", GetAddressString(Both, False))
        Assert.Equal("::1, 127.0.0.1", GetAddressString(Both, True))
    End Sub

    <Fact>
    Sub Ping()
        Prepare(True, True)
        Assert.True(Run(New TestPing("127.0.0.1")).Passed)
        Dim Unknown = Run(New TestPing("no-such-host.invalid"))
        Assert.True(Unknown.Failed)
        Assert.StartsWith("Could not ping address", Unknown.Result)
    End Sub

    <Fact>
    Sub NetworkListsEachEthernetInterface()
        Prepare(True, True)
        Dim Check = Run(New TestNetwork())
        Assert.Equal(TestState.Info, Check.Status)
        Assert.Null(Check.Exception)
        For Each Nic In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            If Nic.NetworkInterfaceType = Net.NetworkInformation.NetworkInterfaceType.Ethernet Then Assert.Contains("NIC Detected (" & Nic.Name & ")", Check.Result)
        Next
        ' The loopback interface is not one of the kinds IsValidType accepts, so it must not be
        ' listed.
        Assert.DoesNotContain("NIC Detected (lo)", Check.Result)
    End Sub

    <Fact>
    Sub InternetAccessReadsThePublicIPPage()
        Prepare(True, True)
        Dim Check = Run(New TestInternetAccess(False))
        Assert.True(Check.Passed, Check.Result)
        ' The local server's reply carries the caller's address, which over loopback is 127.0.0.1.
        Assert.EndsWith("public IP address is 127.0.0.1", Check.Result)

        ' Nothing listens on a port from FreePort, so the request fails and its error is kept. The
        ' next Prepare resets TestWebHost.
        TestWebHost = "127.0.0.1:" & FreePort()
        Check = Run(New TestInternetAccess(False))
        Assert.True(Check.Failed)
        Assert.NotNull(Check.Exception)
    End Sub

End Class
