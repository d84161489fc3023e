''' <summary>
''' Uses Probe, a minimal check, to test how TestBase orders its events when started directly. It
''' also tests how StartAsync holds a check until each of its dependencies ends in the required
''' state, and skips the check when one does not.
''' </summary>
Public Class TestBaseTests

    ''' <summary>A check that ends in Outcome and records the thread it ran on.</summary>
    Private Class Probe
        Inherits TestBase
        Public Outcome As TestState = TestState.Passed
        Public RanOn As Thread

        Protected Overrides Function DoTest() As TestResult
            RanOn = Thread.CurrentThread
            Return New TestResult("done", Outcome)
        End Function

        Public Overrides Function GetName() As String
            Return "Probe"
        End Function
    End Class

    <Fact>
    Sub StartRunsOnTheCallersThreadAndRaisesItsEvents()
        Prepare(True, True)
        Dim Check As New Probe
        Dim Events As New List(Of String)
        AddHandler Check.TestStarted, Sub() Events.Add("Started")
        AddHandler Check.TestCompleted, Sub() Events.Add("Completed")
        AddHandler Check.PropertyChanged, Sub(s, e) Events.Add(e.PropertyName)

        Check.Start()

        Assert.Same(Thread.CurrentThread, Check.RanOn)
        ' TestStarted must fire before the last change of Result.
        Assert.InRange(Events.IndexOf("Started"), 0, Events.LastIndexOf("Result") - 1)
        Assert.Equal("Completed", Events.Last())
        Assert.True(Check.Passed)
        Assert.Equal("done", Check.Result)
        Assert.True(Check.IsCompleted)
    End Sub

    <Fact>
    Sub StartAsyncRunsOnlyWhenDependenciesEndInTheirRequiredState()
        Prepare(True, True)
        Dim First As New Probe With {.Outcome = TestState.Failed}
        ' AddDependency returns the check, so calls chain. First ends Failed, which meets this
        ' dependency, so Runs runs and passes.
        Dim Runs = New Probe().AddDependency(First, TestState.Failed)
        ' This check also requires Runs to fail. Runs passes, so this check stays NotTested and
        ' its DoTest never runs.
        Dim Skipped = New Probe().AddDependency(First, TestState.Failed).AddDependency(Runs, TestState.Failed)
        ' This check waits on a check that is skipped, and NotTested is the state it requires, so
        ' it runs.
        Dim Behind = New Probe().AddDependency(Skipped, TestState.NotTested)
        ' The checks are started dependents first, so only their dependencies decide when each one
        ' runs.
        Dim Checks = {Behind, Skipped, Runs, First}
        Dim SkippedShows As TestState
        ' Records the Status announced through PropertyChanged, so the event, not only the
        ' property, must report NotTested.
        AddHandler Skipped.PropertyChanged, Sub(s, e) If e.PropertyName = "Status" Then SkippedShows = Skipped.Status

        For Each Check In Checks
            Check.StartAsync()
        Next
        WaitUntil(Function() Checks.All(Function(c) c.IsCompleted))

        Assert.True(First.Failed)
        Assert.True(Runs.Passed)
        Assert.Equal(TestState.NotTested, Skipped.Status)
        Assert.Equal(TestState.NotTested, SkippedShows)
        Assert.Null(DirectCast(Skipped, Probe).RanOn)
        Assert.True(Behind.Passed)
    End Sub

End Class
