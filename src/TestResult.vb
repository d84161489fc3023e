''' <summary>
''' The outcome of one check: its text, its state and, when it failed with an error, that error.
''' </summary>
<Serializable()>
Public Class TestResult

    Sub New(Result As String, Status As TestState)
        Me.Result = Result
        Me.Status = Status
    End Sub

    ''' <summary>A Failed result that keeps the error behind it.</summary>
    Sub New(Result As String, Exception As Exception)
        Me.New(Result, TestState.Failed)
        Me.Exception = Exception
    End Sub

    Property Result As String
    Property Status As TestState
    Property Exception As Exception

End Class
