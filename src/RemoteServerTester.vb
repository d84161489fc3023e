' Runs remote-server diagnostics: two HTTP connectivity checks built from the site settings, then
' DNS, ping, network-report and internet-access tests chained to both HTTP checks with required
' state Failed, so they act as follow-up diagnosis. Ping also requires the DNS test to reach
' Passed. All tests are queued with AddTest before PerformTests runs them.
Imports Expand.Core.Setting

Public Class RemoteServerTester
    Inherits TesterBase

    Dim Settings As IRemoteSiteSetting

    Property ProxySettings As IProxySetting
        Get
            ' Falls back to a MemoryBasicServiceSetting when none was assigned, so reading
            ' UseWebProxy in Start never hits Nothing.
            If fProxySettings Is Nothing Then fProxySettings = New MemoryBasicServiceSetting
            Return fProxySettings
        End Get
        Set(value As IProxySetting)
            fProxySettings = value
        End Set
    End Property
    Dim fProxySettings As IProxySetting

    Sub New(Settings As IRemoteSiteSetting)
        MyBase.New()
        Me.Settings = Settings

    End Sub
    Public Overrides Sub Start()
        Me.State = TestState.InProgress

        ''go through diag
        'lite http connectivity
        Dim liteHttp = New RemoteServerLiteHttpConnectivityTest(Settings)
        AddTest(liteHttp)

        'http connectivity
        Dim Http = New RemoteServerHttpConnectivityTest(Settings)
        AddTest(Http)

        'dns resolution
        Dim Dns = New TestDnsResolution(Settings.LiteHttp.Address)
        AddTest(Dns.AddDependency(Http, TestState.Failed).AddDependency(liteHttp, TestState.Failed))

        'ping
        AddTest(New TestPing(Settings.LiteHttp.Address).AddDependency(Http, TestState.Failed).AddDependency(liteHttp, TestState.Failed).AddDependency(Dns, TestState.Passed))

        'network
        AddTest(New TestNetwork().AddDependency(Http, TestState.Failed).AddDependency(liteHttp, TestState.Failed))

        'external test
        AddTest(New TestInternetAccess(ProxySettings.UseWebProxy).AddDependency(Http, TestState.Failed).AddDependency(liteHttp, TestState.Failed))

        PerformTests()
    End Sub
End Class
