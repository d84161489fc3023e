''' <summary>
''' Checks that the remote server's HTTP service answers a GET with a success status.
''' </summary>
Public Class RemoteServerHttpConnectivityTest
    Inherits TestBase

    Protected Settings As IRemoteSiteSetting

    Sub New(Settings As IRemoteSiteSetting)
        MyBase.New()
        Me.Settings = Settings
    End Sub

    ''' <summary>The service this check connects to.</summary>
    Protected Overridable Function GetService() As IBasicServiceSetting
        Return Settings.Http
    End Function

    Protected Overrides Function DoTest() As TestResult
        Dim Service = GetService()
        Dim Address = String.Format("http://{0}:{1}/", Service.Address, Service.Port)
        Try
            ' GetResponse throws on an error status as well as on a failed connection.
            Using Response = WebRequest.Create(Address).GetResponse()
                Return New TestResult(String.Format("Connection to ""{0}"" succeeded", Address), TestState.Passed)
            End Using
        Catch ex As Exception
            Return New TestResult(String.Format("Connection to ""{0}"" failed, error occurred: {1}", Address, ex.Message), ex)
        End Try
    End Function

    Public Overrides Function GetName() As String
        Return "Connection to BMS Server over HTTP"
    End Function
End Class

''' <summary>
''' Checks that the remote server's lite HTTP service answers a GET with a success status.
''' </summary>
Public Class RemoteServerLiteHttpConnectivityTest
    Inherits RemoteServerHttpConnectivityTest

    Sub New(Settings As IRemoteSiteSetting)
        MyBase.New(Settings)
    End Sub

    Protected Overrides Function GetService() As IBasicServiceSetting
        Return Settings.LiteHttp
    End Function

    Public Overrides Function GetName() As String
        Return "Connection to BMS Server over lite HTTP"
    End Function
End Class
