' Defines the shared TestState values and four TestBase diagnostics: a DNS lookup of an address,
' an outbound web request that reports the public IP, a text report of network adapters, and a
' ping. Each class stores its constructor input, and TestBase calls the overridden DoTest either
' on a worker task (StartAsync) or on the calling thread (Start), then stores the returned
' TestResult. Every DoTest catches exceptions and turns them into a result carrying the exception
' instead of throwing, so a failing check still completes.
Imports System.Net
Imports System.Net.NetworkInformation
Imports Expand.Extensions
''' <summary>
''' NotTested is the state TestBase assigns when a dependency is unmet; Info marks a report-only
''' result with no pass/fail meaning, as TestNetwork returns.
''' </summary>
Public Enum TestState
    NotTested = -1
    Waiting = 0
    Passed = 1
    Failed = 2
    InProgress = 3
    Info = 4
End Enum

Public Class TestDnsResolution
    Inherits TestBase

    Private Address As String

    Sub New(Address As String)
        MyBase.New()
        Me.Address = Address
    End Sub


    Protected Overrides Function DoTest() As TestResult

        'check dns resolution of address, return as string
        If String.IsNullOrEmpty(Address) Then
            ' An empty or Nothing address yields NotTested rather than Failed, since no lookup was
            ' attempted.
            Return New TestResult("No Address provided to test", TestState.NotTested)
        End If

        Try
            ' A name that cannot be resolved makes GetHostEntry throw, which the Catch below turns
            ' into an exception result.
            Dim result = Dns.GetHostEntry(Address)
            If result IsNot Nothing And result.AddressList.Length > 0 Then
                Return New TestResult(String.Format("Address ""{0}"" resolves to IP {1}", Address, GetAddressString(result.AddressList, False)), TestState.Passed)
                'return ok
            Else
                'dns host entry was nothing
                Return New TestResult(String.Format("Address ""{0}"" cannot be resolved in DNS", Address), TestState.Failed)
            End If
        Catch ex As Exception
            'exception
            Return New TestResult("DNS check failed, error occurred: " & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' GetName runs from the TestBase constructor before this class's constructor assigns Address,
    ''' so it returns a constant and must not read instance fields.
    ''' </summary>
    Public Overrides Function GetName() As String
        Return "Ability to resolve Address through DNS"
    End Function
End Class

Public Class TestInternetAccess
    Inherits TestBase

    Private UseProxy As Boolean = False

    Sub New(UseProxy As Boolean)
        MyBase.New()
        Me.UseProxy = UseProxy
    End Sub

    Protected Overrides Function DoTest() As TestResult
        'Internet Access Test
        Try
            ' A non-empty reply counts as success; any "OK " text in it is removed so only the
            ' address shows in the message.
            Dim Reply = GetCurrentInternetIP(UseProxy, False, 0)

            If Not String.IsNullOrEmpty(Reply) Then
                'Web addition successful

                Return New TestResult(String.Format("Access to ""{0}"" succeeded, public IP address is {1}", TestWebPage(False), Reply.Replace("OK ", "")), TestState.Passed)
            Else
                Return New TestResult("Access to """ & TestWebPage(False) & """ failed", TestState.Failed)
            End If
        Catch ex As Exception
            Return New TestResult("Could not access/test Internet Access, error occurred: " & ex.Message, ex)
        End Try

    End Function

    Public Overrides Function GetName() As String
        Return "Check eXpand BMS Client access to websites"
    End Function
End Class

Public Class TestNetwork
    Inherits TestBase

    Protected Overrides Function DoTest() As TestResult
        'network configuration and status
        Try
            Dim Report = ""
            ' Adapters whose type fails IsValidType add nothing to the report; if none qualify,
            ' Report stays empty and an empty Info result is returned.
            For Each netInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                'find all interfaces that may be used
                If IsValidType(netInterface.NetworkInterfaceType) Then
                    ' Separates each adapter's block from the previous one; the first block gets
                    ' no leading newline.
                    If Not Report = "" Then Report &= Environment.NewLine
                    If netInterface.OperationalStatus = OperationalStatus.Up Then
                        'report on all "up" interfaces
                        Dim AddressSummary = GetAddressString(netInterface.GetIPProperties().UnicastAddresses, False)
                        Dim Gateway = GetAddressString(netInterface.GetIPProperties().GatewayAddresses, False)
                        Dim DNS = GetAddressString(netInterface.GetIPProperties().DnsAddresses, False)
                        ' ^ binds tighter than /, so Speed in bits per second is divided by
                        ' 1,000,000: 100,000,000 gives 100 Mbps, and 54,000,000 gives 54.
                        Report &= String.Format("NIC Detected ({0}) Speed:{1}Mbps, Type:{2}", netInterface.Name, netInterface.Speed / 1000 ^ 2, netInterface.NetworkInterfaceType.ToString) & Environment.NewLine
                        Report &= String.Format("        Data Sent/Received: {0}/{1}", netInterface.GetIPv4Statistics.BytesSent.ToFileSizeDisplay(), netInterface.GetIPv4Statistics.BytesReceived.ToFileSizeDisplay()) & Environment.NewLine
                        Report &= String.Format("        DHCP Configured: {0}", netInterface.GetIPProperties.GetIPv4Properties.IsDhcpEnabled) & Environment.NewLine
                        If netInterface.GetIPProperties.GetIPv4Properties.IsDhcpEnabled Then
                            Report &= String.Format("        DHCP Server:") & Environment.NewLine
                            ' Replacing each ", " with a newline plus the same indent puts one
                            ' address per line under the heading; the IP, gateway and DNS lists
                            ' below do the same.
                            Report &= String.Format("                    {0}", GetAddressString(netInterface.GetIPProperties().DhcpServerAddresses, False).Replace(", ", Environment.NewLine & "                    ")) & Environment.NewLine
                        End If
                        Report &= String.Format("        IP Address:") & Environment.NewLine
                        Report &= String.Format("                    {0}", AddressSummary.Replace(", ", Environment.NewLine & "                    ")) & Environment.NewLine
                        Report &= String.Format("        Default Gateway:") & Environment.NewLine
                        Report &= String.Format("                    {0}", Gateway.Replace(", ", Environment.NewLine & "                    ")) & Environment.NewLine
                        Report &= String.Format("        DNS Servers:") & Environment.NewLine
                        Report &= String.Format("                    {0}", DNS.Replace(", ", Environment.NewLine & "                    "))

                    Else
                        Report &= String.Format("NIC Detected ({0}) however it is not currently connected/operational", netInterface.Name)
                    End If
                End If
            Next

            ' Info rather than Passed, because the report describes the configuration without
            ' judging it.
            Return New TestResult(Report, TestState.Info)

        Catch ex As Exception
            Return New TestResult("Could not obtain Network Information, error occurred: " & ex.Message, ex)
        End Try

    End Function

    Public Overrides Function GetName() As String
        Return "Network Configuration"
    End Function
End Class

Public Class TestPing
    Inherits TestBase

    Private Address As String

    Sub New(Address As String)
        MyBase.New()
        Me.Address = Address
    End Sub

    Protected Overrides Function DoTest() As TestResult
        'ping test, trap exceptions
        Try
            Using Pinger As New Ping
                ' Send blocks until a reply or its default timeout; a non-success outcome such as
                ' TimedOut comes back as a status, while a host that cannot be resolved throws and
                ' reaches the Catch.
                Dim Reply = Pinger.Send(Address)
                If Reply.Status = IPStatus.Success Then
                    ' A RoundtripTime of 0 means under a millisecond: 0 is shown as "<1ms" and 12
                    ' as "12ms".
                    Return New TestResult(String.Format("Ping of BMS Server Successful, response time {0}ms", If(Reply.RoundtripTime = 0, "<1", Reply.RoundtripTime.ToString)), TestState.Passed)
                Else
                    Return New TestResult("Ping of BMS Server Failed, " & Reply.Status.ToString, TestState.Failed)
                End If
            End Using
        Catch ex As Exception
            Return New TestResult("Could not ping address, error occurred: " & ex.Message, ex)
        End Try
    End Function

    Public Overrides Function GetName() As String
        Return "Ability to Ping Address"
    End Function
End Class
