''' <summary>
''' Runs a set of checks together. State is Failed once they have all completed and any of them
''' failed, else Passed.
''' </summary>
Public MustInherit Class TesterBase

    Property State As TestState

    ''' <summary>The added checks, in the order they were added.</summary>
    ReadOnly Property Tests As New List(Of TestBase)

    Sub AddTest(Test As TestBase)
        Tests.Add(Test)
    End Sub

    ''' <summary>
    ''' Starts every added check on the pool. Checks with dependencies wait on their own timers.
    ''' </summary>
    Protected Sub PerformTests()
        For Each Test In Tests
            AddHandler Test.TestCompleted, AddressOf Test_Completed
        Next
        For Each Test In Tests
            Test.StartAsync()
        Next
    End Sub

    Private Sub Test_Completed(sender As Object, e As EventArgs)
        ' Each check sets IsCompleted before it raises TestCompleted, so the last one sees them all.
        If Tests.All(Function(t) t.IsCompleted) Then
            State = If(Tests.Any(Function(t) t.Failed), TestState.Failed, TestState.Passed)
        End If
    End Sub

    MustOverride Sub Start()

End Class
