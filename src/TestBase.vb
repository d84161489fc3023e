Imports System.Threading
Imports System.Timers

''' <summary>
''' Base for one diagnostic check. Subclasses supply DoTest and GetName, and every event is raised
''' through the synchronization context captured when the instance is built. Instances must
''' therefore be created on a thread that has one, such as the UI thread.
''' </summary>
<Serializable()>
Public MustInherit Class TestBase
    Implements ComponentModel.INotifyPropertyChanged

    'Holder for Test dependencies - tests that need to be passed BEFORE this one will run
    Private DependsOn As New Dictionary(Of TestBase, TestDependency)

    'Timer to check dependency status
    Private WithEvents DependencyCheck As New Timers.Timer(500)

    'Synchronization context used to sync events from UI
    Private Context As SynchronizationContext = SynchronizationContext.Current

    'State information
    Private TestTask As System.Threading.Tasks.Task
    ''' <summary>
    ''' Cleared when the test starts and set when it completes or is skipped. Dependent tests poll
    ''' this flag.
    ''' </summary>
    Private fIsCompleted As Boolean
    Private fIsDependencyCheckCompleted As Boolean

    'Metadata
    Private Property _Name As String
        Set(ByVal value As String)
            fName = value
            OnChanged("Name")
        End Set
        Get
            Return fName
        End Get
    End Property
    Dim fName As String

    Private Property _Timestamp As Date
        Set(value As Date)
            fTimestamp = value
            OnChanged("Timestamp")
        End Set
        Get
            Return fTimestamp
        End Get
    End Property
    Dim fTimestamp As Date

    'Test Results and Status Information
    Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Event TestCompleted As EventHandler
    Event TestStarted As EventHandler

    Private fTestResult As TestResult
    ReadOnly Property TestResult As TestResult
        Get
            ' Reading the result before any is set creates an InProgress result through SetResult,
            ' so even a read raises change events.
            If fTestResult Is Nothing Then SetResult(New TestResult("", TestState.InProgress))
            Return fTestResult
        End Get
    End Property

#Region "Start Test Operations"
    'methods to start a test
    Sub New()
        ' GetName is overridable and called here, before the derived constructor body runs, so
        ' overrides must not rely on derived fields.
        _Name = GetName()
        _Timestamp = Date.Now
    End Sub

    ''' <summary>
    ''' Returns Me so dependencies can be chained. A duplicate test is ignored and keeps its first
    ''' required status.
    ''' </summary>
    Function AddDependency(Test As TestBase, RequiredStatus As TestState) As TestBase
        'Add a dependency, with required status considered success
        If Not DependsOn.ContainsKey(Test) Then DependsOn.Add(Test, New TestDependency(Test, RequiredStatus))
        Return Me
    End Function

    ''' <summary>
    ''' Runs on a timer thread every 500 ms. Nothing is decided until every dependency has
    ''' completed, including skipped ones.
    ''' </summary>
    Private Sub DependencyCheck_Elapsed(sender As Object, e As ElapsedEventArgs) Handles DependencyCheck.Elapsed
        Dim Completed As Boolean = True

        'check if all completed
        For Each d In DependsOn.Values
            If Not d.Test.IsCompleted Then
                Completed = False
                Exit For
            End If
        Next

        If Completed Then
            DependencyCheck.Stop()
            ' Set before StartAsync is called so that call runs the test instead of restarting the
            ' timer.
            fIsDependencyCheckCompleted = True

            'check if all dependencies met
            Dim DependenciesMet As Boolean = True
            ' DependenciesMet stays True only if every dependency is met. A single unmet one
            ' leaves this test NotTested.
            For Each d In DependsOn.Values
                If Not d.IsMet Then DependenciesMet = False
            Next
            If DependenciesMet Then
                'run the test
                StartAsync()
            Else
                'Set Test Result and Issue
                TestResult.Status = TestState.NotTested
                OnChanged("Status")
                ' A skipped test still reports completion so tests that depend on it can proceed.
                OnCompleted()
            End If
        End If

        'if not, exit
    End Sub


    'StartAsync on an all-background thread with pool-based thread
    Sub StartAsync()
        'Start with the background thread, and trigger main-thread events when complete
        TestResult.Status = TestState.InProgress
        OnChanged("Status")
        ' On the first call with dependencies, this only starts polling. The timer calls back here
        ' once they have all completed.
        If DependsOn.Count > 0 And Not fIsDependencyCheckCompleted Then
            DependencyCheck.Start()
        Else
            OnStarted()
            ' DoTest runs on a pool thread, and its result and events are sent back through
            ' Context.
            TestTask = Tasks.Task.Factory.StartNew(
            Sub()
                SetResult(DoTest())
                OnCompleted()
            End Sub)
        End If
    End Sub

    'start on an all main thread sync with ui
    Sub Start()
        TestResult.Status = TestState.InProgress
        OnChanged("Status")
        OnStarted()
        SetResult(DoTest())
        OnCompleted()
    End Sub

#End Region

#Region "Test Result and Status information"
    Public Function Failed() As Boolean
        Return Status = TestState.Failed
    End Function

    Public Function Passed() As Boolean
        Return Status = TestState.Passed
    End Function

    ''' <summary>
    ''' Context.Send blocks until the assignment and events have run on the captured context.
    ''' </summary>
    Private Sub SetResult(TestResult As TestResult)
        'Assign
        Context.Send(Sub(newResult) 'Run on Caller Thread
                         fTestResult = DirectCast(newResult, TestResult)
                         OnChanged("Result")
                         OnChanged("Exception")
                         OnChanged("Status")
                     End Sub, TestResult)
    End Sub

    Protected Sub OnChanged(propertyName As String)
        Context.Send(Sub(prop)
                         RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(CStr(prop)))

                     End Sub, propertyName)
    End Sub
    Private Sub OnStarted()
        fIsCompleted = False
        Context.Send(Sub(unused)
                         RaiseEvent TestStarted(Me, New EventArgs)
                     End Sub, Nothing)
    End Sub

    Private Sub OnCompleted()
        fIsCompleted = True
        Context.Send(Sub(unused)
                         RaiseEvent TestCompleted(Me, New EventArgs)
                     End Sub, Nothing)
    End Sub

    ReadOnly Property IsCompleted As Boolean
        Get
            Return fIsCompleted
        End Get
    End Property

    Protected MustOverride Function DoTest() As TestResult
    Public MustOverride Function GetName() As String
    Public ReadOnly Property Exception As System.Exception
        Get
            Return TestResult.Exception
        End Get
    End Property

    Public ReadOnly Property Result As String
        Get
            Return TestResult.Result
        End Get
    End Property

    Public ReadOnly Property Status As TestState
        Get
            Return TestResult.Status
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return fName
        End Get
    End Property

    Public ReadOnly Property Timestamp As Date
        Get
            Return fTimestamp
        End Get
    End Property
#End Region

End Class
