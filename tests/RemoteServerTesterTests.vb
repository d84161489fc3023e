''' <summary>
''' Runs RemoteServerTester end to end, and checks that each HTTP check reaches its own service. The
''' expected arrays give the order of Tests: the two HTTP checks first, then four more. Those four
''' end NotTested when both HTTP checks pass, and they run when both fail.
''' </summary>
Public Class RemoteServerTesterTests

    Private Shared Function Run(Listening As Boolean) As RemoteServerTester
        Dim Tester As New RemoteServerTester(Prepare(Listening, Listening))
        Tester.Start()
        ' Start returns before the checks finish, so the state is still InProgress.
        Assert.Equal(TestState.InProgress, Tester.State)
        WaitUntil(Function() Tester.State <> TestState.InProgress)
        Return Tester
    End Function

    <Fact>
    Sub ServerAnsweringStopsAfterTheHttpChecks()
        Dim Tester = Run(True)
        Assert.Equal(New TestState() {TestState.Passed, TestState.Passed, TestState.NotTested, TestState.NotTested, TestState.NotTested, TestState.NotTested},
                     Tester.Tests.Select(Function(t) t.Status).ToArray())
        Assert.Equal(TestState.Passed, Tester.State)
    End Sub

    <Fact>
    Sub ServerNotAnsweringRunsTheWholeDiagnosis()
        Dim Tester = Run(False)
        Assert.Equal(New TestState() {TestState.Failed, TestState.Failed, TestState.Passed, TestState.Passed, TestState.Info, TestState.Passed},
                     Tester.Tests.Select(Function(t) t.Status).ToArray())
        Assert.Equal(TestState.Failed, Tester.State)
    End Sub

    <Fact>
    Sub HttpChecksEachConnectToTheirOwnService()
        ' HTTP answers here, but the lite HTTP port comes from FreePort, so nothing answers there.
        Dim Settings = Prepare(True, False)
        Dim Http As New RemoteServerHttpConnectivityTest(Settings)
        Dim LiteHttp As New RemoteServerLiteHttpConnectivityTest(Settings)
        Http.Start()
        LiteHttp.Start()
        Assert.True(Http.Passed, Http.Result)
        ' The result names the Http port, which shows that the base class reads Settings.Http and
        ' the subclass reads Settings.LiteHttp.
        Assert.Contains(":" & Settings.Http.Port, Http.Result)
        Assert.True(LiteHttp.Failed)
        Assert.NotNull(LiteHttp.Exception)
    End Sub

End Class
