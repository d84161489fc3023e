''' <summary>
''' A check that must end in RequiredStatus before the check that depends on it runs.
''' </summary>
<Serializable()>
Public Class TestDependency

    Sub New(Test As TestBase, RequiredStatus As TestState)
        Me.Test = Test
        Me.RequiredStatus = RequiredStatus
    End Sub

    ReadOnly Property Test As TestBase
    ReadOnly Property RequiredStatus As TestState

    ReadOnly Property IsMet As Boolean
        Get
            Return Test.Status = RequiredStatus
        End Get
    End Property

End Class
