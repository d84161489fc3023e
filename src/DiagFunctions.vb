''' <summary>
''' Helpers of the DNS, network and internet checks.
''' </summary>
Public Module DiagFunctions

    ''' <summary>
    ''' The host, with its port where it needs one, of the page that tells a caller its public IP
    ''' address. The caller sets it.
    ''' </summary>
    Public Property TestWebHost As String

    ''' <summary>
    ''' Joins the addresses with ", ". Addresses is a list of IPAddress, or of items that have
    ''' one in their Address property. IPv6 addresses are left out unless IncludeIPv6.
    ''' </summary>
    Function GetAddressString(Addresses As IEnumerable, IncludeIPv6 As Boolean) As String
        Dim Result As New List(Of String)
        For Each Item In Addresses
            Dim Address As IPAddress = If(TypeOf Item Is IPAddress, Item, Item.Address)
            If IncludeIPv6 OrElse Address.AddressFamily <> Sockets.AddressFamily.InterNetworkV6 Then Result.Add(Address.ToString)
        Next
        Return String.Join(", ", Result)
    End Function

    ''' <summary>True for the Ethernet and wireless kinds of interface.</summary>
    Function IsValidType(InterfaceType As NetworkInterfaceType) As Boolean
        Select Case InterfaceType
            Case NetworkInterfaceType.Ethernet, NetworkInterfaceType.Ethernet3Megabit, NetworkInterfaceType.FastEthernetFx,
                 NetworkInterfaceType.FastEthernetT, NetworkInterfaceType.GigabitEthernet,
                 NetworkInterfaceType.Wireless80211, NetworkInterfaceType.Wman, NetworkInterfaceType.Wwanpp, NetworkInterfaceType.Wwanpp2
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>The address of the public-IP page on TestWebHost.</summary>
    Function TestWebPage(Secure As Boolean) As String
        Return String.Format("{0}://{1}/", If(Secure, "https", "http"), TestWebHost)
    End Function

    ''' <summary>
    ''' Reads the public-IP page, through the system's web proxy when UseProxy, and returns its
    ''' reply trimmed. Timeout is in milliseconds, 0 keeping the default.
    ''' </summary>
    Function GetCurrentInternetIP(UseProxy As Boolean, Secure As Boolean, Timeout As Integer) As String
        Dim Request = WebRequest.Create(TestWebPage(Secure))
        Request.Proxy = If(UseProxy, WebRequest.GetSystemWebProxy(), Nothing)
        If Timeout > 0 Then Request.Timeout = Timeout
        Using Response = Request.GetResponse(), Reader As New IO.StreamReader(Response.GetResponseStream())
            Return Reader.ReadToEnd().Trim()
        End Using
    End Function

End Module
